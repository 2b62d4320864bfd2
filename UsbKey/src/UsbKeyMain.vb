Imports Crm_Ixlavel.DataAccess
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors
Imports Crm_Ixlavel.ClsWinControl
''' <summary>
''' A form that lets a user build search conditions on the crm_yh table, run the query, and change a
''' selected row's Usbkey value. On load it fills mfd with label and "column:type" pairs and hands
''' them, with mOp, to a SearchBar bound to g1. The button click builds a where clause from the
''' search rows through mGetWhereStr and mGetFilter, queries through ws, and binds the "result"
''' table to TGrid. Double-clicking a row opens FrmGenKey with that row's id and key, and writes the
''' returned key back into the grid.
''' </summary>
Public Class UsbKeyMain
    Inherits System.Windows.Forms.Form
    Private ds As DataSet
    Private mSearch As SearchBar
    ''' <summary>
    ''' Each row holds a display label in column 0 and "column:type" in column 1, which mGetWhereStr
    ''' splits on ":".
    ''' </summary>
    Private mfd(,) As String 'mfd(100, 1)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Function mGetFilter(ByVal fd As String, ByVal op As String, ByVal value As String) As String
        Dim objExp As New Express
        Return objExp.getExpress(fd, op, value)
    End Function
    '得到Sql语句Where后的过滤串，如果正确，字段比检索内容
    Private Function mGetWhereStr() As String
        ' Starting with "where 1=1" lets every condition be appended with " and "; if no search
        ' row is filled in, the query returns every row.
        Dim i As Integer, sWhere As String = " where 1=1  ", sfd As String, stype As String
        Dim icol As Integer, iOp As Integer, sop As String, sValue As String
        For i = 0 To mSearch.Count - 1
            icol = mSearch.Item(i).mfd.SelectedIndex : iOp = mSearch.Item(i).mop.SelectedIndex
            ' Index 0 in either combo box is treated as "not chosen", so a search row adds a
            ' condition only when both a field and an operator are picked.
            If (icol > 0 And iOp > 0) Then
                ' For example, "crm_qm:system.string" gives sfd "crm_qm" and stype
                ' "system.string".
                sfd = mSearch.Item(i).mfd.Items(icol).DataValue.split(":")(0)
                stype = mSearch.Item(i).mfd.Items(icol).DataValue.split(":")(1)

                sop = mSearch.Item(i).mop.Items(iOp).DataValue
                ' Dates are read from mva1 through mDate2, numbers and strings from mva through
                ' mTrim. A type not listed adds no condition.
                Select Case stype.ToLower
                    Case "system.datetime"
                        sValue = mDate2(mSearch.Item(i).mva1.Text)
                        sWhere &= " and " & Me.mGetFilter(sfd, sop, sValue)
                    Case "system.int16", "system.int32", "system.int64", " system.double", "system.decimal"
                        sValue = mTrim(mSearch.Item(i).mva.Text)
                        sWhere &= " and " & Me.mGetFilter(sfd, sop, sValue)
                    Case "system.string"
                        sValue = mTrim(mSearch.Item(i).mva.Text)
                        sWhere &= " and " & Me.mGetFilter(sfd, sop, sValue)
                End Select
            End If
        Next
        Return sWhere
    End Function
    '得到界面上的字符串类型，然后得到其数据库中类型
    Private Function mGetType(ByVal type As String) As String
        Select Case type
            Case "日期"
                Return "system.datetime"
            Case "整数", "复选框"
                Return "system.int32"
            Case "数字", "百分比"
                Return "system.double"
            Case Else
                Return "system.string"
        End Select
    End Function
    Private Sub UsbKeyMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The array gets 101 by 2 slots, but only the first four rows are filled below, so the
        ' remaining slots stay Nothing.
        ReDim mfd(100, 1)  '100行两列
        Dim s As Int32
        mfd(s, 0) = "帐户名" : mfd(s, 1) = "crm_yhname:system.string" : s += 1
        mfd(s, 0) = "帐户全名" : mfd(s, 1) = "crm_qm:system.string" : s += 1
        mfd(s, 0) = "用户简档" : mfd(s, 1) = "crm_jiandang:system.string" : s += 1
        mfd(s, 0) = "用户角色" : mfd(s, 1) = "crm_jiaose:system.string" : s += 1
        mSearch = New SearchBar(g1)
        mSearch.minitHeight = 20
        mSearch.mAddSearch(mOp, mfd)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Clearing the grid first means a failed or empty query leaves it blank instead of showing
        ' the previous results.
        TGrid.DataSource = Nothing
        Dim sSql As String = "select id,crm_yhname,crm_qm ,crm_jiandang,crm_jiaose,usbkey  from crm_yh " & Me.mGetWhereStr
        ds = ws.query(sSql)
        If Not IsNothing(ds) Then
            If Not IsNothing(ds.Tables("result")) Then
                If ds.Tables("result").Rows.Count > 0 Then
                    TGrid.DataSource = ds
                    TGrid.DataMember = "result"
                    ' These column indexes follow the order of the select list: 0 is id and 5 is
                    ' usbkey. Reordering that list would mean updating these indexes.
                    TGrid.DisplayLayout.Bands(0).Columns(0).Hidden = True
                    TGrid.DisplayLayout.Bands(0).Columns(1).Header.Caption = "用户名"
                    TGrid.DisplayLayout.Bands(0).Columns(2).Header.Caption = "用户全名"
                    TGrid.DisplayLayout.Bands(0).Columns(3).Header.Caption = "用户简档"
                    TGrid.DisplayLayout.Bands(0).Columns(4).Header.Caption = "用户角色"
                    TGrid.DisplayLayout.Bands(0).Columns(5).Header.Caption = "Usbkey"
                End If
            End If
        End If
    End Sub

    Private Sub TGrid_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles TGrid.DoubleClickCell
        If Me.TGrid.ActiveRow Is Nothing Then Exit Sub
        Dim objForm As New FrmGenKey
        objForm.mCurUserID = mTrim(Me.TGrid.ActiveRow.Cells(0).Value)
        objForm.mReturnUsbKey = mTrim(Me.TGrid.ActiveRow.Cells(5).Value)
        objForm.ShowDialog()
        ' The cell changes only when the dialog sets mIsrealValidate. Otherwise the old key stays.
        If objForm.mIsrealValidate Then
            Me.TGrid.ActiveRow.Cells(5).Value = mTrim(objForm.mReturnUsbKey)
        End If
        objForm.Dispose()
    End Sub
End Class
