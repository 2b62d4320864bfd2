' Static helpers for files and folders built on System.IO. Failures in their guarded steps are
' reported by writing the exception message into a ByRef errmsg rather than by throwing. Callers
' should pass errmsg empty, because mWrite and mWriteFlow write only if it is still empty after
' deleting the old file. mRead, mWriteFlow and mAppendFlow hand back open streams that the caller
' must close.
Imports System.IO
Imports System.Text


Public Class mFile
    ''' <summary>
    ''' Throws when the file does not exist, since FileInfo.Length needs an existing file.
    ''' </summary>
    Public Shared Function mGetSize(ByVal mpath As String) As Long
        Dim finfo As New FileInfo(mpath)
        Return finfo.Length
    End Function
    Public Shared Function mGetFileNameNoExt(ByVal mPath As String) As String
        Return System.IO.Path.GetFileNameWithoutExtension(mPath)
    End Function

    ''' <summary>
    ''' Searches depth-first: the files in mpath first, then each subfolder in turn. It returns the
    ''' first full path whose text contains mfilename anywhere, case-sensitively, with folder names
    ''' counting too. Any exception ends the search and returns what was found so far; with no match
    ''' the result is Nothing.
    ''' </summary>
    Public Shared Function mFindFile(ByVal mpath As String, ByVal mfilename As String) As String
        Dim mrealpath As String
        Dim fs As String
        Dim ds As String

        Try
            For Each fs In Directory.GetFiles(mpath)
                If fs.IndexOf(mfilename) <> -1 Then
                    mrealpath = fs
                    Exit Try
                End If
            Next
            For Each ds In Directory.GetDirectories(mpath)
                mrealpath = mFindFile(ds, mfilename)
                ' Nothing compares equal to "" in Visual Basic, so a subfolder without a match
                ' lets the loop continue.
                If mrealpath <> "" Then Exit Try
            Next
        Catch ex As Exception

        End Try
        Return mrealpath
    End Function
    Public Shared Function mGetFileType(ByVal mpath As String) As String
        Return System.IO.Path.GetExtension(mpath)
    End Function
    Public Shared Sub mCreatePath(ByVal mpath As String, ByRef errmsg As String)
        Try
            If Not Directory.Exists(mpath) Then Directory.CreateDirectory(mpath)
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

    Public Shared Sub mFind(ByVal mpath As String, ByVal mfilename As String, ByRef mrealpath As String)
        mrealpath = mFindFile(mpath, mfilename)
    End Sub

    ''' <summary>
    ''' CopyTo without overwrite fails when mdpath already exists, and the message lands in errmsg.
    ''' </summary>
    Public Shared Sub mCopy(ByVal mspath As String, ByVal mdpath As String, ByRef errmsg As String)
        Dim finfo As New FileInfo(mspath)
        Try
            finfo.CopyTo(mdpath)
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

    Public Shared Function mIsExist(ByVal mpath As String) As Boolean
        Dim finfo As New FileInfo(mpath)
        Return finfo.Exists
    End Function

    Public Shared Sub mDelete(ByVal mpath As String, ByRef errmsg As String)
        Dim finfo As New FileInfo(mpath)
        Try
            finfo.Delete()
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the file with mvalue through CreateText, which writes UTF-8, unlike the
    ''' Encoding.Default used by mWriteFlow and mAppendFlow.
    ''' </summary>
    Public Shared Sub mWrite(ByVal mpath As String, ByVal mvalue As String, ByRef errmsg As String)
        Dim finfo As New FileInfo(mpath)
        Dim mcws As StreamWriter

        Try
            ' mDelete reports into the same errmsg, so a failed delete skips the write.
            If finfo.Exists Then mDelete(mpath, errmsg)
            If errmsg = "" Then
                mcws = finfo.CreateText
                mcws.Write(mvalue)
                mcws.Flush()
                mcws.Close()
            End If
        Catch ex As Exception
            errmsg = ex.Message.ToString
            Try
                If Not mcws Is Nothing Then mcws.Close()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' A missing file is first created empty, so the reader then yields no text. errmsg is never
    ''' set, and errors from opening reach the caller.
    ''' </summary>
    Public Shared Sub mRead(ByVal mpath As String, ByRef sr As System.IO.StreamReader, ByRef errmsg As String, Optional ByVal mEncoding As Encoding = Nothing)
        '说明：读取文本文档用的编码必需是一样的否则乱码，如果不传入编码参数的话，使用 Encoding.Default 作为编码
        Dim finfo As New System.IO.FileInfo(mpath)
        If Not finfo.Exists Then
            Dim fs = finfo.Create
            fs.Close()
        End If
        If IsNothing(mEncoding) Then
            sr = New System.IO.StreamReader(mpath, Encoding.Default)
        Else
            sr = New System.IO.StreamReader(mpath, mEncoding)
        End If
    End Sub

    '写入文本文档用的编码必需是一样的否则乱码，如果不传入编码参数的话，使用 Encoding.Default 作为编码
    Public Shared Sub mWriteFlow(ByVal mpath As String, ByRef sw As System.IO.StreamWriter, ByRef errmsg As String, Optional ByVal mEncoding As Encoding = Nothing)
        ' Deletes any old file, then opens with CreateNew and FileShare.None, so nothing else can
        ' open the file until the caller closes sw.
        Dim finfo As New System.IO.FileInfo(mpath)
        Try
            If finfo.Exists Then mDelete(mpath, errmsg)
            If errmsg = "" Then
                Dim mstream As New System.IO.FileStream(mpath, _
                                                        System.IO.FileMode.CreateNew, _
                                                        System.IO.FileAccess.Write, _
                                                        System.IO.FileShare.None)
                If IsNothing(mEncoding) Then
                    sw = New System.IO.StreamWriter(mstream, Encoding.Default)
                Else
                    sw = New System.IO.StreamWriter(mstream, mEncoding)
                End If

            End If
        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub
    ''' <summary>
    ''' Creates the file if it is missing, then opens it in Append mode with FileShare.ReadWrite.
    ''' Other readers and writers may keep it open, and writes go to the end.
    ''' </summary>
    Public Shared Sub mAppendFlow(ByVal mpath As String, ByRef sw As System.IO.StreamWriter, ByRef errmsg As String, Optional ByVal mEncoding As Encoding = Nothing)
        Try
            Dim finfo As New System.IO.FileInfo(mpath)
            If Not finfo.Exists Then
                Dim fs = finfo.Create()
                fs.Close()
            End If
            Dim mstream As New System.IO.FileStream(mpath, _
                                                    System.IO.FileMode.Append, _
                                                    System.IO.FileAccess.Write, _
                                                    System.IO.FileShare.ReadWrite)
            If IsNothing(mEncoding) Then
                sw = New System.IO.StreamWriter(mstream, Encoding.Default)
            Else
                sw = New System.IO.StreamWriter(mstream, mEncoding)
            End If

        Catch ex As Exception
            errmsg = ex.Message.ToString
        End Try
    End Sub

End Class
