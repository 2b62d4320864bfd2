' Runs external programs and registers or unregisters a file with regsvr32 through a hidden
' command shell. mRegFile and mUnRegFile first copy the file into the Windows system folder. They
' then start cmd.exe with all three standard streams redirected, send it one command and exit, and
' wait for it to end. While cmd runs, CBstream keeps reading its output and error pipes on
' callback threads, and each read starts the next one.
Imports System.Diagnostics
Imports Crm_Ixlavel.DataAccess

Public Class ClsCommand
    ''' <summary>
    ''' Pairs a redirected reader with the buffer its asynchronous reads fill; bytes(0) declares a
    ''' one-element array, so each read returns at most 1 byte.
    ''' </summary>
    Friend Class MyStreamReader
        Public stream As System.IO.StreamReader
        Public bytes(0) As Byte
    End Class
    ''' <summary>
    ''' Starts the file with default start settings and blocks the caller until that program has
    ''' gone idle and then exited.
    ''' </summary>
    Public Shared Function mExeFile(ByVal mFileName As String) As String
        Dim objProcess As Process
        Dim OSI As ProcessStartInfo
        OSI = New ProcessStartInfo()

        OSI.FileName = mFileName
        objProcess = Process.Start(OSI)
        objProcess.WaitForInputIdle()
        objProcess.WaitForExit()
        objProcess.Close()
    End Function
    ''' <summary>
    ''' Synchronized locks on this instance, so the callbacks for the output and error pipes run one
    ''' at a time.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub CBstream(ByVal s As System.IAsyncResult)
        Try
            Dim myStream As MyStreamReader
            myStream = CType(s.AsyncState, MyStreamReader)
            If myStream.stream.BaseStream Is Nothing Then
                Exit Sub
            Else
                ' EndRead gives the count placed in bytes, 0 or 1 here, and szMessage decodes that
                ' count with the system's default code page.
                Dim byteLen As Int32 = myStream.stream.BaseStream.EndRead(s)
                Dim szMessage As String = System.Text.Encoding.Default.GetString(myStream.bytes, 0, byteLen)
                ' The callback starts the next read itself until the stream ends (a read of 0
                ' bytes). Any exception, for example after the streams are closed, is swallowed and
                ' stops the chain.
                If byteLen > 0 Then myStream.stream.BaseStream.BeginRead(myStream.bytes, 0, myStream.bytes.Length, AddressOf CBstream, myStream)
            End If
        Catch ex As Exception
        End Try
    End Sub
    '
    Public Function mRegFile(ByVal mFileName As String) As String
        Dim sErr As String
        Dim mErr As String
        Dim mFolder As String
        Dim mStreamOutput As New MyStreamReader
        Dim mStreamError As New MyStreamReader
        Dim RegProc As Process
        Dim PSI As ProcessStartInfo
        Dim mSI As System.IO.StreamWriter
        ' mFileName is both the copy source and the name under the system folder, so a bare name
        ' is copied from the current directory; if no copy exists afterwards, the text in sErr is
        ' returned and no shell starts.
        If mFileName <> "" Then
            mFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
            Crm_Ixlavel.DataAccess.mFile.mCopy(mFileName, mFolder & "\" & mFileName, sErr)
            If Not Crm_Ixlavel.DataAccess.mFile.mIsExist(mFolder & "\" & mFileName) Then Return sErr
        End If
        RegProc = New Process()
        PSI = New ProcessStartInfo("cmd.exe")
        PSI.UseShellExecute = False
        PSI.RedirectStandardInput = True
        PSI.RedirectStandardOutput = True
        PSI.RedirectStandardError = True
        PSI.CreateNoWindow = True
        PSI.ErrorDialog = False
        PSI.WindowStyle = ProcessWindowStyle.Hidden
        RegProc.StartInfo = PSI
        RegProc.Start()
        mSI = RegProc.StandardInput
        mStreamOutput.stream = RegProc.StandardOutput
        mStreamError.stream = RegProc.StandardError
        ' AutoFlush sends each WriteLine to cmd at once instead of leaving it in the writer's
        ' buffer.
        mSI.AutoFlush = True
        ' Both pipes are drained from here on, so the child need not stall on a full output pipe
        ' while this thread waits for its exit.
        mStreamOutput.stream.BaseStream.BeginRead(mStreamOutput.bytes, 0, mStreamOutput.bytes.Length, AddressOf CBstream, mStreamOutput)
        mStreamError.stream.BaseStream.BeginRead(mStreamError.bytes, 0, mStreamError.bytes.Length, AddressOf CBstream, mStreamError)
        If mFileName <> "" Then
            ' /s keeps regsvr32 silent, and the quotes keep a system path with spaces as one
            ' argument. With an empty name the shell only lists the current directory.
            mSI.WriteLine("regsvr32 /s """ & mFolder & "\" & mFileName & """")
        Else
            mSI.WriteLine("dir")
        End If
        ' exit ends cmd once the command has run, and Close releases this Process object after it.
        mSI.WriteLine("exit")
        RegProc.WaitForExit()
        RegProc.Close()
        ' Closing the readers after the exit ends any pending read and so stops the CBstream
        ' chains.
        If Not mSI Is Nothing Then mSI.Close()
        If Not mStreamOutput Is Nothing Then mStreamOutput.stream.Close()
        If Not mStreamError Is Nothing Then mStreamError.stream.Close()

        Return mErr
    End Function
    '
    Public Function mUnRegFile(ByVal mFileName As String) As String
        Dim sErr As String
        Dim mErr As String
        Dim mFolder As String
        Dim mStreamOutput As New MyStreamReader
        Dim mStreamError As New MyStreamReader
        Dim RegProc As Process
        Dim PSI As ProcessStartInfo
        Dim mSI As System.IO.StreamWriter
        ' Follows mRegFile step for step, including the copy into the system folder and the early
        ' return of the copy error text.
        If mFileName <> "" Then
            mFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
            Crm_Ixlavel.DataAccess.mFile.mCopy(mFileName, mFolder & "\" & mFileName, sErr)
            If Not Crm_Ixlavel.DataAccess.mFile.mIsExist(mFolder & "\" & mFileName) Then Return sErr
        End If
        RegProc = New Process()
        PSI = New ProcessStartInfo("cmd.exe")
        PSI.UseShellExecute = False
        PSI.RedirectStandardInput = True
        PSI.RedirectStandardOutput = True
        PSI.RedirectStandardError = True
        PSI.CreateNoWindow = True
        PSI.ErrorDialog = False
        PSI.WindowStyle = ProcessWindowStyle.Hidden
        RegProc.StartInfo = PSI
        RegProc.Start()
        mSI = RegProc.StandardInput
        mStreamOutput.stream = RegProc.StandardOutput
        mStreamError.stream = RegProc.StandardError
        mSI.AutoFlush = True
        mStreamOutput.stream.BaseStream.BeginRead(mStreamOutput.bytes, 0, mStreamOutput.bytes.Length, AddressOf CBstream, mStreamOutput)
        mStreamError.stream.BaseStream.BeginRead(mStreamError.bytes, 0, mStreamError.bytes.Length, AddressOf CBstream, mStreamError)
        If mFileName <> "" Then
            ' /u unregisters instead of registering.
            mSI.WriteLine("regsvr32 /u /s """ & mFolder & "\" & mFileName & """")
        Else
            mSI.WriteLine("dir")
        End If
        mSI.WriteLine("exit")
        RegProc.WaitForExit()
        RegProc.Close()
        If Not mSI Is Nothing Then mSI.Close()
        If Not mStreamOutput Is Nothing Then mStreamOutput.stream.Close()
        If Not mStreamError Is Nothing Then mStreamError.stream.Close()

        Return mErr
    End Function
End Class
