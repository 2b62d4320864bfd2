' Stand-in for the CRM's web service Crm_Service, which cannot be had here: a console program
' serving mGetiperver, login, query and usbkey (only those) as SOAP 1.1, document/literal wrapped,
' at http://<Address>:<Port>/crm_server/crm_service.asmx, over its own SQLite data made from
' seed.sql at each start. mGetiperver gives this server's address for any organisation; login
' refuses an unknown one. Any other operation, or one that fails, gets a SOAP fault.
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports Mono.Data.Sqlite

Module CrmServer
    Const Ns As String = "http://tempuri.org/crm_server/Crm_Service"
    Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private mDb As SqliteConnection
    Private mAddress As String
    Private mPort As String

    Sub Main()
        mAddress = ConfigurationManager.AppSettings("Address")
        mPort = ConfigurationManager.AppSettings("Port")
        Dim dbFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.db")
        File.Delete(dbFile)
        mDb = New SqliteConnection("Data Source=" & dbFile)
        mDb.Open()
        Using cmd As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.sql")), mDb)
            cmd.ExecuteNonQuery()
        End Using
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://" & mAddress & ":" & mPort & "/crm_server/")
        listener.Start()
        Console.WriteLine("CRM web service stand-in on http://" & mAddress & ":" & mPort & "/crm_server/crm_service.asmx")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Serve(context)
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
        Loop
    End Sub

    Private Sub Serve(ByVal context As HttpListenerContext)
        Dim request As New XmlDocument
        request.Load(context.Request.InputStream)
        Dim body As XmlElement = CType(request.GetElementsByTagName("Body", SoapNs)(0), XmlElement)
        Dim call1 As XmlElement = CType(body.FirstChild, XmlElement)
        Dim status As Integer = 500
        Dim output As MemoryStream
        If call1.NamespaceURI = Ns AndAlso {"mGetiperver", "login", "query", "usbkey"}.Contains(call1.LocalName) Then
            Try
                output = Envelope(Sub(w) Answer(w, call1))
                status = 200
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
                output = Fault("soap:Server", ex.Message)
            End Try
        Else
            output = Fault("soap:Client", "Unknown operation " & call1.LocalName)
        End If
        context.Response.StatusCode = status
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.OutputStream.Write(output.ToArray(), 0, CInt(output.Length))
        context.Response.Close()
    End Sub

    ''' <summary>
    ''' Writes the operation's response; throws where the operation fails.
    ''' </summary>
    Private Sub Answer(ByVal w As XmlWriter, ByVal call1 As XmlElement)
        w.WriteStartElement(call1.LocalName & "Response", Ns)
        w.WriteStartElement(call1.LocalName & "Result", Ns)
        Select Case call1.LocalName
            Case "mGetiperver"
                w.WriteString(mAddress & If(mPort = "80", "", ":" & mPort))
            Case "login"
                Login(w, Arg(call1, "orgname"), Arg(call1, "username"), Arg(call1, "password"))
            Case "query"
                Dim ds As New DataSet
                Using adapter As New SqliteDataAdapter(Arg(call1, "queryString"), mDb)
                    adapter.Fill(ds, "result")
                End Using
                CType(ds, Xml.Serialization.IXmlSerializable).WriteXml(w)
            Case "usbkey"
                Dim count As Integer
                Using cmd As SqliteCommand = Command("update crm_yh set usbkey=@p0 where id=@p1 and orgid=@p2", Arg(call1, "key"), Arg(call1, "userid"), Arg(call1, "orgid"))
                    count = cmd.ExecuteNonQuery()
                End Using
                w.WriteString(If(count = 0, "failed", "ok"))
        End Select
    End Sub

    ''' <summary>
    ''' The envelope with a SOAP fault; its detail tells the proxy that the body, not a header, failed.
    ''' </summary>
    Private Function Fault(ByVal code As String, ByVal message As String) As MemoryStream
        Return Envelope(Sub(w)
                            w.WriteStartElement("soap", "Fault", SoapNs)
                            w.WriteElementString("faultcode", code)
                            w.WriteElementString("faultstring", message)
                            w.WriteElementString("detail", "")
                        End Sub)
    End Function

    ''' <summary>
    ''' A SOAP envelope whose body the given writer fills.
    ''' </summary>
    Private Function Envelope(ByVal body As Action(Of XmlWriter)) As MemoryStream
        Dim output As New MemoryStream
        Dim w As XmlWriter = XmlWriter.Create(output, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
        w.WriteStartElement("soap", "Envelope", SoapNs)
        w.WriteStartElement("Body", SoapNs)
        body(w)
        w.WriteEndDocument()
        w.Flush()
        Return output
    End Function

    ''' <summary>
    ''' A LoginResult: userID is the account's id, or empty for a wrong organisation, name or password.
    ''' </summary>
    Private Sub Login(ByVal w As XmlWriter, ByVal orgName As String, ByVal userName As String, ByVal password As String)
        Using cmd As SqliteCommand = Command("select crm_yh.id, org.id, crm_qm, usertype from crm_yh join org on org.id=crm_yh.orgid where org.name=@p0 and crm_yhname=@p1 and password=@p2", orgName, userName, password)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                If Not r.Read() Then
                    w.WriteElementString("userID", Ns, "")
                    Exit Sub
                End If
                w.WriteElementString("userID", Ns, r(0).ToString())
                w.WriteStartElement("userInfo", Ns)
                w.WriteElementString("organizationName", Ns, orgName)
                w.WriteElementString("organizationId", Ns, r(1).ToString())
                w.WriteElementString("userID", Ns, r(0).ToString())
                w.WriteElementString("userFullName", Ns, r(2).ToString())
                w.WriteElementString("userType", Ns, r(3).ToString())
                w.WriteEndElement()
            End Using
        End Using
    End Sub

    Private Function Arg(ByVal call1 As XmlElement, ByVal name As String) As String
        Dim e As XmlNodeList = call1.GetElementsByTagName(name, Ns)
        If e.Count = 0 Then Return ""
        Return e(0).InnerText
    End Function

    ''' <summary>
    ''' A command on the stand-in's data with values for @p0, @p1, ...
    ''' </summary>
    Private Function Command(ByVal sql As String, ByVal ParamArray values As String()) As SqliteCommand
        Dim cmd As New SqliteCommand(sql, mDb)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

End Module
