Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets

' Mono's drawing library crashes when several threads draw at once (windows in one test class,
' pictures in another), so the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the CRM web service stand-in (stubs/CrmServer, port 80, fresh data) for the tests that
''' need it, and stops it after them.
''' </summary>
Public Class CrmServerFixture
    Implements IDisposable
    Private ReadOnly mServer As Process

    Public Sub New()
        Dim bin As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Dim exe As String = Path.Combine(bin.Parent.Parent.Parent.Parent.FullName, "stubs", "CrmServer", "bin", bin.Parent.Name, bin.Name, "CrmServer.exe")
        mServer = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False})
        For i As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", 80)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mServer.Kill()
    End Sub
End Class

<CollectionDefinition("CrmServer")>
Public Class CrmServerCollection
    Implements ICollectionFixture(Of CrmServerFixture)
End Class
