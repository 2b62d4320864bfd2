Partial Public Class FrmLogin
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
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tsorgname As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tsUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tsPassWord As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents btnSubmit As System.Windows.Forms.Button
    Friend WithEvents pg1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmLogin))
        Me.Label3 = New System.Windows.Forms.Label
        Me.tsorgname = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.tsUserName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.tsPassWord = New System.Windows.Forms.TextBox
        Me.btnSubmit = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.pg1 = New System.Windows.Forms.ProgressBar
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(16, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 23)
        Me.Label3.TabIndex = 36
        Me.Label3.Text = "组织名称"
        '
        'tsorgname
        '
        Me.tsorgname.Location = New System.Drawing.Point(80, 16)
        Me.tsorgname.Name = "tsorgname"
        Me.tsorgname.Size = New System.Drawing.Size(200, 21)
        Me.tsorgname.TabIndex = 31
        Me.tsorgname.Text = ""
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(16, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 23)
        Me.Label2.TabIndex = 35
        Me.Label2.Text = "用户名称"
        '
        'tsUserName
        '
        Me.tsUserName.Location = New System.Drawing.Point(80, 48)
        Me.tsUserName.Name = "tsUserName"
        Me.tsUserName.TabIndex = 32
        Me.tsUserName.Text = ""
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(16, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 23)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "密码"
        '
        'tsPassWord
        '
        Me.tsPassWord.Location = New System.Drawing.Point(80, 80)
        Me.tsPassWord.Name = "tsPassWord"
        Me.tsPassWord.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tsPassWord.TabIndex = 33
        Me.tsPassWord.Text = ""
        '
        'btnSubmit
        '
        Me.btnSubmit.Location = New System.Drawing.Point(24, 120)
        Me.btnSubmit.Name = "btnSubmit"
        Me.btnSubmit.TabIndex = 37
        Me.btnSubmit.Text = "登陆"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(200, 120)
        Me.Button2.Name = "Button2"
        Me.Button2.TabIndex = 38
        Me.Button2.Text = "取消"
        '
        'pg1
        '
        Me.pg1.Location = New System.Drawing.Point(0, 120)
        Me.pg1.Name = "pg1"
        Me.pg1.Size = New System.Drawing.Size(296, 23)
        Me.pg1.TabIndex = 40
        Me.pg1.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'FrmLogin
        '
        Me.AcceptButton = Me.btnSubmit
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(304, 149)
        Me.Controls.Add(Me.pg1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.btnSubmit)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tsorgname)
        Me.Controls.Add(Me.tsUserName)
        Me.Controls.Add(Me.tsPassWord)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "登陆窗口"
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
