' Shared helpers for web pages: select a dropdown entry by its value, fetch a zero-padded code for
' an organization, table and field through a stored procedure call, and read a host's DNS aliases.
Imports System.Net
Imports System.Web
Imports System.Web.UI.WebControls
Public Class CommonClass
    ''' <summary>
    ''' Selects the first item whose Value equals mValue exactly; if nothing matches, the current
    ''' selection is left unchanged.
    ''' </summary>
    Public Shared Sub mSetSelect(ByRef mCom As DropDownList, ByVal mValue As String)
        Dim i As Integer
        For i = 0 To mCom.Items.Count - 1
            If mCom.Items(i).Value = mValue Then
                mCom.SelectedIndex = i
                Exit For
            End If
        Next i
    End Sub
    Public Shared Function mGetBM(ByVal mOrgID As String, ByVal tablename As String, ByVal fieldname As String) As String
        Dim mKey, mValue As String
        Dim mSQlclass As New mExeSQL
        mSQlclass.mSqlini("-1")
        Dim mSqlStr As String
        ' Single quotes in each argument are doubled so values stay inside their quoted literals,
        ' e.g. a'b becomes 'a''b'.
        mSqlStr = "Crm_Get_FieldBm '" & Replace(mOrgID, "'", "''") & "'"
        mSqlStr = mSqlStr & ",'" & Replace(tablename, "'", "''") & "','" & Replace(fieldname, "'", "''") & "'"
        mSQlclass.mSqlStr = mSqlStr
        mSQlclass.mSqlExe(mKey, mValue)
        ' Left-pads with zeros to at least six characters, e.g. 42 becomes 000042; longer values
        ' are kept whole.
        mValue = mValue.PadLeft(6, CChar("0"))

        mSQlclass.mSqlClose()
        Return mValue
    End Function
End Class
Public Class ClsNet
    Public Sub DisplayHostName(ByVal hostName As String, _
    ByRef malias() As String)
        Try
            Dim host As IPHostEntry
            ' If the lookup throws, the exception is caught and malias keeps whatever the caller
            ' passed in.
            host = Dns.GetHostByName(hostName)
            Dim hostIPs() As IPAddress
            hostIPs = host.AddressList
            malias = host.Aliases
        Catch exp As Exception

        End Try
    End Sub
End Class
