Imports System.Data.OleDb
Imports System.IO
Imports Crm_Ixlavel.DataAccess

''' <summary>
''' mExeSQL on the OleDb stand-in: statements, readers, tables and the keyed adapter.
''' </summary>
Public Class SqlTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own database file through
    ''' mDsn and its own ms.
    ''' </summary>
    Private ReadOnly mDsn As String
    Private ReadOnly ms As New mExeSQL

    Public Sub New()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mdb")
        mDsn = "provider=Microsoft.Jet.OLEDB.4.0;data source=" & file
        ms.dsn = mDsn
        ms.mSqlini()
        ' Three rows are seeded, and the first name is stored with surrounding spaces.
        Exec("create table t (id integer primary key, name text unique, note text)")
        Exec("insert into t values (1, ' one ', 'n1'); insert into t values (2, 'two', 'n2'); insert into t values (3, 'three', 'n3')")
    End Sub

    ''' <summary>
    ''' Runs sql on a connection of its own, as each mGetData... call replaces ms's connection.
    ''' </summary>
    Private Function Exec(ByVal sql As String, Optional ByVal scalar As String = "-1") As String
        ' scalar defaults to -1 when no value is wanted. Callers pass an empty string to receive
        ' the first value of the result. Any error fails the test.
        Dim err As String = ""
        Dim other As New mExeSQL With {.mSqlStr = sql}
        other.mSqlini(mDsn)
        other.mSqlExe(err, scalar)
        other.mSqlClose()
        Assert.Equal("", err)
        Return scalar
    End Function

    <Fact>
    Public Sub StatementAndScalarRunInTransaction()
        Exec("update t set note='x' where id=2")
        ' The stored " one " comes back trimmed.
        Assert.Equal("one", Exec("select name from t where id=1", ""))
        Assert.Equal("x", Exec("select note from t where id=2", ""))
    End Sub

    <Fact>
    Public Sub FailingStatementRollsBackWithItsMessage()
        Dim err As String = ""
        ' Two statements run together. The second one fails, its message goes into err, and the
        ' first insert is rolled back, so no row 4 exists.
        ms.mSqlStr = "insert into t values (4, 'four', ''); insert into nosuch values (1)"
        ms.mSqlExe(err)
        Assert.Contains("nosuch", err)
        Assert.Equal("0", Exec("select count(*) from t where id=4", ""))
    End Sub

    <Fact>
    Public Sub SelectGivesReaderAndTopBecomesLimit()
        Dim r As OleDbDataReader = Nothing
        ms.mSqlStr = "select top 1 * from t order by id desc"
        Dim err As String = ""
        ' The reader yields a single row, the one with the highest id.
        ms.mSqlSelect(err, r, "1")
        Assert.Equal("", err)
        Assert.True(r.Read())
        Assert.Equal("three", r("name"))
        Assert.False(r.Read())
        r.Close()
        ' The reader is closed before mSqlClose ends ms's connection.
        ms.mSqlClose()
    End Sub

    <Fact>
    Public Sub TableAndSetFill()
        Assert.Equal(3, ms.mGetDataTable("", "select * from t").Rows.Count)
        Assert.Equal("two", ms.mGetDataSet("", "select name from t where id=2").Tables(0).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub UpdateTableInsertsUpdatesAndDeletes()
        Dim dt As DataTable = ms.mGetDataTable("", "select * from t order by id")
        ' TableName names the table written back to.
        dt.TableName = "t"
        dt.Rows(0)("note") = "changed"
        dt.Rows(1).Delete()
        dt.Rows.Add(5, "five", "n5")
        Dim err As String = ""
        ' One call applies a changed row, a deleted row and an added row.
        ms.mSqlUpdateTable(err, dt)
        Assert.Equal("", err)
        Assert.Equal("changed", Exec("select note from t where id=1", ""))
        Assert.Equal("0", Exec("select count(*) from t where id=2", ""))
        Assert.Equal("five", Exec("select name from t where id=5", ""))
    End Sub

    <Fact>
    Public Sub KeyedAdapterSendsChangedColumnsAndRecordsRowErrors()
        Dim da As OleDbDataAdapter = ms.mGetDataAdapter("", "select * from t")
        ms.keyName = "id"
        Dim dt As New DataTable("t")
        Exec("insert into t values (4, 'four', 'n4')")
        ' The adapter is filled after row 4 was inserted on another connection, and the database
        ' is then changed underneath it.
        da.Fill(dt)
        Exec("update t set note='other' where id=1")
        Exec("delete from t where id=2")
        dt.Rows(0)("name") = "uno"
        dt.Rows(1)("name") = "dos"
        dt.Rows(2)("name") = "uno"
        dt.Rows(3).SetModified()
        ' With keyName id, rows are matched by key. Row 0 sends only its changed name and keeps
        ' the other note. Row 1's key is gone, so it records a conflict. Row 2's duplicate name
        ' records the unique error. Row 3, marked modified with no change, succeeds.
        da.Update(dt)
        Assert.Equal("", dt.Rows(3).RowError)
        Assert.Equal("", dt.Rows(0).RowError)
        Assert.Equal("uno|other", Exec("select name || '|' || note from t where id=1", ""))
        Assert.Equal("Conflict on Update operation- can't find a record with key =2", dt.Rows(1).RowError)
        Assert.Contains("UNIQUE", dt.Rows(2).RowError.ToUpper())
        Assert.Equal("three", Exec("select name from t where id=3", ""))
    End Sub

    <Fact>
    Public Sub AccessAndExcelOpenTheGivenFile()
        ' The path follows data source=, which is 12 characters long.
        Dim file As String = mDsn.Substring(mDsn.IndexOf("data source=") + 12)
        Dim other As New mExeSQL
        other.mAccessSqlini(file)
        other.mSqlStr = "select count(*) from t"
        Dim count As String = ""
        other.mSqlExe("", count)
        Assert.Equal("3", count)
        ' mExcelSqlini opens the same file, so the count is still 3.
        other.mExcelSqlini("", "8", file)
        other.mSqlExe("", count)
        Assert.Equal("3", count)
        other.mSqlClose()
    End Sub

End Class
