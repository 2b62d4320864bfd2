' Stand-in for ComponentOne's C1.C1Zip, which no registry here serves: the members that mZip
' calls, handing the work to System.IO.Compression.
Imports System.Collections
Imports System.IO
Imports System.IO.Compression

Namespace C1.C1Zip

    ''' <summary>
    ''' A zip file on disk, opened with Open or made with Create.
    ''' </summary>
    Public Class C1ZipFile
        Private mFileName As String

        Public Shared Function IsZipFile(ByVal fileName As String) As Boolean
            Try
                ZipFile.OpenRead(fileName).Dispose()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub Open(ByVal fileName As String)
            ZipFile.OpenRead(fileName).Dispose()
            mFileName = fileName
        End Sub

        Public Sub Create(ByVal fileName As String)
            ZipFile.Open(fileName, ZipArchiveMode.Create).Dispose()
            mFileName = fileName
        End Sub

        Public Sub Close()
            mFileName = Nothing
        End Sub

        Public ReadOnly Property Entries As C1ZipEntryCollection
            Get
                Return New C1ZipEntryCollection(mFileName)
            End Get
        End Property
    End Class

    Public Class C1ZipEntry
        Public ReadOnly Property FileName As String
        Public Sub New(ByVal fileName As String)
            Me.FileName = fileName
        End Sub
    End Class

    Public Class C1ZipEntryCollection
        Implements IEnumerable
        Private ReadOnly mZipName As String

        Public Sub New(ByVal zipName As String)
            mZipName = zipName
        End Sub

        ''' <summary>
        ''' Adds the file under its own name, without its folder.
        ''' </summary>
        Public Sub Add(ByVal fileName As String)
            Using zip As ZipArchive = ZipFile.Open(mZipName, ZipArchiveMode.Update)
                zip.CreateEntryFromFile(fileName, Path.GetFileName(fileName))
            End Using
        End Sub

        Public Sub Extract(ByVal entryName As String, ByVal destFileName As String)
            Using zip As ZipArchive = ZipFile.OpenRead(mZipName)
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(destFileName)))
                zip.GetEntry(entryName).ExtractToFile(destFileName, True)
            End Using
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New ArrayList
            Using zip As ZipArchive = ZipFile.OpenRead(mZipName)
                For Each entry As ZipArchiveEntry In zip.Entries
                    list.Add(New C1ZipEntry(entry.FullName))
                Next
            End Using
            Return list.GetEnumerator()
        End Function
    End Class

End Namespace
