' Acts as a SOAP-over-HTTP client for one remote service, with four operations that take no
' arguments and each return a string. Each operation has a blocking form built on Invoke and a
' Begin/End pair built on BeginInvoke and EndInvoke. An End call must receive the IAsyncResult
' that its own Begin call returned. The constructor sets Url once, so every call on an instance
' goes to that address unless Url is changed between calls.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TormeRixWeb

    ''' <summary>
    ''' The binding name and namespace must match the server's service description, and
    ''' DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="TormeRixWebServiceSoap", [Namespace]:="https://www.photoshow.example"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class TormeRixWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The config file's appSettings key "TormeRixWeb.TormeRixWebService" names the endpoint
            ' where it is set; else this is the default. Url can also be set before any call.
            Dim urlSetting As String = System.Configuration.ConfigurationManager.AppSettings("TormeRixWeb.TormeRixWebService")
            ' Nothing means the key is absent; an empty string is still a value and is assigned to
            ' Url as it stands.
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = urlSetting
            Else
                Me.Url = "https://www.photoshow.example/WebService/ScreensaverWebService.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The SOAP action and both namespaces must match the server's, or it cannot route or parse
        ''' the request; Wrapped means one response element wraps the return value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.photoshow.example/GetAdHash", RequestNamespace:="https://www.photoshow.example", ResponseNamespace:="https://www.photoshow.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAdHash() As String
            ' An empty argument array matches an operation with no parameters; Invoke blocks until
            ' the response arrives and throws on a SOAP fault or transport error.
            Dim results() As Object = Me.Invoke("GetAdHash", New Object(-1) {})
            ' The return value is the first element of the result array; a null result becomes
            ' Nothing rather than an error.
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetAdHash(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Returns at once; the callback, if given, runs when the response arrives, and
            ' asyncState comes back through the IAsyncResult.
            Return Me.BeginInvoke("GetAdHash", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetAdHash(ByVal asyncResult As System.IAsyncResult) As String
            ' Blocks until the matching Begin call completes, and any error from that call is
            ' thrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.photoshow.example/UpdateAd", RequestNamespace:="https://www.photoshow.example", ResponseNamespace:="https://www.photoshow.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateAd() As String
            Dim results() As Object = Me.Invoke("UpdateAd", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginUpdateAd(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateAd", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndUpdateAd(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.photoshow.example/GetVer2AdHash", RequestNamespace:="https://www.photoshow.example", ResponseNamespace:="https://www.photoshow.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetVer2AdHash() As String
            ' GetNewAd compares this result with the Base64 SHA-512 hash of the local ad file, so
            ' the download is skipped only when the server uses that same encoding.
            Dim results() As Object = Me.Invoke("GetVer2AdHash", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetVer2AdHash(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetVer2AdHash", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetVer2AdHash(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.photoshow.example/UpdateVer2Ad", RequestNamespace:="https://www.photoshow.example", ResponseNamespace:="https://www.photoshow.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateVer2Ad() As String
            ' GetNewAd decodes this result from Base64 and writes the bytes over the local ad
            ' file; a Nothing result leaves the old file in place.
            Dim results() As Object = Me.Invoke("UpdateVer2Ad", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginUpdateVer2Ad(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateVer2Ad", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndUpdateVer2Ad(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class

End Namespace
