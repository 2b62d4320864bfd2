Imports System.Data.OleDb
Imports Crm_Ixlavel.DataAccess

Public Class FrmLogin
    ''' <summary>
    ''' Raised from the login worker thread with the account's user ID after a good login, or -1
    ''' after a refused one. Status is attached in btnSubmit_Click and detached when mGetServer
    ''' ends.
    ''' </summary>
    Public Event ehThreadStatus(ByVal mStat As Integer)
    Public mPass As String
    Public misValidate As Boolean
    ''' <summary>
    ''' Set by Status after a good login; the next Timer1 tick then closes the dialog with OK.
    ''' </summary>
    Dim mExit As Boolean
    ''' <summary>
    ''' Counts Timer1 ticks since submit. Above 150, the tick reports that the server cannot be
    ''' reached; mGetServer sets 150 on failure so that the next tick, 151, reports at once.
    ''' </summary>
    Dim mWaitTicks As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Invoke replays a call from the worker thread on the form's thread and blocks the worker
    ''' until it returns. A value of -1 warns and stops the timer here; any other value leaves the
    ''' close to Timer1_Tick.
    ''' </summary>
    Public Sub Status(ByVal mstat As Integer)
        '登陆线程的状态在窗口线程中显示
        If Me.InvokeRequired Then
            Me.Invoke(New ehThreadStatusEventHandler(AddressOf Status), mstat)
            Exit Sub
        End If
        pg1.Value = 100
        btnSubmit.Enabled = True
        If mstat = -1 Then
            Timer1.Enabled = False
            MsgBox("用户名或密码错误!!", MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "警告")
            pg1.Visible = False
        Else
            mExit = True
        End If
    End Sub
    ''' <summary>
    ''' Doubles each apostrophe so the value fits inside a quoted SQL literal: a'b becomes a''b.
    ''' </summary>
    Private Function mQuote(ByVal mValue As String) As String
        Return Replace(mValue, "'", "''")
    End Function
    ''' <summary>
    ''' Keeps one local row per organisation and user name. A lookup result that becomes "0" after
    ''' mString.mInt and mTrim inserts the row with the password hash; any other result only updates
    ''' lastlogin.
    ''' </summary>
    Private Sub mUpdateUser(ByVal mpass As String)
        Dim mErr, mResult, mStr As String
        Dim ms As New mExeSQL
        ms.mAccessSqlini(AccessData)
        mStr = "select id from mysystable where "
        mStr &= " orgname='" & mQuote(orgName) & "'"
        mStr &= " and username='" & mQuote(UserName) & "'"
        ms.mSqlStr = mStr
        ms.mSqlExe(mErr, mResult)
        mResult = mString.mTrim(mString.mInt(mResult))
        If mResult = "0" Then
            '密码只保存加盐的散列
            Dim mHash As New System.Security.Cryptography.Rfc2898DeriveBytes(mpass, 16, 10000)
            mStr = "insert into mysystable (orgname,username,orgid,userid,lastlogin,mpassword) values ("
            mStr &= "'" & mQuote(orgName) & "'"
            mStr &= ",'" & mQuote(UserName) & "'"
            mStr &= ",'" & OrgID & "'"
            mStr &= ",'" & UserID & "'"
            mStr &= ",'" & Now.ToString() & "'"
            ' Stored as base64 salt, a colon, then base64 hash: 16 salt bytes give 24 characters
            ' and 20 hash bytes give 28, so 53 in all. Each insert draws a new salt.
            mStr &= ",'" & Convert.ToBase64String(mHash.Salt) & ":" & Convert.ToBase64String(mHash.GetBytes(20)) & "')"
            ms.mSqlStr = mStr
            ms.mSqlExe(mErr, "-1")

        Else
            mStr = "update mysystable set lastlogin='" & Now.ToString() & "'"
            mStr &= " where  orgname='" & mQuote(orgName) & "'"
            mStr &= " and username='" & mQuote(UserName) & "'"
            ms.mSqlStr = mStr
            ms.mSqlExe(mErr, "-1")

        End If
        ms.mSqlClose()
    End Sub
    ''' <summary>
    ''' Offers again the organisation and user from the row with the greatest lastlogin; with no
    ''' row, the fields keep their designed text.
    ''' </summary>
    Private Sub mGetUser()
        Dim mErr As String
        Dim ms As New mExeSQL
        Dim mrs As OleDbDataReader

        ms.mAccessSqlini(AccessData)
        Dim mSql As String = "select top 1 * from mysystable order by lastlogin desc "
        ms.mSqlStr = mSql
        ms.mSqlSelect(mErr, mrs, -2)
        If mrs.Read = True Then
            tsorgname.Text = mString.mTrim(mrs("orgname"))
            tsUserName.Text = mString.mTrim(mrs("username"))
        End If
        mrs.Close()
        ms.mSqlClose()

    End Sub

    Private Sub FrmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mGetUser()
    End Sub


    ''' <summary>
    ''' Runs on the worker thread: gets the organisation's server address, points the proxy there
    ''' and logs in. An exception before an event is raised sends no status and leaves Timer1 to
    ''' report the failure.
    ''' </summary>
    Private Sub mGetServer()

        Try
        mGetWs()
        Dim mip As String
        mip = ws.mGetiperver(orgName)

        '设置ws地址
        ws.Url = "http://" & mip & "/crm_server/crm_service.asmx"

        CurUserInfo = ws.login( _
        orgName, _
        UserName, _
        mPass)
        '获取当前组织名称
        If mString.mTrim(CurUserInfo.userID) <> "" Then
            OrgID = CurUserInfo.userInfo.organizationId
            UserID = CurUserInfo.userInfo.userID
            UserType = CurUserInfo.userInfo.userType
            '更新登陆的用户名
            mUpdateUser(Me.mPass)
            misValidate = True
            RaiseEvent ehThreadStatus(CInt(CurUserInfo.userID))
        Else
            RaiseEvent ehThreadStatus(-1)
        End If
        Catch ex As Exception
            '连接失败，下一次计时即提示连接不上服务器
            mWaitTicks = 150
        End Try

        '释放线程
        RemoveHandler ehThreadStatus, AddressOf Status
    End Sub
    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        orgName = mString.mTrim(tsorgname.Text)
        UserName = mString.mTrim(tsUserName.Text)
        Me.mPass = mString.mTrim(tsPassWord.Text)

        '设置委托事件
        Dim mThread As New Threading.Thread(New Threading.ThreadStart(AddressOf mGetServer))
        ' Attached before Start so the worker can never raise the event with no handler.
        AddHandler ehThreadStatus, AddressOf Status
        mThread.Start()
        mWaitTicks = 0
        Timer1.Enabled = True
        btnSubmit.Enabled = False
        pg1.Visible = True
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        mWaitTicks += 1
        If pg1.Value < 100 Then
            pg1.Value += 1
        End If
        If mExit Then
            pg1.Visible = False
            Timer1.Enabled = False
            Me.DialogResult = DialogResult.OK
        Else
            If mWaitTicks > 150 Then
                Timer1.Enabled = False
                MsgBox("连接不上服务器！！", MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "警告")
                btnSubmit.Enabled = True
                pg1.Visible = False
            End If
        End If
    End Sub
End Class
