Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports Crm_Ixlavel.DataAccess
Imports Infragistics.Win.UltraWinEditors
Imports UsbKey

''' <summary>
''' The program's tasks, through its own forms and classes, against the web service stand-in.
''' </summary>
<Collection("CrmServer")>
Public Class ProgramTests

    ''' <summary>
    ''' The fixture of the CrmServer collection is received but not kept.
    ''' </summary>
    Public Sub New(ByVal server As CrmServerFixture)
    End Sub

    Friend Shared Function Run(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        ' Invokes a non-public instance method by name, so the private steps of a form can run
        ' without its dialog. A wrong name makes GetMethod return Nothing, and the call then
        ' throws.
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    ''' <summary>
    ''' A CRM web service address where nothing answers.
    ''' </summary>
    Private Const NoServer As String = "http://127.0.0.1:1/crm_server/crm_service.asmx"

    ''' <summary>
    ''' 登陆 as FrmLogin's worker does it with what the dialog read; gives the status it reports
    ''' (the user id, or -1; 0 when it reports none).
    ''' </summary>
    Private Shared Function Login(ByVal org As String, ByVal user As String, ByVal password As String, Optional ByRef form As FrmLogin = Nothing) As Integer
        ' The status comes from ehThreadStatus during mGetServer and stays 0 if that event never
        ' fires. The organisation and user go through CommonModule and the password through mPass.
        Dim status As Integer
        form = New FrmLogin
        CommonModule.orgName = org
        CommonModule.UserName = user
        form.mPass = password
        AddHandler form.ehThreadStatus, Sub(s) status = s
        Run(form, "mGetServer")
        Return status
    End Function

    Private Shared Function ServerKey(ByVal id As String) As String
        ' Reads the usbkey column for the account from the server query's result table.
        Return CommonModule.ws.query("select usbkey from crm_yh where id=" & id).Tables("result").Rows(0)(0).ToString()
    End Function

    Private Shared Function GenKey(ByVal userId As String, ByVal code As String) As FrmGenKey
        Dim key As New FrmGenKey With {.mCurUserID = userId}
        ' AuthKey.Text supplies the code to register. The two key objects are set directly before
        ' mGenKey runs.
        key.AuthKey.Text = code
        key.AxNDePs1 = New ePsNDMODLib.NDePsClass
        key.AxNDHash1 = New ePsNDMODLib.NDHashClass
        Run(key, "mGenKey")
        Return key
    End Function

    ''' <summary>
    ''' 清除USBKey as the shown dialog runs it: its worker on a thread of its own while this, the
    ''' window's thread, handles messages; a control used from the worker throws.
    ''' </summary>
    Private Shared Function ClearKey(ByVal userId As String) As FrmGenKey
        ' mscKey False makes the worker clear the key rather than generate one.
        Dim key As New FrmGenKey With {.mCurUserID = userId, .mscKey = False}
        AddHandler key.ehThreadStatus, AddressOf key.Status
        key.Show()
        ' Cross-thread checks are on only for this run, so a worker that touches a control throws.
        ' Finally turns them off again.
        Windows.Forms.Control.CheckForIllegalCrossThreadCalls = True
        Try
            Dim work As Task = Task.Run(Sub() Run(key, "mGetServer"))
            ' Window messages are pumped until the worker ends, so the calls it hands to this
            ' thread get handled. Wait then rethrows any exception from the worker.
            While Not work.IsCompleted
                Windows.Forms.Application.DoEvents()
            End While
            work.Wait()
        Finally
            Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        End Try
        Return key
    End Function

    <Fact>
    Public Sub StartShowsMenuWithManagementDisabled()
        Using main As New mainForm
            Assert.Equal("UsbKey管理", main.Text)
            Assert.Equal("登陆", main.loginMenu.Text)
            Assert.Equal("管理UsbKey", main.usbkeymenu.Text)
            ' Before any login the management menu is disabled.
            Assert.False(main.usbkeymenu.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AdministratorLoginOpensManagement()
        Dim form As FrmLogin = Nothing
        ' admin in demo gets id 1 and the administrator type.
        Assert.Equal(1, Login("demo", "admin", "admin", form))
        Assert.True(form.misValidate)
        Assert.Equal("系统管理员", CommonModule.UserType)
        Using main As New mainForm
            ' mEnabled then enables management and opens exactly one UsbKeyMain child.
            main.mEnabled()
            Assert.True(main.usbkeymenu.Enabled)
            Assert.IsType(Of UsbKeyMain)(Assert.Single(main.MdiChildren))
        End Using
    End Sub

    <Fact>
    Public Sub OtherUserTypeLogsInWithManagementDisabled()
        ' This account gets id 3 and another type, so the menu stays disabled and no child opens.
        Assert.Equal(3, Login("demo", "lisi", "ls123"))
        Using main As New mainForm
            main.mEnabled()
            Assert.False(main.usbkeymenu.Enabled)
            Assert.Empty(main.MdiChildren)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordNoServerOrCancelLeavesLoggedOut()
        Dim form As FrmLogin = Nothing
        ' A wrong password and an unknown organisation both report -1.
        Assert.Equal(-1, Login("demo", "admin", "wrong", form))
        Assert.False(form.misValidate)
        Assert.Equal(-1, Login("nosuch", "admin", "admin"))
        CommonModule.ws.Url = NoServer
        ' With no server answering, no status is reported, so it stays 0. ws is set to Nothing
        ' right after, dropping that address.
        Assert.Equal(0, Login("demo", "admin", "admin", form))
        CommonModule.ws = Nothing
        Assert.False(form.misValidate)
        form.Show()
        ' Button2 closes the dialog.
        form.Button2.PerformClick()
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub LoginHistoryKeepsOneRowPerUserAndFillsTheDialog()
        Dim ms As New mExeSQL
        ms.mAccessSqlini(CommonModule.AccessData)
        ' The local history table is emptied first, so the count below sees only this test's rows.
        ms.mSqlStr = "delete from mysystable"
        ms.mSqlExe("")
        CommonModule.orgName = "o1"
        CommonModule.UserName = "u1"
        Dim form As New FrmLogin
        Run(form, "mUpdateUser", "p")
        Dim password As String = ""
        ms.mSqlStr = "select mpassword from mysystable"
        ms.mSqlExe("", password)
        ' mUpdateUser stores the password in a form other than the plain text.
        Assert.NotEqual("p", password)
        ms.mSqlStr = "select lastlogin from mysystable"
        Dim first As String = ""
        ms.mSqlExe("", first)
        ' Waiting over a second lets the stored lastlogin differ at second resolution.
        Threading.Thread.Sleep(1100)
        Run(form, "mUpdateUser", "p")
        Dim second As String = ""
        ms.mSqlExe("", second)
        Dim count As String = ""
        ms.mSqlStr = "select count(*) from mysystable"
        ms.mSqlExe("", count)
        ms.mSqlClose()
        ' A second save for the same organisation and user updates the row instead of adding
        ' another.
        Assert.Equal("1", count)
        Assert.NotEqual(first, second)
        ' Showing the dialog fills it with the saved organisation and user.
        form.Show()
        Assert.Equal("o1", form.tsorgname.Text)
        Assert.Equal("u1", form.tsUserName.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub SearchListsMatchingAccountsWithCaptionsOrFailsAtOnce()
        Login("demo", "admin", "admin")
        Using form As New UsbKeyMain
            form.Show()
            CType(form.g1.Controls("fd0"), UltraComboEditor).SelectedIndex = 1
            ' Field index 1 with operator index 4 and the value is finds exactly one account.
            CType(form.g1.Controls("op0"), UltraComboEditor).SelectedIndex = 4
            form.g1.Controls.OfType(Of Windows.Forms.TextBox)().Single().Text = "is"
            form.Button1.PerformClick()
            Dim rows As DataTable = CType(form.TGrid.DataSource, DataSet).Tables("result")
            Assert.Equal("lisi", Assert.Single(rows.Rows)("crm_yhname"))
            ' Column 0 is hidden, and the remaining columns carry captions instead of column
            ' names.
            Assert.False(form.TGrid.Columns(0).Visible)
            Assert.Equal({"用户名", "用户全名", "用户简档", "用户角色", "Usbkey"}, form.TGrid.Columns.Cast(Of Windows.Forms.DataGridViewColumn)().Skip(1).Select(Function(c) c.HeaderText))
            CType(form.g1.Controls("op0"), UltraComboEditor).SelectedIndex = 1
            form.g1.Controls.OfType(Of Windows.Forms.TextBox)().Single().Text = "zhang san"
            ' Operator index 1 with a value containing a space gives SQL that the server rejects.
            ' The SoapException comes out of the click.
            Assert.Contains("syntax error", Assert.Throws(Of Web.Services.Protocols.SoapException)(Sub() form.Button1.PerformClick()).Message)
        End Using
    End Sub

    <Fact>
    Public Sub WhereClauseNeedsBothFieldAndOperator()
        Using form As New UsbKeyMain
            form.Show()
            Dim fd As UltraComboEditor = CType(form.g1.Controls("fd0"), UltraComboEditor)
            Dim op As UltraComboEditor = CType(form.g1.Controls("op0"), UltraComboEditor)
            form.g1.Controls.OfType(Of Windows.Forms.TextBox)().Single().Text = "张三, 李四"
            fd.SelectedIndex = 2
            ' A field alone adds no clause.
            Assert.Equal(" where 1=1  ", Run(form, "mGetWhereStr"))
            op.SelectedIndex = 1
            ' With operator 1, the comma list becomes an or of equalities on crm_qm.
            Assert.Equal(" where 1=1   and  ( crm_qm='张三' or crm_qm='李四' ) ", Run(form, "mGetWhereStr"))
            fd.SelectedIndex = 0
            ' Setting the field back to the no-limit entry drops the clause again.
            Assert.Equal(" where 1=1  ", Run(form, "mGetWhereStr"))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateKeyWritesTokenAndRegistersCode()
        Login("demo", "admin", "admin")
        ' For account 2 the code abc reaches the server and the token folder.
        Dim key As FrmGenKey = GenKey("2", "abc")
        Assert.Equal("初始化USBKEY成功！！", key.lbmessage.Text)
        Assert.True(key.mIsrealValidate)
        Assert.Equal("abc", key.mReturnUsbKey)
        Assert.Equal("abc", ServerKey("2"))
        Dim token As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "token")
        ' File 18 must hold the HMAC-MD5 of abc under an empty key, and file 35 the MD5 of 64
        ' bytes of &H36.
        Assert.Equal(New HMACMD5(New Byte() {}).ComputeHash(Encoding.UTF8.GetBytes("abc")), File.ReadAllBytes(Path.Combine(token, "18")))
        Assert.Equal(MD5.Create().ComputeHash(Enumerable.Repeat(CByte(&H36), 64).ToArray()), File.ReadAllBytes(Path.Combine(token, "35")))
    End Sub

    <Fact>
    Public Sub ClearKeyEmptiesItForServerAndGridOrFailsWithNoServer()
        Login("demo", "admin", "admin")
        ' A key is generated first, so clearing has a value to remove.
        GenKey("3", "xyz")
        Dim key As FrmGenKey = ClearKey("3")
        Assert.Equal("清除USBKEY成功！！", key.lbmessage.Text)
        Assert.True(key.mIsrealValidate)
        ' After clearing, both the dialog's value and the server column are empty.
        Assert.Equal("", key.mReturnUsbKey)
        Assert.Equal("", ServerKey("3"))
        key = New FrmGenKey With {.mCurUserID = "3", .mscKey = False}
        AddHandler key.ehThreadStatus, AddressOf key.Status
        key.Show()
        key.Close()
        ' The worker run on a dialog that is already closed still reports success.
        Task.Run(Sub() Run(key, "mGetServer")).Wait()
        Assert.True(key.mIsrealValidate)
        CommonModule.ws.Url = NoServer
        ' With the service unreachable, clearing reports failure.
        key = ClearKey("3")
        CommonModule.ws = Nothing
        Assert.Equal("清除USBKEY失败！！", key.lbmessage.Text)
        Assert.False(key.mIsrealValidate)
    End Sub

    <Fact>
    Public Sub UnknownAccountFailsToGenerateOrClear()
        Login("demo", "admin", "admin")
        ' An account id with no row makes both generating and clearing report failure.
        Dim key As FrmGenKey = GenKey("99", "abc")
        Assert.Equal("初始化USBKEY失败！！", key.lbmessage.Text)
        Assert.False(key.mIsrealValidate)
        key = ClearKey("99")
        Assert.Equal("清除USBKEY失败！！", key.lbmessage.Text)
        Assert.False(key.mIsrealValidate)
    End Sub

    <Fact>
    Public Sub RegisteringAFileNotInTheSystemFolderReturnsTheCopyError()
        Dim cmd As New ClsCommand
        ' Both calls return a non-empty message for a file that is not in the system folder.
        Assert.NotEmpty(cmd.mRegFile("nosuch.dll"))
        Assert.NotEmpty(cmd.mUnRegFile("nosuch.dll"))
    End Sub

    <Fact>
    Public Sub CloseKeyDialogChangesNothing()
        Login("demo", "admin", "admin")
        Dim key As New FrmGenKey With {.mCurUserID = "1", .mReturnUsbKey = "k"}
        key.Show()
        Assert.Equal("k", key.AuthKey.Text)
        ' Button2 closes the dialog without writing anything. mReturnUsbKey showed in AuthKey,
        ' validation stays False and the server column for account 1 stays empty.
        key.Button2.PerformClick()
        Assert.False(key.Visible)
        Assert.False(key.mIsrealValidate)
        Assert.Equal("", ServerKey("1"))
    End Sub

End Class
