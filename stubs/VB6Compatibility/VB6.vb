' Stand-in for Microsoft.VisualBasic.Compatibility, which Mono does not have: VB6.GetPath only.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support
        ''' <summary>
        ''' The program's folder, without a closing separator, as VB6's App.Path gives it.
        ''' </summary>
        Public Function GetPath() As String
            Return System.AppDomain.CurrentDomain.BaseDirectory.TrimEnd(System.IO.Path.DirectorySeparatorChar)
        End Function
    End Module

End Namespace
