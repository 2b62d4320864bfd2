Imports System.Text.RegularExpressions

''' <summary>
''' Regex and substring helpers for HTML and delimited text. They collect src values, make relative
''' ones absolute, pull out an email, drop empty list items, insert text after every nth match,
''' collect or replace text between markers, and reduce HTML to plain text. mGetImgSrc, mGetMidStr
''' and mReRange return comma-joined strings, so values that contain commas cannot be separated
''' again. mString.mFilterImg in Common.vb calls mGetImgSrc from here.
''' </summary>
Public Class mString2

    ''' <summary>
    ''' Produces the same rewrites as mString.mFilterImg; the only difference is that the host is
    ''' stripped before the absolute-URL check, and that check still looks at the original subitem.
    ''' </summary>
    Public Shared Function mFilterImg(ByRef shtml As String) As String
        Dim mdomian As String = mGlobals.mGetConfigure("WebURL")

        Dim msrc As String = mGetImgSrc(shtml)
        If msrc = "" Then
            Exit Function
        Else
            For Each subitem As String In msrc.Split(",").Distinct(StringComparer.CurrentCultureIgnoreCase)
                Dim stemp As String

                '把自己的域名清空
                stemp = Replace(subitem, "http://" + mdomian, "", 1, -1, CompareMethod.Text)
                If Left(subitem, 7) <> "http://" And Left(subitem, 8) <> "https://" Then
                    If Left(stemp, 1) = "/" Then
                        stemp = "http://" + mdomian + stemp
                    Else
                        stemp = "http://" + mdomian + "/" + stemp
                    End If
                    shtml = Replace(shtml, subitem, stemp, 1, -1, CompareMethod.Text)
                End If
            Next
        End If

    End Function
    ''' <summary>
    ''' Matches src= on any element, with a quoted value that ends at the closing quote or "&gt;",
    ''' or an unquoted value that ends at whitespace or "&gt;". Values are returned comma-joined in
    ''' document order with duplicates kept, so `&lt;img src="a.jpg"&gt;&lt;script src=b.js&gt;`
    ''' gives "a.jpg,b.js". Input with no match returns Nothing, which VB string comparisons treat
    ''' as "".
    ''' </summary>
    Public Shared Function mGetImgSrc(ByRef shtml As String) As String
        Dim mRegex As Regex
        Dim mMatch As Match
        Dim mText As String
        mRegex = New Regex("src\s*=\s*(?:[""'](?<1>[^""']*)[""'>]|(?<1>[^\s>]*))", RegexOptions.Compiled Or RegexOptions.IgnoreCase)
        If shtml = "" Then
            Return ""
        End If
        mMatch = mRegex.Match(shtml)
        Do While mMatch.Success
            If mText = "" Then
                mText = mMatch.Groups(1).Value
            Else
                mText = mText + "," + mMatch.Groups(1).Value
            End If
            mMatch = mMatch.NextMatch()
        Loop
        Return mText
    End Function
    ''' <summary>
    ''' Searches for the first email-shaped substring anywhere in the text. When one is found, it
    ''' returns True and overwrites the ByRef email with just that substring, dropping the
    ''' surrounding words.
    ''' </summary>
    Public Shared Function misVaildateEmail(ByRef email As String) As Boolean
        If email = "" Then
            Return False
        End If
        Dim mRegex As Regex
        Dim mMatch As Match
        mRegex = New Regex("(?<1>\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*)", RegexOptions.Compiled Or RegexOptions.IgnoreCase)
        mMatch = mRegex.Match(email)
        If mMatch.Success Then
            email = mMatch.Groups(1).Value
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Drops empty items and rejoins the rest, so ",a,,b," gives "a,b". If every item is empty the
    ''' result is Nothing; mValue itself must not be Nothing.
    ''' </summary>
    Public Shared Function mReRange(ByVal mValue As String) As String
        Dim mstr2 As String
        For Each item As String In mValue.Split(",")
            If item <> "" Then
                If mstr2 = "" Then
                    mstr2 = item
                Else
                    mstr2 = mstr2 + "," + item
                End If
            End If
        Next
        mReRange = mstr2
    End Function
    ''' <summary>
    ''' Inserts InsertString right after every intCount-th occurrence, because the counter resets
    ''' after each insertion. ("a,b,c,d", ",", "|", 2) gives "a,b,|c,d": the second comma triggers
    ''' the insert, and the one comma left cannot reach a count of two. An intCount of 0 or less
    ''' never matches, so the input is returned unchanged.
    ''' </summary>
    Public Shared Function mFindString(ByVal InputString As String, ByVal MatchString As String, ByVal InsertString As String, ByVal intCount As Integer) As String
        '*********************************************************************************
        '描述：在指定关键字符串 MatchString 第 intCount 次出现的地方插入字符串  InsertString
        '参数：InputString 为当前处理字符串
        '      MatchString 指定关键字符串
        '      InsertString 待插入字符串
        '      intCount 插入位置
        '返回：被处理字符串
        '*********************************************************************************
        '定义变量
        Dim intStep1 As Integer, RetureString As String, intStep2 As Integer

        '初始化变量
        intStep1 = 0
        intStep2 = 0

        '定在 MatchString 在 InputString 出现的次数
        While True
            ' intStep1 is moved past each match below, so overlapping occurrences are not counted
            ' twice.
            intStep1 = InputString.IndexOf(MatchString, intStep1)

            If intStep1 = -1 Then
                Exit While
            End If

            intStep1 = intStep1 + MatchString.Length
            intStep2 = intStep2 + 1

            '判断是否达到插入位置
            If intStep2 = intCount Then
                '取得插入位置
                RetureString = RetureString & Mid(InputString, 1, intStep1) & InsertString
                '去掉插入位置前的字符串
                InputString = Right(InputString, InputString.Length - intStep1)
                ' A remainder shorter than MatchString cannot contain another match, so the loop
                ' stops early.
                If (InputString.Length < MatchString.Length) Then
                    Exit While
                End If
                '初始化定位变量
                intStep2 = 0
                intStep1 = 0
            End If
        End While

        ' RetureString is Nothing when no insertion happened, and & treats it as "", so the input
        ' comes back unchanged.
        Return RetureString & InputString
    End Function
    ''' <summary>
    ''' Collects every non-empty span between StartString and the next EndString and joins them with
    ''' commas; InStr compare mode 1 makes marker matching case-insensitive. ("[a][][b]", "[", "]")
    ''' gives "a,b", because the empty "[]" is skipped. When nothing matches, the result is Nothing.
    ''' </summary>
    Public Shared Function mGetMidStr(ByVal InputString As String, ByVal StartString As String, ByVal EndString As String, Optional ByVal isFilter As Boolean = True) As String
        '*******************************************************************************
        '描述：取得指定标识 StartString 与 EndString 之间的字符串
        '参数：InputString 为当前处理字符串
        '      StartString 截取起始位置
        '      EndString 截取结束位置
        '返回：以逗号分隔的匹配字符串
        '*******************************************************************************
        '定义变量
        Dim Start As Integer, StopPos As Integer, Strlen As Integer, Temp As String
        '初始化变量

        Start = 1
        If InputString = "" Then
            Return ""
        End If

        '取得截取位置
        While True

            '将 Start 成到 StartString所在位置
            Start = InStr(Start, InputString, StartString, 1)

            '判断是否已经到该字符串的末尾
            If Start = 0 Then
                Exit While
            End If

            '转到 EndString 所在的位置
            StopPos = InStr(Start + 1, InputString, EndString, 1)
            '判断是否已经到该字符串的末尾
            If StopPos = 0 Then
                Exit While
            End If

            '取得相匹配的长度
            Strlen = StopPos - Start - StartString.Length

            '空的匹配跳过
            If Strlen < 1 Then
                ' Moving Start to the end marker keeps the loop advancing past the empty span.
                Start = StopPos
                Continue While
            End If
            If Temp <> "" Then
                Temp = Temp + "," + Mid(InputString, Start + StartString.Length, StopPos - Start - StartString.Length)
            Else
                Temp = Mid(InputString, Start + StartString.Length, StopPos - Start - StartString.Length)
            End If

            '将 Start 转到 StopPos  所在的位置
            Start = StopPos
        End While
        Return Temp
    End Function

    ''' <summary>
    ''' Replaces each span from StartString up to, but not including, EndString; the start marker is
    ''' removed and the end marker kept. ("x&lt;b&gt;1&lt;/b&gt;y", "&lt;b&gt;", "&lt;/b&gt;", "")
    ''' gives "x&lt;/b&gt;y". Marker search is case-insensitive, but the Replace below uses the
    ''' default binary compare, and it replaces every identical copy of the span across the whole
    ''' string.
    ''' </summary>
    Public Shared Function mClearString(ByVal InputString As String, ByVal StartString As String, ByVal EndString As String, ByVal ReplaceString As String) As String
        '*********************************************************************************
        '描述：把指定标识 StartString 与 EndString 之间的字符串替换为 ReplaceString
        '参数：InputString 为当前处理字符串
        '      StartString 截取起始位置
        '      EndString 截取结束位置
        '返回：被处理字符串
        '*********************************************************************************
        '定义变量
        Dim Start As Integer, StopPos As Integer, Temp As String
        '初始化变量
        Start = 1

        '取得截取位置
        While True

            '将 Start 成到 StartString所在位置
            Start = InStr(Start, InputString, StartString, 1)

            '判断是否已经到该字符串的末尾
            If Start = 0 Then
                Exit While
            End If

            '转到 EndString 所在的位置
            StopPos = InStr(Start + Len(StartString), InputString, EndString, 1)
            '判断是否已经到该字符串的末尾
            If StopPos = 0 Then
                Exit While
            End If
            Temp = Mid(InputString, Start, StopPos - Start)

            InputString = Replace(InputString, Temp, ReplaceString)

            Start = StopPos
        End While
        Return InputString
    End Function
    ''' <summary>
    ''' Removes style blocks, turns every tag into "~", deletes all whitespace, then removes encoded
    ''' tags and named entities. "&lt;p&gt;Hi there&lt;/p&gt;&amp;nbsp;" becomes "~Hithere~".
    ''' </summary>
    Public Shared Function mFilter(ByVal mInputStr As String) As String
        If mInputStr = "" Then
            Return mInputStr
        Else
            '过滤style标记 
            mInputStr = Regex.Replace(mInputStr, "<style(.|\n)*?</style>", "", RegexOptions.IgnoreCase)
            '过滤html标记 
            mInputStr = Regex.Replace(mInputStr, "<(.|\n)*?>", "~", RegexOptions.IgnoreCase)

            '过滤空白符
            mInputStr = Regex.Replace(mInputStr, "\s", "", RegexOptions.IgnoreCase)

            '过滤html标记 
            mInputStr = Regex.Replace(mInputStr, "&lt;(.|\n)*?&gt;", "", RegexOptions.IgnoreCase)
            '过滤其它特殊字符 
            mInputStr = Regex.Replace(mInputStr, "&[a-zA-Z]+;", "", RegexOptions.IgnoreCase)
            Return mInputStr
        End If

    End Function

End Class
