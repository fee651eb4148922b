Imports System.IO
Imports System.Net

' The window's start from the suite's session, the version check, the service address and the close.
Public Class StartTests
    <Fact>
    Public Sub Start_LoadsTheUsersDataAndTheCompetitorBrands()
        Using v As New Ventana()
            Assert.Equal("'EMPRESAS','PARTICULARES'", v.Form.VarMapas.Var_Mercado)
            Assert.Equal("'COMPACTO','SUV'", v.Form.VarMapas.Var_Seg)
            Assert.Equal("'COMPACTO BASICO','SUV MEDIO'", v.Form.VarMapas.Var_SubSeg)
            Assert.Equal("'RENAULT','SEAT','TOYOTA','VOLKSWAGEN'", v.Form.VarMapas.Var_Marca)
            Assert.Equal({"RENAULT", "TOYOTA"}, v.Form.cmbRed2.Properties.Items.Cast(Of String))
            Assert.True(v.Form.btnPushPinCompetencia.Enabled)
        End Using
        Using v As New Ventana("MIBERO|USUARIO|IdUser|sincompetencia")
            Assert.False(v.Form.btnPushPinCompetencia.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub GetWebApi_AnswersTheDataServiceAddress()
        Using New Ventana()
            ' 8731 is the data service's default port, so this holds only while the tests' service
            ' runs without another port.
            Assert.Equal("http://localhost:8731/Service.asmx", DALRENOR.getWebApi("MIBERO"))
        End Using

        ' The address lookup out of reach (a machine proxy not set up yet): the stored address and proxy still apply.
        Dim proxyMaquina As IWebProxy = WebRequest.DefaultWebProxy
        Try
            WebRequest.DefaultWebProxy = New ProxySinConfigurar()
            SaveSetting("MIBERO", "Inicio", "SW", "http://localhost:8731/Otro.asmx")
            SaveSetting("MIBERO", "PROXY", "UsarProxy", "1")
            SaveSetting("MIBERO", "PROXY", "url", "localhost")
            SaveSetting("MIBERO", "PROXY", "port", "3128")
            Dim servicio As New DALRENOR.ConexionWeb.Service()
            Dim proxy As DALRENOR.ClassProxy = Nothing
            DALRENOR.InicializarServicioWeb("MIBERO", 30000, servicio, proxy)
            Assert.Equal("http://localhost:8731/Otro.asmx", servicio.Url)
            Assert.Equal("http://localhost:3128/", CType(servicio.Proxy, WebProxy).Address.ToString())
        Finally
            WebRequest.DefaultWebProxy = proxyMaquina
            DeleteSetting("MIBERO", "PROXY")
        End Try
    End Sub

    <Fact>
    Public Sub Close_WipesTheSession()
        ' Building and disposing a window is enough to run the close.
        Using New Ventana()
        End Using
        For Each clave As String In {"IdUser", "PassUser", "Product", "DataBase", "IdUnico", "idRed", "MarcaUsuario", "BBDDred"}
            ' GetSetting returns its default only for a missing key, so getting "" rather than
            ' "sin borrar" proves each key was written as empty, not deleted.
            Assert.Equal("", GetSetting("MIBERO", "USUARIO", clave, "sin borrar"))
        Next
        Assert.Equal("", GetSetting("DalreNor", "VARIABLES", "varCubo", "sin borrar"))
    End Sub

    <Fact>
    Public Sub VersionCheck_AnOptionalUpdateAsks_AMandatoryOneTellsAndEndsTheProgram()
        Try
            Ventana.Consultar("UPDATE VERSIONES SET VERSION='9.0.0'")
            ' Answering No to the optional update lets the constructor go on, and the window is
            ' disposed at once.
            Dim dialogos As List(Of String) = Ventana.ConDialogos(Sub() Call New Ventana().Dispose(), Sub(d) d.DialogResult = DialogResult.No)
            Assert.Equal({"Esta aplicación necesita una actualización.¿Quiere actualizar ahora?."}, dialogos)

            ' A mandatory update ends the whole process: it runs in a process of its own, and xdotool answers the message.
            Ventana.Consultar("UPDATE VERSIONES SET ACT_OBLIGATORIA='True'")
            ' ExecutablePath is emptied so that reading "NO EXISTE" afterwards shows that the
            ' separate process wrote it.
            SaveSetting("DalreNor", "Entorno", "ExecutablePath", "")
            Launcher.Program.EscribirSesion(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "session.txt"))
            Using programa As Process = Process.Start(New ProcessStartInfo("mono", "DALRENOR.exe") With {.UseShellExecute = False, .RedirectStandardError = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
                ' search --sync waits until a window titled exactly DALRENOR exists, then that
                ' window receives Return to answer the message; WaitForExit gives False after 30
                ' seconds, failing the test if the program has not ended.
                Dim ventana As String = Ejecutar("xdotool", "search --sync --name ^DALRENOR$").Trim()
                Ejecutar("xdotool", "key --window " & ventana & " Return")
                Assert.True(programa.WaitForExit(30000))
            End Using
            Assert.Equal("NO EXISTE", GetSetting("DalreNor", "Entorno", "ExecutablePath", ""))
        Finally
            ' Restores the version and the optional flag so later windows start without an update
            ' prompt.
            Ventana.Consultar("UPDATE VERSIONES SET VERSION='1.0.0', ACT_OBLIGATORIA='False'")
        End Try
    End Sub

    ' A machine proxy that is not set up yet: every request, this machine's too, goes to a port where nothing answers.
    Private Class ProxySinConfigurar
        Implements IWebProxy
        Public Property Credentials As ICredentials Implements IWebProxy.Credentials
        Public Function GetProxy(ByVal destino As Uri) As Uri Implements IWebProxy.GetProxy
            Return New Uri("http://localhost:9/")
        End Function
        Public Function IsBypassed(ByVal destino As Uri) As Boolean Implements IWebProxy.IsBypassed
            ' Returning False sends even localhost requests through the dead proxy.
            Return False
        End Function
    End Class

    Private Shared Function Ejecutar(ByVal programa As String, ByVal argumentos As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo(programa, argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Standard output is read to its end before WaitForExit, which keeps a full output
            ' pipe from blocking both processes.
            Dim salida As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return salida
        End Using
    End Function
End Class
