' Sets up a USB key for the current user, or clears the user's key code on the server, from a
' small dialog. Each button click runs mGetServer on a worker thread and attaches Status to
' ehThreadStatus. Status puts each message on the window's thread and sets mExit, which a polling
' timer waits for. When generating, the timer then runs mGenKey, which writes two HMAC-derived
' 16-byte keys to the token and registers the typed code with the service. mIsrealValidate and
' mReturnUsbKey hold the outcome for the caller.
Imports ePsNDMODLib
Imports System.Threading
Imports Crm_Ixlavel.DataAccess
Public Class FrmGenKey
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set only by the final outcome: True after a successful generate or clear, False after any
    ''' failure.
    ''' </summary>
    Public mIsrealValidate As Boolean = False '是否验证成功
    ''' <summary>
    ''' After a successful generate this holds the trimmed code; a successful clear sets it to "".
    ''' On load, any value except "-1" is copied into AuthKey.
    ''' </summary>
    Public mReturnUsbKey As String = ""
    ''' <summary>
    ''' Sent to the service with each request, and its code page 1252 bytes become the token's user
    ''' PIN.
    ''' </summary>
    Public mCurUserID As String = "-1"
    ''' <summary>
    ''' Selects the mode: True generates a key, False clears it. Status and Timer1_Tick both read
    ''' it.
    ''' </summary>
    Public mscKey As Boolean = True
    Public AxNDePs1 As ePsNDMODLib.NDePs
    Public AxNDHash1 As ePsNDMODLib.NDHash

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

    End Sub

#End Region

    ''' <summary>
    ''' Handoff flag: Status sets it and Timer1_Tick consumes and resets it.
    ''' </summary>
    Private mExit As Boolean
    Public mPass As String
    Public misValidate As Boolean

    Public Event ehThreadStatus(ByVal mstat As String, ByVal isexit As Boolean)
    Public Sub Status(ByVal mstat As String, ByVal isexit As Boolean)
        ' A status raised on the worker thread is shown on the window's thread, while the dialog
        ' is still open.
        If Me.InvokeRequired Then
            ' If the window handle no longer exists, the message is dropped.
            If Me.IsHandleCreated Then Me.Invoke(New ehThreadStatusEventHandler(AddressOf Status), mstat, isexit)
            Exit Sub
        End If
        Me.lbmessage.Text = mstat
        ' When generating, the worker's opening message ends the wait and the timer's next tick
        ' runs mGenKey. When clearing, only the final status (isexit) ends it.
        If isexit Or mscKey Then mExit = True

    End Sub
    ''' <summary>
    ''' Runs on the worker thread.
    ''' </summary>
    Private Sub mGetServer()
        ' Generate mode only reports progress here; the device work itself happens later in
        ' mGenKey.
        If mscKey = True Then   '初始化USBKey
            RaiseEvent ehThreadStatus("开始初始化USBKEY.....", False)
        Else
            RaiseEvent ehThreadStatus("开始清除USBKEY.....", False)

            Dim mreturn As String
            Try
                mreturn = ws.usbkey(CommonModule.OrgID, mCurUserID, "")
            Catch ex As Exception
                mreturn = "failed"
            End Try
            ' The service signals failure with the literal "failed", and any other reply counts
            ' as success; a call that throws counts as "failed". Clearing sends an empty code.
            If mreturn = "failed" Then
                mIsrealValidate = False
                RaiseEvent ehThreadStatus("清除USBKEY失败！！", True)
            Else

                mReturnUsbKey = ""
                mIsrealValidate = True
                RaiseEvent ehThreadStatus("清除USBKEY成功！！", True)
                ' AuthKey belongs to the window's thread, so it is cleared through Invoke.
                If AuthKey.IsHandleCreated Then AuthKey.Invoke(New Action(Sub() AuthKey.Text = ""))
            End If
        End If
       
        ' Each click adds one handler, so detaching it here keeps repeated runs from receiving
        ' every status twice.
        RemoveHandler ehThreadStatus, AddressOf Me.Status
        
    End Sub

    Private Sub btnGenKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenKey.Click
        '生成KEY
        AxNDePs1 = New NDePsClass()
        AxNDHash1 = New NDHashClass()

        ' Set before the thread starts, because Status and mGetServer read it.
        mscKey = True

        Me.lbmessage.Text = "开始初始化USBKEY，可能花费几分钟，请等待....."
        Dim t As Thread
            t = New System.Threading.Thread(AddressOf mGetServer)
            AddHandler ehThreadStatus, AddressOf Me.Status
            t.Start()
            Timer1.Enabled = True
            ' All buttons stay disabled until Timer1_Tick sees mExit.
            Me.Button1.Enabled = False
            Me.Button2.Enabled = False
            Me.btnGenKey.Enabled = False
         

    End Sub


    Private Sub mGenKey()
        Dim Key() As Byte
        Dim Outkey() As Byte
        Dim Car_ID() As Byte
        Dim Comp_ID() As Byte
        Dim ComVB As String = ""
        Dim OutID1 As String = ""
        Dim fileinfo As New WFileInfo()
        Dim lWriteLetters As Integer
        Dim dirInfo As New ePsNDMODLib.WDirInfo()
        Dim OutID2 As String = ""
        Dim sID As String
        Dim cID As String
        Dim vID As String
        Dim strResult2 As String
        sID = "800crm"
        cID = OrgID
        vID = mCurUserID
        Dim mSoPinText As String = CommonModule.SoPin
        Dim mPIN As Byte()
        Dim mSoPIN As Byte()
        ' Index 15 gives 16 bytes, matching lFileSize 16 and the 16-byte Write count below.
        ReDim Key(15)
        ReDim Outkey(15)

        ' Sized to one element per character: "800crm" has 6 characters, so Car_ID(5) holds 6
        ' bytes.
        ReDim Car_ID(sID.Length - 1)
        ReDim Comp_ID(cID.Length - 1)
        Try
            '初始化设备
            Me.AxNDePs1.CreateContext(0, EPAS_API_VERSION)
            ' Two of the HMAC outputs become the 16-byte Key and Outkey arrays. These are written
            ' to token files 18 and 35.
            AxNDHash1.MD5HMAC("", mString.mTrim(AuthKey.Text), ComVB, OutID1, OutID2)
            StringToHex(Key, ComVB, 16)
            StringToHex(Outkey, OutID1, 16)
            StringToHex(Car_ID, sID, sID.Length)
            StringToHex(Comp_ID, cID, cID.Length)


            ' Code page 1252 gives one byte per character.
            mSoPIN = System.Text.Encoding.GetEncoding(1252).GetBytes(mSoPinText)
            ' For example, a user ID of "123" gives the 3-byte PIN 0x31 0x32 0x33.
            mPIN = System.Text.Encoding.GetEncoding(1252).GetBytes(vID)

            Me.AxNDePs1.OpenDevice(EPAS_OPEN_FIRST, Car_ID(0))

            Dim tii As New ePsNDMODLib.WInitTokenInfo
            Dim pSOPIN_gch As System.Runtime.InteropServices.GCHandle
            Dim pSOPIN As IntPtr
            ' Pinning keeps the garbage collector from moving the PIN arrays while InitToken reads
            ' them through raw pointers.
            pSOPIN_gch = System.Runtime.InteropServices.GCHandle.Alloc(mSoPIN, _
                 System.Runtime.InteropServices.GCHandleType.Pinned)

            pSOPIN = pSOPIN_gch.AddrOfPinnedObject()

            Dim pUserPIN_gch As System.Runtime.InteropServices.GCHandle
            Dim pUserPIN As IntPtr
            pUserPIN_gch = System.Runtime.InteropServices.GCHandle.Alloc(mPIN, _
                    System.Runtime.InteropServices.GCHandleType.Pinned)

            pUserPIN = pUserPIN_gch.AddrOfPinnedObject()
            ' Both the SO PIN and the user PIN allow 15 retries.
            tii.nMaxSoPinRetries = 15
            tii.nMaxUserPinRetries = 15
            tii.pucSoPin = pSOPIN
            tii.pucUserPin = pUserPIN
            RaiseEvent ehThreadStatus("开始初始化USBKEY设备....", False)
            Try
                Me.AxNDePs1.InitToken(0, tii)
            Finally
                pSOPIN_gch.Free()
                pUserPIN_gch.Free()
            End Try
            RaiseEvent ehThreadStatus("初始化USBKEY设备成功，开始创建密钥文件一...", False)
            fileinfo.lID = 18
            fileinfo.lFileSize = 16
            fileinfo.ucFileType = EPAS_FILETYPE_KEY
            '创建key1文件
            Try
                ' If creating the file throws (for example, because it already exists), the file
                ' is deleted and created again. A second failure goes to the outer Catch.
                Me.AxNDePs1.CreateFile(0, fileinfo)
            Catch ex As Exception
                Me.AxNDePs1.DeleteFile(0, 18)
                Me.AxNDePs1.CreateFile(0, fileinfo)
            End Try

            Me.AxNDePs1.Write(0, 0, Key(0), 16, lWriteLetters)
            RaiseEvent ehThreadStatus("创建密钥文件一成功，开始创建密钥文件二...", False)
            '创建key2文件
            fileinfo.lID = 35
            fileinfo.lFileSize = 16
            fileinfo.ucFileType = EPAS_FILETYPE_KEY
            Try
                Me.AxNDePs1.CreateFile(0, fileinfo)
            Catch ex As Exception
                Me.AxNDePs1.DeleteFile(0, 35)
                Me.AxNDePs1.CreateFile(0, fileinfo)
            End Try

            ' The first element is passed to Write as the start of the 16-byte buffer.
            Me.AxNDePs1.Write(0, 0, Outkey(0), 16, lWriteLetters)
            ' The device is closed before the service call, so the service is contacted only after
            ' both key files have been written.
            Me.AxNDePs1.CloseDevice()
            Me.AxNDePs1.DeleteContext()
            strResult2 = ws.usbkey(CommonModule.OrgID, mCurUserID, mString.mTrim(AuthKey.Text))
            ' Like clearing, only the literal reply "failed" counts as failure.
            If strResult2 = "failed" Then
                mIsrealValidate = False
                Status("初始化USBKEY失败！！", True)
            Else
                mIsrealValidate = True
                Status("初始化USBKEY成功！！", True)
                mReturnUsbKey = mString.mTrim(AuthKey.Text)

            End If
        Catch ex As Exception
            mIsrealValidate = False
            Status("初始化USBKEY失败！！", True)
            Try
                Me.AxNDePs1.CloseDevice()
                Me.AxNDePs1.DeleteContext()
            Catch exp As Exception

            End Try


        End Try

        RemoveHandler ehThreadStatus, AddressOf Me.Status

    End Sub

    ''' <summary>
    ''' Unregisters both libraries, then registers them again, with 500 ms pauses between steps.
    ''' </summary>
    Private Sub mInit()

        Dim cmd As ClsCommand = New ClsCommand()
        Dim strResult As String
        strResult = cmd.mUnRegFile("ePsNDMOD.dll")
        System.Threading.Thread.Sleep(500)
        strResult = cmd.mUnRegFile("ePsNDSC.dll")
        System.Threading.Thread.Sleep(500)
        strResult = cmd.mRegFile("ePsNDMOD.dll")
        System.Threading.Thread.Sleep(500)
        strResult = cmd.mRegFile("ePsNDSC.dll")

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Polls mExit; the work waits until Status has flagged the worker's message.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If mExit = True Then
            ' The timer is stopped first so that further ticks cannot start mGenKey again while it
            ' runs.
            Me.Timer1.Enabled = False
            If Me.mscKey = True Then
                mGenKey()

            End If
            ' mGenKey's final Status sets mExit again, so it is reset afterwards to leave the next
            ' run starting clean.
            mExit = False

            Me.Button1.Enabled = True
            Me.Button2.Enabled = True
            Me.btnGenKey.Enabled = True
            Exit Sub
        End If

    End Sub

    Private Sub FrmGenKey_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' "-1" means no stored code, so AuthKey is left as designed.
        If mReturnUsbKey <> "-1" Then
            AuthKey.Text = mReturnUsbKey

        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The old result is reset so that a clear that fails or is abandoned is never reported as
        ' a success.
        mIsrealValidate = False
        Me.lbmessage.Text = "开始清除USBKEY，请等待....."
        mscKey = False
        Dim t As Thread
        t = New System.Threading.Thread(AddressOf mGetServer)
        AddHandler ehThreadStatus, AddressOf Me.Status
        t.Start()
        Timer1.Enabled = True
        Me.Button1.Enabled = False
        Me.Button2.Enabled = False
        Me.btnGenKey.Enabled = False

    End Sub

End Class
