Imports System
Imports System.IO
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Drawing.Imaging

Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Mail

Imports System.Configuration

''' <summary>
''' Handles three web tasks: storing uploaded images and serving them back, formatting database
''' values for display, and drawing a random code as an image. mInputImage saves each upload as a
''' full-size JPEG and a half-size JPEG named by id. It uses the ImagePath and SmallImagePath
''' settings, and mShowImage later reads one of those files and writes it to the current HTTP
''' response as PNG. mString turns values that may be DBNull or Nothing into display text, links and
''' checks. mGlobals reads appSettings, which every class here relies on, and appends error reports
''' to a log file. ValidateCode pairs RndNum, which builds a code, with a drawing routine that
''' renders it to the response.
''' </summary>
Public Class mImage
    ''' <summary>
    ''' Rewinds and decodes the stream, redraws it at the given size, and encodes the result as JPEG
    ''' into a new MemoryStream. The Double sizes become whole pixels when the Bitmap is built, so
    ''' an 801x601 upload halved to 400.5x300.5 comes out as 400x300.
    ''' </summary>
    Private Function createThumnail(ByVal ImageStream As Stream, ByVal tWidth As Double, ByVal tHeight As Double) As Stream
        Dim img As System.Drawing.Image
        ' The caller has already read this stream to build its own Bitmap, and it calls this
        ' method twice on the same stream, so each call must start from the beginning; the stream
        ' therefore has to be seekable.
        ImageStream.Position = 0
        img = System.Drawing.Image.FromStream(ImageStream)
        '目标高度
        Dim thumbnailImageheight As Double
        '目标宽度
        Dim thumbnailImagewidth As Double
        thumbnailImagewidth = tWidth
        thumbnailImageheight = tHeight
        Dim textBmp As New Bitmap(img, thumbnailImagewidth, thumbnailImageheight)
        Dim ms As New MemoryStream
        textBmp.Save(ms, ImageFormat.Jpeg)
        img.Dispose()
        textBmp.Dispose()
        ' Rewound so the caller's New Bitmap(ms) reads the encoded image from its first byte.
        ms.Position = 0
        Return ms
    End Function
    '图片以流输出
    Public Shared Sub mShowImage(ByVal mId As String, ByRef errmsg As String, ByVal mFs As String)
        Dim ms As New System.IO.MemoryStream
        Dim mPath As String
        ' Only "1" selects the small-image folder; any other value serves the full-size copy. Both
        ' paths are built by plain concatenation, so the configured folders must end with a
        ' separator.
        If mFs = "1" Then
            mPath = mGlobals.mGetConfigure("SmallImagePath") + mId + ".jpg"
        Else
            mPath = mGlobals.mGetConfigure("ImagePath") + mId + ".jpg"
        End If

        ' The stored file is a JPEG, but it is re-encoded as PNG in memory before it is sent.
        Dim textBmp As Bitmap = CType(Bitmap.FromFile(mPath), Bitmap)

        textBmp.Save(ms, ImageFormat.Png)
        textBmp.Dispose()

        '写到客户端
        HttpContext.Current.Response.ClearContent()
        HttpContext.Current.Response.ContentType = "image/png"
        HttpContext.Current.Response.BinaryWrite(ms.ToArray())
        HttpContext.Current.Response.End()

        ms.Close()
    End Sub
    ''' <summary>
    ''' Ensures both image folders exist, then writes two files named mId.jpg: one at the original
    ''' size and one at half size. Exceptions from resizing or saving go into errmsg instead of
    ''' propagating, and mCreatePath reports through the same errmsg.
    ''' </summary>
    Public Sub mInputImage(ByRef mStream As Stream, ByVal mId As String, ByRef errmsg As String)
        Dim img As New Bitmap(mStream)
        mFile.mCreatePath(mGlobals.mGetConfigure("ImagePath"), errmsg)
        mFile.mCreatePath(mGlobals.mGetConfigure("SmallImagePath"), errmsg)
        Dim mPath As String = mGlobals.mGetConfigure("ImagePath") + mId + ".jpg"
        Dim msPath As String = mGlobals.mGetConfigure("SmallImagePath") + mId + ".jpg"
        ' The original size is taken from the upload, so an 800x600 image gives an 800x600 full
        ' copy and a 400x300 small copy.
        Dim mWidth As Double = img.Width
        Dim mHeight As Double = img.Height
        Try

            ' Even the full-size copy goes through createThumnail, so it is re-encoded as JPEG
            ' whatever format was uploaded.
            Dim ms As Stream = createThumnail(mStream, mWidth, mHeight)
            img.Dispose()
            img = New Bitmap(ms)
            img.Save(mPath)

            ms = createThumnail(mStream, mWidth / 2, mHeight / 2)
            img.Dispose()
            img = New Bitmap(ms)
            img.Save(msPath)
        Catch ex As Exception
            errmsg = ex.Message.ToString
        Finally
        End Try
        ' Runs after both the success path and the Catch path, releasing whichever Bitmap is
        ' current at that point.
        img.Dispose()

    End Sub
End Class
Public Class mString

    Public Shared Function mFilterImg(ByRef shtml As String) As String
        Dim mdomian As String = mGlobals.mGetConfigure("WebURL")

        Dim msrc As String = mString2.mGetImgSrc(shtml)
        If msrc = "" Then
            Exit Function
        Else
            ' The source list is comma-joined, so a src that contains a comma is split into
            ' pieces. Distinct removes case-insensitive duplicates so each value is replaced only
            ' once.
            For Each subitem As String In msrc.Split(",").Distinct(StringComparer.CurrentCultureIgnoreCase)
                Dim stemp As String

                If Left(subitem, 7) <> "http://" And Left(subitem, 8) <> "https://" Then
                    '把自己的域名清空
                    stemp = Replace(subitem, "http://" + mdomian, "", 1, -1, CompareMethod.Text)
                    If Left(stemp, 1) = "/" Then
                        stemp = "http://" + mdomian + stemp
                    Else
                        stemp = "http://" + mdomian + "/" + stemp
                    End If
                    ' Replaces every case-insensitive occurrence anywhere in the HTML, not only
                    ' inside src attributes.
                    shtml = Replace(shtml, subitem, stemp, 1, -1, CompareMethod.Text)
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Builds "row,col" with each part zero-padded to two digits, so mLoc(3, 12) gives "03,12";
    ''' values above 99 keep all their digits.
    ''' </summary>
    Public Shared Function mLoc(ByVal row As Integer, ByVal col As Integer) As String
        mLoc = ""
        If row > 9 Then
            mLoc = row.ToString
        Else
            mLoc = "0" + row.ToString
        End If
        mLoc = mLoc + ","
        If col > 9 Then
            mLoc = mLoc + col.ToString
        Else
            mLoc = mLoc + "0" + col.ToString
        End If
    End Function
    ''' <summary>
    ''' DBNull and Nothing become ""; any other value is trimmed and every apostrophe is removed, so
    ''' " O'Neil " becomes "ONeil". mCode, mEmail, mHref and mCheck all start from this result.
    ''' </summary>
    Public Shared Function mTrim(ByVal mvalue) As String
        If System.DBNull.Value.Equals(mvalue) Or mvalue Is Nothing Then
            mTrim = ""
        Else
            mTrim = Replace(mvalue.ToString.Trim(), "'", "")
        End If
    End Function
    ''' <summary>
    ''' Appends a percent sign to the trimmed text, so 12.5 gives "12.5%"; null gives "" and no
    ''' sign.
    ''' </summary>
    Public Shared Function mPercent(ByVal mvalue) As String
        If System.DBNull.Value.Equals(mvalue) Or mvalue Is Nothing Then
            mPercent = ""
        Else
            mPercent = mvalue.ToString.Trim() + "%"
        End If
    End Function
    ''' <summary>
    ''' Returns the full date and time in the current culture. Null, unparsable text and exactly
    ''' 1900-01-01 at midnight give ""; that date with a non-midnight time is still shown.
    ''' </summary>
    Public Shared Function mDate2(ByVal mvalue) As String
        Try
            If System.DBNull.Value.Equals(mvalue) Or mvalue Is Nothing Then
                mDate2 = ""
                Exit Function
            End If

            If CDate(mvalue.ToString.Trim()) = #1/1/1900# Then
                mDate2 = ""
            Else
                mDate2 = CDate(mvalue.ToString.Trim()).ToString()
            End If
        Catch ex As Exception
            mDate2 = ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the short date in the current culture. The 1900 check compares text, so it only
    ''' blanks that date when the culture's short format produces exactly "1900-1-1".
    ''' </summary>
    Public Shared Function mDate(ByVal mvalue) As String
        Dim mReturnStr As String
        Try
            If System.DBNull.Value.Equals(mvalue) Or mvalue Is Nothing Then
                mDate = ""
                Exit Function
            End If
            mReturnStr = CDate(mvalue.ToString.Trim()).ToShortDateString()
            If mReturnStr = "1900-1-1" Then
                mReturnStr = ""
            End If
        Catch ex As Exception
            mReturnStr = ""
        End Try
        mDate = mReturnStr
    End Function
    ''' <summary>
    ''' Takes the SHA-1 of the UTF-16 bytes of the mTrim result and returns it as "0x" followed by
    ''' hex. Because trimming and apostrophe removal happen first, a stored value only matches one
    ''' produced by this same function. Any failure returns "".
    ''' </summary>
    Public Shared Function mCode(ByVal mvalue) As String
        Dim Bytdata() As Byte
        Dim i As Integer
        Try
            Bytdata = Nothing
            Dim hash As SHA1 = SHA1.Create()
            Dim mStr As String = mTrim(mvalue)
            Bytdata = hash.ComputeHash(Encoding.Unicode.GetBytes(mStr))
            '此处将加密数据放入密码存储字段，若需验证可使用mCode（密码）字段方法与库中保存值进行对比
            mStr = "0x"
            For i = 0 To Bytdata.Length - 1
                mStr = mStr + Hex(Bytdata(i))
            Next i
            mCode = mStr
        Catch ex As Exception
            mCode = ""
        End Try
    End Function

    ''' <summary>
    ''' Trims, strips apostrophes and HTML-encodes the value before placing it both in the mailto
    ''' target and in the link text; empty input gives "".
    ''' </summary>
    Public Shared Function mEmail(ByVal mvalue) As String
        mvalue = System.Net.WebUtility.HtmlEncode(mTrim(mvalue))
        If mvalue = "" Then
            Return ""
        Else
            Return "<a href='mailto:" + mvalue + "'>" + mvalue + "</a>"
        End If


    End Function

    Public Shared Function mHref(ByVal mvalue) As String
        mvalue = System.Net.WebUtility.HtmlEncode(mTrim(mvalue))
        If mvalue = "" Then
            Return ""
        ElseIf mvalue.IndexOf(":") > -1 And Not (mvalue.ToLower.StartsWith("http://") Or mvalue.ToLower.StartsWith("https://") Or mvalue.ToLower.StartsWith("ftp://")) Then
            '脚本等其他协议的地址只显示文字
            Return mvalue
        Else
            Return "<a href='" + mvalue + "' target='_blank'>" + mvalue + "</a>"
        End If
    End Function
    ''' <summary>
    ''' Only a trimmed "1" maps to the first label; null, "0", "true" and anything else map to the
    ''' second.
    ''' </summary>
    Public Shared Function mCheck(ByVal mvalue) As String
        mvalue = mTrim(mvalue)
        If mvalue = "1" Then
            mCheck = "是"
        Else
            mCheck = "否"
        End If
    End Function
    ''' <summary>
    ''' Goes through mInt, so zero and any value that cannot be converted both display as empty
    ''' text.
    ''' </summary>
    Public Shared Function mIntview(ByVal mvalue) As String
        mvalue = mInt(mvalue)
        If mvalue = "0" Then
            Return ""
        Else
            Return mvalue
        End If
    End Function

    ''' <summary>
    ''' Any conversion failure returns 0, so the result cannot tell a real zero from bad input.
    ''' </summary>
    Public Shared Function mInt(ByVal mvalue) As Decimal
        Try
            Return CDec(mvalue)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' True whenever CInt succeeds; CInt rounds, so "2.5" passes, while values beyond the Int32
    ''' range fail.
    ''' </summary>
    Public Shared Function mCheckInt(ByVal mvalue) As Boolean
        Dim mResult As Integer
        Dim mr As Boolean = True
        Try
            mResult = CInt(mvalue)
        Catch ex As Exception
            mr = False
        End Try
        mCheckInt = mr
    End Function
    Public Shared Function mCheckDouble(ByVal mvalue) As Boolean
        Dim mResult As Double
        Dim mr As Boolean = True
        Try
            mResult = CDbl(mvalue)
        Catch ex As Exception
            mr = False
        End Try
        mCheckDouble = mr
    End Function
    ''' <summary>
    ''' The parse follows the current culture, so the same text can pass on one server and fail on
    ''' another.
    ''' </summary>
    Public Shared Function mCheckDate(ByVal mvalue) As Boolean
        Dim mResult As Date
        Dim mr As Boolean = True
        Try
            mResult = CDate(mvalue)
        Catch ex As Exception
            mr = False
        End Try
        mCheckDate = mr
    End Function
    '把秒换成时间
    Public Shared Function mGetTime(ByVal mvalue As String) As String
        ' Formats a number of seconds as hh:mm:ss with zero padding; 3725 gives "01:02:05". Hours
        ' are not capped, so 90000 gives "25:00:00", and non-numeric input gives "00:00:00"
        ' through mInt.
        Dim mSeconds As Integer
        Dim mInt2 As Integer
        Dim mstr As String
        mSeconds = CType(mInt(mvalue), Integer)
        mInt2 = mSeconds \ 3600
        If mInt2 < 10 Then
            mstr = "0" + mInt2.ToString
        Else
            mstr = mInt2.ToString
        End If
        ' Whole hours are removed first, so the minutes and seconds below are taken only from the
        ' remainder.
        mSeconds = mSeconds Mod 3600
        mInt2 = mSeconds \ 60
        If mInt2 < 10 Then
            mstr = mstr + ":0" + mInt2.ToString
        Else
            mstr = mstr + ":" + mInt2.ToString
        End If

        mInt2 = mSeconds Mod 60
        If mInt2 < 10 Then
            mstr = mstr + ":0" + mInt2.ToString
        Else
            mstr = mstr + ":" + mInt2.ToString
        End If
        mGetTime = mstr
    End Function

End Class
Public Class mGlobals

    ''' <summary>
    ''' Builds a multi-line report from the current request URL, the exception message, the stack
    ''' trace and an optional note, then appends it to the log through mWriteLog. It needs an active
    ''' HttpContext.
    ''' </summary>
    Public Shared Sub mLog(ByVal objErr As Exception, Optional ByVal other As String = "")
        Dim mstr As String
        mstr = "错误被全局程序获得" + vbCrLf
        mstr = mstr + "错误发生在: " & HttpContext.Current.Request.Url.ToString & vbCrLf
        mstr = mstr + "错误信息:" & objErr.Message.ToString & vbCrLf
        mstr = mstr + "堆栈跟踪:" & objErr.StackTrace.ToString & vbCrLf
        If other <> "" Then
            mstr = mstr + "其他消息:" + other + vbCrLf
        End If
        mGlobals.mWriteLog(mstr)
    End Sub
    Public Shared Sub mWriteLog(ByVal err As String)
        ' The log file name is appended directly to the Email_Path setting, so that folder value
        ' must end with a separator.
        Dim mFileName As String = mGetConfigure("Email_Path") + "mylog.txt"
        Dim mStr As String
        Dim mStream As StreamWriter
        mFile.mAppendFlow(mFileName, mStream, mStr, Nothing)
        mStream.WriteLine(err)
        mStream.Close()
    End Sub
    ''' <summary>
    ''' Parses "#RRGGBB" (the hash is optional) two hex digits at a time, setting any missing pair
    ''' to 0 and alpha to 255. "#FF8000" gives (255,128,0), "FF80" gives (255,128,0) and "#F" gives
    ''' black; characters after the sixth are ignored. Input that throws, such as Nothing, returns
    ''' opaque black.
    ''' </summary>
    Public Shared Function mGetColor(ByVal mColor As String) As Color
        Dim Rvalue As Integer
        Dim Gvalue As Integer
        Dim Bvalue As Integer
        Try
            mColor = mColor.Replace("#", "")
            '属色为8位，255色

            If mColor.Length >= 2 Then
                Rvalue = Val("&H" + Left(mColor, 2))
                mColor = Right(mColor, mColor.Length - 2)
            Else
                Rvalue = 0
            End If

            If mColor.Length >= 2 Then
                Gvalue = Val("&H" + Left(mColor, 2))
                mColor = Right(mColor, mColor.Length - 2)
            Else
                Gvalue = 0
            End If
            If mColor.Length >= 2 Then
                Bvalue = Val("&H" + Left(mColor, 2))
                mColor = Right(mColor, mColor.Length - 2)
            Else
                Bvalue = 0
            End If
            Return Color.FromArgb(255, Rvalue, Gvalue, Bvalue)
        Catch ex As Exception
            Return Color.FromArgb(255, 0, 0, 0)
        End Try

    End Function
    Public Shared Function mSetConfigure(ByVal mConfigurename As String, ByVal mValue As String) As String
    End Function
    Public Shared Function mGetConfigure(ByVal mConfigurename As String) As String
        ' A missing key returns Nothing, which the string concatenations in the callers treat as
        ' empty text.
        Return ConfigurationSettings.AppSettings(mConfigurename)
    End Function
    Public Shared Function mGetPath(ByVal mPathname As String) As String
        ' Maps the configured virtual path to a physical path through the current request's Server
        ' object, so it needs an active HttpContext.
        Return HttpContext.Current.Server.MapPath(ConfigurationSettings.AppSettings(mPathname))
    End Function
    Public Shared Sub mSetEvent(ByVal mUserID As Integer, ByVal mAction As String, ByVal mip As String)
    End Sub
    Public Shared Sub mSetUser(ByVal mUserID As Integer, ByVal mAction As String)
    End Sub
    Public Shared Sub mSetHotSearch(ByVal mKeyWord As String)
    End Sub
End Class
Public Class ValidateCode
    ''' <summary>
    ''' Draws VNum in bold red Arial on a bitmap 18 pixels wide per character and 20 pixels high, so
    ''' a 4-character code gives 72x20. It then lays a gradient over the image and writes it as PNG
    ''' to the response.
    ''' </summary>
    Public Shared Sub a(ByVal VNum)
        Dim mWidth = Int(Len(VNum) * 18)
        Dim mFont = New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold)
        Dim mBrush As System.Drawing.SolidBrush = New SolidBrush(Color.Red)
        Dim bm As Bitmap
        Dim g As Graphics
        bm = New Bitmap(mWidth, 20)
        g = Graphics.FromImage(bm)
        '过滤模糊异色文字起点
        g.DrawString(CType(VNum, String), mFont, mBrush, New System.Drawing.PointF(2, 4))
        '过滤模糊异色文字终点
        '过滤模糊背景漫反射起点
        Dim mGradient As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.Point(0, 0), _
                    New System.Drawing.Point(120, 30), _
                    Color.FromArgb(0, 0, 0, 0), _
          Color.FromArgb(255, 255, 255, 255) _
          )
        ' The text is drawn before this fill, so the gradient sits on top of it; it fades from
        ' transparent at the top-left to opaque white toward (120,30), and the bitmap edge clips
        ' the fill.
        g.FillRectangle(mGradient, 0, 0, 120, 30)
        Dim ms As New MemoryStream
        bm.Save(ms, ImageFormat.Png)
        HttpContext.Current.Response.ClearContent()
        HttpContext.Current.Response.ContentType = "image/png"
        HttpContext.Current.Response.BinaryWrite(ms.ToArray())
        ' Everything is disposed before Response.End, because the request stops at that call.
        g.Dispose()
        bm.Dispose()
        mFont.Dispose()
        mBrush.Dispose()
        mGradient.Dispose()
        ms.Close()
        HttpContext.Current.Response.End()
    End Sub
    '生成随机数
    Public Shared Function RndNum(ByVal VcodeNum) As String
        ' Each character is picked from the 35-entry list by four cryptographic random bytes. The
        ' loop counter is a Byte, so VcodeNum must be between 0 and 255, and 0 returns "".
        Dim i As Byte
        Dim strChar As String = "0,1,2,3,4,5,6,7,8,9,A,B,C,D,E,F,G,H,I,J,K,L,M,N,O,P,Q,R,S,T,U,W,X,Y,Z"
        Dim arr() As String = Split(strChar, ",")
        Dim code As String = ""
        Dim rng As New RNGCryptoServiceProvider
        Dim buf(3) As Byte
        For i = 1 To VcodeNum
            rng.GetBytes(buf)
            ' Masking the sign bit keeps the Int32 non-negative, so Mod 35 always yields an index
            ' from 0 to 34.
            code = code + arr((BitConverter.ToInt32(buf, 0) And &H7FFFFFFF) Mod 35)
        Next
        Return code
    End Function
End Class
