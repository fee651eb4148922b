'------------------------------------------------------------------------------
' SOAP 1.1 document/literal client proxy of the web reference ConexionIconos, in the form Visual Studio writes
' web references. The default Url is the data service on this machine (stubs/Server); the program
' points it elsewhere through its settings.
'------------------------------------------------------------------------------
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace ConexionIconos

    <WebServiceBinding(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>
    Partial Public Class Service
        Inherits SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            Me.Url = "http://localhost:8731/Service.asmx"
        End Sub

        <SoapDocumentMethod("http://tempuri.org/GetIcono", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetIcono(ByVal password As String, ByVal icon As String) As <System.Xml.Serialization.XmlElement(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetIcono", New Object() {password, icon})
            Return CType(results(0), Byte())
        End Function
    End Class
End Namespace
