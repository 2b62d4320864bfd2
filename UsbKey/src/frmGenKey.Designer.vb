<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGenKey
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnGenKey As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AuthKey As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lbmessage As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Button1 As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnGenKey = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.AuthKey = New System.Windows.Forms.TextBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.lbmessage = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnGenKey
        '
        Me.btnGenKey.Location = New System.Drawing.Point(24, 48)
        Me.btnGenKey.Name = "btnGenKey"
        Me.btnGenKey.Size = New System.Drawing.Size(88, 23)
        Me.btnGenKey.TabIndex = 7
        Me.btnGenKey.Text = "生成USBKey"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 17)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "USBKey"
        '
        'AuthKey
        '
        Me.AuthKey.Location = New System.Drawing.Point(96, 16)
        Me.AuthKey.MaxLength = 50
        Me.AuthKey.Name = "AuthKey"
        Me.AuthKey.Size = New System.Drawing.Size(136, 21)
        Me.AuthKey.TabIndex = 5
        Me.AuthKey.Text = ""
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(224, 48)
        Me.Button2.Name = "Button2"
        Me.Button2.TabIndex = 48
        Me.Button2.Text = "关闭窗口"
        '
        'lbmessage
        '
        Me.lbmessage.ForeColor = System.Drawing.Color.Red
        Me.lbmessage.Location = New System.Drawing.Point(32, 80)
        Me.lbmessage.Name = "lbmessage"
        Me.lbmessage.Size = New System.Drawing.Size(272, 56)
        Me.lbmessage.TabIndex = 50
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(120, 48)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 23)
        Me.Button1.TabIndex = 51
        Me.Button1.Text = "清除USBKey"
        '
        'FrmGenKey
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(322, 151)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lbmessage)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.AuthKey)
        Me.Controls.Add(Me.btnGenKey)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmGenKey"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "生成USBKey"
        Me.ResumeLayout(False)

    End Sub

End Class
