' Example of Crm_Ixlavel.DataAccess: calls each group of the library on input it makes and prints
' what comes back. Where a call needs a web request it makes one (HttpContext of its own) and shows
' what was written to the response; mail goes to a small SMTP listener of its own on 127.0.0.1:25.
' It writes its files under out/ in the folder where it runs.
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports Crm_Ixlavel.DataAccess

Public Module Example

    ''' <summary>
    ''' Pads the name to 28 characters, left-aligned, so values line up in one column.
    ''' </summary>
    Sub Show(ByVal name As String, ByVal value As Object)
        Console.WriteLine("{0,-28} {1}", name, value)
    End Sub

    ''' <summary>
    ''' The host's part of a web request: the page asked for, and what the code sends back.
    ''' </summary>
    Public Class WorkerRequest
        Inherits System.Web.HttpWorkerRequest
        ''' <summary>
        ''' Page path given back by each of the path and URL overrides; the query string is always
        ''' empty.
        ''' </summary>
        Private ReadOnly mPage As String
        ''' <summary>
        ''' Gathers every response byte passed to SendResponseFromMemory; Respond reads it back
        ''' after the call has finished.
        ''' </summary>
        Public ReadOnly Body As New MemoryStream
        Public Sub New(ByVal page As String)
            mPage = page
        End Sub
        Public Overrides Function GetUriPath() As String
            Return mPage
        End Function
        Public Overrides Function GetFilePath() As String
            Return mPage
        End Function
        Public Overrides Function GetQueryString() As String
            Return ""
        End Function
        Public Overrides Function GetRawUrl() As String
            Return mPage
        End Function
        Public Overrides Function GetHttpVerbName() As String
            Return "GET"
        End Function
        Public Overrides Function GetHttpVersion() As String
            Return "HTTP/1.1"
        End Function
        Public Overrides Function GetRemoteAddress() As String
            Return "127.0.0.1"
        End Function
        Public Overrides Function GetRemotePort() As Integer
            Return 0
        End Function
        Public Overrides Function GetLocalAddress() As String
            Return "127.0.0.1"
        End Function
        Public Overrides Function GetLocalPort() As Integer
            Return 80
        End Function
        Public Overrides Function MapPath(ByVal virtualPath As String) As String
            ' The leading slash is trimmed because Path.Combine returns its second argument
            ' unchanged when that argument is rooted. For example, "/crm/page.aspx" becomes
            ' "<current folder>\crm/page.aspx" rather than "/crm/page.aspx".
            Return Path.Combine(Directory.GetCurrentDirectory(), virtualPath.TrimStart("/"c))
        End Function
        ''' <summary>
        ''' Status and headers are dropped, so Respond returns only the body; callers read
        ''' ContentType from the Response object instead.
        ''' </summary>
        Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        End Sub
        Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        End Sub
        Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        End Sub
        ''' <summary>
        ''' Only writes from memory reach Body; the two SendResponseFromFile overrides below add
        ''' nothing to it.
        ''' </summary>
        Public Overrides Sub SendResponseFromMemory(ByVal data() As Byte, ByVal length As Integer)
            Body.Write(data, 0, length)
        End Sub
        Public Overrides Sub SendResponseFromFile(ByVal filename As String, ByVal offset As Long, ByVal length As Long)
        End Sub
        Public Overrides Sub SendResponseFromFile(ByVal handle As IntPtr, ByVal offset As Long, ByVal length As Long)
        End Sub
        Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
        End Sub
        Public Overrides Sub EndOfRequest()
        End Sub
    End Class

    ''' <summary>
    ''' Makes a web request for page and runs call1 in it; gives the bytes sent back.
    ''' </summary>
    Public Function Respond(ByVal page As String, ByVal call1 As Action) As Byte()
        ' HttpContext.Current is left set after Respond returns, so code run later can still read
        ' the last request's Response.
        Dim request As New WorkerRequest(page)
        HttpContext.Current = New HttpContext(request)
        Try
            call1()
        Catch ex As Threading.ThreadAbortException
            ' Response.End stops the page by raising ThreadAbortException, which would rethrow at
            ' the end of the Catch. ResetAbort cancels it, so Main keeps running.
            Threading.Thread.ResetAbort()
        End Try
        ' Output still buffered in Response reaches Body only when it is flushed, so the flush
        ' must come before Body is read.
        HttpContext.Current.Response.Flush()
        Return request.Body.ToArray()
    End Function

    ''' <summary>
    ''' The host's part of a web application: it is the current folder, at "/".
    ''' </summary>
    Public Sub HostWebApplication()
        ' Each pair is stored as AppDomain data for System.Web to read, with the current folder as
        ' the physical root at "/". ".hostingInstallDir" is the folder of the assembly that holds
        ' Object.
        For Each item As String() In {({".appId", "example"}), ({".appVPath", "/"}), ({".hostingVirtualPath", "/"}),
                                      ({".appPath", Directory.GetCurrentDirectory() & "/"}), ({".hostingInstallDir", Path.GetDirectoryName(GetType(Object).Assembly.Location)})}
            AppDomain.CurrentDomain.SetData(item(0), item(1))
        Next
    End Sub

    Sub Main()
        ' Must run before Respond first builds an HttpContext, because that context reads these
        ' settings.
        HostWebApplication()
        Directory.CreateDirectory("out")
        ' One error string is passed to many calls. It is cleared before a call whose message is
        ' printed, so that message comes from that call alone.
        Dim err As String = ""

        Console.WriteLine("== mString")
        Show("mTrim("" a'b "")", mString.mTrim(" a'b "))
        Show("mInt(""12.5"") / (""x"")", mString.mInt("12.5") & " / " & mString.mInt("x"))
        Show("mIntview(""0"") / (""7"")", "[" & mString.mIntview("0") & "] / " & mString.mIntview("7"))
        Show("mPercent(""15"")", mString.mPercent("15"))
        Show("mDate(""2024-03-05 10:00"")", mString.mDate("2024-03-05 10:00"))
        Show("mDate2(""2024-03-05 10:00"")", mString.mDate2("2024-03-05 10:00"))
        Show("mCheck(""1"") / (""0"")", mString.mCheck("1") & " / " & mString.mCheck("0"))
        Show("mCheckInt(""12"") / (""a"")", mString.mCheckInt("12") & " / " & mString.mCheckInt("a"))
        Show("mCheckDouble(""1.5"")", mString.mCheckDouble("1.5"))
        Show("mCheckDate(""2024-02-30"")", mString.mCheckDate("2024-02-30"))
        Show("mCode(""secret"")", mString.mCode("secret"))
        Show("mEmail(""a@b.cn"")", mString.mEmail("a@b.cn"))
        Show("mHref(""http://x.cn"")", mString.mHref("http://x.cn"))
        Show("mLoc(3, 12)", mString.mLoc(3, 12))
        Show("mGetTime(""3725"")", mString.mGetTime("3725"))
        ' The input repeats one local image and also has one from another host. html is printed
        ' after the call, so any change the call makes to it in place shows there.
        Dim html As String = "<img src='/pic/a.jpg'><img src=""https://other.cn/b.jpg""><img src='/pic/a.jpg'>"
        mString.mFilterImg(html)
        Show("mString.mFilterImg", html)

        Console.WriteLine("== mString2")
        Dim html2 As String = "<p><img src='pic/a.jpg'> and <img src=""https://www.example.com/b.jpg""><img src='pic/a.jpg'></p>"
        Show("mGetImgSrc", mString2.mGetImgSrc(html2))
        mString2.mFilterImg(html2)
        Show("mString2.mFilterImg", html2)
        ' The address is inside angle brackets and followed by "!", and mail is printed after the
        ' check so any change to it shows.
        Dim mail As String = "write to <Li.Si@mail.example.com>!"
        Show("misVaildateEmail", mString2.misVaildateEmail(mail) & " " & mail)
        Show("mReRange("",a,,b,"")", mString2.mReRange(",a,,b,"))
        Show("mFindString(every 2nd ,)", mString2.mFindString("a,b,c,d,e", ",", "|", 2))
        Show("mGetMidStr([x][y])", mString2.mGetMidStr("[x] and [y]", "[", "]"))
        Show("mClearString(<b>..</b>)", mString2.mClearString("a<b>bold</b>c", "<b>", "</b>", ""))
        Show("mFilter", mString2.mFilter("<style>p{}</style><p>Hi &amp; bye</p>"))

        Console.WriteLine("== mFormat")
        Show("mPage_items(47, 3, 20, 7)", mFormat.mPage_items(47, 3, 20, 7))
        Show("mPage_pages(2, 3)", mFormat.mPage_pages(2, 3))
        Show("mPage_image(3)", mFormat.mPage_image(3))
        Show("mPrice(""$"", 1234) / 0", mFormat.mPrice("$", 1234) & " / " & mFormat.mPrice("$", 0))
        Show("mStat(0, ""1"") / (1, ""0"")", mFormat.mStat(0, "1") & " / " & mFormat.mStat(1, "0"))
        Show("mStat1(2, ""1"")", mFormat.mStat1(2, "1"))

        Console.WriteLine("== mFile")
        mFile.mCreatePath("out/files/sub", err)
        mFile.mWrite("out/files/sub/note.txt", "hello", err)
        Show("mWrite + mGetSize", mFile.mGetSize("out/files/sub/note.txt"))
        Show("mGetFileNameNoExt / Type", mFile.mGetFileNameNoExt("out/files/sub/note.txt") & " / " & mFile.mGetFileType("out/files/sub/note.txt"))
        Dim found As String = ""
        mFile.mFind("out/files", "note", found)
        Show("mFindFile / mFind", mFile.mFindFile("out/files", "note") & " / " & found)
        ' Deleting the copy first means the copy on the next line goes to a new path, even when
        ' the program runs a second time.
        mFile.mDelete("out/files/copy.txt", err)
        mFile.mCopy("out/files/sub/note.txt", "out/files/copy.txt", err)
        Show("mCopy, mIsExist", mFile.mIsExist("out/files/copy.txt"))
        ' Cleared so that the text shown next comes only from copying onto the file that the line
        ' above just made.
        err = ""
        mFile.mCopy("out/files/sub/note.txt", "out/files/copy.txt", err)
        Show("mCopy onto existing", err)
        err = ""
        ' Set to Nothing here; mWriteFlow and mAppendFlow each give back the writer used below.
        ' Each writer is closed before the next one opens the same file, which would otherwise
        ' still be held open.
        Dim sw As StreamWriter = Nothing
        mFile.mWriteFlow("out/files/flow.txt", sw, err)
        sw.Write("line 1")
        sw.Close()
        mFile.mAppendFlow("out/files/flow.txt", sw, err)
        sw.Write(" + line 2")
        sw.Close()
        Dim sr As StreamReader = Nothing
        mFile.mRead("out/files/flow.txt", sr, err)
        Show("mWriteFlow/mAppendFlow/mRead", sr.ReadToEnd())
        sr.Close()
        mFile.mDelete("out/files/copy.txt", err)
        Show("mDelete, mIsExist", mFile.mIsExist("out/files/copy.txt"))

        Console.WriteLine("== mGlobals")
        Show("mGetConfigure(""WebURL"")", mGlobals.mGetConfigure("WebURL"))
        Show("mGetColor(""#FF8000"")", mGlobals.mGetColor("#FF8000"))
        Show("mGetColor(""#G"")", mGlobals.mGetColor("#G"))
        mGlobals.mWriteLog("example log line")
        Try
            ' Thrown and caught so that mLog gets a real exception with a stack trace. mLog runs
            ' inside Respond because it is given a web request.
            Throw New InvalidOperationException("example error")
        Catch ex As Exception
            Respond("/crm/page.aspx", Sub() mGlobals.mLog(ex, "other"))
        End Try
        ' Counts the lines that mWriteLog and mLog left in out/mylog.txt.
        Show("mWriteLog, mLog -> out/mylog.txt", File.ReadAllLines("out/mylog.txt").Length & " lines")
        Respond("/crm/page.aspx", Sub() Show("mGetPath(""LogPath"")", mGlobals.mGetPath("LogPath")))

        Console.WriteLine("== mImage")
        ' A 40x20 orange PNG is made in memory, so the example needs no image file of its own.
        Using bmp As New Bitmap(40, 20)
            Graphics.FromImage(bmp).Clear(Color.Orange)
            Dim ms As New MemoryStream
            bmp.Save(ms, Imaging.ImageFormat.Png)
            ' Save leaves the stream at its end, so it is rewound; otherwise mInputImage would
            ' find nothing left to read.
            ms.Position = 0
            Dim img As New mImage
            img.mInputImage(ms, "pic1", err)
        End Using
        ' Both files are opened inside Using, so they are released before the same picture is read
        ' again for mShowImage.
        Using big As Drawing.Image = Drawing.Image.FromFile("out/images/pic1.jpg"), small As Drawing.Image = Drawing.Image.FromFile("out/small/pic1.jpg")
            Show("mInputImage", big.Width & "x" & big.Height & " and " & small.Width & "x" & small.Height)
        End Using
        Dim shown As Byte() = Respond("/crm/image.aspx", Sub() mImage.mShowImage("pic1", err, "1"))
        ' Reads the content type of the request made just above, since Respond leaves that context
        ' current.
        Show("mShowImage", HttpContext.Current.Response.ContentType & ", " & shown.Length & " bytes")

        Console.WriteLine("== ValidateCode")
        Show("RndNum(6)", ValidateCode.RndNum(6))
        Dim png As Byte() = Respond("/crm/code.aspx", Sub() ValidateCode.a("AB12"))
        Show("a(""AB12"")", HttpContext.Current.Response.ContentType & ", " & png.Length & " bytes")

        Console.WriteLine("== CommonClass, ClsNet")
        Dim list As New DropDownList
        list.Items.Add(New ListItem("一", "1"))
        list.Items.Add(New ListItem("二", "2"))
        CommonClass.mSetSelect(list, "2")
        Show("mSetSelect(""2"")", list.SelectedIndex)
        ' "9" is not among the item values, so the index printed shows what mSetSelect does with a
        ' value that has no match.
        CommonClass.mSetSelect(list, "9")
        Show("mSetSelect(""9"")", list.SelectedIndex)
        ' Starts with one "(none)" entry, so the output shows whether DisplayHostName replaced the
        ' array.
        Dim aliases() As String = {"(none)"}
        Dim net As New ClsNet
        net.DisplayHostName("localhost", aliases)
        Show("DisplayHostName(localhost)", String.Join(",", aliases) & " (" & aliases.Length & " aliases)")

        Console.WriteLine("== mEmail")
        ' The listener starts before mSendMail connects. ReceiveMail runs on its own thread
        ' because Send blocks until the exchange is over.
        Dim smtp As New TcpListener(IPAddress.Loopback, 25)
        smtp.Start()
        Dim received As String = ""
        Dim server As New Threading.Thread(Sub() received = ReceiveMail(smtp))
        server.Start()
        ' Att is a full path because mEmail splits it on commas and attaches each part. "high"
        ' matches its case-sensitive priority test.
        Dim m As New mEmail With {.mFrom = "crm@example.com", .mTo = "user@example.com", .mSubject = "hello",
            .mBody = "<b>hi</b>", .mPriority = "high", .mSmtpServer = "127.0.0.1", .Att = Path.GetFullPath("out/files/flow.txt")}
        m.mSendMail()
        ' Waits at most 10000 ms, so a stalled exchange cannot hang the example; the listener is
        ' stopped afterwards.
        server.Join(10000)
        smtp.Stop()
        ' If gives "sent" when mMailErrmsg is still Nothing.
        Show("mSendMail", If(m.mMailErrmsg, "sent") & ", " & received.Length & " bytes received")
        For Each line As String In received.Split({vbCrLf}, StringSplitOptions.None)
            ' Only the subject, priority, importance and content-type lines of the received
            ' message are shown.
            If line.StartsWith("Subject:") OrElse line.Contains("Priority") OrElse line.Contains("Importance") OrElse line.StartsWith("Content-Type:") Then Show("", line)
        Next
        ' Sent after the listener has stopped, so the connection fails. mSendMail catches the
        ' exception and leaves only its message in mMailErrmsg.
        Dim bad As New mEmail With {.mFrom = "crm@example.com", .mTo = "user@example.com", .mSmtpServer = "127.0.0.1"}
        bad.mSendMail()
        Show("mSendMail, no server", bad.mMailErrmsg)

        Console.WriteLine("== mZip")
        Dim zip As New mZip
        zip.mCreateZip("out/files.zip")
        ' One of the two paths does not exist, so err shows how mAddFile reports a missing file.
        zip.mAddFile(err, {"out/files/flow.txt", "out/files/none.txt"})
        zip.mClose()
        Dim unzip As New mZip
        unzip.mOpenZip(err, "out/files.zip")
        Dim extracted As New ArrayList
        unzip.mExtract("out/unzipped/", extracted)
        Show("mZip: extracted", String.Join(",", extracted.ToArray()))
        Show("mIsZip(zip) / (txt)", zip.mIsZip("out/files.zip") & " / " & zip.mIsZip("out/files/flow.txt"))

        Console.WriteLine("== mExeSQL")
        ' File.Delete does not throw when the file is missing, and removing it lets "create table"
        ' succeed on every run.
        File.Delete("out/example.mdb")
        Dim sql As New mExeSQL
        sql.mAccessSqlini("out/example.mdb")
        sql.mSqlStr = "create table t (id integer primary key, name text)"
        sql.mSqlExe(err)
        ' Two statements in one string show how mSqlExe handles several statements in a single
        ' call.
        sql.mSqlStr = "insert into t (name) values ('one'); insert into t (name) values ('two')"
        sql.mSqlExe(err)
        Dim count As String = ""
        sql.mSqlStr = "select count(*) from t"
        ' count is passed to receive the single value of the select.
        sql.mSqlExe(err, count)
        Show("mSqlExe: rows", count)
        Dim table As DataTable = sql.mGetDataTable(err, "select * from t")
        table.TableName = "t"
        ' The id is left Nothing and only name is set. mSqlUpdateTable writes the table back, and
        ' the select below lists the names.
        table.Rows.Add(Nothing, "three")
        sql.mSqlUpdateTable(err, table)
        Show("mSqlUpdateTable: names", String.Join(",", sql.mGetDataSet(err, "select name from t").Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString())))
    End Sub

    ''' <summary>
    ''' Takes one mail over SMTP and gives what was sent after DATA.
    ''' </summary>
    Public Function ReceiveMail(ByVal listener As TcpListener) As String
        ' Takes exactly one connection; Using closes the client and the stream however the loop
        ' ends.
        Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim writer As New StreamWriter(stream, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            ' The client waits for this 220 greeting before it sends any command.
            writer.WriteLine("220 example")
            Dim data As New StringBuilder
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                ' After DATA comes a 354 reply; message lines are collected until one holds a lone
                ' ".", then 250 accepts the message.
                If line.ToUpper().StartsWith("DATA") Then
                    writer.WriteLine("354 go on")
                    Do
                        line = reader.ReadLine()
                        If line = "." Then Exit Do
                        data.Append(line).Append(vbCrLf)
                    Loop
                    writer.WriteLine("250 ok")
                ElseIf line.ToUpper().StartsWith("QUIT") Then
                    writer.WriteLine("221 bye")
                    Exit Do
                ElseIf line.ToUpper().StartsWith("EHLO") Then
                    writer.WriteLine("250 example")
                Else
                    ' Every other command, such as MAIL FROM or RCPT TO, is accepted with 250 so
                    ' that the send goes on.
                    writer.WriteLine("250 ok")
                End If
            Loop
            ' Only the message text after DATA is returned, not the commands.
            Return data.ToString()
        End Using
    End Function

End Module
