''' <summary>
''' Builds HTML snippets and status labels for paged listings: a record-range line, previous and
''' next links that call a client-side fNav function, a five-star rating row, a price label and
''' publish or reply status text. Each method only builds a string and keeps no shared state.
''' </summary>
Public Class mFormat

    ''' <summary>
    ''' Here mPageNum is the page size and mCurRecordNum the number of rows on the current page.
    ''' Example: 45 records, page 3, size 10 and 10 rows give the range 21-30; page 0 shows 0-0.
    ''' </summary>
    Public Shared Function mPage_items(ByVal mCount As Integer, ByVal mCurpage As Integer, ByVal mPageNum As Integer, ByVal mCurRecordNum As Integer) As String
        Dim mrs As String

        mrs = "满足查询条件"

        mrs = mrs & "共有<font color=red>" & CStr(mCount) & "</font>条记录 ,这是第"
        If mCurpage = 0 Then
            mrs = mrs & "0 -"
            mrs = mrs & "0条"
        Else
            mrs = mrs & CStr((mCurpage - 1) * mPageNum + 1) & "-"
            mrs = mrs & CStr((mCurpage - 1) * mPageNum + mCurRecordNum) & "条"
        End If
        Return mrs
    End Function

    ''' <summary>
    ''' Here mPageNum is the page count. fNav gets the target page plus -1 or 1 for direction, and
    ''' on the first or last page the label is plain text. Example: page 1 of 3 gives plain previous
    ''' text, "1/3" and a next link to fNav(2,1).
    ''' </summary>
    Public Shared Function mPage_pages(ByVal mCurpage As Integer, ByVal mPageNum As Integer) As String
        Dim mrs As String

        If mCurpage > 1 Then
            mrs = "<a href='javascript:fNav(" & CStr(mCurpage - 1) & ",-1)' class=a1>前一页</a>"
        Else
            mrs = "前一页"
        End If

        mrs = mrs & "&nbsp;&nbsp;<B>" & mCurpage.ToString & "</B>/<B>" & mPageNum.ToString & "</B>&nbsp;&nbsp;"
        If mCurpage < mPageNum Then
            mrs = mrs & "<a href='javascript:fNav(" & CStr(mCurpage + 1) & ",1)' class=a2>后一页</a>"
        Else
            mrs = mrs & "后一页"
        End If

        Return mrs
    End Function

    ''' <summary>
    ''' Emits mScore lit stars, then dim ones up to five; a score of 3 gives three lit and two dim.
    ''' Above 5 only lit stars appear, and below 0 more than five dim ones do.
    ''' </summary>
    Public Shared Function mPage_image(ByVal mScore As Integer) As String
        Dim i As Integer
        Dim mrs As String

        For i = 1 To mScore
            mrs = mrs & "<img src=images/star_b.gif>"
        Next

        For i = mScore + 1 To 5
            mrs = mrs & "<img src=images/star_d.gif>"
        Next

        Return mrs
    End Function

    ''' <summary>
    ''' A zero price gives the negotiable-price text; otherwise the symbol is followed by N2
    ''' formatting. Example: "$" and 1500 give "$1,500.00" under a culture that uses comma grouping
    ''' and a dot for decimals.
    ''' </summary>
    Public Shared Function mPrice(ByVal Pricesym As String, ByVal Price As Integer) As String
        Dim rsstr As String

        If Price = 0 Then
            rsstr = "面议"
        Else
            rsstr = Pricesym & String.Format("{0:N2}", Price)
        End If

        Return rsstr
    End Function

    ''' <summary>
    ''' smallfs is compared with 1 numerically, so a non-numeric value throws. When it equals 1,
    ''' statuses 0, 1 and 2 map to not published, published and replied; otherwise 1 and 2 map to
    ''' not replied and replied. The unanswered states are shown in red, and any other status
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function mStat(ByVal mStatus As Integer, ByVal smallfs As String) As String
        Dim rs_state As String

        If smallfs = 1 Then
            Select Case mStatus
                Case 0
                    rs_state = "<span style='color:#ff0000'>未发布</span>"
                Case 1
                    rs_state = "已发布"
                Case 2
                    rs_state = "已回复"
            End Select
        Else
            Select Case mStatus
                Case 1
                    rs_state = "<span style='color:#ff0000'>未回复</span>"
                Case 2
                    rs_state = "已回复"
            End Select
        End If
        Return rs_state
    End Function

    ''' <summary>
    ''' Uses the same mapping as mStat but returns plain text without the red span.
    ''' </summary>
    Public Shared Function mStat1(ByVal mStatus As Integer, ByVal smallfs As String) As String
        Dim rs_state As String

        If smallfs = 1 Then

            Select Case mStatus
                Case 0
                    rs_state = "未发布"
                Case 1
                    rs_state = "已发布"
                Case 2
                    rs_state = "已回复"
            End Select
        Else
            Select Case mStatus
                Case 1
                    rs_state = "未回复"
                Case 2
                    rs_state = "已回复"
            End Select
        End If
        Return rs_state
    End Function

End Class
