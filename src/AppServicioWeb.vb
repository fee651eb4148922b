Imports System.Net
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Encryptword and Decryptword undo each other. Both hash KEY into the same TripleDES key and use
''' the same mode and padding.
''' </summary>
Module EncryptDecryptBase
    ''' <summary>
    ''' This is never the key itself. Both functions take its MD5 hash, so changing it changes every
    ''' ciphertext they make or can read.
    ''' </summary>
    Public Const KEY As String = "<encryption-key>"

    ''' <summary>
    ''' Returns Base64 of the encrypted UTF-8 bytes. ECB uses no IV, so equal inputs always give
    ''' equal strings. Example: 5 bytes pad to one 8-byte block, giving 12 Base64 characters;
    ''' exactly 8 bytes get a whole extra pad block, giving 16 bytes and 24 characters.
    ''' </summary>
    Public Function Encryptword(ByVal Encryptval As String) As String

        Dim byteKey() As Byte = System.Text.Encoding.UTF8.GetBytes(KEY)
        Dim IV() As Byte = System.Text.Encoding.UTF8.GetBytes(Encryptval)
        Dim objTripleDESCryptoServiceProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
        Dim objHashMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim objICryptoTransform As System.Security.Cryptography.ICryptoTransform
        Dim objByte() As Byte

        byteKey = objHashMD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(KEY))
        objHashMD5.Clear()
        objTripleDESCryptoServiceProvider.Key = byteKey
        objTripleDESCryptoServiceProvider.Mode = CipherMode.ECB
        objTripleDESCryptoServiceProvider.Padding = PaddingMode.PKCS7
        objICryptoTransform = objTripleDESCryptoServiceProvider.CreateEncryptor()
        objByte = objICryptoTransform.TransformFinalBlock(IV, 0, IV.Length)
        objTripleDESCryptoServiceProvider.Clear()
        Return Convert.ToBase64String(objByte, 0, objByte.Length)

    End Function

    ''' <summary>
    ''' Reverses Encryptword: it decodes the Base64, decrypts with the same MD5-derived key, ECB and
    ''' PKCS7, and reads the result as UTF-8. Text that is not Base64 throws FormatException. A byte
    ''' count that is not a multiple of 8 throws CryptographicException.
    ''' </summary>
    Public Function Decryptword(ByVal DecryptText As String) As String

        Dim byteKey() As Byte = System.Text.Encoding.UTF8.GetBytes(KEY)
        Dim IV() As Byte = System.Convert.FromBase64String(DecryptText)
        Dim objTripleDESCryptoServiceProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
        Dim objHashMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim objICryptoTransform As System.Security.Cryptography.ICryptoTransform
        Dim objByte() As Byte

        byteKey = objHashMD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(KEY))
        objHashMD5.Clear()
        objTripleDESCryptoServiceProvider.Key = byteKey
        objTripleDESCryptoServiceProvider.Mode = CipherMode.ECB
        objTripleDESCryptoServiceProvider.Padding = PaddingMode.PKCS7
        objICryptoTransform = objTripleDESCryptoServiceProvider.CreateDecryptor()
        objByte = objICryptoTransform.TransformFinalBlock(IV, 0, IV.Length)
        objTripleDESCryptoServiceProvider.Clear()
        Return System.Text.Encoding.UTF8.GetString(objByte)

    End Function

End Module
''' <summary>
''' Holds the registry's proxy settings. InicializarServicioWeb fills it and hands it back through
''' its ByRef argument. port stays text until a manual proxy is built.
''' </summary>
Friend Class ClassProxy
    Public UsarProxy As Boolean = False
    Public UsarProxyDefecto As Boolean = False
    Public url As String = ""
    Public port As String = ""
    Public dominio As String = ""
    Public user As String = ""
    Public password As String = ""
End Class
Module AppServicioWeb

    ''' <summary>
    ''' Asks the AppSw service for the application's address. Both the name and the service password
    ''' go through Encryptword, and the reply goes through Decryptword, so the service must share
    ''' this key and scheme. Timeout is in milliseconds, so the call waits at most 10 seconds.
    ''' </summary>
    Private Function getUrlSw(ByVal aplicacion As String) As String
        Try
            Using sw As New AppSw.Service
                With sw
                    .Timeout = 10000
                    Return Decryptword(.SwToString(Encryptword(aplicacion), Encryptword("<service-password>")))
                End With
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets webDs, a SOAP client reached late-bound, in order: timeout, Url, proxy. The address
    ''' service's answer is applied first, and the registry key Inicio/SW overrides it when present.
    ''' With neither, the client keeps its own Url. proxy is replaced by a new ClassProxy holding
    ''' the registry values.
    ''' </summary>
    Public Sub InicializarServicioWeb(ByVal aplicacion As String, ByVal tiempoEnMs As Double,
                                      ByRef webDs As Object,
                                      ByRef proxy As ClassProxy)
        Try

            Dim urlApp As String
            Dim urlWS As String
            Dim port As Integer
            Dim miProxy As System.Net.IWebProxy
            Dim credencialProxy As System.Net.NetworkCredential
            Dim miWebProxy As System.Net.WebProxy

            proxy = New ClassProxy

            ' Pregunta si hay que tomar el Proxy
            ' Servicio Web disponible:
            System.Net.ServicePointManager.Expect100Continue = False

            With webDs
                .Timeout = tiempoEnMs

                ' Sin el servicio de direcciones se usan la dirección guardada y el proxy del registro.
                Try
                    ' Any failure here, its 10-second timeout included, only means that the
                    ' registry or the client's own Url is used.
                    urlWS = getUrlSw(aplicacion)
                Catch ex As Exception
                    urlWS = Nothing
                End Try
                If urlWS IsNot Nothing Then
                    .Url = urlWS
                End If


                ' "nada" comes back when the key is missing and means no override. Example: the
                ' service answers X and the registry holds Y, so Url ends as Y.
                urlApp = GetSetting(aplicacion, "Inicio", "SW", "nada")
                If urlApp <> "nada" Then .Url = urlApp

            End With

            With proxy
                ' CBool takes "0", "1" or True/False text. Any other value throws
                ' InvalidCastException, which leaves the Sub with Url already changed.
                .UsarProxy = CBool(GetSetting(aplicacion, "PROXY", "UsarProxy", "0"))
                .UsarProxyDefecto = CBool(GetSetting(aplicacion, "PROXY", "UsarProxyDefecto", "0"))

                .url = GetSetting(aplicacion, "PROXY", "url", "")
                .port = GetSetting(aplicacion, "PROXY", "port", "80")
                .dominio = GetSetting(aplicacion, "PROXY", "dominio", "")

                .user = GetSetting(aplicacion, "PROXY", "user", "")
                .password = GetSetting(aplicacion, "PROXY", "password", "")
            End With

            With proxy


                ' With UsarProxy off, webDs.Proxy is left untouched.
                If .UsarProxy Then
                    If .UsarProxyDefecto Then
                        ' The system proxy is used with the logged-on user's credentials; url,
                        ' port, user and password are ignored.
                        miProxy = WebRequest.GetSystemWebProxy
                        miProxy.Credentials = CredentialCache.DefaultNetworkCredentials
                        webDs.Proxy = miProxy
                    Else
                        ' A non-numeric port leaves port at 0, which WebProxy receives as is. A
                        ' numeric port beyond Integer range throws OverflowException.
                        If (IsNumeric(.port)) Then
                            port = CInt(.port)
                        End If

                        If .dominio = "" Then
                            credencialProxy = New System.Net.NetworkCredential(.user, .password)
                            miWebProxy = New System.Net.WebProxy(.url, port)
                            miWebProxy.Credentials = credencialProxy
                            webDs.Proxy = miWebProxy
                        Else
                            credencialProxy = New System.Net.NetworkCredential(.user, .password, .dominio)
                            miWebProxy = New System.Net.WebProxy(.url, port)
                            miWebProxy.Credentials = credencialProxy
                            webDs.Proxy = miWebProxy
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike InicializarServicioWeb, this lets any failure of the address service reach the
    ''' caller.
    ''' </summary>
    Public Function getWebApi(ByVal aplicacion As String) As String
        Try
            Return getUrlSw(aplicacion)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Module
