' Runs SQL against an OLE DB source in two styles. In the first, mSqlini or its Access and Excel
' variants open the shared Conn and Cmd, mSqlExe or mSqlSelect then run the text held in mSqlStr,
' and mSqlClose releases them. In the second, mGetDataTable, mGetDataSet, mGetDataAdapter and
' mSqlUpdateTable each open their own connection in the same Conn field and copy any preset
' mDeleteCommand, mInsertCommand or mUpdateCommand onto their adapter. Only the adapter from
' mGetDataAdapter reaches the RowUpdating and RowUpdated handlers, which rebuild UPDATE statements
' and explain concurrency errors by keyName. Failures come back through the ByRef errmsg and, when
' the mylog setting is 1, are also logged.
Imports System.Data.OleDb
Imports System.Text
Imports System.Data.Common
Public Class mExeSQL

    ''' <summary>
    ''' Because this field is WithEvents, only this adapter has its RowUpdating and RowUpdated
    ''' events handled below, and only mGetDataAdapter sets it.
    ''' </summary>
    Private WithEvents da As OleDbDataAdapter
    ''' <summary>
    ''' When these are set before a fill or update, they replace the commands the command builder
    ''' would generate for that adapter.
    ''' </summary>
    Public mDeleteCommand As OleDbCommand
    Public mInsertCommand As OleDbCommand
    Public mUpdateCommand As OleDbCommand

    ''' <summary>
    ''' The SQL run by mSqlExe and mSqlSelect, so it must be assigned before each of those calls.
    ''' </summary>
    Public mSqlStr As String
    ''' <summary>
    ''' The connection string used whenever no other is given. New reads it from configuration, and
    ''' mAccessSqlini and mExcelSqlini overwrite it.
    ''' </summary>
    Public dsn As String
    ''' <summary>
    ''' Every method shares this field, and the self-contained ones replace it with a new
    ''' connection. Call them before mSqlini or after mSqlClose, not in between, or mSqlExe would
    ''' start its transaction on a different, closed connection.
    ''' </summary>
    Private Conn As OleDbConnection
    Private Cmd As OleDbCommand
    ''' <summary>
    ''' Holds the transaction of the latest mSqlExe call; each call begins and ends its own.
    ''' </summary>
    Private objtran As OleDbTransaction
    '连接excel 2000,97
    Dim Excel8Connstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Extended Properties=Excel 8.0;"
    '连接excel 5.0,95
    Dim Excel5Connstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Extended Properties=Excel 5.0;"
    '连接excel 4.0
    Dim Excel4Connstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Extended Properties=Excel 4.0;"
    '连接excel 3.0
    Dim Excel3Connstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Extended Properties=Excel 3.0;"
    Dim AccessConnstr As String = "provider=Microsoft.Jet.OLEDB.4.0;data source={0};Jet OLEDB:Database Password=YOUR_PASSWORD;"

    ''' <summary>
    ''' True only when the mylog setting is exactly "1". Each caught exception is then passed to
    ''' mGlobals.mLog together with the SQL involved.
    ''' </summary>
    Private mlog As Boolean
    Public Sub New()
        dsn = Crm_Ixlavel.DataAccess.mGlobals.mGetConfigure("ConnectionString")
        If mGlobals.mGetConfigure("mylog") = "1" Then
            mlog = True
        End If
    End Sub
    ''' <summary>
    ''' The key column used by the row-update handlers. It forms the WHERE clause of a rebuilt
    ''' UPDATE and the lookup after a concurrency error, so it must name a column of the table being
    ''' updated.
    ''' </summary>
    Public keyName As String

    ' 更新命令动态创建
    Private Sub da_RowUpdating(ByVal sender As Object, ByVal e As Data.OleDb.OleDbRowUpdatingEventArgs) Handles da.RowUpdating
        ' If a row is being updated
        If e.StatementType = StatementType.Update Then
            ' Cache the current row
            Dim currentRow As DataRow = e.Row

            ' Build the SQL UPDATE statement
            Dim numCols As Integer = currentRow.Table.Columns.Count
            Dim param As OleDbParameter
            Dim update As String = ""
            Dim where As String = ""
            Dim sqlstr As String
            Dim updateCmd As OleDbCommand
            Dim updateParams As New ArrayList
            Dim whereParams As New ArrayList
            ' 动态创建update语句
            ' Loop through all the columns in the DataTable
            Dim i As Integer
            ' Example: a table Cust with columns ID, Name and Phone, keyName ID, and only Name
            ' edited gives "update Cust set [Name]=? where [ID]=?". The parameters are Name's
            ' current value, then ID's original value. A column counts as changed only when its
            ' text form differs.
            For i = 0 To numCols - 1
                ' Get the schema information about this column
                Dim schemaCol As DataColumn = currentRow.Table.Columns(i)
                Dim colName As String = schemaCol.ColumnName
                ' Set stuff for updating command
                If Not currentRow(i).ToString = currentRow(i, DataRowVersion.Original).ToString Then
                    If update.Length > 0 Then update &= ","
                    update &= "[" & colName & "]=?"
                    param = New Data.OleDb.OleDbParameter(colName, schemaCol.DataType)
                    param.SourceVersion = DataRowVersion.Current
                    param.Value = currentRow(i)
                    updateParams.Add(param)
                End If

                ' Set stuff for where command
                If colName = keyName Then
                    If where.Length > 0 Then where &= " and "
                    where &= "[" & colName & "]=?"
                    param = New Data.OleDb.OleDbParameter(colName, schemaCol.DataType)
                    param.SourceVersion = DataRowVersion.Original
                    param.Value = currentRow(i, DataRowVersion.Original)
                    whereParams.Add(param)
                End If
            Next
            ' A row with no changed column is left as the adapter has it (the command builder skips
            ' it), because an empty SET is no statement.
            If update.Length = 0 Then Exit Sub

            ' Construct Update
            sqlstr = "update " & currentRow.Table.TableName & " set " & update & " where " & where
            updateCmd = New OleDbCommand(sqlstr, e.Command.Connection)
            ' The new command joins the adapter's connection and transaction, so it runs inside
            ' the same update batch.
            updateCmd.Transaction = e.Command.Transaction
            ' 给update赋值
            For Each param In updateParams
                updateCmd.Parameters.Add(param)
            Next
            ' 给where赋值
            For Each param In whereParams
                updateCmd.Parameters.Add(param)
            Next
            ' Swapping e.Command makes the adapter run this statement in place of its prepared
            ' one, for this row only.
            e.Command = updateCmd
        End If

    End Sub
    ''' <summary>
    ''' Builds a command that rereads one row. It keeps the adapter's select text up to its first
    ''' "where " (dropping the character just before it), or the whole text when there is none. It
    ''' then appends [col]=? for each key column, with one parameter per key column, named after
    ''' that column, which the caller fills.
    ''' </summary>
    Private Function GetCurrentRowCommand(ByVal da As OleDbDataAdapter, ByVal ParamArray keyColumns As DataColumn()) As OleDbCommand

        Dim kc As DataColumn
        Dim sqlstr As String = da.SelectCommand.CommandText
        Dim iwhere As Integer = sqlstr.ToLower.IndexOf("where ")
        If iwhere > 0 Then sqlstr = sqlstr.Substring(0, iwhere - 1)

        Dim where As New StringBuilder(100)

        For Each kc In keyColumns
            where.Append("[")
            where.Append(kc.ColumnName)
            where.Append("]=?")

        Next
        sqlstr &= " where " & where.ToString

        ' Now, create the actual command to read the current row
        Dim rowCmd As New OleDb.OleDbCommand(sqlstr, da.SelectCommand.Connection)
        For Each kc In keyColumns
            rowCmd.Parameters.Add(kc.ColumnName, kc.DataType)
        Next


        Return rowCmd

    End Function

    ''' <summary>
    ''' Runs after each row is sent. Non-concurrency errors are stored on the row, while concurrency
    ''' errors are explained by rereading the row through keyName. Both paths set Status to
    ''' Continue, so one failed row does not stop the rest of Update.
    ''' </summary>
    Private Sub da_RowUpdated(ByVal sender As Object, ByVal e As Data.OleDb.OleDbRowUpdatedEventArgs) Handles da.RowUpdated

        ' If there are any errors in the update
        If e.Status = UpdateStatus.ErrorsOccurred Then
            ' Report errors correctly
            If Not TypeOf e.Errors Is DBConcurrencyException Then
                e.Row.RowError = e.Errors.Message
                e.Status = UpdateStatus.Continue
            Else
                ' We have a concurrency situation
                Dim currentRow As DataRow = e.Row
                Dim keyValue As String
                Select Case e.StatementType
                    Case StatementType.Insert
                        currentRow.RowError = "Conflict on INSERT operation"
                        ' An insert is looked up by its new key; deletes and updates use the key
                        ' as first loaded.
                        keyValue = currentRow(keyName, DataRowVersion.Current).ToString
                    Case StatementType.Delete
                        currentRow.RowError = "Conflict on Delete operation"
                        keyValue = currentRow(keyName, DataRowVersion.Original).ToString
                    Case StatementType.Update
                        currentRow.RowError = "Conflict on Update operation"
                        keyValue = currentRow(keyName, DataRowVersion.Original).ToString
                End Select
                ' 更新不成功检查排伍更新不带来的错误
                ' Create command to read current row
                Dim readCmd As OleDbCommand = GetCurrentRowCommand(da, currentRow.Table.Columns(keyName))
                readCmd.Parameters.Item(keyName).Value = keyValue
                Dim r As OleDbDataReader = readCmd.ExecuteReader(CommandBehavior.SingleRow)
                ' Check whether we have the record
                Dim rowExists As Boolean = r.Read

                ' Handle missing row situations
                If rowExists And e.StatementType = StatementType.Insert Then
                    currentRow.RowError &= "- there is a record with key =" & keyValue
                ElseIf Not rowExists AndAlso Not e.StatementType = StatementType.Insert Then
                    currentRow.RowError &= "- can't find a record with key =" & keyValue
                Else

                    ' Row exists, let's check for a conflicting change
                    Dim changecount As Integer = 0  '用于判断是否存在冲突有两个比其中一个是关键字找不到

                    Dim i As Integer
                    Dim dbvalue As Object
                    Dim originalvalue As Object
                    ' Reader fields are matched to row columns by position, so the select must
                    ' return the table's columns in the same order. Example: original Name "Ann"
                    ' against "Anne" in the database sets the column error "Original
                    ' Value=Ann,Value in database=Anne," and counts one change.
                    For i = 0 To r.FieldCount - 1
                        If rowExists Then
                            dbvalue = r.Item(i)
                        End If
                        If Not e.StatementType = StatementType.Insert Then
                            originalvalue = e.Row(i, DataRowVersion.Original)
                        End If
                        If e.StatementType = StatementType.Insert Then
                            originalvalue = e.Row(i, DataRowVersion.Current)
                        End If
                        Dim colchanged As Boolean = False
                        ' When no row was read, dbvalue is never assigned, so this branch flags
                        ' nothing.
                        If Not rowExists Then
                            ' See if something in the row was changed in the DB
                            If Not originalvalue Is Nothing AndAlso Not dbvalue Is Nothing Then
                                If Not originalvalue.ToString = dbvalue.ToString Then
                                    colchanged = True
                                End If
                            End If
                        Else  ' The row exists in the database
                            If Not originalvalue Is Nothing AndAlso Not dbvalue Is Nothing Then
                                If Not originalvalue.ToString = dbvalue.ToString Then
                                    colchanged = True
                                    changecount += 1
                                End If
                            End If
                        End If
                        If colchanged = True Then
                            Dim change As String = ""
                            If Not originalvalue Is Nothing Then
                                change = "Original Value=" & originalvalue.ToString & ","
                            End If
                            If Not dbvalue Is Nothing Then
                                change &= "Value in database=" & dbvalue.ToString & ","
                            End If
                            currentRow.SetColumnError(i, change)
                        End If
                    Next
                    ' If the stored row matches the original values in every compared column, the
                    ' conflict is treated as resolved. The row is accepted and its errors are
                    ' cleared, so it is no longer pending.
                    If rowExists And changecount = 0 Then
                        currentRow.AcceptChanges()
                        currentRow.ClearErrors()
                    End If
                End If
                ' Closing the reader frees the connection for the adapter's next row.
                r.Close()
                e.Status = UpdateStatus.Continue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills a table from sSQL on a new connection that is closed again before returning. On
    ''' failure it returns Nothing and sets errmsg. A success leaves errmsg untouched, so callers
    ''' should clear it first.
    ''' </summary>
    Public Function mGetDataTable(ByRef errmsg As String, ByVal sSQL As String) As DataTable
        Dim mdt As DataTable
        Dim mdrs As OleDbDataAdapter
        Dim mcmb As OleDbCommandBuilder

        Try
            mdt = New DataTable
            Conn = New OleDbConnection(dsn)
            Conn.Open()

            mdrs = New OleDbDataAdapter(sSQL, Conn)
            mcmb = New OleDbCommandBuilder(mdrs)

            If Not IsNothing(mDeleteCommand) Then
                mdrs.DeleteCommand = mDeleteCommand
            End If
            If Not IsNothing(mInsertCommand) Then
                mdrs.InsertCommand = mInsertCommand
            End If
            If Not IsNothing(mUpdateCommand) Then
                mdrs.UpdateCommand = mUpdateCommand
            End If
            mdrs.Fill(mdt)
            Conn.Close()
            mGetDataTable = mdt
        Catch ex As Exception
            errmsg = ex.Message.ToString
            If Not Conn Is Nothing Then Conn.Close()
            If mlog Then mGlobals.mLog(ex, sSQL)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same steps as mGetDataTable but fills a DataSet; on failure it returns Nothing
    ''' and sets errmsg.
    ''' </summary>
    Public Function mGetDataSet(ByRef errmsg As String, ByVal sSQL As String) As DataSet
        Dim mdt As DataSet
        Dim mdrs As OleDbDataAdapter
        Dim mcmb As OleDbCommandBuilder
        Try
            mdt = New DataSet
            Conn = New OleDbConnection(dsn)
            Conn.Open()

            mdrs = New OleDbDataAdapter(sSQL, Conn)
            mcmb = New OleDbCommandBuilder(mdrs)

            If Not IsNothing(mDeleteCommand) Then
                mdrs.DeleteCommand = mDeleteCommand
            End If
            If Not IsNothing(mInsertCommand) Then
                mdrs.InsertCommand = mInsertCommand
            End If
            If Not IsNothing(mUpdateCommand) Then
                mdrs.UpdateCommand = mUpdateCommand
            End If
            mdrs.Fill(mdt)
            Conn.Close()
            mGetDataSet = mdt

        Catch ex As Exception
            errmsg = ex.Message.ToString
            If Not Conn Is Nothing Then Conn.Close()
            If mlog Then mGlobals.mLog(ex, sSQL)
        End Try
    End Function

    ''' <summary>
    ''' Returns an adapter for sSQL and stores it in da so the row-update handlers apply to it. The
    ''' connection is closed before returning, and the adapter opens it again itself on Fill or
    ''' Update.
    ''' </summary>
    Public Function mGetDataAdapter(ByRef errmsg As String, ByVal sSQL As String) As OleDbDataAdapter
        Dim mdrs As OleDbDataAdapter
        Dim mcmb As OleDbCommandBuilder
        Try
            Conn = New OleDbConnection(dsn)
            Conn.Open()

            mdrs = New OleDbDataAdapter(sSQL, Conn)
            mcmb = New OleDbCommandBuilder(mdrs)

            If Not IsNothing(mDeleteCommand) Then
                mdrs.DeleteCommand = mDeleteCommand
            End If
            If Not IsNothing(mInsertCommand) Then
                mdrs.InsertCommand = mInsertCommand
            End If
            If Not IsNothing(mUpdateCommand) Then
                mdrs.UpdateCommand = mUpdateCommand
            End If
            Conn.Close()
            da = mdrs
            mGetDataAdapter = mdrs
        Catch ex As Exception
            errmsg = ex.Message.ToString
            If mlog Then mGlobals.mLog(ex, sSQL)
        End Try

    End Function

    ''' <summary>
    ''' Points dsn at an Access file and opens Conn and Cmd on it, as mSqlini does; errors here are
    ''' not caught.
    ''' </summary>
    Public Sub mAccessSqlini(ByVal datasource As String)
        dsn = String.Format(AccessConnstr, datasource)

        Conn = New OleDbConnection(dsn)
        Conn.Open()
        Cmd = New OleDbCommand
        Cmd.Connection = Conn
    End Sub
    ''' <summary>
    ''' Points dsn at an Excel workbook of version "8", "5", "4" or "3" and opens Conn and Cmd. Any
    ''' other ver leaves dsn unchanged, so the previous connection string is opened instead. errmsg
    ''' is never set.
    ''' </summary>
    Public Sub mExcelSqlini(ByRef errmsg As String, ByVal ver As String, ByVal datasource As String)
        Select Case ver
            Case "8"
                dsn = String.Format(Excel8Connstr, datasource)
            Case "5"
                dsn = String.Format(Excel5Connstr, datasource)
            Case "4"
                dsn = String.Format(Excel4Connstr, datasource)
            Case "3"
                dsn = String.Format(Excel3Connstr, datasource)
        End Select
        Conn = New OleDbConnection(dsn)
        Conn.Open()
        Cmd = New OleDbCommand
        Cmd.Connection = Conn
    End Sub

    ''' <summary>
    ''' Opens Conn and a command on it for mSqlExe and mSqlSelect. The default "-1" means no string
    ''' was passed, so dsn is used. Call mSqlClose when done.
    ''' </summary>
    Public Sub mSqlini(Optional ByVal connstr As String = "-1")

        If connstr <> "-1" Then
            Conn = New OleDbConnection(connstr)
        Else
            Conn = New OleDbConnection(dsn)
        End If

        Conn.Open()
        Cmd = New OleDbCommand
        Cmd.Connection = Conn
        Cmd.CommandTimeout = 1000  '超时时间为1000秒
    End Sub

    ''' <summary>
    ''' Runs mSqlStr in its own transaction, committed on success and rolled back on error. The
    ''' default mvalue "-1" runs it as a non-query. Any other value asks for the first column of the
    ''' first row, trimmed by mString.mTrim and returned in mvalue.
    ''' </summary>
    Public Sub mSqlExe(ByRef errmsg As String, Optional ByRef mvalue As String = "-1")
        objtran = Conn.BeginTransaction
        Cmd.Transaction = objtran
        Cmd.CommandText = mSqlStr

        Try
            If mvalue = "-1" Then
                Cmd.ExecuteNonQuery()
            Else
                mvalue = mString.mTrim(Cmd.ExecuteScalar)
            End If
            objtran.Commit()
        Catch ex As Exception
            errmsg = ex.Message.ToString
            objtran.Rollback()
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Opens a reader for mSqlStr on Conn without a transaction, and the caller must close Rmd
    ''' before running another command. An mvalue other than "-1" requests a single row. On failure
    ''' Rmd is left as it was.
    ''' </summary>
    Public Sub mSqlSelect(ByRef errmsg As String, ByRef Rmd As OleDbDataReader, Optional ByRef mvalue As String = "-1")

        Cmd.CommandText = mSqlStr
        Try
            If mvalue <> "-1" Then
                Rmd = Cmd.ExecuteReader(CommandBehavior.SingleRow)
            Else
                Rmd = Cmd.ExecuteReader()
            End If
        Catch ex As Exception
            errmsg = ex.Message.ToString
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Writes DT's pending changes to the table named DT.TableName. The "where 1=2" select returns
    ''' no rows, only the column layout the command builder needs to generate INSERT, UPDATE and
    ''' DELETE. This adapter is not da, so the row-update handlers do not run.
    ''' </summary>
    Public Sub mSqlUpdateTable(ByRef errmsg As String, ByRef DT As DataTable)
        Dim mdrs As OleDbDataAdapter
        Dim mcmb As OleDbCommandBuilder
        Try
            Dim selectStr As String = "select * from " & DT.TableName & " where 1=2 "
            Conn = New OleDbConnection(dsn)
            Conn.Open()

            mdrs = New OleDbDataAdapter(selectStr, Conn)
            mcmb = New OleDbCommandBuilder(mdrs)

            If Not IsNothing(mDeleteCommand) Then
                mdrs.DeleteCommand = mDeleteCommand
            End If
            If Not IsNothing(mInsertCommand) Then
                mdrs.InsertCommand = mInsertCommand
            End If
            If Not IsNothing(mUpdateCommand) Then
                mdrs.UpdateCommand = mUpdateCommand
            End If
            mdrs.Update(DT)
            Conn.Close()

        Catch ex As Exception
            errmsg = ex.Message.ToString
            If Not Conn Is Nothing Then Conn.Close()
            If mlog Then mGlobals.mLog(ex, mSqlStr)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the command and connection opened by mSqlini or its Access and Excel variants, so
    ''' one of those must have run first.
    ''' </summary>
    Public Sub mSqlClose()
        Cmd.Dispose()
        Conn.Close()
    End Sub

End Class
