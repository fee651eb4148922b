'------------------------------------------------------------------------------
' SOAP 1.1 document/literal client proxy of the web reference AppSw, in the form Visual Studio writes
' web references. The default Url is the data service on this machine (stubs/Server); the program
' points it elsewhere through its settings.
'------------------------------------------------------------------------------
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace AppSw

    <WebServiceBinding(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>
    Partial Public Class Service
        Inherits SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            Me.Url = "http://localhost:8731/Service.asmx"
        End Sub

        <SoapDocumentMethod("http://tempuri.org/SwToString", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function SwToString(ByVal encryptedApp As String, ByVal encryptedPassword As String) As String
            Dim results() As Object = Me.Invoke("SwToString", New Object() {encryptedApp, encryptedPassword})
            Return CType(results(0), String)
        End Function
    End Class
End Namespace
