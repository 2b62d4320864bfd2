''' <summary>
''' Hosts the program's child windows: after the login dialog reports a valid login, the
''' administrator role enables the UsbKey menu and opens a UsbKeyMain child, while any other role
''' disables that menu. Each UsbKeyMain child is tagged "detail", so mClear can close the earlier
''' ones before a new one is shown.
''' </summary>
Public Class mainForm

    <System.STAThread()> _
    Public Shared Sub Main()
        '窗口事件中的错误显示其信息后程序继续运行
        AddHandler System.Windows.Forms.Application.ThreadException, Sub(sender, e) MsgBox(e.Exception.Message, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "警告")
        System.Windows.Forms.Application.Run(New mainForm)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Sub mClear(ByVal mtitle As String)
        Dim mform

        For Each mform In Me.MdiChildren
            ' Matching ignores case, so a child tagged "Detail" is still closed by
            ' mClear("detail").
            If mform.tag.ToString.ToLower = mtitle.ToLower Then
                mform.close()
                mform.dispose()
            End If
        Next
    End Sub
    Sub mEnabled()
        If UserType = "系统管理员" Then
            usbkeymenu.Enabled = True
            '打开UsbKey子窗口
            Dim mLabel As New UsbKeyMain
            '清除子窗口
            mClear("detail")
            '设置父窗口
            mLabel.MdiParent = Me


            '标志子窗口
            mLabel.Tag = "detail"
            mLabel.Show()
        Else

            usbkeymenu.Enabled = False
        End If
    End Sub
    Private Sub loginMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loginMenu.Click
        Dim mform As New FrmLogin
        mform.ShowDialog()
        ' misValidate is read before Dispose, so the dialog's result is still available.
        If mform.misValidate Then
            mEnabled()
        End If
        mform.Dispose()
    End Sub

    ''' <summary>
    ''' Repeats the administrator branch of mEnabled, so after each click exactly one "detail" child
    ''' is open.
    ''' </summary>
    Private Sub usbkeymenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles usbkeymenu.Click
        '打开UsbKey子窗口
        Dim mLabel As New UsbKeyMain
        '清除子窗口
        mClear("detail")
        '设置父窗口
        mLabel.MdiParent = Me


        '标志子窗口
        mLabel.Tag = "detail"
        mLabel.Show()
    End Sub
End Class
