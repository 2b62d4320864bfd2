' Acts as a SOAP client for an ASP.NET web service. Crm_Service inherits SoapHttpClientProtocol,
' and each remote operation appears as a blocking method plus a Begin/End pair for the
' asynchronous pattern. Every call packs its arguments into an Object array in parameter order and
' hands it, with the operation name, to Invoke or BeginInvoke. It then casts the first element of
' the reply array to the declared result type. The remaining classes are data shapes that
' XmlSerializer maps to and from message bodies, nested as LoginResult holding GetUserInfoResult,
' DescribeSObjectResult holding Field, and sObject holding sobjectField.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace webRefrece

    ''' <summary>
    ''' The binding name and namespace here, together with the action and namespace strings on each
    ''' method, must match what the service publishes. If any of them differs, the server cannot
    ''' route the request. DebuggerStepThrough makes the debugger step over these wrappers into the
    ''' calling code.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Crm_ServiceSoap", [Namespace]:="http://tempuri.org/crm_server/Crm_Service"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class Crm_Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The only state kept between calls is what the base protocol object holds, such as Url,
        ''' Timeout and Credentials.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The default endpoint is the local machine. To reach another server, assign Url after
            ' construction and before the first call, because every Invoke reads it at send time.
            Me.Url = "http://localhost/crm_server/Crm_Service.asmx"
        End Sub

        ''' <summary>
        ''' Document/literal wrapped means the arguments travel as child elements of a wrapper
        ''' element named after the operation. The namespaces given here qualify both that request
        ''' wrapper and the response wrapper.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/delete", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function delete(ByVal IDA() As String, ByVal objectname As String) As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> DeleteResult()
            ' Invoke blocks until the reply arrives and throws if the server returns a SOAP fault.
            ' results(0) holds the unwrapped return value, which here is an array of DeleteResult.
            Dim results() As Object = Me.Invoke("delete", New Object() {IDA, objectname})
            Return CType(results(0),DeleteResult())
        End Function

        ''' <summary>
        ''' This only starts the request. The caller must later pass the returned IAsyncResult to
        ''' Enddelete to obtain the result or the exception the call raised.
        ''' </summary>
        Public Function Begindelete(ByVal IDA() As String, ByVal objectname As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("delete", New Object() {IDA, objectname}, callback, asyncState)
        End Function

        ''' <summary>
        ''' EndInvoke waits if the call has not finished yet, then yields the same reply array the
        ''' blocking Invoke would have produced.
        ''' </summary>
        Public Function Enddelete(ByVal asyncResult As System.IAsyncResult) As DeleteResult()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),DeleteResult())
        End Function

        ''' <summary>
        ''' Because IsNullable is false on the array items, a Nothing entry in sObjects is left out
        ''' of the message rather than sent as a nil element. The server then sees fewer records
        ''' than the array length.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/create", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function create(<System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByVal sObjects() As sObject) As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> SaveResult()
            ' The whole array goes in one request, so the SaveResult array that comes back is the
            ' server's answer for the batch.
            Dim results() As Object = Me.Invoke("create", New Object() {sObjects})
            Return CType(results(0),SaveResult())
        End Function

        Public Function Begincreate(ByVal sObjects() As sObject, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("create", New Object() {sObjects}, callback, asyncState)
        End Function

        Public Function Endcreate(ByVal asyncResult As System.IAsyncResult) As SaveResult()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),SaveResult())
        End Function

        ''' <summary>
        ''' update has the same message shape as create: the same sObject array in and SaveResult
        ''' array out. Only the operation name and action string differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/update", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function update(<System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByVal sObjects() As sObject) As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> SaveResult()
            Dim results() As Object = Me.Invoke("update", New Object() {sObjects})
            Return CType(results(0),SaveResult())
        End Function

        Public Function Beginupdate(ByVal sObjects() As sObject, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("update", New Object() {sObjects}, callback, asyncState)
        End Function

        Public Function Endupdate(ByVal asyncResult As System.IAsyncResult) As SaveResult()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),SaveResult())
        End Function

        ''' <summary>
        ''' describeGlobal takes no arguments, so its request wrapper element is empty.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/describeGlobal", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function describeGlobal() As DescribeGlobalResult
            ' New Object(-1) {} is a zero-length array, which matches the operation's empty
            ' parameter list.
            Dim results() As Object = Me.Invoke("describeGlobal", New Object(-1) {})
            Return CType(results(0),DescribeGlobalResult)
        End Function

        Public Function BegindescribeGlobal(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("describeGlobal", New Object(-1) {}, callback, asyncState)
        End Function

        Public Function EnddescribeGlobal(ByVal asyncResult As System.IAsyncResult) As DescribeGlobalResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),DescribeGlobalResult)
        End Function

        ''' <summary>
        ''' The single string argument is sent as the sObjectType element. The reply is deserialized
        ''' into a DescribeSObjectResult together with its Field array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/describeSObject", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function describeSObject(ByVal sObjectType As String) As DescribeSObjectResult
            Dim results() As Object = Me.Invoke("describeSObject", New Object() {sObjectType})
            Return CType(results(0),DescribeSObjectResult)
        End Function

        Public Function BegindescribeSObject(ByVal sObjectType As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("describeSObject", New Object() {sObjectType}, callback, asyncState)
        End Function

        Public Function EnddescribeSObject(ByVal asyncResult As System.IAsyncResult) As DescribeSObjectResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),DescribeSObjectResult)
        End Function

        ''' <summary>
        ''' All three parameters are ByRef, so their values are sent to the server and the reply's
        ''' three values are written back into the caller's variables. Outputs come back
        ''' positionally, as results(0) to results(2) in declaration order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/Crm_FindLxr", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Crm_FindLxr(ByRef mtel As String, ByRef mret As String, ByRef mpid As String)
            Dim results() As Object = Me.Invoke("Crm_FindLxr", New Object() {mtel, mret, mpid})
            mtel = CType(results(0),String)
            mret = CType(results(1),String)
            mpid = CType(results(2),String)
        End Sub

        ''' <summary>
        ''' The Begin form takes the three strings ByVal, so the caller's variables are not changed
        ''' here. The updated values are available only through the ByRef parameters of
        ''' EndCrm_FindLxr.
        ''' </summary>
        Public Function BeginCrm_FindLxr(ByVal mtel As String, ByVal mret As String, ByVal mpid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Crm_FindLxr", New Object() {mtel, mret, mpid}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Each output parameter is overwritten with the matching element of the reply. A value
        ''' missing from the reply leaves that parameter as Nothing.
        ''' </summary>
        Public Sub EndCrm_FindLxr(ByVal asyncResult As System.IAsyncResult, ByRef mtel As String, ByRef mret As String, ByRef mpid As String)
            Dim results() As Object = Me.EndInvoke(asyncResult)
            mtel = CType(results(0),String)
            mret = CType(results(1),String)
            mpid = CType(results(2),String)
        End Sub

        ''' <summary>
        ''' The reply carries a DataSet, which is rebuilt on the client as a System.Data.DataSet.
        ''' The caller reads its tables and rows directly, with no result class in between.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/query", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function query(ByVal queryString As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("query", New Object() {queryString})
            Return CType(results(0),System.Data.DataSet)
        End Function

        Public Function Beginquery(ByVal queryString As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("query", New Object() {queryString}, callback, asyncState)
        End Function

        Public Function Endquery(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function

        ''' <summary>
        ''' orgname, username and password are sent as ordinary body elements of the request. The
        ''' returned LoginResult carries sessionID and userInfo, but nothing in this class stores
        ''' them or attaches them to later calls.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/login", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function login(ByVal orgname As String, ByVal username As String, ByVal password As String) As LoginResult
            Dim results() As Object = Me.Invoke("login", New Object() {orgname, username, password})
            Return CType(results(0),LoginResult)
        End Function

        Public Function Beginlogin(ByVal orgname As String, ByVal username As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("login", New Object() {orgname, username, password}, callback, asyncState)
        End Function

        Public Function Endlogin(ByVal asyncResult As System.IAsyncResult) As LoginResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),LoginResult)
        End Function

        ''' <summary>
        ''' The three strings are sent in this order, and the single string reply is returned
        ''' unchanged.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/usbkey", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function usbkey(ByVal orgid As String, ByVal userid As String, ByVal key As String) As String
            Dim results() As Object = Me.Invoke("usbkey", New Object() {orgid, userid, key})
            Return CType(results(0),String)
        End Function

        Public Function Beginusbkey(ByVal orgid As String, ByVal userid As String, ByVal key As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("usbkey", New Object() {orgid, userid, key}, callback, asyncState)
        End Function

        Public Function Endusbkey(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Sends one string and returns the service's string reply as is.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/mGetiperver", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", ResponseNamespace:="http://tempuri.org/crm_server/Crm_Service", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mGetiperver(ByVal OrgName As String) As String
            Dim results() As Object = Me.Invoke("mGetiperver", New Object() {OrgName})
            Return CType(results(0),String)
        End Function

        Public Function BeginmGetiperver(ByVal OrgName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("mGetiperver", New Object() {OrgName}, callback, asyncState)
        End Function

        Public Function EndmGetiperver(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' OneWay=true means no response body is read: Invoke returns once the request is accepted.
        ''' Faults raised later by the server's processing do not reach the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/Crm_UpdateAllFullText", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", OneWay:=true, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Crm_UpdateAllFullText(ByVal OrgID As String, ByVal Userid As String, ByVal Usertype As String)
            ' No result is read from Invoke, because a one-way operation produces no reply values.
            Me.Invoke("Crm_UpdateAllFullText", New Object() {OrgID, Userid, Usertype})
        End Sub

        Public Function BeginCrm_UpdateAllFullText(ByVal OrgID As String, ByVal Userid As String, ByVal Usertype As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Crm_UpdateAllFullText", New Object() {OrgID, Userid, Usertype}, callback, asyncState)
        End Function

        ''' <summary>
        ''' EndInvoke here only completes the asynchronous request. There is no return value to
        ''' cast.
        ''' </summary>
        Public Sub EndCrm_UpdateAllFullText(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Also one-way, so the call neither waits for nor reports the outcome of the server's
        ''' work. The Boolean isrelate is serialized as an XML boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/crm_server/Crm_Service/Crm_UpdateFullText", RequestNamespace:="http://tempuri.org/crm_server/Crm_Service", OneWay:=true, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Crm_UpdateFullText(ByVal OrgID As String, ByVal Userid As String, ByVal Usertype As String, ByVal mtabname As String, ByVal mtabid As String, ByVal isrelate As Boolean)
            Me.Invoke("Crm_UpdateFullText", New Object() {OrgID, Userid, Usertype, mtabname, mtabid, isrelate})
        End Sub

        Public Function BeginCrm_UpdateFullText(ByVal OrgID As String, ByVal Userid As String, ByVal Usertype As String, ByVal mtabname As String, ByVal mtabid As String, ByVal isrelate As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Crm_UpdateFullText", New Object() {OrgID, Userid, Usertype, mtabname, mtabid, isrelate}, callback, asyncState)
        End Function

        Public Sub EndCrm_UpdateFullText(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
    End Class

    ''' <summary>
    ''' XmlSerializer maps each public field to an element of the same name. Renaming a field, or
    ''' changing its type, breaks deserialization of the server's reply.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class DeleteResult

        Public success As Boolean

        ''' <summary>
        ''' ID is an Integer here while sObject.ID is a String, so callers convert between them when
        ''' matching results to records.
        ''' </summary>
        Public ID As Integer

        ''' <summary>
        ''' When the reply has no errors element, the array stays Nothing rather than becoming an
        ''' empty array. Check it before indexing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public errors() As Errors
    End Class

    ''' <summary>
    ''' One entry in the errors list of a SaveResult or DeleteResult. It pairs an integer StatusCode
    ''' with a text message.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class Errors

        Public StatusCode As Integer

        Public message As String
    End Class

    ''' <summary>
    ''' Reached only through LoginResult.userInfo. Every field is a String, so absent elements leave
    ''' Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class GetUserInfoResult

        Public organizationName As String

        Public organizationId As String

        Public userID As String

        Public userEmail As String

        Public userFullName As String

        Public userType As String

        Public JsID As String

        Public UserChildJSUserID As String
    End Class

    ''' <summary>
    ''' Returned by login. Value-type fields default to False, and reference-type fields to Nothing,
    ''' when the reply omits their elements.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class LoginResult

        Public passwordExpired As Boolean

        Public serverUrl As String

        Public sessionID As String

        Public userID As String

        Public userInfo As GetUserInfoResult
    End Class

    ''' <summary>
    ''' One entry of DescribeSObjectResult.fields. Boolean and Integer fields read as False and 0
    ''' when the element is absent, which cannot be told apart from an explicit False or 0.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class Field

        ''' <summary>
        ''' Kept as a String, so callers must parse it themselves before using it as a number.
        ''' </summary>
        Public zdlength As String

        Public numdot As String

        Public label As String

        Public nameField As String

        Public description As String

        Public areaName As String

        Public label2 As String

        Public editLocation As String

        Public viewLocation As String

        Public type As String

        Public createable As Boolean

        Public autonumber As Boolean

        Public updateable As Boolean

        Public custom As Boolean

        Public selectable As Boolean

        Public restrictedPicklist As Boolean

        Public referenceTo As Boolean

        Public filterable As Boolean

        Public ismust As Boolean

        Public view_visibility As Boolean

        Public edit_visibility As Boolean

        ''' <summary>
        ''' showWidth is an Integer and defaults to 0 when the reply omits it.
        ''' </summary>
        Public showWidth As Integer

        ''' <summary>
        ''' This array has no XmlArrayItem attribute, so its items use the serializer's default item
        ''' element name for strings.
        ''' </summary>
        Public picklistValues() As String

        Public picklistSort As Boolean

        Public picklistFirst As Boolean

        Public relatetable As String

        Public relatezd As String

        Public masterzd As String
    End Class

    ''' <summary>
    ''' Returned by describeSObject. fields carries the per-field metadata, and the Boolean flags
    ''' cover the object as a whole.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class DescribeSObjectResult

        Public label As String

        ''' <summary>
        ''' Null items are omitted from this array on the wire, so its length equals the number of
        ''' Field elements actually present.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public fields() As Field

        Public name As String

        Public custom As Boolean

        Public createable As Boolean

        Public deletable As Boolean

        Public queryable As Boolean

        Public updateable As Boolean
    End Class

    ''' <summary>
    ''' Returned by describeGlobal. maxBatchSize defaults to 0 if the reply omits it, so a caller
    ''' that splits batches by it must handle that case.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class DescribeGlobalResult

        Public encoding As String

        Public maxBatchSize As Integer

        ''' <summary>
        ''' types and ctypes are plain string arrays whose item elements carry the default string
        ''' name.
        ''' </summary>
        Public types() As String

        Public ctypes() As String
    End Class

    ''' <summary>
    ''' Returned by create and update. It has the same shape as DeleteResult, so code reading
    ''' success, ID and errors can treat both alike.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class SaveResult

        Public success As Boolean

        Public ID As Integer

        <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public errors() As Errors
    End Class

    ''' <summary>
    ''' All three members are Strings, so every value is sent as text. fieldtype travels beside the
    ''' value for the server to interpret.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class sobjectField

        Public fieldname As String

        Public fieldvalue As String

        Public fieldtype As String
    End Class

    ''' <summary>
    ''' The record shape passed to create and update. ObjectName selects the target, and fields
    ''' lists name, value and type triples.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/crm_server/Crm_Service")>  _
    Public Class sObject

        ''' <summary>
        ''' ID is a String, unlike the Integer ID in SaveResult and DeleteResult.
        ''' </summary>
        Public ID As String

        Public ObjectName As String

        ''' <summary>
        ''' As elsewhere, Nothing entries in fields are dropped from the message rather than sent as
        ''' nil elements.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public fields() As sobjectField
    End Class

End Namespace
