' Holds program-wide state and helpers: named integer constants grouped by prefix, session fields
' for the user and the web service, and configured paths and names. mGetWs builds the shared web
' service proxy. It resolves the configured server name to an address and attaches one cookie
' container that every proxy reuses. StringToHex turns hex text into a byte array the caller
' supplies. mGetMemory returns a MyType whose string is padded with asterisks after a null.
Option Strict Off
Option Explicit On
Imports Crm_Ixlavel.DataAccess
Imports System.Web.Services.Protocols
Imports Crm_Ixlavel.ClsWinControl
Imports System
Imports System.Runtime.Remoting
Imports System.CodeDom
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Net

Module CommonModule
    Public Const EPAS_APP_NAME_SIZE As Integer = 32
    Public Const EPAS_FRIENDLY_NAME_SIZE As Integer = 32
    Public Const EPAS_NULL As Integer = 0
    Public Const EPAS_API_VERSION As Integer = 512
    Public Const EPAS_OPEN_NEXT As Integer = 0
    Public Const EPAS_OPEN_FIRST As Integer = 1
    Public Const EPAS_OPEN_CURRENT As Integer = 2
    Public Const EPAS_OPEN_SPECIFIC As Integer = 3
    Public Const EPAS_CONFIG_DES_KEY_SIZE As Integer = 1
    Public Const EPAS_CONFIG_RSA_MOD_SIZE As Integer = 2
    Public Const EPAS_PROP_CAPABILITIES As Integer = 0
    Public Const EPAS_PROP_MEM_SIZE As Integer = 1
    Public Const EPAS_PROP_ACCESSINFO As Integer = 3
    Public Const EPAS_PROP_APP_NAME As Integer = 4
    Public Const EPAS_PROP_APP_GUID As Integer = 5
    Public Const EPAS_PROP_VERSIONINFO As Integer = 6
    Public Const EPAS_PROP_SERNUM As Integer = 7
    Public Const EPAS_PROP_LED_ON As Integer = 8
    Public Const EPAS_PROP_LED_OFF As Integer = 9
    Public Const EPAS_PROP_CONFIGURATION As Integer = 10
    Public Const EPAS_PROP_FRIENDLY_NAME As Integer = 11
    Public Const EPAS_ROOT_DIR As Integer = 0
    Public Const EPAS_INDEX_FILE As Integer = 65535
    Public Const EPAS_TOKEN_NAME_FILE As Integer = 65534
    Public Const EPAS_DIR_BY_ID As Integer = 256
    Public Const EPAS_DIR_BY_LONG_ID As Integer = 512
    Public Const EPAS_DIR_BY_NAME As Integer = 768
    Public Const EPAS_DIR_BY_GUID As Integer = 1024
    ''' <summary>
    ''' 3840 is &amp;HF00, the bits that hold the DIR_BY values 256 to 1024 (&amp;H100 to
    ''' &amp;H400), so masking with it gives back which DIR_BY option was set.
    ''' </summary>
    Public Const EPAS_DIR_BY_MASK As Integer = 3840
    Public Const EPAS_FILETYPE_UNUSED As Integer = 0
    Public Const EPAS_FILETYPE_DIR As Integer = 1
    Public Const EPAS_FILETYPE_DATA As Integer = 2
    Public Const EPAS_FILETYPE_COUNTER As Integer = 3
    Public Const EPAS_FILETYPE_KEY As Integer = 4
    Public Const EPAS_FILETYPE_UNKNOWN As Integer = 255
    Public Const EPAS_ACCESS_ANYONE As Integer = 0
    Public Const EPAS_ACCESS_USER As Integer = 1
    Public Const EPAS_ACCESS_OFFICER As Integer = 2
    Public Const EPAS_ACCESS_APP As Integer = 3
    Public Const EPAS_ACCESS_NONE As Integer = 7
    ''' <summary>
    ''' READ 1, WRITE 2 and CRYPT 4 are single bits and can be summed, e.g. 3 for read and write,
    ''' unlike the ACCESS levels 0 to 7 above.
    ''' </summary>
    Public Const EPAS_ACCESS_READ As Integer = 1
    Public Const EPAS_ACCESS_WRITE As Integer = 2
    Public Const EPAS_ACCESS_CRYPT As Integer = 4
    Public Const EPAS_CAPS_MD5HMAC As Integer = 1
    Public Const EPAS_DIR_FROM_MF As Integer = 0
    Public Const EPAS_DIR_FROM_CUR_DF As Integer = 16
    Public Const EPAS_DIR_TO_PARENT As Integer = 32
    Public Const EPAS_FILE_READ As Integer = 16
    Public Const EPAS_FILE_WRITE As Integer = 32
    Public Const EPAS_PROP_INIT_TOKEN As Integer = 13
    Public Const EPAS_CREATE_AUTO_ID As Integer = 65536
    Public Const EPAS_DELETE_RECURSIVE As Integer = 65536
    Public Const EPAS_VERIFY_USER_PIN As Integer = 0
    Public Const EPAS_VERIFY_SO_PIN As Integer = 1
    Public Const EPAS_VERIFY_APPKEY As Integer = 2
    Public Const EPAS_CHANGE_USER_PIN As Integer = 0
    Public Const EPAS_UNBLOCK_USER_PIN As Integer = 1
    Public Const EPAS_CHANGE_SO_PIN As Integer = 2
    Public Const EPAS_CHANGE_APP_KEY As Integer = 3
    Public Const EPAS_CHANGE_MASK As Integer = 15
    Public Const EPAS_SCOPE_MF As Integer = 0
    Public Const EPAS_SCOPE_DF As Integer = 1
    Public Const EPAS_HASH_MD5_XOR As Integer = 0
    Public Const EPAS_HASH_MD5_HMAC As Integer = 1
    Public Const EPAS_HASH_MD5_CHAP As Integer = 2
    Public Const EPAS_HASH_DES_MAC As Integer = 16
    ''' <summary>
    ''' The HASH and CRYPT types sit in the low byte under mask 255, while GENKEY_ENCRYPT 256 and
    ''' GENKEY_CREATE 512 lie above it and can be added to a type without changing it.
    ''' </summary>
    Public Const EPAS_HASH_TYPE_MASK As Integer = 255
    Public Const EPAS_CRYPT_DES As Integer = 0
    Public Const EPAS_CRYPT_TYPE_MASK As Integer = 255
    Public Const EPAS_GENKEY_ENCRYPT As Integer = 256
    Public Const EPAS_GENKEY_CREATE As Integer = 512
    Public Const EPAS_DES_ENCRYPT As Integer = 128
    Public Const EPAS_DES_DECRYPT As Integer = 64
    Public Const FT_SUCCESS As Integer = 0
    Public Const FT_CANNOT_OPEN_DRIVER As Integer = 1
    Public Const FT_INVALID_DRVR_VERSION As Integer = 2
    Public Const FT_INVALID_COMMAND As Integer = 3
    Public Const FT_ACCESS_DENIED As Integer = 4
    Public Const FT_ALREADY_ZERO As Integer = 5
    Public Const FT_UNIT_NOT_FOUND As Integer = 6
    Public Const FT_DEVICE_REMOVED As Integer = 7
    Public Const FT_COMMUNICATIONS_ERROR As Integer = 8
    Public Const FT_DIR_NOT_FOUND As Integer = 9
    Public Const FT_FILE_NOT_FOUND As Integer = 10
    Public Const FT_MEM_CORRUPT As Integer = 11
    Public Const FT_INTERNAL_HW_ERROR As Integer = 12
    Public Const FT_INVALID_RESP_SIZE As Integer = 13
    Public Const FT_PIN_EXPIRED As Integer = 14
    Public Const FT_ALREADY_EXISTS As Integer = 15
    Public Const FT_NOT_ENOUGH_MEMORY As Integer = 16
    Public Const FT_INVALID_PARAMETER As Integer = 17
    Public Const FT_INPUT_TOO_LONG As Integer = 19
    Public Const FT_INVALID_FILE_SELECTED As Integer = 20
    Public Const FT_DEVICE_IN_USE As Integer = 21
    Public Const FT_INVALID_API_VERSION As Integer = 22
    Public Const FT_TIME_OUT_ERROR As Integer = 23
    Public Const FT_ITEM_NOT_FOUND As Integer = 24
    Public Const FT_COMMAND_ABORTED As Integer = 25
    Public Const FT_INVALID_STATUS As Integer = 255

    ''' <summary>
    ''' ByValTStr with SizeConst 200 marshals s as a fixed 200-character buffer inside the structure
    ''' rather than as a pointer.
    ''' </summary>
    Public Structure MyType
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=200)> Dim s As String
    End Structure

    ''' <summary>
    ''' Parses hex text into bytes, two characters per byte with the first as the high nibble, so
    ''' "&amp;H1A" gives 26. The array is a reference, so the caller's array receives the bytes and
    ''' needs at least lSize elements.
    ''' </summary>
    Public Sub StringToHex(ByVal ByteArray() As Byte, ByVal str As String, ByVal lSize As Long)

        Dim i As Byte
        Dim T As String
        Dim j As Long

        ' All lSize bytes are zeroed first, so bytes past the end of the text stay 0.
        For j = 0 To lSize - 1
            ByteArray(j) = 0
        Next
        ' A leading &H is dropped and the rest upper-cased, so lower-case digits parse like
        ' upper-case ones.
        If Microsoft.VisualBasic.Left(str, 2) = "&H" Then
            T = UCase(Microsoft.VisualBasic.Right(str, Len(str) - 2))
        Else
            T = UCase(str)
        End If
        ' The loop stops after lSize bytes or when the text runs out, so digits beyond 2 × lSize
        ' are ignored.
        For j = 0 To lSize - 1
            If Len(T) = 0 Then Exit For
            i = Asc(T)
            ' This test accepts "A" to "F". Any character that is not hex adds 0 to its nibble.
            If i > Asc("@") And i < Asc("G") Then
                ByteArray(j) = i - Asc("A") + 10
            ElseIf (i > Asc("/") And i < Asc(":")) Then
                ByteArray(j) = i - Asc("0")
            End If
            ' Multiplying by &H10 moves the first digit into the high nibble, at most 15 × 16 =
            ' 240.
            ByteArray(j) = ByteArray(j) * &H10
            T = Microsoft.VisualBasic.Right(T, T.Length - 1)
            ' With an odd number of digits the last byte keeps only its high nibble, so "ABC"
            ' gives &HAB then &HC0.
            If Len(T) = 0 Then Exit For
            i = Asc(T)
            If i > Asc("@") And i < Asc("G") Then
                ByteArray(j) = i - Asc("A") + 10 + ByteArray(j)
            ElseIf (i > Asc("/") And i < Asc(":")) Then
                ByteArray(j) = i - Asc("0") + ByteArray(j)
            End If
            T = Microsoft.VisualBasic.Right(T, Len(T) - 1)
            If Len(T) = 0 Then Exit For
        Next

    End Sub
    ''' <summary>
    ''' Each row pairs a comparison label in Chinese, such as equals or contains, with a short code
    ''' starting Tj_.
    ''' </summary>
    Public mOp(,) As String = {{"等于", "Tj_e"}, {"不等于", "Tj_n"}, {"起始字符", "Tj_s"}, {"包含", "Tj_c"}, {"不包含", "Tj_k"}, {"小于", "Tj_l"}, {"大于", "Tj_g"}, {"小于或等于", "Tj_m"}, {"大于等于", "Tj_h"}}
    Public orgName As String
    Public UserName As String
    Public OrgID As String
    Public UserID As String
    Public UserType As String

    ''''''''''''''''''''''Web 服务 变量定义
    Public ws As webRefrece.Crm_Service
    ''' <summary>
    ''' One container shared by every proxy mGetWs builds, so cookies the service sets are sent
    ''' again on later calls.
    ''' </summary>
    Public Cookies As System.Net.CookieContainer
    Public webServiceUrl As Uri
    Public CurUserInfo As webRefrece.LoginResult

    '' webservices url
    Public mServerName As String = Crm_Ixlavel.DataAccess.mGlobals.mGetConfigure("WebUrl")
    ''' <summary>
    ''' This value, mServerName and SoPin are read from configuration when the module is first used.
    ''' </summary>
    Public AccessData As String = Microsoft.VisualBasic.Compatibility.VB6.GetPath() & "\" & Crm_Ixlavel.DataAccess.mGlobals.mGetConfigure("AccessDataBase")
    '' USB key 的管理员PIN
    Public SoPin As String = Crm_Ixlavel.DataAccess.mGlobals.mGetConfigure("SoPin")

    Public Sub mGetWs()
        Dim strip As String
        Try
            ' The proxy is built only once it is set up. If the lookup fails, ws is cleared, so the
            ' next call tries again.
            If ws Is Nothing Then
                ws = New webRefrece.Crm_Service
                ' The first resolved address goes into the URL. An empty address list or a failed
                ' lookup throws and reaches the handler below.
                Dim host As System.Net.IPHostEntry = Dns.GetHostByName(mServerName)
                If Not (host Is Nothing) Then
                    strip = host.AddressList(0).ToString()
                End If
                ws.Url = "http://" & strip & "/crm_server/crm_service.asmx"
                If Cookies Is Nothing Then
                    Cookies = New CookieContainer
                End If
                ws.CookieContainer = Cookies
            End If

        Catch ex As Exception
            ws = Nothing
            MsgBox("不能连接服务器！！！")
        End Try
    End Sub
    ''' <summary>
    ''' With the default "content" the string is exactly 200 characters: 7 characters, 1 null and
    ''' 200 - 8 = 192 asterisks.
    ''' </summary>
    Public Function mGetMemory(Optional ByVal mInitValue As String = "content") As MyType
        Dim builder As System.Text.StringBuilder
        builder = New System.Text.StringBuilder(mInitValue, 200)
        builder.Append(ControlChars.NullChar)
        ' Capacity is still 200 here when the text fits, so 192 asterisks are added whatever
        ' mInitValue is, and a 10-character value yields 203 characters.
        builder.Append("*"c, builder.Capacity - 8)
        mGetMemory.s = builder.ToString
    End Function
End Module
