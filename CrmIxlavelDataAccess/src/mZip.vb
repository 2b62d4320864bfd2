Imports System.IO
Imports C1.C1Zip

''' <summary>
''' Drives a single C1ZipFile held by each instance. Open an archive with mOpenZip or start one with
''' mCreateZip before calling mAddFile or mExtract, then call mClose. mAddFile only adds paths that
''' mFile.mIsExist accepts, and mExtract writes only the entries whose resolved paths stay inside
''' the target folder.
''' </summary>
Public Class mZip

    Private m_Zip As New C1ZipFile()

    ''' <summary>
    ''' Returns the Boolean result as the text "True" or "False".
    ''' </summary>
    Public Function mIsZip(ByVal mFileName As String) As String
        mIsZip = C1.C1Zip.C1ZipFile.IsZipFile(mFileName)
    End Function
    Public Sub mOpenZip(ByRef errmsg As String, ByVal mFileName As String)
        Try
            m_Zip.Open(mFileName)
        Catch ex As Exception
            errmsg = "无效文件"
        End Try
    End Sub

    Public Sub mCreateZip(ByVal mFilesName As String)
        m_Zip.Create(mFilesName)
    End Sub
    Public Sub mAddFile(ByRef errmsg As String, ByVal mFiles() As String)
        For Each mstr As String In mFiles
            If mFile.mIsExist(mstr) Then
                m_Zip.Entries.Add(mstr)
            End If

        Next
    End Sub
    ''' <summary>
    ''' Entry names are appended directly to mFilePath, so it must end with a separator. Entries
    ''' that resolve outside it, such as "..\x", are skipped without notice, and each extracted full
    ''' path is added to mExtract.
    ''' </summary>
    Public Sub mExtract(ByVal mFilePath As String, ByRef mExtract As ArrayList)
        Dim mErrmsg As String
        Dim sCheck As String
        mFile.mCreatePath(mFilePath, mErrmsg)
        Dim entry As C1ZipEntry
        For Each entry In m_Zip.Entries
            sCheck = entry.FileName
            If mIsInside(mFilePath, mFilePath + sCheck) Then
                m_Zip.Entries.Extract(sCheck, mFilePath + sCheck)
                mExtract.Add(mFilePath + sCheck)
            End If
        Next entry
    End Sub
    Private Shared Function mIsInside(ByVal mBase As String, ByVal mTarget As String) As Boolean
        ' Appending "a" and taking the directory gives the same base for "C:\out\" and its
        ' resolved form; the separator is then restored so "C:\outx" cannot pass as being inside
        ' "C:\out".
        Dim sBase As String = Path.GetDirectoryName(Path.GetFullPath(mBase + "a"))
        If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            sBase = sBase + Path.DirectorySeparatorChar.ToString()
        End If
        Dim sFull As String = Path.GetFullPath(mTarget)
        ' A target equal to the base folder itself is rejected; otherwise the check is a
        ' case-insensitive prefix comparison.
        If sFull.Length <= sBase.Length Then
            Return False
        End If
        Return String.Compare(sFull, 0, sBase, 0, sBase.Length, True) = 0
    End Function
    Public Sub mClose()
        m_Zip.Close()
    End Sub
End Class
