Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Web
Imports System.Web.UI.WebControls
Imports Crm_Ixlavel.DataAccess

''' <summary>
''' The DataAccess library's groups (each through the library), then the rules with real branches.
''' What needs a web request or the library's settings is checked in the example's run.
''' </summary>
Public Class DataAccessTests

    ''' <summary>
    ''' The calls that need a web request run in the library's example, which hosts one: its
    ''' output lines and the folder it ran in.
    ''' </summary>
    Private Shared ReadOnly Example As New Lazy(Of Tuple(Of String, String()))(
        Function()
            ' Each run gets a fresh temporary folder from Folder, so files the example writes,
            ' such as out/mylog.txt, land where GlobalsLogAndPaths can find them through Item1.
            Dim dir As String = Folder()
            ' The example executable is taken from the test binaries' base directory and started
            ' under mono. Its path is quoted so that a space in it stays inside one argument, and
            ' the new folder is the working directory.
            Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataAccessExample.exe") & """") With {
                .WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True}
            Using run As Process = Process.Start(start)
                ' All output is read to the end before WaitForExit. Lines are split on line feed
                ' only.
                Dim lines As String() = run.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.None)
                run.WaitForExit()
                ' Item1 is the folder and Item2 holds the output lines. Lazy runs the example at
                ' most once, however many tests read it.
                Return Tuple.Create(dir, lines)
            End Using
        End Function)

    Private Shared Function ExampleLine(ByVal name As String) As String
        ' Returns the first output line that starts with name, minus its first 29 characters.
        ' First throws when no line matches, and that fails the calling test.
        Return Example.Value.Item2.First(Function(l) l.StartsWith(name)).Substring(29)
    End Function

    <Fact>
    Public Sub StringHelpers()
        ' mTrim removes the surrounding spaces and also the single quote, so " a'b " becomes "ab".
        ' DBNull gives an empty string.
        Assert.Equal("ab", mString.mTrim(" a'b "))
        Assert.Equal("", mString.mTrim(DBNull.Value))
        ' Non-numeric text gives 0 from mInt, and mIntview shows a zero as an empty string.
        Assert.Equal(0D, mString.mInt("x"))
        Assert.Equal("", mString.mIntview("0"))
        Assert.Equal("15%", mString.mPercent("15"))
        ' An invalid date string and Nothing both give an empty string rather than an exception.
        Assert.Equal("", mString.mDate("not a date"))
        Assert.Equal("", mString.mDate2(Nothing))
        Assert.Equal("是", mString.mCheck("1"))
        Assert.False(mString.mCheckInt("a"))
        Assert.True(mString.mCheckDouble("1.5"))
        ' February 30 is rejected, so mCheckDate checks the calendar day, not just the pattern.
        Assert.False(mString.mCheckDate("2024-02-30"))
        ' Only the 0x prefix of the encoded result is fixed.
        Assert.StartsWith("0x", mString.mCode("secret"))
        Assert.Equal("<a href='mailto:a@b.cn'>a@b.cn</a>", mString.mEmail("a@b.cn"))
        Assert.Equal("", mString.mHref(""))
        ' The address is HTML-encoded both in the href and in the link text, so < becomes &lt;.
        Assert.Equal("<a href='mailto:a&lt;b@c.cn'>a&lt;b@c.cn</a>", mString.mEmail("a<b@c.cn"))
        ' An http address is encoded, with & becoming &amp;, and opens in a new window. The
        ' javascript: value on the next line is returned unchanged as plain text, not as a link.
        Assert.Equal("<a href='http://x.cn/?a=1&amp;b=2' target='_blank'>http://x.cn/?a=1&amp;b=2</a>", mString.mHref("http://x.cn/?a=1&b=2"))
        Assert.Equal("javascript:alert(1)", mString.mHref("javascript:alert(1)"))
        ' mLoc pads each number to two digits and joins them with a comma: 3 and 12 give 03,12.
        Assert.Equal("03,12", mString.mLoc(3, 12))
        ' mFilterImg needs a web request, so its result comes from the example's output. The
        ' relative src gains the configured site's pic folder, while an absolute https src is kept
        ' as written.
        Assert.Equal("<img src='http://www.example.com/pic/a.jpg'><img src=""https://other.cn/b.jpg""><img src='http://www.example.com/pic/a.jpg'>", ExampleLine("mString.mFilterImg"))
    End Sub

    <Fact>
    Public Sub TimeIsHoursMinutesSeconds()
        ' mGetTime splits a count of seconds: 3725 = 1*3600 + 2*60 + 5 gives 01:02:05, and 36610 =
        ' 10*3600 + 10*60 + 10 gives 10:10:10. Non-numeric input gives all zeros.
        Assert.Equal("01:02:05", mString.mGetTime("3725"))
        Assert.Equal("10:10:10", mString.mGetTime("36610"))
        Assert.Equal("00:00:00", mString.mGetTime("x"))
    End Sub

    <Fact>
    Public Sub String2Helpers()
        ' Each img src is collected, in either quote style, and the values are joined by commas.
        Assert.Equal("pic/a.jpg,http://x.cn/b.jpg", mString2.mGetImgSrc("<img src='pic/a.jpg'><img src=""http://x.cn/b.jpg"">"))
        Assert.Equal("<p><img src='http://www.example.com/pic/a.jpg'> and <img src=""https://www.example.com/b.jpg""><img src='http://www.example.com/pic/a.jpg'></p>", ExampleLine("mString2.mFilterImg"))
        ' mReRange drops empty items, together with the leading and trailing commas.
        Assert.Equal("a,b", mString2.mReRange(",a,,b,"))
    End Sub

    <Fact>
    Public Sub EmailIsFoundInsideText()
        Dim text As String = "write to <Li.Si@mail.example.com>!"
        ' The text is passed by reference: on a match it is replaced by the address alone, so the
        ' surrounding words and angle brackets go.
        Assert.True(mString2.misVaildateEmail(text))
        Assert.Equal("Li.Si@mail.example.com", text)
        Assert.False(mString2.misVaildateEmail("no mail here"))
        Assert.False(mString2.misVaildateEmail(""))
    End Sub

    <Fact>
    Public Sub FindStringInsertsAtEveryNthMatch()
        ' The marker goes after every second comma, that is after the 2nd and the 4th. With no
        ' match the text is returned unchanged.
        Assert.Equal("a,b,|c,d,|e", mString2.mFindString("a,b,c,d,e", ",", "|", 2))
        Assert.Equal("abc", mString2.mFindString("abc", ",", "|", 1))
    End Sub

    <Fact>
    Public Sub MidStringsBetweenMarkers()
        ' Each text between a start marker and an end marker is returned, comma-joined. In the
        ' next case an empty [] and an unclosed [y add nothing.
        Assert.Equal("x,y", mString2.mGetMidStr("[x] and [y]", "[", "]"))
        Assert.Equal("x", mString2.mGetMidStr("[x] [] [y", "[", "]"))
        Assert.Equal("", mString2.mGetMidStr("", "[", "]"))
    End Sub

    <Fact>
    Public Sub ClearStringReplacesFromStartToEndMarker()
        ' Each removal runs from a start marker up to just before its end marker, so <b>1 and <b>2
        ' go while both </b> stay.
        Assert.Equal("a</b>c-</b>", mString2.mClearString("a<b>1</b>c-<b>2</b>", "<b>", "</b>", ""))
        ' Without an end marker the text is kept as it is.
        Assert.Equal("a<b", mString2.mClearString("a<b", "<b>", "</b>", ""))
        ' When both markers are the same character, the first | up to just before the second is
        ' removed, leaving a|b.
        Assert.Equal("a|b", mString2.mClearString("a|x|b", "|", "|", ""))
    End Sub

    <Fact>
    Public Sub FilterDropsStylesTagsSpacesAndEntities()
        ' Style blocks, tags, spaces and entities are removed. A ~ stands where each paragraph tag
        ' was.
        Assert.Equal("~Hibye~", mString2.mFilter("<style>p{}</style><p>Hi &amp; bye</p>"))
        Assert.Equal("", mString2.mFilter(""))
    End Sub

    <Fact>
    Public Sub PagingAndPrices()
        ' With 47 records, page 3 at 20 per page starts at (3-1)*20+1 = 41 and ends at 47.
        Assert.Equal("满足查询条件共有<font color=red>47</font>条记录 ,这是第41-47条", mFormat.mPage_items(47, 3, 20, 7))
        ' With no records the range reads 0 -0, with a space before the dash.
        Assert.EndsWith("这是第0 -0条", mFormat.mPage_items(0, 0, 20, 0))
        Assert.Equal("前一页&nbsp;&nbsp;<B>1</B>/<B>1</B>&nbsp;&nbsp;后一页", mFormat.mPage_pages(1, 1))
        ' On page 1 of 1 neither arrow is a link. On page 2 of 3 each arrow calls fNav with its
        ' target page and a direction: page 1 with -1, and page 3 with 1.
        Assert.Equal("<a href='javascript:fNav(1,-1)' class=a1>前一页</a>&nbsp;&nbsp;<B>2</B>/<B>3</B>&nbsp;&nbsp;<a href='javascript:fNav(3,1)' class=a2>后一页</a>", mFormat.mPage_pages(2, 3))
        ' Splitting on star_b counts the full-star images: a score of 3 gives 3.
        Assert.Equal(3, mFormat.mPage_image(3).Split({"star_b"}, StringSplitOptions.None).Length - 1)
        ' A zero price shows a fixed text instead of an amount.
        Assert.Equal("面议", mFormat.mPrice("$", 0))
    End Sub

    <Fact>
    Public Sub StatusDependsOnKind()
        ' How mStat reads the flag depends on the kind. For kind 0, a 1 gives the red label and a
        ' 0 gives Nothing. For kind 1, a 0 gives its red label. mStat1 returns plain text without
        ' a span.
        Assert.Equal("<span style='color:#ff0000'>未发布</span>", mFormat.mStat(0, "1"))
        Assert.Equal("<span style='color:#ff0000'>未回复</span>", mFormat.mStat(1, "0"))
        Assert.Null(mFormat.mStat(0, "0"))
        Assert.Equal("已回复", mFormat.mStat1(2, "1"))
    End Sub

    ''' <summary>
    ''' Each call makes a new, uniquely named folder under the temp path, so tests never share
    ''' files. The folders are left in place.
    ''' </summary>
    Friend Shared Function Folder() As String
        Dim path1 As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(path1)
        Return path1
    End Function

    <Fact>
    Public Sub FileHelpers()
        Dim dir As String = Folder()
        Dim err As String = ""
        Dim note As String = Path.Combine(dir, "sub", "note.txt")
        ' The sub folder is created before mWrite writes into it. err gathers messages across the
        ' calls.
        mFile.mCreatePath(Path.Combine(dir, "sub"), err)
        mFile.mWrite(note, "hello", err)
        ' The size is 5 for hello, so mWrite adds no mark or line ending.
        Assert.Equal(5, mFile.mGetSize(note))
        Assert.Equal("note", mFile.mGetFileNameNoExt(note))
        Assert.Equal(".txt", mFile.mGetFileType(note))
        mFile.mCopy(note, Path.Combine(dir, "copy.txt"), err)
        Assert.True(mFile.mIsExist(Path.Combine(dir, "copy.txt")))
        ' Copying onto an existing file leaves a message naming the target in err. err is reset
        ' before the next calls.
        mFile.mCopy(note, Path.Combine(dir, "copy.txt"), err)
        Assert.Contains("copy.txt", err)
        err = ""
        Dim sw As StreamWriter = Nothing
        ' mWriteFlow and mAppendFlow return an open writer through sw. The caller writes and
        ' closes it, which flushes the text before the next open.
        mFile.mWriteFlow(Path.Combine(dir, "flow.txt"), sw, err)
        sw.Write("1")
        sw.Close()
        mFile.mAppendFlow(Path.Combine(dir, "flow.txt"), sw, err)
        sw.Write("2")
        sw.Close()
        Dim sr As StreamReader = Nothing
        mFile.mRead(Path.Combine(dir, "flow.txt"), sr, err)
        ' A write of 1 followed by an append of 2 reads back as 12.
        Assert.Equal("12", sr.ReadToEnd())
        sr.Close()
        mFile.mDelete(note, err)
        Assert.False(mFile.mIsExist(note))
    End Sub

    <Fact>
    Public Sub FindFileSearchesFilesBeforeSubfolders()
        Dim dir As String = Folder()
        Directory.CreateDirectory(Path.Combine(dir, "a"))
        File.WriteAllText(Path.Combine(dir, "a", "x-report.txt"), "")
        File.WriteAllText(Path.Combine(dir, "report.txt"), "")
        ' Files in a folder are searched before its subfolders. report therefore finds the
        ' top-level file, while x-rep is found only inside a.
        Assert.Equal(Path.Combine(dir, "report.txt"), mFile.mFindFile(dir, "report"))
        Assert.Equal(Path.Combine(dir, "a", "x-report.txt"), mFile.mFindFile(dir, "x-rep"))
        ' With no match, mFindFile returns Nothing and mFind sets its ByRef result to Nothing, not
        ' to an empty string.
        Assert.Null(mFile.mFindFile(dir, "none"))
        Dim found As String = ""
        mFile.mFind(dir, "none", found)
        Assert.Null(found)
    End Sub

    <Fact>
    Public Sub WriteReplacesTheFileAndWritesNothingAfterAnEarlierError()
        Dim file1 As String = Path.Combine(Folder(), "w.txt")
        mFile.mWrite(file1, "first", "")
        ' A second write replaces the content instead of appending to it.
        mFile.mWrite(file1, "second", "")
        Assert.Equal("second", File.ReadAllText(file1))
        ' The third argument carries an earlier error. When it is not empty, nothing is written
        ' and the file no longer exists afterwards.
        mFile.mWrite(file1, "third", "earlier error")
        Assert.False(File.Exists(file1))
    End Sub

    <Fact>
    Public Sub GlobalsLogAndPaths()
        ' The configured host, the log and mGetPath all come from the example's run, which has the
        ' library's settings and a web request.
        Assert.Equal("www.example.com", ExampleLine("mGetConfigure"))
        Dim exampleLog As String = File.ReadAllText(Path.Combine(Example.Value.Item1, "out", "mylog.txt"))
        ' The log may begin with a UTF-8 byte order mark, which is trimmed off before the check.
        Assert.StartsWith("example log line", exampleLog.TrimStart(ChrW(&HFEFF)))
        Assert.Contains("错误发生在: http://127.0.0.1/crm/page.aspx", exampleLog)
        Assert.Contains("其他消息:other", exampleLog)
        ' mGetPath resolves under crm/out inside the folder the example ran in.
        Assert.Equal(Path.Combine(Example.Value.Item1, "crm", "out"), ExampleLine("mGetPath"))
    End Sub

    <Fact>
    Public Sub ColorFromHexPairs()
        ' Hex pairs are read as red, green and blue, with alpha 255. A missing pair counts as 0,
        ' so 12 gives red 18, and a non-hex value gives black.
        Assert.Equal(Color.FromArgb(255, 255, 128, 0), mGlobals.mGetColor("#FF8000"))
        Assert.Equal(Color.FromArgb(255, 18, 0, 0), mGlobals.mGetColor("12"))
        Assert.Equal(Color.FromArgb(255, 0, 0, 0), mGlobals.mGetColor("#G"))
    End Sub

    <Fact>
    Public Sub ImagesAreStoredAndShown()
        ' The image sizes the example reports for storing an image.
        Assert.Equal("40x20 and 20x10", ExampleLine("mInputImage"))
        ' mShowImage yields PNG content of non-zero length.
        Assert.Matches("^image/png, [1-9][0-9]* bytes$", ExampleLine("mShowImage"))
    End Sub

    <Fact>
    Public Sub ValidateCodeMakesCodeAndPicture()
        ' RndNum gives six characters drawn from digits and capital letters. The picture for a
        ' code is made in the example, because it needs a response to write to.
        Dim code As String = ValidateCode.RndNum(6)
        Assert.Matches("^[0-9A-Z]{6}$", code)
        Assert.Matches("^image/png, [1-9][0-9]* bytes$", ExampleLine("a(""AB12"")"))
    End Sub

    <Fact>
    Public Sub SelectAndHostName()
        Dim list As New DropDownList
        list.Items.Add(New ListItem("一", "1"))
        list.Items.Add(New ListItem("二", "2"))
        ' Value 2 selects index 1. The absent value 9 below leaves the selection unchanged.
        CommonClass.mSetSelect(list, "2")
        Assert.Equal(1, list.SelectedIndex)
        CommonClass.mSetSelect(list, "9")
        Assert.Equal(1, list.SelectedIndex)
        Dim aliases() As String = Nothing
        ' DisplayHostName fills aliases by reference; for localhost it is not Nothing.
        Call New ClsNet().DisplayHostName("localhost", aliases)
        Assert.NotNull(aliases)
    End Sub

    <Fact>
    Public Sub MailReachesTheServerOrLeavesItsError()
        ' A listener on loopback port 25 acts as the mail server. ReceiveMail runs on its own
        ' thread and returns what arrived, so mSendMail can block here.
        Dim smtp As New TcpListener(IPAddress.Loopback, 25)
        smtp.Start()
        Dim received As String = ""
        Dim server As New Threading.Thread(Sub() received = DataAccessExample.ReceiveMail(smtp))
        server.Start()
        Dim attachment As String = Path.Combine(Folder(), "att.txt")
        File.WriteAllText(attachment, "x")
        Dim mail As New mEmail With {.mFrom = "crm@example.com", .mTo = "u@example.com", .mSubject = "hello",
            .mBody = "<b>hi</b>", .mPriority = "high", .mSmtpServer = "127.0.0.1", .Att = attachment}
        mail.mSendMail()
        ' Join waits at most ten seconds, so a mail that never arrives fails the asserts instead
        ' of hanging the test.
        server.Join(10000)
        smtp.Stop()
        ' A good send leaves mMailErrmsg as Nothing. The message carries the subject, a high
        ' Importance header and the attachment's file name.
        Assert.Null(mail.mMailErrmsg)
        Assert.Contains("Subject: hello", received)
        Assert.Contains("Importance: high", received)
        Assert.Contains("name=""att.txt""", received)
        Dim unreachable As New mEmail With {.mFrom = "crm@example.com", .mTo = "u@example.com", .mSmtpServer = "127.0.0.1"}
        ' After the listener has stopped nothing answers, so the send records an error instead of
        ' throwing.
        unreachable.mSendMail()
        Assert.NotNull(unreachable.mMailErrmsg)
        Dim noAttachment As New mEmail With {.mFrom = "crm@example.com", .mTo = "u@example.com", .mSmtpServer = "127.0.0.1", .Att = Path.Combine(Folder(), "none.txt")}
        ' A missing attachment file also ends in an error message.
        noAttachment.mSendMail()
        Assert.NotNull(noAttachment.mMailErrmsg)
    End Sub

End Class
