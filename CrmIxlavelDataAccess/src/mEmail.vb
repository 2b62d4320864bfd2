' Sends a single e-mail through System.Web.Mail. The caller fills the public fields, then calls
' mSendMail. mSendMail sets the SMTP server, creates a fresh MailMessage and has mCreateEmail copy
' the fields onto it before sending. mailMsg is shared by these two methods and lives only for the
' duration of one send. It is cleared afterwards whether the send succeeds or fails.
Imports System

Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Public Class mEmail
    Public mFrom, mTo, mCc, mBcc, mSubject, mBody As String
    Public mPriority, mSmtpServer, Att As String
    Public mBodyFormat As Web.Mail.MailFormat = MailFormat.Html
    Public mBodyEncoding As System.Text.Encoding = System.Text.Encoding.Default
    Dim mailMsg As MailMessage
    Public mMailErrmsg As String
    Public EmailAccount, EmailPass As String
    Private Function ValidateEmailAddress(ByVal txt As String) As Boolean
        If txt.Length = 0 Then Return False
        If txt.IndexOf(".") = -1 Or txt.IndexOf("@") = -1 Then Return False
        Return True
    End Function
    Private Sub mAddHead(ByRef s As String)
        s = Replace(s, "<html>", "")
        s = Replace(s, "</html>", "")
        s = "<html>" & s & "</html>"

    End Sub
    Private Sub mCreateEmail()
        With mailMsg
            .Headers.Clear()
            .Headers.Add("Received", mGetConfigure("EmailFrom")) '加这个头信息方便查看垃圾邮件
            .BodyEncoding = mBodyEncoding
            .BodyFormat = mBodyFormat
            .From = mFrom
            .To = mTo
            .Cc = mCc
            .Bcc = mBcc
            .Subject = mSubject
            .Body = mBody

            ' Matching is case-sensitive: only "high" and "normal" map to those levels, and
            ' anything else, including "High" or Nothing, gives low priority.
            Select Case mPriority
                Case "high"
                    .Priority = MailPriority.High
                Case "normal"
                    .Priority = MailPriority.Normal
                Case Else
                    .Priority = MailPriority.Low
            End Select
            .Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "0")
            Dim s As String
            ' Att is a comma-separated list of file paths; each piece is used as written, so a
            ' space after a comma stays in the path.
            If Att <> "" Then
                Dim st() As String
                st = Att.Split(","c)
                For Each s In st
                    .Attachments.Add(New System.Web.Mail.MailAttachment(s))
                Next
            End If
        End With
    End Sub
    Public Sub mSendMail()
        ' SmtpServer is a shared setting, so it applies to every send in the process, not just
        ' this instance.
        SmtpMail.SmtpServer = mSmtpServer
        mailMsg = New MailMessage()
        ' Failures, an unreadable attachment among them, are not rethrown; the caller sees them
        ' only through mMailErrmsg.
        Try
            mCreateEmail()
            SmtpMail.Send(mailMsg)
            mailMsg = Nothing

        Catch ex As Exception
            mailMsg = Nothing
            mMailErrmsg = ex.Message.ToString
            If mGetConfigure("mylog") = "1" Then mGlobals.mLog(ex, "")
        End Try

    End Sub

End Class
