' Stand-in for ePsNDMODLib, the COM library of the ePass USB token (a device). The token keeps
' its files in a folder: the setting TokenFolder, or "token" beside the program; file N is the
' file named N there, and the file "init" holds the retry counts given to InitToken.
' NDHash.MD5HMAC computes HMAC-MD5 (RFC 2104) for real. Its outputs, each 32 hex digits:
' out1 is the digest of the text under the key; out2 is MD5 of the key block XOR ipad (0x36) and
' out3 is MD5 of the key block XOR opad (0x5C), the key block being the key (or its MD5 when it
' is longer than 64 bytes) padded with zeros to 64 bytes. Strings are taken as UTF-8.
Imports System.Configuration
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text

Namespace ePsNDMODLib

    Public Structure WFileInfo
        Public lID As Integer
        Public lFileSize As Integer
        Public ucFileType As Byte
    End Structure

    Public Structure WDirInfo
        Public lID As Integer
    End Structure

    Public Structure WInitTokenInfo
        Public nMaxSoPinRetries As Integer
        Public nMaxUserPinRetries As Integer
        Public pucSoPin As IntPtr
        Public pucUserPin As IntPtr
    End Structure

    ''' <summary>
    ''' The token: its files live in a folder, one file per id.
    ''' </summary>
    Public Class NDePs
        Private mCurrentFile As String

        Public Shared ReadOnly Property Folder As String
            Get
                Dim mFolder As String = ConfigurationManager.AppSettings("TokenFolder")
                If String.IsNullOrEmpty(mFolder) Then mFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "token")
                Return mFolder
            End Get
        End Property

        Public Sub CreateContext(ByVal flags As Integer, ByVal apiVersion As Integer)
        End Sub

        Public Sub OpenDevice(ByVal flags As Integer, ByRef appId As Byte)
            Directory.CreateDirectory(Folder)
        End Sub

        ''' <summary>
        ''' Starts the token afresh: every file goes, and the retry counts are kept.
        ''' </summary>
        Public Sub InitToken(ByVal flags As Integer, ByRef info As WInitTokenInfo)
            For Each mName As String In Directory.GetFiles(Folder)
                File.Delete(mName)
            Next
            File.WriteAllText(Path.Combine(Folder, "init"), info.nMaxSoPinRetries & " " & info.nMaxUserPinRetries)
        End Sub

        ''' <summary>
        ''' Fails when a file with that id exists; else makes it, zero-filled, and selects it.
        ''' </summary>
        Public Sub CreateFile(ByVal flags As Integer, ByRef info As WFileInfo)
            Dim mName As String = Path.Combine(Folder, info.lID.ToString())
            If File.Exists(mName) Then Throw New IOException("file " & info.lID & " already exists")
            File.WriteAllBytes(mName, New Byte(info.lFileSize - 1) {})
            mCurrentFile = mName
        End Sub

        Public Sub DeleteFile(ByVal flags As Integer, ByVal id As Integer)
            File.Delete(Path.Combine(Folder, id.ToString()))
        End Sub

        ''' <summary>
        ''' Writes length bytes, starting at data (the first of an array), to the selected file at
        ''' offset.
        ''' </summary>
        Public Sub Write(ByVal flags As Integer, ByVal offset As Integer, ByRef data As Byte, ByVal length As Integer, ByRef written As Integer)
            Dim mBytes(length - 1) As Byte
            For i As Integer = 0 To length - 1
                mBytes(i) = Unsafe.Add(data, i)
            Next
            Using fs As New FileStream(mCurrentFile, FileMode.Open, FileAccess.Write)
                fs.Position = offset
                fs.Write(mBytes, 0, length)
            End Using
            written = length
        End Sub

        Public Sub CloseDevice()
            mCurrentFile = Nothing
        End Sub

        Public Sub DeleteContext()
        End Sub
    End Class

    Public Class NDePsClass
        Inherits NDePs
    End Class

    Public Class NDHash
        Public Sub MD5HMAC(ByVal key As String, ByVal text As String, ByRef digest As String, ByRef innerKey As String, ByRef outerKey As String)
            Dim mKey As Byte() = Encoding.UTF8.GetBytes(key)
            Using hmac As New HMACMD5(mKey)
                digest = ToHex(hmac.ComputeHash(Encoding.UTF8.GetBytes(text)))
            End Using
            If mKey.Length > 64 Then mKey = MD5.Create().ComputeHash(mKey)
            Dim mInner(63) As Byte, mOuter(63) As Byte
            For i As Integer = 0 To 63
                Dim b As Byte = If(i < mKey.Length, mKey(i), CByte(0))
                mInner(i) = b Xor &H36
                mOuter(i) = b Xor &H5C
            Next
            innerKey = ToHex(MD5.Create().ComputeHash(mInner))
            outerKey = ToHex(MD5.Create().ComputeHash(mOuter))
        End Sub

        Private Shared Function ToHex(ByVal bytes As Byte()) As String
            Return BitConverter.ToString(bytes).Replace("-", "")
        End Function
    End Class

    Public Class NDHashClass
        Inherits NDHash
    End Class

End Namespace
