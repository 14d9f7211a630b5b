' Exposes SQL Server CLR stored procedures: one hands a file name and two flags to a Datanorm
' object, and two log in to or send messages through a SOAP gateway. Both gateway procedures
' follow the same sequence. They save the process-wide certificate validation callback and install
' ValidateCertificate. Then they build a SmsGatewayClient with its endpoint and NTLM credentials,
' make the call, and put the saved callback back. The proxy packs the arguments into an object
' array for the SOAP runtime and unpacks the ByRef outputs from fixed positions of the returned
' array. The enum and classes in the region describe items that may appear in the returned result
' stream.
Imports System.Net
Imports System.Net.Security
Imports System.Data.SqlTypes
Imports Microsoft.SqlServer.Server

''' <summary>
''' Holds only shared procedures. Each one marked SqlProcedure is registered as a stored procedure,
''' and SQL Server passes OUTPUT parameters through the ByRef arguments.
''' </summary>
Public Class BrinoTec

    <SqlProcedure()> _
    Public Shared Sub NETDatanormEinlesen(ByVal DateiName As String, ByVal Truncate As Boolean, ByVal CheckOnly As Boolean)
        ' Both flags are assigned before Einlesen is called, so they are already in place when the
        ' file is read. The object lives only for this one call.
        Dim D As New Datanorm

        D.CheckOnly = CheckOnly
        D.Truncate = Truncate
        D.Einlesen(DateiName)
    End Sub

    ''' <summary>
    ''' login beim SMSChannel und übergabe der UserID
    ''' </summary>
    <SqlProcedure()> _
    Public Shared Sub SMS_Login(ByVal Username As String, ByVal Password As String, ByRef UserID As SqlInt32)
        ' ServerCertificateValidationCallback is shared by every connection in the process. The
        ' current handler is kept here so it can be put back once the gateway call returns.
        Dim ZertValidate As RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback
        ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf ValidateCertificate)
        ' A new proxy is built for each call. Its constructor sets a default endpoint, which the
        ' next line replaces.
        Dim ws As New SmsGatewayClient
        ws.Url = "https://sms.example/sql"
        Dim cred As New NetworkCredential
        cred.UserName = "soap"
        cred.Password = "PASSWORD_PLACEHOLDER"
        ' CredentialCache hands out cred only for requests whose URI starts with this prefix and
        ' only when the server asks for NTLM. ws.Url lies under that prefix, so the call can
        ' authenticate.
        Dim CredCache As New CredentialCache
        CredCache.Add(New Uri("https://sms.example"), "NTLM", cred)
        ws.Credentials = CredCache

        ' UserID is ByRef both here and in the proxy, so the value the gateway returns flows
        ' straight into the procedure's OUTPUT parameter. The String arguments widen implicitly to
        ' SqlString, and the result-stream array the proxy returns is discarded.
        ws.SMS_Login(Username, Password, UserID)
        ServicePointManager.ServerCertificateValidationCallback = ZertValidate
    End Sub
    ''' <summary>
    ''' übergeben der parameter und zurückgabe, ob die übermittlung geklappt hat
    ''' </summary>
    <SqlProcedure()> _
    Public Shared Sub SMS_Send(ByVal Username As String, ByVal Password As String, ByVal TelefonNr As String, ByVal SenderNr As String, ByVal Nachricht As String, ByRef rc As SqlInt32, ByRef FehlerTxt As SqlString)
        Dim ZertValidate As RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback
        ' Uses the same save, swap and restore of the process-wide certificate callback as
        ' SMS_Login.
        ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf ValidateCertificate)
        Dim ws As New SmsGatewayClient
        ws.Url = "https://sms.example/sql"
        Dim cred As New NetworkCredential
        cred.UserName = "soap"
        cred.Password = "PASSWORD_PLACEHOLDER"
        Dim CredCache As New CredentialCache
        CredCache.Add(New Uri("https://sms.example"), "NTLM", cred)
        ws.Credentials = CredCache

        ' The proxy fills rc and FehlerTxt from positions 1 and 2 of its result array, and they
        ' reach the caller as OUTPUT parameters. The returned result stream is dropped.
        ws.SMS_Send(Username, Password, TelefonNr, SenderNr, Nachricht, rc, FehlerTxt)
        ServicePointManager.ServerCertificateValidationCallback = ZertValidate
    End Sub

    ''' <summary>
    ''' Matches the RemoteCertificateValidationCallback signature. It ignores sender, certificate
    ''' and chain and decides only on the error flags the framework has already computed, so a name
    ''' mismatch, an unavailable certificate or a chain error each rejects the connection.
    ''' </summary>
    Private Shared Function ValidateCertificate( _
        ByVal sender As Object, _
        ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
        ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, _
        ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) _
            As Boolean
        ' Callback, das bei der Authentifizierung aufgerufen wird
        ' nur gültige Zertifikate werden akzeptiert
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function
End Class

#Region " Sql XML Serialization Classes"
''' <summary>
''' XmlSerializer writes and reads these members by name, so renaming one changes which XML values
''' are accepted.
''' </summary>
<System.Serializable(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42")> _
Public Enum SqlTransactionType

    Begin

    Commit

    Rollback

    EnlistDTC

    Defect
End Enum

''' <summary>
''' Carries one server message from the result stream. XmlSerializer maps each public read/write
''' property to an element of the same name in the given namespace.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlMessage"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class SqlMessage
    Private classField As Integer
    Private lineNumberField As Integer
    Private messageField As String
    Private numberField As Integer
    Private procedureField As String
    Private serverField As String
    Private sourceField As String
    Private stateField As Integer
    ''' <summary>
    ''' The brackets let the reserved word Class serve as the property name, and the serialized
    ''' element is still named Class.
    ''' </summary>
    Public Property [Class]() As Integer
        Get
            Return Me.classField
        End Get
        Set(ByVal value As Integer)
            Me.classField = value
        End Set
    End Property
    Public Property LineNumber() As Integer
        Get
            Return Me.lineNumberField
        End Get
        Set(ByVal value As Integer)
            Me.lineNumberField = value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return Me.messageField
        End Get
        Set(ByVal value As String)
            Me.messageField = value
        End Set
    End Property
    Public Property Number() As Integer
        Get
            Return Me.numberField
        End Get
        Set(ByVal value As Integer)
            Me.numberField = value
        End Set
    End Property
    Public Property Procedure() As String
        Get
            Return Me.procedureField
        End Get
        Set(ByVal value As String)
            Me.procedureField = value
        End Set
    End Property
    Public Property Server() As String
        Get
            Return Me.serverField
        End Get
        Set(ByVal value As String)
            Me.serverField = value
        End Set
    End Property
    Public Property Source() As String
        Get
            Return Me.sourceField
        End Get
        Set(ByVal value As String)
            Me.sourceField = value
        End Set
    End Property
    Public Property State() As Integer
        Get
            Return Me.stateField
        End Get
        Set(ByVal value As Integer)
            Me.stateField = value
        End Set
    End Property
End Class

''' <summary>
''' Represents the transaction item of the result stream: a kind from SqlTransactionType plus an
''' opaque descriptor.
''' </summary>
<System.Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlTransaction")> _
Public Class SqlTransaction
    Private descriptorField() As Byte
    Private typeField As SqlTransactionType
    ''' <summary>
    ''' The descriptor travels as base64 text in the XML and is decoded back to bytes on reading.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> _
    Public Property Descriptor() As Byte()
        Get
            Return Me.descriptorField
        End Get
        Set(ByVal value() As Byte)
            Me.descriptorField = value
        End Set
    End Property
    Public Property Type() As SqlTransactionType
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As SqlTransactionType)
            Me.typeField = value
        End Set
    End Property
End Class

<System.Serializable(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlRowCount"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class SqlRowCount
    ''' <summary>
    ''' Count is a Long, so row counts beyond the Int32 range still deserialize.
    ''' </summary>
    Private countField As Long
    Public Property Count() As Long
        Get
            Return Me.countField
        End Get
        Set(ByVal value As Long)
            Me.countField = value
        End Set
    End Property
End Class
#End Region

''' <summary>
''' Acts as the proxy for the gateway's SOAP binding. Each operation has a synchronous method plus a
''' Begin/End pair, and all of them go through Invoke, BeginInvoke and EndInvoke of
''' SoapHttpClientProtocol.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Web.Services.WebServiceBindingAttribute(Name:="evrovanSoap", [Namespace]:="http://sms.example/sql")> _
Public Class SmsGatewayClient
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    ''' <summary>
    ''' This flag is True once UseDefaultCredentials counts as chosen by the caller. While it is
    ''' False, moving Url away from a local endpoint turns default credentials off.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean

    Public Sub New()
        MyBase.New()
        ' Default endpoint; SMS_Login and SMS_Send in BrinoTec replace it before any call.
        Me.Url = "https://sqlhost.example/sql"
        ' For a local endpoint, default credentials are switched on. Because the shadowing setter
        ' marks that as explicit, the flag is reset afterwards so a later Url change can undo it.
        ' Any other endpoint sets the flag to True at once, and later Url changes then never touch
        ' UseDefaultCredentials. The default host here is not localhost, so the Else branch runs.
        If (Me.IsLocalFileSystemWebService(Me.Url) = True) Then
            Me.UseDefaultCredentials = True
            Me.useDefaultCredentialsSetExplicitly = False
        Else
            Me.useDefaultCredentialsSetExplicitly = True
        End If
    End Sub

    ''' <summary>
    ''' This property uses Shadows, not Overrides. The credential logic therefore runs only when Url
    ''' is set through a SmsGatewayClient reference, not through a SoapHttpClientProtocol reference.
    ''' </summary>
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set(ByVal value As String)
            If (Me.IsLocalFileSystemWebService(MyBase.Url) = True _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = False) _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = False)) Then
                MyBase.UseDefaultCredentials = False
            End If
            MyBase.Url = value
        End Set
    End Property

    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set(ByVal value As Boolean)
            ' Every set through this property, even to the current value, marks the choice as
            ' explicit.
            MyBase.UseDefaultCredentials = value
            Me.useDefaultCredentialsSetExplicitly = True
        End Set
    End Property

    ''' <summary>
    ''' The binding is document/literal wrapped: the parameters travel as child elements of one
    ''' SMS_Login element in the request namespace. The return type lists every element the result
    ''' stream may contain, each mapped to the .NET type it deserializes into.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sms.example/sqlSMS_Login", RequestNamespace:="http://sms.example/sql", ResponseNamespace:="http://sms.example/sql", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function SMS_Login(<System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal Username As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal Password As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByRef UserID As System.Data.SqlTypes.SqlInt32) As <System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlTransaction), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute("SqlRowSet", GetType(System.Data.DataSet), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlRowCount), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute("SqlXml", GetType(System.Xml.XmlNode), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlMessage), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute("SqlResultCode", GetType(Integer), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False)> Object()
        ' Invoke returns the return value at index 0, followed by the ByRef parameters in
        ' declaration order, so UserID is at index 1. The current UserID is also sent as an input.
        Dim results() As Object = Me.Invoke("SMS_Login", New Object() {Username, Password, UserID})
        UserID = CType(results(1), System.Data.SqlTypes.SqlInt32)
        Return CType(results(0), Object())
    End Function

    Public Function BeginSMS_Login(ByVal Username As System.Data.SqlTypes.SqlString, ByVal Password As System.Data.SqlTypes.SqlString, ByVal UserID As System.Data.SqlTypes.SqlInt32, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The ByRef parameters go in as plain inputs here. EndSMS_Login must be called with the
        ' returned IAsyncResult to receive UserID.
        Return Me.BeginInvoke("SMS_Login", New Object() {Username, Password, UserID}, callback, asyncState)
    End Function

    Public Function EndSMS_Login(ByVal asyncResult As System.IAsyncResult, ByRef UserID As System.Data.SqlTypes.SqlInt32) As Object()
        ' EndInvoke returns its array in the same layout as Invoke, so these indexes must stay in
        ' step with the synchronous method.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        UserID = CType(results(1), System.Data.SqlTypes.SqlInt32)
        Return CType(results(0), Object())
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sms.example/sqlSMS_Send", RequestNamespace:="http://sms.example/sql", ResponseNamespace:="http://sms.example/sql", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function SMS_Send(<System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal Username As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal Password As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal TelefonNr As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal SenderNr As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal Nachricht As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByRef rc As System.Data.SqlTypes.SqlInt32, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByRef FehlerTxt As System.Data.SqlTypes.SqlString) As <System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlMessage), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute("SqlXml", GetType(System.Xml.XmlNode), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlRowCount), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute("SqlRowSet", GetType(System.Data.DataSet), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlTransaction), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute("SqlResultCode", GetType(Integer), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False)> Object()
        ' Index 0 holds the result stream, 1 holds rc and 2 holds FehlerTxt, following the order
        ' of the ByRef parameters in the declaration.
        Dim results() As Object = Me.Invoke("SMS_Send", New Object() {Username, Password, TelefonNr, SenderNr, Nachricht, rc, FehlerTxt})
        rc = CType(results(1), System.Data.SqlTypes.SqlInt32)
        FehlerTxt = CType(results(2), System.Data.SqlTypes.SqlString)
        Return CType(results(0), Object())
    End Function

    Public Function BeginSMS_Send(ByVal Username As System.Data.SqlTypes.SqlString, ByVal Password As System.Data.SqlTypes.SqlString, ByVal TelefonNr As System.Data.SqlTypes.SqlString, ByVal SenderNr As System.Data.SqlTypes.SqlString, ByVal Nachricht As System.Data.SqlTypes.SqlString, ByVal rc As System.Data.SqlTypes.SqlInt32, ByVal FehlerTxt As System.Data.SqlTypes.SqlString, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The outputs rc and FehlerTxt come back only through EndSMS_Send.
        Return Me.BeginInvoke("SMS_Send", New Object() {Username, Password, TelefonNr, SenderNr, Nachricht, rc, FehlerTxt}, callback, asyncState)
    End Function

    Public Function EndSMS_Send(ByVal asyncResult As System.IAsyncResult, ByRef rc As System.Data.SqlTypes.SqlInt32, ByRef FehlerTxt As System.Data.SqlTypes.SqlString) As Object()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        rc = CType(results(1), System.Data.SqlTypes.SqlInt32)
        FehlerTxt = CType(results(2), System.Data.SqlTypes.SqlString)
        Return CType(results(0), Object())
    End Function

    ''' <summary>
    ''' Unlike login and send, this operation returns four outputs: AnzGesendet, AnzGuthaben, rc and
    ''' FehlerTxt, at indexes 1 to 4 of the result array.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sms.example/sqlSMS_VerbindungsLog", RequestNamespace:="http://sms.example/sql", ResponseNamespace:="http://sms.example/sql", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function SMS_VerbindungsLog(<System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal Username As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByVal Password As System.Data.SqlTypes.SqlString, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByRef AnzGesendet As System.Data.SqlTypes.SqlInt32, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByRef AnzGuthaben As System.Data.SqlTypes.SqlInt32, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByRef rc As System.Data.SqlTypes.SqlInt32, <System.Xml.Serialization.XmlElement(IsNullable:=True)> ByRef FehlerTxt As System.Data.SqlTypes.SqlString) As <System.Xml.Serialization.XmlArrayItemAttribute("SqlXml", GetType(System.Xml.XmlNode), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute("SqlRowSet", GetType(System.Data.DataSet), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlRowCount), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlMessage), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute(GetType(SqlTransaction), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False), System.Xml.Serialization.XmlArrayItemAttribute("SqlResultCode", GetType(Integer), [Namespace]:="http://schemas.microsoft.com/sqlserver/2004/SOAP/types/SqlResultStream", IsNullable:=False)> Object()
        Dim results() As Object = Me.Invoke("SMS_VerbindungsLog", New Object() {Username, Password, AnzGesendet, AnzGuthaben, rc, FehlerTxt})
        AnzGesendet = CType(results(1), System.Data.SqlTypes.SqlInt32)
        AnzGuthaben = CType(results(2), System.Data.SqlTypes.SqlInt32)
        rc = CType(results(3), System.Data.SqlTypes.SqlInt32)
        FehlerTxt = CType(results(4), System.Data.SqlTypes.SqlString)
        Return CType(results(0), Object())
    End Function

    Public Function BeginSMS_VerbindungsLog(ByVal Username As System.Data.SqlTypes.SqlString, ByVal Password As System.Data.SqlTypes.SqlString, ByVal AnzGesendet As System.Data.SqlTypes.SqlInt32, ByVal AnzGuthaben As System.Data.SqlTypes.SqlInt32, ByVal rc As System.Data.SqlTypes.SqlInt32, ByVal FehlerTxt As System.Data.SqlTypes.SqlString, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' As with the other operations, the outputs are read back only in EndSMS_VerbindungsLog.
        Return Me.BeginInvoke("SMS_VerbindungsLog", New Object() {Username, Password, AnzGesendet, AnzGuthaben, rc, FehlerTxt}, callback, asyncState)
    End Function

    Public Function EndSMS_VerbindungsLog(ByVal asyncResult As System.IAsyncResult, ByRef AnzGesendet As System.Data.SqlTypes.SqlInt32, ByRef AnzGuthaben As System.Data.SqlTypes.SqlInt32, ByRef rc As System.Data.SqlTypes.SqlInt32, ByRef FehlerTxt As System.Data.SqlTypes.SqlString) As Object()
        ' The indexes 1 to 4 here must match the synchronous SMS_VerbindungsLog, since both unpack
        ' the same response layout.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        AnzGesendet = CType(results(1), System.Data.SqlTypes.SqlInt32)
        AnzGuthaben = CType(results(2), System.Data.SqlTypes.SqlInt32)
        rc = CType(results(3), System.Data.SqlTypes.SqlInt32)
        FehlerTxt = CType(results(4), System.Data.SqlTypes.SqlString)
        Return CType(results(0), Object())
    End Function

    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing) OrElse (url Is String.Empty)) Then
            Return False
        End If
        ' A relative or malformed URL makes the Uri constructor throw a UriFormatException rather
        ' than return False.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024) _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return True
        End If
        Return False
    End Function
End Class
