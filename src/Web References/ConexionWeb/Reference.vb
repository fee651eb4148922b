'------------------------------------------------------------------------------
' SOAP 1.1 document/literal client proxy of the web reference ConexionWeb, in the form Visual Studio writes
' web references. The default Url is the data service on this machine (stubs/Server); the program
' points it elsewhere through its settings.
'------------------------------------------------------------------------------
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace ConexionWeb

    <WebServiceBinding(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>
    Partial Public Class Service
        Inherits SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            Me.Url = "http://localhost:8731/Service.asmx"
        End Sub

        <SoapDocumentMethod("http://tempuri.org/MyReader", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function MyReader(ByVal sql As String, ByVal leer As Boolean, ByVal password As String, ByVal tableName As String, ByVal database As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("MyReader", New Object() {sql, leer, password, tableName, database})
            Return CType(results(0), System.Data.DataSet)
        End Function
    End Class
End Namespace
