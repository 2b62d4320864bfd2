' Formats an exception into one text block with the current request URL, message and stack trace,
' then passes it to mWriteLog.
Imports System.Web
Imports System.Exception
Module CommonModule

    Public Sub mLog(ByVal objErr As Exception)
        Dim msg As String
        msg = "错误被全局程序获得" & vbCrLf
        msg = msg & "错误发生在: " & HttpContext.Current.Request.Url.ToString() & vbCrLf
        msg = msg & "错误信息:" & objErr.Message.ToString() & vbCrLf
        msg = msg & "堆栈跟踪:" & objErr.StackTrace.ToString() & vbCrLf
        mWriteLog(msg)

    End Sub

End Module
