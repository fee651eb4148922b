' Stand-in for the suite's SOAP web service (MyReader, GetIcono, SwToString) and for the SQL Server behind it.
' Serves SOAP 1.1 with HttpListener on localhost (port from the first argument or DALRENOR_PORT, else 8731) and
' runs the program's SQL on a SQLite database built afresh at start from data.sql beside it. Not the suite's code.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports Mono.Data.Sqlite

Public Module Program
    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const Ns As String = "http://tempuri.org/"
    ' The same placeholders that the program's Encryptword/Decryptword and getUrlSw use.
    Private Const Clave As String = "<encryption-key>"
    Private Const PasswordServicio As String = "<service-password>"
    Private ReadOnly Carpeta As String = AppDomain.CurrentDomain.BaseDirectory
    Private rutaBaseDatos As String
    Private urlServicio As String

    Public Sub Main(ByVal args() As String)
        Iniciar(If(args.Length > 0, args(0), If(Environment.GetEnvironmentVariable("DALRENOR_PORT"), "8731")))
        Console.WriteLine("Servicio de datos en " & urlServicio)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ' Builds the database from data.sql and serves on a background thread; returns the service's address.
    Public Function Iniciar(ByVal puerto As String) As String
        rutaBaseDatos = Path.Combine(Path.GetTempPath(), "dalrenor-servicio-" & puerto & ".db")
        File.Delete(rutaBaseDatos)
        SqliteFunction.RegisterFunction(GetType(Replicate))
        Ejecutar(File.ReadAllText(Path.Combine(Carpeta, "data.sql")), False, "")
        urlServicio = "http://localhost:" & puerto & "/Service.asmx"
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:" & puerto & "/")
        listener.Start()
        Dim hilo As New Thread(Sub()
                                   Do
                                       Atender(listener.GetContext())
                                   Loop
                               End Sub) With {.IsBackground = True}
        hilo.Start()
        Return urlServicio
    End Function

    Private Sub Atender(ByVal contexto As HttpListenerContext)
        Dim salida As New MemoryStream()
        Dim ajustes As New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)}
        Try
            Dim peticion As New XmlDocument()
            peticion.Load(contexto.Request.InputStream)
            Dim metodo As XmlElement = peticion.GetElementsByTagName("Body", SoapNs)(0).SelectSingleNode("*")
            Console.WriteLine(metodo.LocalName)
            Using w As XmlWriter = XmlWriter.Create(salida, ajustes)
                AbrirSobre(w)
                w.WriteStartElement(metodo.LocalName & "Response", Ns)
                If metodo.LocalName <> "GetIcono" Then w.WriteStartElement(metodo.LocalName & "Result", Ns)
                Select Case metodo.LocalName
                    Case "MyReader"
                        Dim ds As DataSet = Ejecutar(Argumento(metodo, "sql"), CBool(Argumento(metodo, "leer")), Argumento(metodo, "tableName"))
                        ds.WriteXmlSchema(w)
                        ds.WriteXml(w, XmlWriteMode.DiffGram)
                    Case "GetIcono"
                        Dim fichero As String = Path.Combine(Carpeta, "icons", Path.GetFileName(Argumento(metodo, "icon")))
                        If File.Exists(fichero) Then w.WriteElementString(metodo.LocalName & "Result", Ns, Convert.ToBase64String(File.ReadAllBytes(fichero)))
                    Case "SwToString"
                        Console.WriteLine("  aplicación " & Cifrado(Argumento(metodo, "encryptedApp"), False))
                        If Cifrado(Argumento(metodo, "encryptedPassword"), False) <> PasswordServicio Then Throw New UnauthorizedAccessException("Contraseña de servicio incorrecta")
                        w.WriteString(Cifrado(urlServicio, True))
                    Case Else
                        Throw New NotSupportedException("Método desconocido: " & metodo.LocalName)
                End Select
            End Using
            Responder(contexto, 200, salida)
        Catch ex As Exception
            Console.WriteLine("  error: " & ex.Message)
            salida = New MemoryStream()
            Using w As XmlWriter = XmlWriter.Create(salida, ajustes)
                AbrirSobre(w)
                w.WriteStartElement("Fault", SoapNs)
                w.WriteElementString("faultcode", "", "soap:Server")
                w.WriteElementString("faultstring", "", ex.Message)
            End Using
            Responder(contexto, 500, salida)
        End Try
    End Sub

    Private Sub AbrirSobre(ByVal w As XmlWriter)
        w.WriteStartElement("soap", "Envelope", SoapNs)
        w.WriteStartElement("soap", "Body", SoapNs)
    End Sub

    Private Function Argumento(ByVal metodo As XmlElement, ByVal nombre As String) As String
        Dim valor As XmlElement = metodo(nombre, Ns)
        Return If(valor Is Nothing, "", valor.InnerText)
    End Function

    Private Sub Responder(ByVal contexto As HttpListenerContext, ByVal estado As Integer, ByVal cuerpo As MemoryStream)
        contexto.Response.StatusCode = estado
        contexto.Response.ContentType = "text/xml; charset=utf-8"
        Dim bytes() As Byte = cuerpo.ToArray()
        contexto.Response.ContentLength64 = bytes.Length
        contexto.Response.OutputStream.Write(bytes, 0, bytes.Length)
        contexto.Response.Close()
    End Sub

    ' One connection a call: with leer the results fill tables tableName, tableName1, ...; without it the SQL only runs.
    Private Function Ejecutar(ByVal sql As String, ByVal leer As Boolean, ByVal tableName As String) As DataSet
        Dim ds As New DataSet()
        Using conexion As New SqliteConnection("Data Source=" & rutaBaseDatos)
            conexion.Open()
            Using comando As New SqliteCommand(SqlServerDialect.ASqlite(sql), conexion)
                If leer Then
                    Using adaptador As New SqliteDataAdapter(comando)
                        adaptador.Fill(ds, tableName)
                    End Using
                Else
                    comando.ExecuteNonQuery()
                End If
            End Using
        End Using
        Return ds
    End Function

    ' The scheme of the program's Encryptword/Decryptword: TripleDES (ECB, PKCS7) keyed with the MD5 of the key, in Base64.
    Private Function Cifrado(ByVal texto As String, ByVal cifrar As Boolean) As String
        Using md5 As New MD5CryptoServiceProvider(), des As New TripleDESCryptoServiceProvider()
            des.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(Clave))
            des.Mode = CipherMode.ECB
            des.Padding = PaddingMode.PKCS7
            If cifrar Then
                Dim claro() As Byte = Encoding.UTF8.GetBytes(texto)
                Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(claro, 0, claro.Length))
            End If
            Dim datos() As Byte = Convert.FromBase64String(texto)
            Return Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(datos, 0, datos.Length))
        End Using
    End Function
End Module

' SQL Server's replicate(text, count).
<SqliteFunction(Name:="REPLICATE", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class Replicate
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        ' A negative count gives an empty string in this stub, where SQL Server's REPLICATE
        ' returns NULL.
        Return String.Concat(Enumerable.Repeat(Convert.ToString(args(0)), Math.Max(0, Convert.ToInt32(args(1)))))
    End Function
End Class
