Imports System.Windows.Forms
Imports UsbKey

''' <summary>
''' The program's jobs, through its own forms and classes, against the web service stand-in.
''' </summary>
<Collection("CrmServer")>
Public Class ProgramTests

    Public Sub New(ByVal server As CrmServerFixture)
    End Sub

    <Fact>
    Public Sub StartShowsMenuWithManagementDisabled()
        Using main As New mainForm
            Assert.Equal("UsbKey管理", main.Text)
            Assert.Equal("登陆", main.loginMenu.Text)
            Assert.Equal("管理UsbKey", main.usbkeymenu.Text)
            Assert.False(main.usbkeymenu.Enabled)
        End Using
    End Sub

End Class
