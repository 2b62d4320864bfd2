Partial Public Class mainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mainMenu As System.Windows.Forms.MenuItem
    Friend WithEvents loginMenu As System.Windows.Forms.MenuItem
    Friend WithEvents usbkeymenu As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mainMenu = New System.Windows.Forms.MenuItem
        Me.loginMenu = New System.Windows.Forms.MenuItem
        Me.usbkeymenu = New System.Windows.Forms.MenuItem
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mainMenu})
        '
        'mainMenu
        '
        Me.mainMenu.Index = 0
        Me.mainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.loginMenu, Me.usbkeymenu})
        Me.mainMenu.Text = "UsbKey管理"
        '
        'loginMenu
        '
        Me.loginMenu.Index = 0
        Me.loginMenu.Text = "登陆"
        '
        'usbkeymenu
        '
        Me.usbkeymenu.Enabled = False
        Me.usbkeymenu.Index = 1
        Me.usbkeymenu.Text = "管理UsbKey"
        '
        'mainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(528, 273)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "mainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "UsbKey管理"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

#End Region
End Class
