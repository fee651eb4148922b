Imports System.Net
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports System.Globalization
Imports System.IO
Partial Public Class frmMapas
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Title of every message box and progress dialog in this form, and the name of the working
    ''' folder created under the system temp path.
    ''' </summary>
    Private Const MyProductOnline = "DALRENOR"
    ''' <summary>
    ''' Client through which every SQL statement in this form is sent with MyReader. It is created
    ''' and configured in LeerDatosRegistro, so no query can run before Load has called that method.
    ''' </summary>
    Public WebDs As ConexionWeb.Service
    ''' <summary>
    ''' Second service client, used only by DescargaIcono to fetch brand bitmaps. It gets the same
    ''' URL override and proxy as WebDs.
    ''' </summary>
    Public WebIconos As ConexionIconos.Service
    ''' <summary>
    ''' Folder where every tab-delimited data file and downloaded icon is written before MapPoint
    ''' imports it. It is set and created in Load.
    ''' </summary>
    Public PathTemp As String = ""

    ''' <summary>
    ''' Current culture's decimal and group separators, captured in Load and spliced into the SQL of
    ''' the municipality share map to rewrite coordinate text.
    ''' </summary>
    Public cultureDecimalSeparator As String = ""
    Public cultureMillesSeparator As String = ""

    ''' <summary>
    ''' Re-entrancy guard. Code that sets Checked or SelectedIndex itself raises this flag first, so
    ''' the CheckedChanged handlers and the competitor combo handler return at once instead of
    ''' cascading into each other or painting a layer.
    ''' </summary>
    Private cargando As Boolean = False

    Private datoARepresentar As String = ""

    ''' <summary>
    ''' Map type chosen through the four mutually exclusive type buttons; userTipoMapa turns the
    ''' checked button into a member.
    ''' </summary>
    Public Enum tipoMapa
        matriculaciones = 1
        cuotas = 2
        tartaMatriculaciones = 3
        tartaCuotas = 4
    End Enum
    ''' <summary>
    ''' Detail level of a map. For the province, community and postal-code levels, generarMapa uses
    ''' the uppercased member name as the column alias, so renaming a member changes the header
    ''' written to the data file. municipio is used only by the concession municipality map.
    ''' </summary>
    Public Enum tipoNivelMapa
        region = 1
        zona = 2
        concesion = 3
        provincia = 4
        comunidadAutonoma = 5
        cp = 6
        municipio = 7
    End Enum
    ''' <summary>
    ''' Kind of value chosen in the menu, derived in generarMapa from the owner menu text.
    ''' </summary>
    Public Enum tipoDatoMapa
        mercado = 1
        segmento = 2
        subsegmento = 3
        marca = 4
        grupoMarca = 5
    End Enum

    ''' <summary>
    ''' Subquery over the user's map data, built by cargarTablaMapasUsuario during Load and embedded
    ''' as derived table D in generarMapa and generarMapaLider. Those methods produce invalid SQL if
    ''' this is still empty.
    ''' </summary>
    Private sqlMapas As String = ""
    Private medidaMapa As String = ""

    ''' <summary>
    ''' Zone, concession and brand remembered from the last popup choices in BarManager1_ItemClick.
    ''' They are read by the concession and municipality map buttons.
    ''' </summary>
    Private MapasCon_IDZONA As Integer
    Private MapasCon_IDCON As Integer
    Private MapasCon_MARCA As String
    ''' <summary>
    ''' Character code appended to the icon file name of each pushpin layer. It grows by one per
    ''' layer, so every layer gets its own temporary bitmap file.
    ''' </summary>
    Private contIconoMarcas As Integer = 65
    ''' <summary>
    ''' Records whether the concession detail form is open. It is checked when this form closes and
    ''' before a new concession map shows the detail form again.
    ''' </summary>
    Public FormsOpen As New FormulariosCargados
    Public UserInfo As New UserInformation()
    Public VarCubo As New VariblesCubo()
    Public VarProducto As New VariablesProducto()
    Public VarTerritorio As New VariablesTerritorio()
    ''' <summary>
    ''' Selection variables read from the registry. VarMapas is rebuilt from the database in
    ''' cargarVariablesMapa and feeds the context menus and the brand popup.
    ''' </summary>
    Public VarMapas As New VariablesMapas()
    Private proxy As ClassProxy

    ''' <summary>
    ''' Load, the open button, the pushpin button and the competitor combo are wired here with
    ''' AddHandler; every other event is bound through Handles clauses.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf frmMapas_New_Load
        AddHandler btnAbrir.ItemClick, AddressOf btnAbrir_ItemClick
        AddHandler btnPushPin.ItemClick, AddressOf btnPushPin_ItemClick
        AddHandler cmbRed2.SelectedIndexChanged, AddressOf cmbRed2_SelectedIndexChanged
    End Sub

    Public Class FormulariosCargados
        Public DetalleConcesion As Boolean
    End Class

    ''' <summary>
    ''' Plain holder for the registry values read in LeerDatosRegistro. Most fields keep the stored
    ''' text as it is; PuntosVenta and cargandoTabla are turned into Booleans there.
    ''' </summary>
    Public Class UserInformation
        Public IdUser As String
        Public PassUser As String
        Public Product As String
        Public DataBase As String
        Public IdUnico As String
        Public Red As String
        Public idRed As String
        Public PuntosVenta As Boolean
        Public GruposMarcas As String
        Public empresasCompetencia As String
        Public cargandoTabla As Boolean
        Public Tema As String
        Public Empresa As String
        Public MarcaRed As String
        Public databaseRED As String
        ''' <summary>
        ''' Starts True and is not read from the registry. It is passed to CrearFicheroFromSQL,
        ''' where it makes the coordinate and territory headers English.
        ''' </summary>
        Public idiomaMappointENG As Boolean = True
    End Class
    Public Class VariblesCubo
        Public Var_Cubo As String
    End Class

    Public Class VariablesProducto
        Public Var_Mercado As String
        Public Var_Seg As String
        Public Var_SubSeg As String
        Public Var_Marca As String
    End Class

    Public Class VariablesTerritorio
        Public Var_Region As String
        Public Var_Zona As String
        Public Var_Concesion As String
    End Class

    ''' <summary>
    ''' Each field holds a list such as 'A','B','C' built by cargarVariablesMapa. The menu builders
    ''' strip the quotes and split on commas.
    ''' </summary>
    Public Class VariablesMapas
        Public Var_Mercado As String
        Public Var_Seg As String
        Public Var_SubSeg As String
        Public Var_Marca As String
    End Class
    ''' <summary>
    ''' Disposes the form as soon as it has closed, after FormClosing has released the map.
    ''' </summary>
    Private Sub frmMapas_New_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Marks the active map as saved before CloseMap, so the map control sees no pending changes,
    ''' and then drops the reference. Next it closes the concession detail form if its flag is set.
    ''' Finally it blanks the registry values shared with the rest of the application.
    ''' </summary>
    Private Sub frmMapas_New_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Not MP.ActiveMap Is Nothing Then
            MP.ActiveMap.Saved = True
            MP.CloseMap()
            MP = Nothing
        End If

        If FormsOpen.DetalleConcesion = True Then
            frmDetalleConcesion.Close()
            frmDetalleConcesion.Dispose()
        End If

        BorrarDatosRegistro()

    End Sub

    ''' <summary>
    ''' Overwrites each shared registry value with an empty string rather than deleting the key. Any
    ''' failure is swallowed, so closing the form always carries on past this call.
    ''' </summary>
    Public Sub BorrarDatosRegistro()
        Try
            SaveSetting("DalreNor", "CARGA", "cargando", "")

            SaveSetting("DalreNor", "VARIABLES", "varCubo", "")
            SaveSetting("DalreNor", "VARIABLES", "varProd_Mercado", "")
            SaveSetting("DalreNor", "VARIABLES", "varProd_Segm", "")
            SaveSetting("DalreNor", "VARIABLES", "varProd_SubSegm", "")
            SaveSetting("DalreNor", "VARIABLES", "varProd_Marca", "")
            SaveSetting("DalreNor", "VARIABLES", "varTerr_Region", "")
            SaveSetting("DalreNor", "VARIABLES", "varProd_Zona", "")
            SaveSetting("DalreNor", "VARIABLES", "varProd_Conces", "")
            SaveSetting("DalreNor", "VARIABLES", "varMapas_Mercado", "")
            SaveSetting("DalreNor", "VARIABLES", "varMapas_Segm", "")
            SaveSetting("DalreNor", "VARIABLES", "varMapas_SubSegm", "")
            SaveSetting("DalreNor", "VARIABLES", "varMapas_Marca", "")

            SaveSetting("Mibero", "USUARIO", "IdUser", "")
            SaveSetting("Mibero", "USUARIO", "PassUser", "")
            SaveSetting("Mibero", "USUARIO", "Product", "")
            SaveSetting("Mibero", "USUARIO", "DataBase", "")
            SaveSetting("Mibero", "USUARIO", "IdUnico", "")
            SaveSetting("Mibero", "USUARIO", "Red", "")
            SaveSetting("Mibero", "USUARIO", "idRed", "")
            SaveSetting("Mibero", "USUARIO", "PuntosVenta", "")
            SaveSetting("Mibero", "USUARIO", "GruposMarcas", "")
            SaveSetting("Mibero", "USUARIO", "empresasCompetencia", "")
            SaveSetting("Mibero", "USUARIO", "MarcaUsuario", "")
            SaveSetting("Mibero", "USUARIO", "BBDDred", "")

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Loads what the form needs from the registry: both service clients, an optional service URL,
    ''' the proxy, the user identity and the selection variables. An exception shows one message;
    ''' fields read before it keep their values and later ones stay unset. Load continues either
    ''' way.
    ''' </summary>
    Public Sub LeerDatosRegistro()
        Try
            ' Turning off Expect: 100-Continue makes POST requests send their body at once instead
            ' of first waiting for an interim server response.
            ServicePointManager.Expect100Continue = False

            WebDs = New DALRENOR.ConexionWeb.Service()
            InicializarServicioWeb("MIBERO", 30000, WebDs, proxy)

            WebIconos = New DALRENOR.ConexionIconos.Service()
            InicializarServicioWeb("MIBERO", 30000, WebIconos, proxy)

            Dim str As String
            ' "nada" is a sentinel default. Only when the setting exists are both clients pointed
            ' at the stored URL.
            str = GetSetting("MIBERO", "Inicio", "SW", "nada")
            If str <> "nada" Then
                WebDs.Url = str
                WebIconos.Url = str
            End If

            With proxy
                ' The proxy settings are stored as text with "0" defaults. They are assigned to
                ' ClassProxy members, and those members' types decide how the text converts when
                ' it is tested below.
                .UsarProxy = GetSetting("MIBERO", "PROXY", "UsarProxy", "0")
                .UsarProxyDefecto = GetSetting("MIBERO", "PROXY", "UsarProxyDefecto", "0")
                .url = GetSetting("MIBERO", "PROXY", "url", "")
                .port = GetSetting("MIBERO", "PROXY", "port", "80")
                .dominio = GetSetting("MIBERO", "PROXY", "dominio", "")
                .user = GetSetting("MIBERO", "PROXY", "user", "")
                .password = GetSetting("MIBERO", "PROXY", "password", "")
            End With

            Dim aux As WebProxy
            Dim _port As Integer

            ' There are three outcomes. Without the use-proxy flag, the clients keep whatever
            ' InicializarServicioWeb gave them. With the default flag, both clients use the system
            ' default proxy with the current user's network credentials. Otherwise an explicit
            ' proxy at url and port is built with user and password, adding the domain when one is
            ' stored.
            With proxy
                If .UsarProxy Then
                    If .UsarProxyDefecto Then
                        aux = WebProxy.GetDefaultProxy
                        aux.Credentials = CredentialCache.DefaultNetworkCredentials

                        WebDs.Proxy = aux
                        WebIconos.Proxy = aux
                    Else

                        ' A non-numeric port leaves _port at 0 for the WebProxy constructor.
                        If IsNumeric(.port) Then _port = CInt(.port)

                        If .dominio = "" Then
                            Dim Credenciales As New NetworkCredential(.user, .password)
                            Dim aux2 As New WebProxy(.url, _port)
                            aux2.Credentials = Credenciales

                            WebDs.Proxy = aux2
                            WebIconos.Proxy = aux2
                        Else
                            Dim Credenciales As New NetworkCredential(.user, .password, .dominio)
                            Dim aux2 As New WebProxy(.url, _port)
                            aux2.Credentials = Credenciales

                            WebDs.Proxy = aux2
                            WebIconos.Proxy = aux2
                        End If

                    End If
                End If
            End With

            With UserInfo
                .IdUser = GetSetting("MIBERO", "USUARIO", "IdUser", "")
                .PassUser = GetSetting("MIBERO", "USUARIO", "PassUser", "")
                .Product = GetSetting("MIBERO", "USUARIO", "Product", "")
                .DataBase = GetSetting("MIBERO", "USUARIO", "DataBase", "")
                .IdUnico = GetSetting("MIBERO", "USUARIO", "IdUnico", "")
                .Red = GetSetting("MIBERO", "USUARIO", "Red", "")
                .MarcaRed = GetSetting("Mibero", "USUARIO", "MarcaUsuario", "")

                Dim valor As String
                ' Only the exact text "0", which is also the default when the value is missing,
                ' means no points of sale. Any other stored text, including an empty string, sets
                ' the flag.
                valor = GetSetting("MIBERO", "USUARIO", "PuntosVenta", "0")
                If valor = "0" Then
                    .PuntosVenta = False
                Else
                    .PuntosVenta = True
                End If
                .Tema = GetSetting("MIBERO", "USUARIO", "Tema", "")

                .idRed = GetSetting("Mibero", "USUARIO", "idRed", "")
                .GruposMarcas = GetSetting("Mibero", "USUARIO", "GruposMarcas", "")
                .empresasCompetencia = GetSetting("Mibero", "USUARIO", "empresasCompetencia", "")

                Dim tablaCargando As String
                ' CDbl turns "0" or a missing value into False and any other number into True.
                ' Non-numeric text throws, which jumps to the Catch and leaves every field after
                ' this one unread.
                tablaCargando = GetSetting("MIBERO", "CARGA", "cargando", "0")
                If CDbl(tablaCargando) = 0 Then
                    .cargandoTabla = False
                Else
                    .cargandoTabla = True
                End If

                ' Defaults to the main database. The value is glued directly in front of table
                ' names such as Red_Redes in this form's SQL, so it must end with whatever
                ' qualifier completes those names.
                .databaseRED = GetSetting("MIBERO", "USUARIO", "BBDDred", .DataBase)
            End With

            With VarCubo
                .Var_Cubo = GetSetting("DalreNor", "VARIABLES", "varCubo", "")
            End With

            With VarProducto
                .Var_Mercado = GetSetting("DalreNor", "VARIABLES", "varProd_Mercado", "")
                .Var_Seg = GetSetting("DalreNor", "VARIABLES", "varProd_Segm", "")
                .Var_SubSeg = GetSetting("DalreNor", "VARIABLES", "varProd_SubSegm", "")
                .Var_Marca = GetSetting("DalreNor", "VARIABLES", "varProd_Marca", "")
            End With

            With VarTerritorio
                .Var_Region = GetSetting("DalreNor", "VARIABLES", "varTerr_Region", "")
                .Var_Zona = GetSetting("DalreNor", "VARIABLES", "varProd_Zona", "")
                .Var_Concesion = GetSetting("DalreNor", "VARIABLES", "varProd_Conces", "")
            End With

            With VarMapas
                .Var_Mercado = GetSetting("DalreNor", "VARIABLES", "varMapas_Mercado", "")
                .Var_Seg = GetSetting("DalreNor", "VARIABLES", "varMapas_Segm", "")
                .Var_SubSeg = GetSetting("DalreNor", "VARIABLES", "varMapas_SubSegm", "")
                .Var_Marca = GetSetting("DalreNor", "VARIABLES", "varMapas_Marca", "")
            End With

        Catch ex As Exception
            MsgBox("Error al leer datos del registro." & vbCrLf & ex.Message, MsgBoxStyle.Information, MyProductOnline)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. The registry comes first because WebDs and UserInfo feed every later
    ''' call, and the temp folder must exist before any file is written. The version check may end
    ''' the process. sqlMapas and VarMapas must be ready before any map or menu is built, and only
    ''' then is an empty Europe map opened. An exception in any step after LeerDatosRegistro skips
    ''' the remaining steps.
    ''' </summary>
    Private Sub frmMapas_New_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            LeerDatosRegistro()

            PathTemp = Path.Combine(Path.GetTempPath(), MyProductOnline)
            ' CreateDirectory does nothing when the folder already exists, so repeated loads reuse
            ' it.
            Directory.CreateDirectory(PathTemp)

            cultureDecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            cultureMillesSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator

            ComprobarVersion()
            cargarTablaMapasUsuario(UserInfo.IdUnico)
            cargarVariablesMapa()
            cargarRedesCompetencia()

            MP.NewMap(MapPoint.GeoMapRegion.geoMapEurope)
        Catch ex As Exception
            MsgBox("Error al cargar los mapas." & vbCrLf & ex.Message, MsgBoxStyle.Information, MyProductOnline)
        End Try
    End Sub

#Region "PushPins Competencia"
    ''' <summary>
    ''' Fills the competitor combo with the distinct brands set up for this user and product that
    ''' also have points in the networks table. The LEFT JOIN combined with C.MARCA IS NOT NULL
    ''' keeps only matched brands, and the collate clauses let text from the two databases be
    ''' compared. With no rows, the competitor button is disabled and the combo keeps its old items.
    ''' </summary>
    Private Sub cargarRedesCompetencia()
        Dim sql As String = "SELECT DISTINCT M.MARCA " & _
                    "FROM ADMINISTRACIONONLINE.DBO.USRMARCASCOMPETENCIAONLINE M " & _
                    "LEFT JOIN GEO_REDES.DBO.REDES C " & _
                    "ON M.PRODUCT collate Modern_Spanish_CI_AS = C.PRODUCT AND M.MARCA collate Modern_Spanish_CI_AS=C.MARCA " & _
                    "WHERE M.PRODUCT='" & Replace(UserInfo.Product, "'", "''") & "' " & _
                    "AND m.iduser='" & Replace(UserInfo.IdUser, "'", "''") & "' " & _
                    "and m.passuser='" & Replace(UserInfo.PassUser, "'", "''") & "' " & _
                    "and m.product='" & Replace(UserInfo.Product, "'", "''") & "' " & _
                    "and m.bbdd='" & Replace(UserInfo.DataBase, "'", "''") & "' " & _
                    "AND C.MARCA IS NOT NULL " & _
                    "ORDER BY 1"

        Dim ds As New DataSet
        Dim i As Integer = 0

        ds = WebDs.MyReader(sql, True, "DB_PASSWORD_PLACEHOLDER", "Table", UserInfo.DataBase)

        If ds.Tables("Table").Rows.Count > 0 Then

            btnPushPinCompetencia.Enabled = True
            With cmbRed2
                .Properties.Items.Clear()
                For i = 0 To ds.Tables("Table").Rows.Count - 1
                    .Properties.Items.Add(ds.Tables("Table").Rows(i).Item(0).ToString)
                Next

            End With

        Else
            btnPushPinCompetencia.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Paints the network of the user's own brand, read from the registry as MarcaRed.
    ''' </summary>
    Private Sub btnPushPin_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        PintarPushPinsRed(UserInfo.MarcaRed)
    End Sub

    ''' <summary>
    ''' Index -1 or a raised cargando flag means btnPushPinCompetencia has just reset the combo, so
    ''' nothing is painted. After a real choice is painted, the combo is hidden again.
    ''' </summary>
    Private Sub cmbRed2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cargando = True Or cmbRed2.SelectedIndex = -1 Then Exit Sub
        PintarPushPinsRed(cmbRed2.Text)
        cmbRed2.Visible = False
    End Sub

    ''' <summary>
    ''' Adds one pushpin layer with a brand's network points on top of the existing layers; nothing
    ''' is removed first. The layer is named after the brand. The downloaded icon becomes its symbol
    ''' only when the download succeeded and the file is present; otherwise the layer keeps
    ''' MapPoint's default symbol.
    ''' </summary>
    Private Sub PintarPushPinsRed(ByVal marca As String)
        Dim MiCapa As MapPoint.DataSet
        ' Uses the counter value from before the increment below, so the first call writes the
        ' file for character code 65, the next for 66, and so on. The Replace collapses a doubled
        ' separator.
        Dim iconoLocal As String = (PathTemp & "\" & "ICONO_" & Chr(contIconoMarcas) & ".bmp").Replace("\\", "\")
        Dim sql As String = "SELECT R.NOMBRE,R.LATITUD,R.LONGITUD " & _
                    "FROM GEO_REDES.DBO.REDES R " & _
                    "WHERE R.PRODUCT='" & Replace(UserInfo.Product, "'", "''") & "' " & _
                    "AND R.MARCA='" & Replace(marca, "'", "''") & "'"

        MiCapa = ImportarCapa(sql, "PUSHPINS_MAPA.txt")
        If MiCapa Is Nothing Then Exit Sub
        MiCapa.Name = marca

        ' The counter moves on before the download, so even a failed download leaves the next
        ' layer with a fresh file name.
        contIconoMarcas += 1
        If DescargaIcono(marca & ".bmp", iconoLocal) AndAlso File.Exists(iconoLocal) Then
            MiCapa.Symbol = MP.ActiveMap.Symbols.Add(iconoLocal).ID
        End If
    End Sub
#End Region

#Region "Funciones nueva interface"
    Private Sub btnDato_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDato.Click
        ' A caption already of the form "owner --> value" from an earlier choice restores the two
        ' labels btnCalcular validates; for example, "Marcas --> X" gives owner "Marcas" and value
        ' "X".
        If btnDato.Text.ToString.IndexOf(" --> ") <> -1 Then
            lbSenderOwner.Text = btnDato.Text.ToString.Substring(0, btnDato.Text.ToString.IndexOf(" --> "))
            lbSender.Text = btnDato.Text.ToString.Substring(btnDato.Text.ToString.IndexOf(" --> ") + Len(" --> "))
        End If

        datoARepresentar = "Dato"

        ' The menu is rebuilt on every click. Adding the form, group boxes and button locations
        ' gives approximate screen coordinates, which ignore the title bar and borders. The menu
        ' then opens to the right of the button, width + 10 across and 50 down.
        Call ContextHandler(btnDato, e)
        Dim pos As New Point
        pos.X = btnDato.Width + 10
        pos.Y = 50
        btnDato.ContextMenuStrip.Show(Location + GroupControl1.Location + grpDatos.Location + btnDato.Location + pos)
    End Sub

    ''' <summary>
    ''' Rebuilds the shared ContextMenu1 for btnDato or bntLider. Top-level items are the data
    ''' kinds, and their children are the values the user's map data holds. Long brand lists are
    ''' split into letter buckets, and every leaf item is wired to CmenuClick.
    ''' </summary>
    Protected Sub ContextHandler(ByVal sender As Object, ByVal e As System.EventArgs)

        ' si no tenemos un control clickado, abortamos

        ContextMenu1.Items.Clear()

        ' For any other sender, the menu is left empty.
        If sender.name <> btnDato.Name And sender.name <> bntLider.Name Then
            Exit Sub
        End If

        Try
            Dim menuMercado As String

            menuMercado = "Mercados,Segmentos,Subsegmentos,Marcas"

            Dim ArregloGrupos() As String
            Dim aGrupos() As String

            ' GruposMarcas is a comma list. The first group whose text appears in VarCubo.Var_Cubo
            ' replaces "Marcas" with that group's name, with its quotes removed.
            ArregloGrupos = UserInfo.GruposMarcas.Split(",")

            Dim cargarGrupoMarcas As Boolean = False
            Dim nombreGrupo As String = ""
            For i = 0 To ArregloGrupos.Length - 1
                ' An empty GruposMarcas splits into one empty string. Every string Contains the
                ' empty string, so without this exit the empty group would always match.
                If ArregloGrupos.Length = 1 And ArregloGrupos(0) = "" Then
                    Exit For
                End If
                If VarCubo.Var_Cubo.Contains(ArregloGrupos(i)) Then
                    cargarGrupoMarcas = True
                    nombreGrupo = ArregloGrupos(i).ToString.Replace("'", "")
                    Exit For
                End If
            Next

            If cargarGrupoMarcas Then
                menuMercado = "Mercados,Segmentos,Subsegmentos," & nombreGrupo
            End If

            If btnMatriculaciones.Checked Then
                menuMercado = "Todos," & menuMercado
            End If

            aGrupos = Split(menuMercado, ",")

            With ContextMenu1
                .Items.Clear()
                .ShowCheckMargin = False
                .ShowImageMargin = False
            End With

            For Each menu As String In aGrupos

                ' creamos el menuitem del grupo

                Dim miMercado As New ToolStripMenuItem(menu.ToString)
                If sender.name <> bntLider.Name Then
                    ContextMenu1.Items.Add(miMercado)
                ElseIf miMercado.Text <> "Mercados" And miMercado.Text <> "Segmentos" And miMercado.Text <> "Subsegmentos" Then
                    ContextMenu1.Items.Add(miMercado)
                End If

                Dim valuesMenu = Nothing
                Select Case menu.ToString
                    Case "Mercados"
                        If sender.name <> bntLider.Name Then
                            valuesMenu = Split(VarMapas.Var_Mercado.Replace("'", ""), ",")
                        End If
                    Case "Segmentos"
                        If sender.name <> bntLider.Name Then
                            valuesMenu = Split(VarMapas.Var_Seg.Replace("'", ""), ",")
                        End If
                    Case "Subsegmentos"
                        If sender.name <> bntLider.Name Then
                            valuesMenu = Split(VarMapas.Var_SubSeg.Replace("'", ""), ",")
                        End If
                    Case "Marcas"
                        valuesMenu = Split(VarMapas.Var_Marca.Replace("'", ""), ",")
                    Case nombreGrupo
                        ' Reads the members of the matched group for this user, product and
                        ' database; nombreGrupo has already had its quotes removed.
                        Dim sql2 As String = "SELECT * " & _
                                            "FROM administracionOnline.dbo.usrGruposmarcasOnline " & _
                                            "WHERE IdUser='" & Replace(UserInfo.IdUser, "'", "''") & "' " & _
                                            "and PassUser='" & Replace(UserInfo.PassUser, "'", "''") & "' " & _
                                            "and Product='" & Replace(UserInfo.Product, "'", "''") & "' " & _
                                            "and BbDd='" & Replace(UserInfo.DataBase, "'", "''") & "' " & _
                                            "And NOMBREGRUPO = '" & nombreGrupo & "'"
                        Dim ds2 As New DataSet
                        ds2 = WebDs.MyReader(sql2, True, "DB_PASSWORD_PLACEHOLDER", "Table", UserInfo.DataBase)
                        Dim MarcasUsuarios As String = ""
                        For i = 0 To ds2.Tables("Table").Rows.Count - 1
                            ' For members A and B, the loop builds "'A','B',". TrimEnd makes it
                            ' "'A','B'", and removing quotes and splitting gives {"A","B"}. Double
                            ' quotes are first turned into single quotes, so they are stripped as
                            ' well.
                            MarcasUsuarios += "'" & ds2.Tables("Table").Rows(i).Item("NombreSubGrupo").ToString.Replace(Chr(34), "'") & "',"
                        Next
                        MarcasUsuarios = MarcasUsuarios.TrimEnd(","c)
                        valuesMenu = Split(MarcasUsuarios.Replace("'", ""), ",")
                End Select

                Select Case menu.ToString
                    ' These kinds get a flat submenu of their values, but only when the menu is
                    ' for btnDato.
                    Case "Mercados", "Segmentos", "Subsegmentos", nombreGrupo
                        If sender.name <> bntLider.Name Then
                            For Each selMenu In valuesMenu
                                Dim miSubMenu As New ToolStripMenuItem(selMenu.ToString)
                                miMercado.DropDownItems.Add(miSubMenu)
                                AddHandler miSubMenu.Click, AddressOf CmenuClick
                            Next
                        End If
                    Case "Todos"
                        Dim miSubMenu As New ToolStripMenuItem("Todos")
                        miMercado.DropDownItems.Add(miSubMenu)
                        AddHandler miSubMenu.Click, AddressOf CmenuClick
                    ' Reached by "Marcas", whose values may be many.
                    Case Else

                        ' UBound below 15 means at most 15 values, which go into a flat list. The
                        ' GoTo then skips the letter buckets and moves on to the next top-level
                        ' item.
                        If UBound(valuesMenu) < 15 Then
                            For Each selMenu In valuesMenu
                                Dim miSubMenuValor As New ToolStripMenuItem(selMenu.ToString)
                                miMercado.DropDownItems.Add(miSubMenuValor)
                                AddHandler miSubMenuValor.Click, AddressOf CmenuClick
                            Next
                            GoTo otraParte
                        End If

                        ' Larger lists are split into seven letter buckets in two passes. The
                        ' first pass creates headers only for initials that occur, in the order
                        ' first met, which is alphabetical because the query sorts. The second
                        ' pass attaches each value to its header.
                        Dim subMenu(6) As Boolean
                        Dim miSubMenu(6) As ToolStripMenuItem
                        For i = 0 To UBound(valuesMenu)
                            ' Uppercasing and FormD normalization split accented capitals into
                            ' base letter plus mark, so "Ébano" lands in the E–H bucket. Values
                            ' starting with a digit or other character match no case and are left
                            ' out of the menu. An empty value makes Substring throw, which the
                            ' outer Catch reports.
                            Select Case (valuesMenu(i).ToString.ToUpper.Normalize(System.Text.NormalizationForm.FormD).Substring(0, 1))
                                Case "A", "B", "C", "D"
                                    If Not subMenu(0) Then
                                        miSubMenu(0) = New ToolStripMenuItem("{A B C D}")
                                        miMercado.DropDownItems.Add(miSubMenu(0))
                                        subMenu(0) = True
                                    End If
                                Case "E", "F", "G", "H"
                                    If Not subMenu(1) Then
                                        miSubMenu(1) = New ToolStripMenuItem("{E F G H}")
                                        miMercado.DropDownItems.Add(miSubMenu(1))
                                        subMenu(1) = True
                                    End If
                                Case "I", "J", "K", "L"
                                    If Not subMenu(2) Then
                                        miSubMenu(2) = New ToolStripMenuItem("{I J K L}")
                                        miMercado.DropDownItems.Add(miSubMenu(2))
                                        subMenu(2) = True
                                    End If
                                Case "M", "N", "Ñ", "O"
                                    If Not subMenu(3) Then
                                        miSubMenu(3) = New ToolStripMenuItem("{M N Ñ O}")
                                        miMercado.DropDownItems.Add(miSubMenu(3))
                                        subMenu(3) = True
                                    End If
                                Case "P", "Q", "R", "S"
                                    If Not subMenu(4) Then
                                        miSubMenu(4) = New ToolStripMenuItem("{P Q R S}")
                                        miMercado.DropDownItems.Add(miSubMenu(4))
                                        subMenu(4) = True
                                    End If
                                Case "T", "U", "V", "W"
                                    If Not subMenu(5) Then
                                        miSubMenu(5) = New ToolStripMenuItem("{T U V W}")
                                        miMercado.DropDownItems.Add(miSubMenu(5))
                                        subMenu(5) = True
                                    End If
                                Case "X", "Y", "Z"
                                    If Not subMenu(6) Then
                                        miSubMenu(6) = New ToolStripMenuItem("{X Y Z}")
                                        miMercado.DropDownItems.Add(miSubMenu(6))
                                        subMenu(6) = True
                                    End If
                            End Select
                        Next i


                        ' This pass relies on the first pass having created a header for every
                        ' initial it meets, since both use the same test.
                        For i = 0 To UBound(valuesMenu)
                            Select Case (valuesMenu(i).ToString.ToUpper.Normalize(System.Text.NormalizationForm.FormD).Substring(0, 1))
                                Case "A", "B", "C", "D"
                                    Dim SubMenuGrupos As New ToolStripMenuItem(valuesMenu(i).ToString)

                                    miSubMenu(0).DropDownItems.Add(SubMenuGrupos)
                                    AddHandler SubMenuGrupos.Click, AddressOf CmenuClick
                                Case "E", "F", "G", "H"
                                    Dim SubMenuGrupos As New ToolStripMenuItem(valuesMenu(i).ToString)

                                    miSubMenu(1).DropDownItems.Add(SubMenuGrupos)
                                    AddHandler SubMenuGrupos.Click, AddressOf CmenuClick
                                Case "I", "J", "K", "L"
                                    Dim SubMenuGrupos As New ToolStripMenuItem(valuesMenu(i).ToString)

                                    miSubMenu(2).DropDownItems.Add(SubMenuGrupos)
                                    AddHandler SubMenuGrupos.Click, AddressOf CmenuClick
                                Case "M", "N", "Ñ", "O"
                                    Dim SubMenuGrupos As New ToolStripMenuItem(valuesMenu(i).ToString)

                                    miSubMenu(3).DropDownItems.Add(SubMenuGrupos)
                                    AddHandler SubMenuGrupos.Click, AddressOf CmenuClick
                                Case "P", "Q", "R", "S"
                                    Dim SubMenuGrupos As New ToolStripMenuItem(valuesMenu(i).ToString)

                                    miSubMenu(4).DropDownItems.Add(SubMenuGrupos)
                                    AddHandler SubMenuGrupos.Click, AddressOf CmenuClick
                                Case "T", "U", "V", "W"
                                    Dim SubMenuGrupos As New ToolStripMenuItem(valuesMenu(i).ToString)

                                    miSubMenu(5).DropDownItems.Add(SubMenuGrupos)
                                    AddHandler SubMenuGrupos.Click, AddressOf CmenuClick
                                Case "X", "Y", "Z"
                                    Dim SubMenuGrupos As New ToolStripMenuItem(valuesMenu(i).ToString)

                                    miSubMenu(6).DropDownItems.Add(SubMenuGrupos)
                                    AddHandler SubMenuGrupos.Click, AddressOf CmenuClick
                            End Select
                        Next i
                End Select

otraParte:
            Next menu

            ' One strip serves both buttons; every click rebuilds it before showing.
            btnDato.ContextMenuStrip = ContextMenu1
            bntLider.ContextMenuStrip = ContextMenu1

        Catch ex As Exception
            MessageBox.Show("Error cargando menu de mapas: " & vbCrLf & ex.Message, MyProductOnline, MessageBoxButtons.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the clicked item's parent text as owner and its own text as value, for example
    ''' "Mercados --&gt; Turismos". For items inside a letter bucket, the owner is the bucket header
    ''' such as "{A B C D}". generarMapa's Case Else maps that header to the brand column.
    ''' </summary>
    Private Sub CmenuClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If datoARepresentar = "" Then Exit Sub

        If datoARepresentar = "Dato" Then
            btnDato.Text = sender.OwnerItem.ToString & " --> " & sender.ToString
        Else
            bntLider.Text = sender.OwnerItem.ToString & " --> " & sender.ToString
        End If

        lbSenderOwner.Text = sender.OwnerItem.ToString
        lbSender.Text = sender.ToString
    End Sub

    ''' <summary>
    ''' The first checked button wins in this order; with none checked, registrations is returned.
    ''' The type handlers keep at most one checked.
    ''' </summary>
    Private Function userTipoMapa() As tipoMapa
        If btnMatriculaciones.Checked = True Then Return tipoMapa.matriculaciones
        If btnCuotas.Checked = True Then Return tipoMapa.cuotas
        If btnTartaMatriculaciones.Checked = True Then Return tipoMapa.tartaMatriculaciones
        If btnTartaCuotas.Checked = True Then Return tipoMapa.tartaCuotas
        Return tipoMapa.matriculaciones
    End Function

    ''' <summary>
    ''' With none checked, provincia is returned. municipio is never returned from here.
    ''' </summary>
    Private Function userTipoNivelMapa() As tipoNivelMapa
        If btnRegiones.Checked = True Then Return tipoNivelMapa.region
        If btnZonas.Checked = True Then Return tipoNivelMapa.zona
        If btnConcesiones.Checked = True Then Return tipoNivelMapa.concesion
        If btnProvincias.Checked = True Then Return tipoNivelMapa.provincia
        If btnComunidadesAutonomas.Checked = True Then Return tipoNivelMapa.comunidadAutonoma
        If btnCodPostales.Checked = True Then Return tipoNivelMapa.cp
        Return tipoNivelMapa.provincia
    End Function

    ''' <summary>
    ''' Reads UserInfo rather than its parameter. CPOST is left-padded to five digits: 1001 gets 5 -
    ''' 4 = 1 zero and becomes "01001". The statement is only stored here and runs later as a
    ''' subquery.
    ''' </summary>
    Private Sub cargarTablaMapasUsuario(ByVal IdUnico As String)
        Me.sqlMapas = "SELECT PRODUCTO,IDUNICO,MERCADO,SEG ,SUBSEG,MARCA,NPROV,NMUNI," & _
                   "replicate('0',5-LEN(cast( CPOST as varchar)))+CAST( CPOST as varchar) AS CPOST," & _
                   "MATRICUL " & _
                   " FROM administracionOnline.dbo.usrDatosMapas " & _
                   "WHERE PRODUCTO='" & Replace(UserInfo.Product, "'", "''") & "' AND IDUNICO='" & Replace(UserInfo.IdUnico, "'", "''") & "'"
    End Sub


    Private Sub bntLider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntLider.Click

        If bntLider.Text.ToString.IndexOf(" --> ") <> -1 Then
            lbSenderOwner.Text = bntLider.Text.ToString.Substring(0, bntLider.Text.ToString.IndexOf(" --> "))
            lbSender.Text = bntLider.Text.ToString.Substring(bntLider.Text.ToString.IndexOf(" --> ") + Len(" --> "))
        End If

        datoARepresentar = "Lider"
        cargando = True
        btnCuotas.Checked = True
        btnProvincias.Checked = True
        btnMatriculaciones.Checked = False
        btnTartaMatriculaciones.Checked = False
        btnTartaCuotas.Checked = False
        btnComunidadesAutonomas.Checked = False
        btnCodPostales.Checked = False
        btnRegiones.Checked = False
        btnZonas.Checked = False
        btnConcesiones.Checked = False
        cargando = False

        ContextHandler(bntLider, e)
        Dim pos As New Point
        pos.X = bntLider.Width + 10
        pos.Y = 50
        ' This position also adds btnDato's location, unlike btnDato_Click.
        bntLider.ContextMenuStrip.Show(Location + GroupControl1.Location + grpDatos.Location + btnDato.Location + bntLider.Location + pos)

    End Sub

    ''' <summary>
    ''' Re-reads the loading flag from the registry on every click, because another part of the
    ''' application may set it while this form is open. It then checks in turn that a value, a map
    ''' type, a data button and a level are chosen. The generators open the progress dialog, and it
    ''' is closed here.
    ''' </summary>
    Private Sub btnCalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcular.Click
        Dim tablaCargando As String
        tablaCargando = GetSetting("MIBERO", "CARGA", "cargando", "0")
        If CDbl(tablaCargando) = 0 Then
            UserInfo.cargandoTabla = False
        Else
            UserInfo.cargandoTabla = True
        End If

        If UserInfo.cargandoTabla = True Then
            MsgBox("No se puede crear un mapa si se están cargando datos de mapas.Espere un momento...", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        ' The labels are filled by CmenuClick or restored from a button caption.
        If lbSenderOwner.Text = "" Or lbSender.Text = "" Or datoARepresentar = "" Then
            MsgBox("Debe elegir un dato a representar", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        If btnMatriculaciones.Checked = False AndAlso btnTartaMatriculaciones.Checked = False AndAlso _
           btnCuotas.Checked = False AndAlso btnTartaCuotas.Checked = False Then
            MsgBox("Debe elegir un tipo de mapa a representar", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        If btnDato.Checked = False AndAlso bntLider.Checked = False Then
            MsgBox("Debe elegir un dato a representar", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        If btnComunidadesAutonomas.Checked = False AndAlso btnProvincias.Checked = False AndAlso btnCodPostales.Checked = False AndAlso _
           btnRegiones.Checked = False AndAlso btnZonas.Checked = False AndAlso btnConcesiones.Checked = False Then
            MsgBox("Debe elegir un nivel de detalle", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        If datoARepresentar = "Dato" Then
            generarMapa(userTipoMapa, userTipoNivelMapa, lbSenderOwner.Text, lbSender.Text)
        Else
            generarMapaLider(userTipoMapa, userTipoNivelMapa, lbSenderOwner.Text, lbSender.Text)
        End If

        frmProgressDialog.Close()

    End Sub

    ''' <summary>
    ''' Builds the grouping query for the chosen level and passes it to PintarDatosMapa, with the
    ''' chosen value as the legend title.
    ''' </summary>
    Private Sub generarMapa(ByVal tipo As tipoMapa, ByVal nivel As tipoNivelMapa, ByVal datoOwner As String, ByVal dato As String)
        Dim tipoDato As tipoDatoMapa
        Dim campoDato As String = ""
        Dim sql As String

        frmProgressDialog.MostrarProgressBar(MyProductOnline, "Generando mapa...", 2, Me, 0, False)
        Select Case datoOwner
            Case "Todos"
                tipoDato = tipoDatoMapa.mercado
            Case "Mercados"
                tipoDato = tipoDatoMapa.mercado
                campoDato = "MERCADO"
            Case "Segmentos"
                tipoDato = tipoDatoMapa.segmento
                campoDato = "SEG"
            Case "Subsegmentos"
                tipoDato = tipoDatoMapa.subsegmento
                campoDato = "SUBSEG"
            Case "Marcas"
                tipoDato = tipoDatoMapa.marca
                campoDato = "MARCA"
            Case Else
                tipoDato = tipoDatoMapa.grupoMarca
                campoDato = "MARCA"
        End Select

        ' Matriculaciones del dato por unidad del nivel; para cuotas, también el total de la unidad (DATO / DATO_2).
        Dim matDato As String = "SUM(D.MATRICUL)"
        ' With campoDato MARCA and dato X, this gives SUM(CASE WHEN D.MARCA='X' THEN D.MATRICUL
        ' ELSE 0 END). For shares, 30 of 200 yields DATO 3000 and DATO_2 200, which display as 15
        ' once divided.
        If campoDato <> "" Then matDato = "SUM(CASE WHEN D." & campoDato & "='" & Replace(dato, "'", "''") & "' THEN D.MATRICUL ELSE 0 END)"
        If tipo = tipoMapa.cuotas Or tipo = tipoMapa.tartaCuotas Then
            matDato = matDato & "*100 AS DATO,SUM(D.MATRICUL) AS DATO_2"
        Else
            matDato = matDato & " AS DATO"
        End If

        Select Case nivel
            ' Network levels join the network tables and place each unit at the average latitude
            ' and longitude of its territory rows. MostrarDatosPor therefore draws these units as
            ' circles.
            Case tipoNivelMapa.region, tipoNivelMapa.zona, tipoNivelMapa.concesion
                sql = "SELECT " & UnidadNivelMapa(nivel) & " AS NOMBRE,AVG(T.LATITUD) AS LATITUD,AVG(T.LONGITUD) AS LONGITUD," & matDato & " " & _
                      "FROM (" & sqlMapas & ") D,administracionOnline.dbo.ProvinciasDefaultOnline P,administracionOnLine.dbo.territorio T," & _
                      UserInfo.databaseRED & "Red_Redes R," & UserInfo.databaseRED & "Zona_Redes Z," & UserInfo.databaseRED & "Concesion_Redes C " & _
                      "WHERE D.NPROV=P.provincia AND T.IDPROV=P.IdProv AND T.NMUNI=D.NMUNI AND T.CPOST=D.CPOST " & _
                      "AND R.ID_RED=" & UserInfo.idRed & " AND R.IDPROV=P.IdProv AND R.NMUNI=D.NMUNI AND R.CPOST=D.CPOST " & _
                      "AND Z.ID_RED=R.ID_RED AND Z.IDZONA=R.IDZONA AND C.ID_RED=R.ID_RED AND C.IDZONA=R.IDZONA AND C.IDCONCESION=R.IDCONCESION "
            ' Other levels need only the provinces table. The alias comes from the enum name, for
            ' example PROVINCIA, COMUNIDADAUTONOMA or CP.
            Case Else
                sql = "SELECT " & UnidadNivelMapa(nivel) & " AS " & [Enum].GetName(GetType(tipoNivelMapa), nivel).ToUpper & "," & matDato & " " & _
                      "FROM (" & sqlMapas & ") D,administracionOnline.dbo.ProvinciasDefaultOnline P " & _
                      "WHERE D.NPROV=P.provincia "
        End Select
        ' Appended straight after the WHERE text; both branches end with a space so the clauses
        ' stay apart.
        sql &= "GROUP BY " & UnidadNivelMapa(nivel) & " ORDER BY 1"

        PintarDatosMapa(sql, nivel, tipoDato, dato)
    End Sub

    ''' <summary>
    ''' The returned aliases must match the FROM clauses in generarMapa: R, Z and C exist only in
    ''' the network branch, while P and D exist in both. Province, municipio and any other level
    ''' fall back to D.NPROV.
    ''' </summary>
    Private Function UnidadNivelMapa(ByVal nivel As tipoNivelMapa) As String
        Select Case nivel
            Case tipoNivelMapa.region
                Return "R.REGION"
            Case tipoNivelMapa.zona
                Return "Z.NOMBRE"
            Case tipoNivelMapa.concesion
                Return "C.NOMBRE"
            Case tipoNivelMapa.comunidadAutonoma
                Return "P.COMUNIDAD"
            Case tipoNivelMapa.cp
                Return "D.CPOST"
            Case Else
                Return "D.NPROV"
        End Select
    End Function

    ''' <summary>
    ''' For each province, finds the brand with the highest registrations and the chosen brand's
    ''' total as a share of it. The SQL is always per province whatever tipo and nivel say;
    ''' bntLider_Click forces the province level anyway.
    ''' </summary>
    Private Sub generarMapaLider(ByVal tipo As tipoMapa, ByVal nivel As tipoNivelMapa, ByVal datoOwner As String, ByVal dato As String)
        Dim marcasLider As String = ""
        Dim sql As String

        frmProgressDialog.MostrarProgressBar(MyProductOnline, "Generando mapa...", 2, Me, 0, False)
        ' El líder se busca entre todas las marcas del usuario (bajo Marcas o sus letras) o, si se eligió su grupo, entre las del grupo.
        If Split(UserInfo.GruposMarcas.Replace("'", ""), ",").Contains(datoOwner) Then
            marcasLider = "WHERE D.MARCA IN (SELECT NombreSubGrupo FROM administracionOnline.dbo.usrGruposmarcasOnline " & _
                          "WHERE IdUser='" & Replace(UserInfo.IdUser, "'", "''") & "' " & _
                          "and PassUser='" & Replace(UserInfo.PassUser, "'", "''") & "' " & _
                          "and Product='" & Replace(UserInfo.Product, "'", "''") & "' " & _
                          "and BbDd='" & Replace(UserInfo.DataBase, "'", "''") & "' " & _
                          "And NOMBREGRUPO = '" & Replace(datoOwner, "'", "''") & "') "
        End If

        ' Both statements go in one batch, so the #MARCAS temporary table from the first is
        ' visible to the second in the same session.
        sql = "SELECT D.NPROV,D.MARCA,SUM(D.MATRICUL) AS MAT " & _
              "INTO #MARCAS " & _
              "FROM (" & sqlMapas & ") D " & marcasLider & _
              "GROUP BY D.NPROV,D.MARCA "
        ' DATO is the chosen brand's total times 100 and DATO_2 is the leader's total. For
        ' example, 40 against 80 gives 4000 / 80 = 50, and a chosen brand that is itself the
        ' leader gives 100. Tied leaders yield several rows for one province.
        sql += "SELECT M.NPROV AS PROVINCIA,M.MARCA AS LIDER," & _
               "(SELECT SUM(CASE WHEN X.MARCA='" & Replace(dato, "'", "''") & "' THEN X.MAT ELSE 0 END) FROM #MARCAS X WHERE X.NPROV=M.NPROV)*100 AS DATO," & _
               "M.MAT AS DATO_2 " & _
               "FROM #MARCAS M " & _
               "WHERE M.MAT=(SELECT MAX(Y.MAT) FROM #MARCAS Y WHERE Y.NPROV=M.NPROV) ORDER BY 1"

        PintarDatosMapa(sql, nivel, tipoDatoMapa.marca, dato)
    End Sub

    ' Escribe el resultado de la SQL en el fichero de datos y lo importa como capa del mapa; Nothing si no hay datos.
    Private Function ImportarCapa(ByVal sql As String, ByVal nombreFichero As String) As MapPoint.DataSet
        ' The Replace collapses a doubled separator. Nothing comes back when the query had no rows
        ' or writing failed.
        Dim FileName As String = (PathTemp & "\" & nombreFichero).Replace("\\", "\")
        If Not CrearFicheroFromSQL(sql, FileName, UserInfo.idiomaMappointENG) Then Return Nothing
        Return MP.ActiveMap.DataSets.ImportData(FileName, , MapPoint.GeoCountry.geoCountrySpain, MapPoint.GeoDelimiter.geoDelimiterTab)
    End Function

    ' La capa de datos de los mapas del asistente, que sustituye a las capas que hubiera en el mapa.
    Private Sub PintarDatosMapa(ByVal sql As String, ByVal nivel As tipoNivelMapa, ByVal tipoDato As tipoDatoMapa, ByVal titulo As String)
        Dim MiCapa As MapPoint.DataSet
        frmProgressDialog.PerformStep("Generando datos...")
        ' Layers are removed from position 0 before the import, so a data map replaces everything
        ' shown, pushpins included.
        BorrarCapasMapa(0, False)
        MiCapa = ImportarCapa(sql, "DATOS_MAPA.txt")
        If MiCapa IsNot Nothing Then TipoDisposicionDatosMapa(nivel, tipoDato, MiCapa, titulo)
    End Sub

    ' Quita las capas de datos del mapa a partir de la posición "desde" y deja el mapa como guardado o no.
    Private Sub BorrarCapasMapa(ByVal desde As Integer, ByVal guardado As Boolean)
        ' Always deletes position desde, because each deletion shifts later layers down. With 3
        ' layers and desde 1, two deletions leave one layer.
        While MP.ActiveMap.DataSets.Count > desde
            MP.ActiveMap.DataSets(desde).Delete()
        End While
        MP.ActiveMap.Saved = guardado
    End Sub

    ''' <summary>
    ''' Community maps use first-level regions, provinces second-level regions and postal codes ZIP
    ''' areas. Any other level is placed by coordinates, so its query must supply LATITUD and
    ''' LONGITUD.
    ''' </summary>
    Private Function MostrarDatosPor(ByVal nivel As tipoNivelMapa) As MapPoint.GeoShowDataBy
        Select Case nivel
            Case tipoNivelMapa.comunidadAutonoma
                Return MapPoint.GeoShowDataBy.geoShowByRegion1
            Case tipoNivelMapa.provincia
                Return MapPoint.GeoShowDataBy.geoShowByRegion2
            Case tipoNivelMapa.cp
                Return MapPoint.GeoShowDataBy.geoShowByZipCode
            Case Else
                Return MapPoint.GeoShowDataBy.geoShowByLatLong
        End Select
    End Function

    ' Cómo se muestra una capa: áreas sombreadas para los niveles con territorio y círculos para los puntos;
    ' las cuotas (y el mapa de municipios) dividen DATO por DATO_2, y los tipos tarta se muestran como tartas.
    Private Sub TipoDisposicionDatosMapa(ByVal nivel As tipoNivelMapa, ByVal tipoDato As tipoDatoMapa, ByVal MiCapa As MapPoint.DataSet, ByVal titulo As String)
        ' For example, zona with cuotas gives shaded circles divided by DATO_2, and zona with
        ' registrations gives sized circles with no divisor. provincia with tartaCuotas gives pies
        ' divided by DATO_2. municipio always gives divided shaded circles, never pies. The type
        ' is re-read from the buttons, and tipoDato plays no part.
        Dim tipoMapaMP As MapPoint.GeoDataMapType = MapPoint.GeoDataMapType.geoDataMapTypeShadedArea
        Dim dividirPor As MapPoint.Field = Nothing
        Dim tipo As tipoMapa = userTipoMapa()
        Dim mostrarPor As MapPoint.GeoShowDataBy = MostrarDatosPor(nivel)
        Dim cuotas As Boolean = (nivel = tipoNivelMapa.municipio Or tipo = tipoMapa.cuotas Or tipo = tipoMapa.tartaCuotas)

        If mostrarPor = MapPoint.GeoShowDataBy.geoShowByLatLong Then
            tipoMapaMP = If(cuotas, MapPoint.GeoDataMapType.geoDataMapTypeShadedCircle, MapPoint.GeoDataMapType.geoDataMapTypeSizedCircle)
        End If
        If cuotas Then dividirPor = MiCapa.Fields("DATO_2")
        If nivel <> tipoNivelMapa.municipio And (tipo = tipoMapa.tartaMatriculaciones Or tipo = tipoMapa.tartaCuotas) Then
            tipoMapaMP = MapPoint.GeoDataMapType.geoDataMapTypePie
        End If

        ' The legend title and the layer name both take titulo, which for data maps is the chosen
        ' value.
        MiCapa.DisplayDataMap(tipoMapaMP, MiCapa.Fields("DATO"), mostrarPor, 5, dividirPor).LegendTitle = titulo
        MiCapa.Name = titulo
    End Sub
#End Region

#Region " Format Bar Items"

    ''' <summary>
    ''' Opens a saved map file in the map control, starting in My Documents.
    ''' </summary>
    Private Sub btnAbrir_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim Opener As New OpenFileDialog()
        Opener.DefaultExt = "ptm"
        Opener.Filter = "Ficheros de mapas (*.ptm)|*.ptm"
        Opener.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        If Opener.ShowDialog() = Windows.Forms.DialogResult.OK Then
            MP.OpenMap(Opener.FileName)
        End If
        Opener.Dispose()
    End Sub

    ''' <summary>
    ''' Saves the current map under the chosen file name.
    ''' </summary>
    Private Sub btnGrabar_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnGrabar.ItemClick
        Dim Saver As New SaveFileDialog()
        Saver.DefaultExt = "ptm"
        Saver.Filter = "Ficheros de mapas (*.ptm)|*.ptm"
        Saver.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        Dim resultado As DialogResult = Saver.ShowDialog()
        If resultado = Windows.Forms.DialogResult.OK Then
            MP.SaveMapAs(Saver.FileName)
        Else
            Saver.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Prints on A4. The two calls differ only in their final Boolean, which depends on whether the
    ''' side pane is showing the legend.
    ''' </summary>
    Private Sub btnImprimir_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnImprimir.ItemClick
        MP.ActiveMap.PageSetup.PaperSize = MapPoint.GeoPaperSize.geoPaperA4
        If MP.PaneState = MapPoint.GeoPaneState.geoPaneLegend Then
            MP.ActiveMap.PrintOut("", "", 1, MapPoint.GeoPrintArea.geoPrintMapArea, MapPoint.GeoPrintQuality.geoPrintQualityNormal, MapPoint.GeoPrintOrientation.geoPrintPortrait, False, True)
        Else
            MP.ActiveMap.PrintOut("", "", 1, MapPoint.GeoPrintArea.geoPrintMapArea, MapPoint.GeoPrintQuality.geoPrintQualityNormal, MapPoint.GeoPrintOrientation.geoPrintPortrait, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Switches the side pane to the legend.
    ''' </summary>
    Private Sub btnLeyenda_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnLeyenda.ItemClick
        MP.PaneState = MapPoint.GeoPaneState.geoPaneLegend
    End Sub

    Private Sub btnPlanearRuta_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnPlanearRuta.ItemClick
        MP.PaneState = MapPoint.GeoPaneState.geoPaneRoutePlanner
    End Sub


    Private Sub btnBuscarLugaresCercanos_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnBuscarLugaresCercanos.ItemClick
        MP.PaneState = MapPoint.GeoPaneState.geoPaneNearbyPlaces
    End Sub

    Private Sub btnMostrarOcultarIndicaciones_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnMostrarOcultarIndicaciones.ItemClick
        MP.PaneState = CType(8, MapPoint.GeoPaneState)
    End Sub

    ''' <summary>
    ''' Copies the current map to the clipboard and starts the COM class with the given CLSID, used
    ''' as the Excel application. It pastes at B3 of a new workbook while the thread culture is
    ''' en-US, restores the previous culture, and then makes the application visible.
    ''' </summary>
    Private Sub btnExportarExcel_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnExportarExcel.ItemClick
        MP.ActiveMap.CopyMap()

        Dim excelApp As Microsoft.Office.Interop.Excel.Application
        Dim excelBook As Microsoft.Office.Interop.Excel.Workbook
        Dim excelSheet As Microsoft.Office.Interop.Excel.Worksheet

        Dim ExcelGuid As New Guid("00024500-0000-0000-C000-000000000046")
        excelApp = Activator.CreateInstance(Type.GetTypeFromCLSID(ExcelGuid))
        Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        excelBook = excelApp.Workbooks.Add()
        excelSheet = excelBook.Worksheets(1)

        excelSheet.Range("B3").Select()
        excelSheet.Paste()
        Thread.CurrentThread.CurrentCulture = ci
        excelApp.Visible = True
    End Sub

    ''' <summary>
    ''' Toggles the competitor combo. When showing it, the selection is cleared under cargando, so
    ''' the reset paints nothing and the same brand can be chosen again.
    ''' </summary>
    Private Sub btnPushPinCompetencia_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnPushPinCompetencia.ItemClick
        If cmbRed2.Visible Then
            cmbRed2.Visible = False
        Else
            cargando = True
            cmbRed2.SelectedIndex = -1
            cargando = False
            cmbRed2.Visible = True
        End If
    End Sub


#End Region

#Region "Funciones para mapas"
    ''' <summary>
    ''' Sends four SELECT DISTINCT statements in one batch, and the code expects the results as
    ''' Table, Table1, Table2 and Table3 in statement order. Each result becomes a quoted comma
    ''' list, so rows A and B give 'A','B'. On error a message is shown and the lists may be left
    ''' partly rebuilt.
    ''' </summary>
    Private Sub cargarVariablesMapa()
        Dim sqlMercados As String = ""
        Dim ds As New DataSet()

        Try
            'MERCADO 
            sqlMercados = "Select distinct MERCADO from administracionOnline.dbo.usrDatosMapas where PRODUCTO = '" & Replace(UserInfo.Product, "'", "''") & "' and IDUNICO = '" & Replace(UserInfo.IdUnico, "'", "''") & "' order by 1 "
            'SEG
            sqlMercados = sqlMercados & "Select distinct SEG from administracionOnline.dbo.usrDatosMapas where PRODUCTO = '" & Replace(UserInfo.Product, "'", "''") & "' and IDUNICO = '" & Replace(UserInfo.IdUnico, "'", "''") & "' order by 1 "
            'SUBSEG
            sqlMercados = sqlMercados & "Select distinct SUBSEG from administracionOnline.dbo.usrDatosMapas where PRODUCTO = '" & Replace(UserInfo.Product, "'", "''") & "' and IDUNICO = '" & Replace(UserInfo.IdUnico, "'", "''") & "' order by 1 "
            'MARCAS
            sqlMercados = sqlMercados & "Select distinct MARCA from administracionOnline.dbo.usrDatosMapas where PRODUCTO = '" & Replace(UserInfo.Product, "'", "''") & "' and IDUNICO = '" & Replace(UserInfo.IdUnico, "'", "''") & "' order by 1 "

            ds = WebDs.MyReader(sqlMercados, True, "DB_PASSWORD_PLACEHOLDER", "Table", UserInfo.DataBase)

            Dim dr1 As DataRow
            VarMapas.Var_Mercado = ""
            For Each dr1 In ds.Tables("Table").Rows
                If VarMapas.Var_Mercado.Length > 0 Then VarMapas.Var_Mercado &= ","
                VarMapas.Var_Mercado &= "'" & dr1("MERCADO").ToString & "'"
            Next
            VarMapas.Var_Seg = ""
            For Each dr2 As DataRow In ds.Tables("Table1").Rows
                If VarMapas.Var_Seg.Length > 0 Then VarMapas.Var_Seg &= ","
                VarMapas.Var_Seg &= "'" & dr2("SEG").ToString & "'"
            Next
            VarMapas.Var_SubSeg = ""
            For Each dr3 As DataRow In ds.Tables("Table2").Rows
                If VarMapas.Var_SubSeg.Length > 0 Then VarMapas.Var_SubSeg &= ","
                VarMapas.Var_SubSeg &= "'" & dr3("SUBSEG").ToString & "'"
            Next
            VarMapas.Var_Marca = ""
            For Each dr4 As DataRow In ds.Tables("Table3").Rows
                If VarMapas.Var_Marca.Length > 0 Then VarMapas.Var_Marca &= ","
                VarMapas.Var_Marca &= "'" & dr4("MARCA").ToString & "'"
            Next

        Catch Ex As Exception
            MsgBox("Error al leer las variables de los mapas." & vbCrLf & Ex.Message, MsgBoxStyle.Information, MyProductOnline)
        End Try

    End Sub

    ''' <summary>
    ''' The level buttons behave as a radio group: checking one clears the others under cargando, so
    ''' their handlers return at once. Unchecking changes nothing, which can leave no level chosen;
    ''' btnCalcular rejects that.
    ''' </summary>
    Private Sub btnComunidadesAutonomas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComunidadesAutonomas.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnComunidadesAutonomas.Checked = True Then
            btnProvincias.Checked = False
            btnCodPostales.Checked = False
            btnRegiones.Checked = False
            btnZonas.Checked = False
            btnConcesiones.Checked = False
        End If
        cargando = False
    End Sub

    ''' <summary>
    ''' Same exclusive behaviour, for provinces.
    ''' </summary>
    Private Sub btnProvincias_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProvincias.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnProvincias.Checked = True Then
            btnComunidadesAutonomas.Checked = False
            btnCodPostales.Checked = False
            btnRegiones.Checked = False
            btnZonas.Checked = False
            btnConcesiones.Checked = False
        End If
        cargando = False
    End Sub

    ''' <summary>
    ''' Same exclusive behaviour, for postal codes.
    ''' </summary>
    Private Sub btnCodPostales_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCodPostales.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnCodPostales.Checked = True Then
            btnProvincias.Checked = False
            btnComunidadesAutonomas.Checked = False
            btnRegiones.Checked = False
            btnZonas.Checked = False
            btnConcesiones.Checked = False
        End If
        cargando = False
    End Sub

    ''' <summary>
    ''' Same exclusive behaviour, for regions.
    ''' </summary>
    Private Sub btnRegiones_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegiones.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnRegiones.Checked = True Then
            btnProvincias.Checked = False
            btnCodPostales.Checked = False
            btnComunidadesAutonomas.Checked = False
            btnZonas.Checked = False
            btnConcesiones.Checked = False
        End If
        cargando = False
    End Sub

    ''' <summary>
    ''' Same exclusive behaviour, for zones.
    ''' </summary>
    Private Sub btnZonas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZonas.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnZonas.Checked = True Then
            btnProvincias.Checked = False
            btnCodPostales.Checked = False
            btnRegiones.Checked = False
            btnComunidadesAutonomas.Checked = False
            btnConcesiones.Checked = False
        End If
        cargando = False
    End Sub

    ''' <summary>
    ''' Same exclusive behaviour, for concessions.
    ''' </summary>
    Private Sub btnConcesiones_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConcesiones.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnConcesiones.Checked = True Then
            btnProvincias.Checked = False
            btnCodPostales.Checked = False
            btnRegiones.Checked = False
            btnZonas.Checked = False
            btnComunidadesAutonomas.Checked = False
        End If
        cargando = False
    End Sub


    ''' <summary>
    ''' Runs the SQL and writes a tab-delimited file for MapPoint import: a quoted header row, then
    ''' one line per record. Returns True once rows are written. It returns False when the query is
    ''' empty, leaving the file truncated to nothing by Output mode, or when writing fails.
    ''' numRecords receives the row count. An exception from MyReader propagates before any file is
    ''' opened.
    ''' </summary>
    Public Function CrearFicheroFromSQL(ByVal sql As String, ByVal FileName As String, Optional ByVal idiomaIngles As Boolean = False, Optional ByRef numRecords As Integer = 0) As Boolean
        Dim FileHandler = FreeFile()
        Dim ds As New DataSet()
        Dim columnHeaders As String = ""
        Dim fieldRecord As String = ""
        Dim numColumns As Integer
        Dim numFila As Integer

        ds = WebDs.MyReader(sql, True, "DB_PASSWORD_PLACEHOLDER", "table", UserInfo.DataBase)
        numRecords = ds.Tables("table").Rows.Count
        FileOpen(FileHandler, FileName, OpenMode.Output, OpenAccess.Write)

        If ds.Tables("table").Rows.Count > 0 Then

            ' Ahora que tenemos el DataSet cargado, geneneramos el contenido del fichero
            For numColumns = 0 To ds.Tables("table").Columns.Count - 1
                ' Every header name is quoted and followed by a tab, trailing tab included.
                columnHeaders &= Chr(34) & ds.Tables("table").Columns(numColumns).ColumnName & Chr(34) & Chr(9)
            Next numColumns

            ' Headers are uppercased and the coordinate and territory names switched between
            ' Spanish and English. In English mode a "LATITUD" header becomes "LATITUDE"; in
            ' Spanish mode "LATITUDE" becomes "LATITUD".
            If idiomaIngles Then
                columnHeaders = Replace(UCase(columnHeaders), "LONGITUD", "LONGITUDE", , , CompareMethod.Binary)
                columnHeaders = Replace(UCase(columnHeaders), "LATITUD", "LATITUDE", , , CompareMethod.Binary)
                columnHeaders = Replace(UCase(columnHeaders), "TERRITORIO", "TERRITORY", , , CompareMethod.Binary)
            Else
                columnHeaders = Replace(UCase(columnHeaders), "LONGITUDE", "LONGITUD", , , CompareMethod.Binary)
                columnHeaders = Replace(UCase(columnHeaders), "LATITUDE", "LATITUD", , , CompareMethod.Binary)
                columnHeaders = Replace(UCase(columnHeaders), "TERRITORY", "TERRITORIO", , , CompareMethod.Binary)
            End If

            ' Print adds no line end, so LF then CR are appended explicitly.
            Print(FileHandler, columnHeaders & Chr(10) & Chr(13))
            columnHeaders = ""
            ' Y, seguidamente todos los registros en si

            Try

                For numFila = 0 To ds.Tables("table").Rows.Count - 1

                    For numColumns = 0 To ds.Tables("table").Columns.Count - 1
                        Dim columnType As String = ds.Tables("table").Columns(numColumns).DataType.ToString()

                        ' Text columns are quoted. Numbers and other types are written through
                        ' ToString in the current culture's format.
                        If columnType = "System.String" Then
                            fieldRecord &= Chr(34) & ds.Tables("table").Rows(numFila)(numColumns).ToString & Chr(34) & Chr(9)
                        Else
                            fieldRecord &= ds.Tables("table").Rows(numFila)(numColumns).ToString & Chr(9)
                        End If

                    Next numColumns
                    Print(FileHandler, fieldRecord & Chr(10) & Chr(13))
                    fieldRecord = ""
                Next

            Catch ex As Exception
                MsgBox(ex.Message)
                FileClose(FileHandler)
                Return False
            End Try

            FileClose(FileHandler)
            numRecords = ds.Tables("table").Rows.Count
            Return True
        Else
            ' No hay datos en la query. Cerramos el fichero y borramos su contenido.
            FileClose(FileHandler)
            Return False
        End If

    End Function


    Private Sub btnMatriculaciones_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMatriculaciones.CheckedChanged

        If btnDato.Text.Contains("Todos") = True AndAlso btnMatriculaciones.Checked = False Then
            btnDato.Text = "Mercado, Segmento, " & Chr(13) & Chr(10) & "Subsegmento, Grupos, " & Chr(13) & Chr(10) & "Marcas"
            lbSender.Text = ""
            lbSenderOwner.Text = ""
            btnDato.Checked = False
            datoARepresentar = ""
        End If

        If cargando = True Then Exit Sub

        cargando = True
        If btnMatriculaciones.Checked = True Then
            btnTartaMatriculaciones.Checked = False
            btnCuotas.Checked = False
            btnTartaCuotas.Checked = False
        End If
        cargando = False
    End Sub

    Private Sub btnTartaMatriculaciones_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTartaMatriculaciones.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnTartaMatriculaciones.Checked = True Then
            btnMatriculaciones.Checked = False
            btnCuotas.Checked = False
            btnTartaCuotas.Checked = False
        End If
        cargando = False
    End Sub

    Private Sub btnCuotas_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCuotas.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnCuotas.Checked = True Then
            btnMatriculaciones.Checked = False
            btnTartaMatriculaciones.Checked = False
            btnTartaCuotas.Checked = False
        End If
        cargando = False
    End Sub

    Private Sub btnTartaCuotas_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTartaCuotas.CheckedChanged
        If cargando = True Then Exit Sub
        cargando = True
        If btnTartaCuotas.Checked = True Then
            btnMatriculaciones.Checked = False
            btnCuotas.Checked = False
            btnTartaMatriculaciones.Checked = False
        End If
        cargando = False
    End Sub

    ''' <summary>
    ''' Compares the first version row for this application with ProductVersion. If the stored
    ''' version is newer, a mandatory update shows a message, writes a registry value and ends the
    ''' process at once without raising form closing events. An optional update asks first. Text
    ''' that is not in version format makes the Version constructor throw.
    ''' </summary>
    Private Sub ComprobarVersion()
        Dim Sql As String
        'Comprobando si esta aplicación si tiene actualización obligatoria
        Sql = "SELECT * FROM administracionOnline.[dbo].[VERSIONES] WHERE APP='DALRENOR'"
        Dim ds As New DataSet()
        ds = WebDs.MyReader(Sql, True, "DB_PASSWORD_PLACEHOLDER", "VERSIONES", UserInfo.DataBase)
        If ds.Tables("VERSIONES").Rows.Count > 0 Then
            Dim VersionBbdd As String
            VersionBbdd = ds.Tables("VERSIONES").Rows(0).Item("VERSION").ToString
            If New Version(VersionBbdd) > New Version(Application.ProductVersion) Then
                Dim aRet As MsgBoxResult
                If ds.Tables("VERSIONES").Rows(0).Item("ACT_OBLIGATORIA").ToString = "True" Then
                    aRet = MsgBox("Esta aplicación necesita una actualización." & Chr(13) & Chr(10) & "A continuación se cerrará. Pulse de nuevo para crear un mapa y se actualizará automáticamente.", MsgBoxStyle.Information, MyProductOnline)
                    SaveSetting("DalreNor", "Entorno", "ExecutablePath", "NO EXISTE")
                    End
                Else
                    aRet = MsgBox("Esta aplicación necesita una actualización.¿Quiere actualizar ahora?.", MsgBoxStyle.Information + MsgBoxStyle.YesNo, MyProductOnline)
                    If aRet = MsgBoxResult.Yes Then
                        aRet = MsgBox("A continuación se cerrará. Pulse de nuevo para crear un mapa y se actualizará automáticamente.", MsgBoxStyle.Information, MyProductOnline)
                        SaveSetting("DalreNor", "Entorno", "ExecutablePath", "NO EXISTE")
                        End
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds a popup of the zones and concessions in the user's network that cover postal codes
    ''' where the user has data. The first statement stores distinct zone and concession pairs in
    ''' #a; the second adds their names, ordered by zone id and then concession id.
    ''' </summary>
    Private Sub btnElegirConcesion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnElegirConcesion.Click
        Try
            Dim pop As New PopupMenu
            With pop
                .Manager = BarManager1
                .MenuAppearance.MenuCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                .ShowCaption = True
            End With

            Dim sql As String = "SELECT DISTINCT IDZONA,IDCONCESION " & _
                                "into #a " & _
                                "from " & _
                                "(select IDZONA,IDCONCESION,IDPROV,NMUNI,CPOST from " & UserInfo.databaseRED & "Red_Redes where ID_RED=" & UserInfo.idRed & ") a," & _
                                "(SELECT a.*,p.IdProv FROM administracionOnline.dbo.usrDatosMapas a,administracionOnline.dbo.ProvinciasDefaultOnline p " & _
                                "where PRODUCTO='" & Replace(UserInfo.Product, "'", "''") & "' " & _
                                "AND IDUNICO='" & Replace(UserInfo.IdUnico, "'", "''") & "' " & _
                                "and a.NPROV=p.provincia) b " & _
                                "where a.IDPROV=b.IdProv and a.NMUNI=b.NMUNI AND a.CPOST=b.CPOST " & _
                                " select Z.NOMBRE as ZNOMBRE,Z.IDZONA,C.NOMBRE as CNOMBRE,C.IDCONCESION from " & UserInfo.databaseRED & "Zona_Redes z," & UserInfo.databaseRED & "Concesion_Redes c,#a a " & _
                                "where z.ID_RED=c.ID_RED and z.EMPRESA=c.EMPRESA and z.IDZONA=c.IDZONA and z.ID_RED=" & UserInfo.idRed & " and z.IDZONA=a.IDZONA and c.IDZONA=a.IDZONA and c.IDCONCESION=a.IDCONCESION order by 2,4"

            Dim x As Integer
            Dim y As String = ""
            Dim ds As New DataSet
            ds = WebDs.MyReader(sql, True, "DB_PASSWORD_PLACEHOLDER", "Table", UserInfo.DataBase)

            If ds.Tables("Table").Rows.Count > 0 Then
                Dim zona As String = ""
                Dim Elem As BarSubItem
                Elem = New BarSubItem

                pop.ItemLinks.Clear()

                ' Rows arrive sorted by zone, so a new submenu opens whenever the zone name
                ' changes. The submenu's Tag holds the zone id, each item's Tag holds the
                ' concession id, and the Name "MenuConcesion" lets BarManager1_ItemClick recognise
                ' it.
                For x = 0 To ds.Tables("Table").Rows.Count - 1
                    ' zona starts empty, so the first row always opens a submenu unless its zone
                    ' name is empty.
                    If zona <> ds.Tables("Table").Rows(x).Item("ZNOMBRE") Then

                        Elem = CargarSubMenu(pop, ds.Tables("Table").Rows(x).Item("IDZONA"), ds.Tables("Table").Rows(x).Item("ZNOMBRE"), "Zona")
                        zona = ds.Tables("Table").Rows(x).Item("ZNOMBRE")
                    End If

                    ' creamos el menuitem del grupo
                    Dim MenuBar As New BarButtonItem
                    With MenuBar
                        .Tag = ds.Tables("Table").Rows(x).Item("IDCONCESION")
                        .Caption = ds.Tables("Table").Rows(x).Item("CNOMBRE")
                        .Name = "MenuConcesion"
                    End With

                    Elem.AddItem(MenuBar)

                Next

                pop.ShowPopup(Cursor.Position)
            End If
        Catch ex As Exception
            MessageBox.Show("Error cargando menu de concesiones: " & vbCrLf & ex.Message, MyProductOnline, MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a new submenu directly to the popup and returns it, so the caller can attach items
    ''' under it.
    ''' </summary>
    Private Function CargarSubMenu(ByRef PopUp As DevExpress.XtraBars.PopupMenu, ByVal MyTag As String, ByVal MyCaption As String, ByVal MyName As String) As DevExpress.XtraBars.BarSubItem
        Dim submenu As New DevExpress.XtraBars.BarSubItem
        With submenu
            .Tag = MyTag
            .Caption = MyCaption
            .Name = MyName
        End With
        PopUp.AddItem(submenu)
        Return (submenu)
    End Function

    ''' <summary>
    ''' Receives clicks from every item of BarManager1, so links without an item Tag and submenu
    ''' headers are ignored. Popup items are told apart by the Name given when the popups were
    ''' built.
    ''' </summary>
    Private Sub BarManager1_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarManager1.ItemClick
        If e.Link Is Nothing Then Exit Sub
        If e.Link.Item.Tag Is Nothing Then Exit Sub
        If e.Link.Item.ToString = "DevExpress.XtraBars.BarSubItem" Then
            Exit Sub
        End If


        Dim elem As DevExpress.XtraBars.BarButtonItem = Nothing
        Dim elemSub As DevExpress.XtraBars.BarSubItem = Nothing

        Dim Opcion As String = ""
        Dim MyFuente As String = ""
        Dim MyOp As String = ""

        Select Case e.Link.Item.Name
            Case "MenuConcesion"
                ' The zone comes from the parent submenu's Tag. Both Tag strings are converted
                ' implicitly into the Integer fields.
                MapasCon_IDZONA = e.Link.OwnerItem.Tag.ToString
                MapasCon_IDCON = e.Link.Item.Tag.ToString
                MyOp = "MenuConcesion"
            Case "MenuGrupoMarca"
                MapasCon_MARCA = e.Link.Item.Tag.ToString
                sender = e.Link.OwnerItem.ToString
                MyOp = "MenuGrupoMarca"
        End Select

        Select Case MyOp
            Case "MenuConcesion"
                ' The caption replaces the placeholder text, and the map buttons compare against
                ' that text to know a choice was made.
                btnElegirConcesion.Text = e.Link.Item.Caption.ToString
            Case "MenuGrupoMarca"
                btnElegirMarca.Text = e.Link.Item.Caption.ToString
        End Select

    End Sub

    ''' <summary>
    ''' Builds the brand popup: one submenu titled with the first matching group, found as in
    ''' ContextHandler and empty when none matches. It lists every brand in VarMapas.Var_Marca, each
    ''' named "MenuGrupoMarca" and carrying the brand as both Tag and caption.
    ''' </summary>
    Private Sub btnElegirMarca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnElegirMarca.Click
        Try
            Dim pop3 As New PopupMenu
            With pop3
                .Manager = BarManager1
                .MenuAppearance.MenuCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                .ShowCaption = True
            End With

            Dim ArregloGrupos() As String

            ArregloGrupos = UserInfo.GruposMarcas.Split(",")

            Dim grupo As Boolean = False
            Dim NombreGrupo As String = ""
            For i = 0 To ArregloGrupos.Length - 1
                If ArregloGrupos.Length = 1 And ArregloGrupos(0) = "" Then
                    Exit For
                End If
                If VarCubo.Var_Cubo.Contains(ArregloGrupos(i)) Then
                    grupo = True
                    NombreGrupo = ArregloGrupos(i).ToString.Replace("'", "")
                    Exit For
                End If
            Next

            Dim Elem3 As BarSubItem
            Elem3 = New BarSubItem

            pop3.ItemLinks.Clear()
            Elem3 = CargarSubMenu(pop3, NombreGrupo, NombreGrupo, "GrupoMarca")
            Dim values
            values = Split(VarMapas.Var_Marca.Replace("'", ""), ",")

            For Each selValue In values

                Dim menub As New BarButtonItem

                With menub
                    .Tag = selValue
                    .Caption = selValue
                    .Name = "MenuGrupoMarca"
                End With

                Elem3.AddItem(menub)

            Next

            pop3.ShowPopup(Cursor.Position)
        Catch ex As Exception
            MessageBox.Show("Error cargando menu de grupo de marcas: " & vbCrLf & ex.Message, MyProductOnline, MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same loading check as btnCalcular and requires both popup choices. Those are
    ''' detected by comparing captions with their placeholder texts, which must match the designer's
    ''' initial captions.
    ''' </summary>
    Private Sub btnMapaConcesion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMapaConcesion.Click
        Dim tablaCargando As String
        tablaCargando = GetSetting("MIBERO", "CARGA", "cargando", "0")
        If CDbl(tablaCargando) = 0 Then
            UserInfo.cargandoTabla = False
        Else
            UserInfo.cargandoTabla = True
        End If

        If UserInfo.cargandoTabla = True Then
            MsgBox("No se puede crear un mapa si se están cargando datos de mapas.Espere un momento...", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        If btnElegirConcesion.Text = "Elegir Concesión" Then
            MsgBox("Debe elegir una concesión a representar", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        If btnElegirMarca.Text = "Elegir Marca" Then
            MsgBox("Debe elegir una marca del grupo a representar", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        generarMapaConcesion(MapasCon_IDZONA, MapasCon_IDCON)
        frmProgressDialog.Close()
    End Sub

    ''' <summary>
    ''' After clearing the map, draws three kinds of layer in order: the concession's postal codes,
    ''' the zone's postal codes by concession, and registration points per brand.
    ''' PintarMatriculacionesConcesion opens its own progress dialog, hence the Close before it. The
    ''' detail form is then closed if open and shown again with these ids.
    ''' </summary>
    Private Sub generarMapaConcesion(ByVal IDZONA As Integer, ByVal IDCON As Integer)

        frmProgressDialog.MostrarProgressBar(MyProductOnline, "Generando mapa...", 3, Me, 0, False)
        BorrarCapasMapa(0, False)

        PintarConcesion(IDZONA, IDCON, tipoNivelMapa.cp)

        PintarTerritorioConcesion(IDZONA, IDCON)
        frmProgressDialog.Close()

        PintarMatriculacionesConcesion(IDZONA, IDCON)
        frmProgressDialog.Close()

        If FormsOpen.DetalleConcesion = True Then
            frmDetalleConcesion.Close()
            FormsOpen.DetalleConcesion = False
        End If

        If FormsOpen.DetalleConcesion = False Then
            With frmDetalleConcesion
                .idZona = IDZONA
                .idConcesion = IDCON
                .tipoInforme = "MapaConcesion"
                .databaseRED = UserInfo.databaseRED
                .Show()
            End With
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ' El territorio de la concesión: sus códigos postales en la red del usuario.
    Private Sub PintarConcesion(ByVal IdZona As Integer, ByVal IdConcesion As Integer, ByVal nivel As tipoNivelMapa)
        PintarTerritorio("AND R.IDCONCESION=" & IdConcesion & " ", IdZona, btnElegirConcesion.Text, nivel)
    End Sub

    ' Los códigos postales de la zona, cada uno con la concesión a la que pertenece, para que la concesión destaque entre sus vecinas.
    Private Sub PintarTerritorioConcesion(ByVal IdZona As Integer, ByVal IdConcesion As Integer)
        PintarTerritorio("", IdZona, "Zona de " & btnElegirConcesion.Text, tipoNivelMapa.cp)
    End Sub

    ''' <summary>
    ''' filtro is inserted between clauses, so it must be empty or start with AND and end with a
    ''' space. Postal codes are padded to five digits. The concession name becomes TERRITORIO, or
    ''' TERRITORY in English mode, and shades each area.
    ''' </summary>
    Private Sub PintarTerritorio(ByVal filtro As String, ByVal IdZona As Integer, ByVal nombreCapa As String, ByVal nivel As tipoNivelMapa)
        Dim MiCapa As MapPoint.DataSet
        Dim sql As String = "SELECT DISTINCT replicate('0',5-LEN(cast(R.CPOST as varchar)))+CAST(R.CPOST as varchar) AS CP,C.NOMBRE AS TERRITORIO " & _
                            "FROM " & UserInfo.databaseRED & "Red_Redes R," & UserInfo.databaseRED & "Concesion_Redes C " & _
                            "WHERE R.ID_RED=" & UserInfo.idRed & " AND R.IDZONA=" & IdZona & " " & filtro & _
                            "AND C.ID_RED=R.ID_RED AND C.IDZONA=R.IDZONA AND C.IDCONCESION=R.IDCONCESION ORDER BY 1"

        frmProgressDialog.PerformStep("Generando territorio...")
        MiCapa = ImportarCapa(sql, "TERRITORIO_MAPA.txt")
        If MiCapa Is Nothing Then Exit Sub
        MiCapa.DisplayDataMap(MapPoint.GeoDataMapType.geoDataMapTypeShadedArea, MiCapa.Fields(2), MostrarDatosPor(nivel)).LegendTitle = nombreCapa
        MiCapa.Name = nombreCapa
    End Sub

    ''' <summary>
    ''' For each brand in VarMapas, adds one point layer with one point per registration, each
    ''' offset at random around its postal code's coordinates. Symbol ids start at 49 and rise by
    ''' one per brand, so every brand's layer gets a different symbol. The progress bar has one step
    ''' per brand.
    ''' </summary>
    Private Sub PintarMatriculacionesConcesion(ByVal IdZona As String, ByVal IdConcesion As String)
        Cursor.Current = Cursors.WaitCursor
        Dim sql As String
        Dim aMarcas
        Dim aux As String = ""
        Dim Simbolo As Integer
        Dim MiCapa As MapPoint.DataSet
        Dim MyMarca As String
        Dim MyDs As DataSet

        ' Primero generará un FICHERO GEOCODIFICADO en el formato que se especifica a MapPoint.
        Dim FileName As String

        aux = VarMapas.Var_Marca.Replace("'", "")
        aMarcas = Split(aux, ",", , CompareMethod.Text)

        frmProgressDialog.MostrarProgressBar(MyProductOnline, "Generando matriculaciones...", UBound(aMarcas) + 1, Me, 0, False)
        Simbolo = 49
        For Each MyMarca In aMarcas

            MyDs = New DataSet()
            sql = "select a.NPROV,b.NMUNI,b.CPOST as CP,t.LATITUD,t.LONGITUD, SUM(MATRICUL) as MAT " & _
                  "from (SELECT a.*,p.IdProv FROM administracionOnline.dbo.usrDatosMapas a,administracionOnline.dbo.ProvinciasDefaultOnline p " & _
                  "where PRODUCTO='" & Replace(UserInfo.Product, "'", "''") & "' " & _
                  "AND IDUNICO='" & Replace(UserInfo.IdUnico, "'", "''") & "' " & _
                  "and a.NPROV=p.provincia and MARCA='" & MyMarca & "') a," & _
                    "(SELECT IDPROV,NMUNI,CPOST FROM " & UserInfo.databaseRED & "RED_REDES WHERE IDCONCESION = " & IdConcesion & " AND IDZONA = " & IdZona & " AND ID_RED = " & UserInfo.idRed & ") b, " & _
                   "administracionOnLine.dbo.territorio t " & _
                   "where a.IDPROV = t.Idprov " & _
                   "And a.nmuni = t.nmuni And a.cpost = t.cpost and a.IDPROV=b.Idprov and a.nmuni=b.nmuni and a.cpost=b.cpost " & _
                   "group by a.NPROV,b.NMUNI,b.CPOST,t.LATITUD,t.LONGITUD"
            MyDs = WebDs.MyReader(sql, True, "DB_PASSWORD_PLACEHOLDER", "Table", UserInfo.DataBase)

            frmProgressDialog.PerformStep("Generando matriculaciones...")
            ' Seven characters of a new GUID give each brand its own working table name. The table
            ' is dropped after that brand's file is written.
            Dim tablaTemp As String = "Temp_" & System.Guid.NewGuid.ToString.Substring(1, 7) & "_Conces"
            CrearTablaMatriculaciones(MyDs, tablaTemp)
            FileName = PathTemp & "\" & "TERRITORIO_MAPA.txt"
            FileName = FileName.Replace("\\", "\")
            Dim numRecords As Integer
            ' The brand is written as the first column of every row. A layer is imported only when
            ' the file got rows.
            CrearFicheroFromSQL("select '" & MyMarca & "',* from " & tablaTemp, FileName, UserInfo.idiomaMappointENG, numRecords)

            If Not numRecords = 0 Then
                MiCapa = MP.ActiveMap.DataSets.ImportData(FileName, , MapPoint.GeoCountry.geoCountrySpain, MapPoint.GeoDelimiter.geoDelimiterTab)
                MiCapa.Symbol = Simbolo
                MiCapa.Name = MyMarca
            End If

            sql = "IF EXISTS(SELECT 1 FROM sys.objects WHERE OBJECT_ID = OBJECT_ID(N'" & tablaTemp & "') AND type = (N'U')) DROP TABLE " & tablaTemp
            WebDs.MyReader(sql, False, "DB_PASSWORD_PLACEHOLDER", "", UserInfo.DataBase)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Simbolo += 1
        Next
        frmProgressDialog.Close()
    End Sub

    ''' <summary>
    ''' Creates the working table and inserts one row per registration. A postal code with MAT 3
    ''' gets three rows, each moved separately by CalcularPosicionAleatoria.
    ''' </summary>
    Private Sub CrearTablaMatriculaciones(ByVal MyDs As DataSet, ByVal tablaTemp As String)
        'Creamos la tabla temporal
        Dim vSql As String = "IF EXISTS(SELECT 1 FROM sys.objects WHERE OBJECT_ID = OBJECT_ID(N'" & tablaTemp & "') AND type = (N'U')) DROP TABLE " & tablaTemp
        vSql += " "
        vSql = "CREATE TABLE " & tablaTemp & " ( "
        vSql += "PROVINCIA NVARCHAR(50) NULL, "
        vSql += "MUNICIPIO NVARCHAR(75) NULL, "
        vSql += "CPOST INT NULL, "
        vSql += "LATITUD FLOAT NULL, "
        vSql += "LONGITUD FLOAT NULL) "
        WebDs.MyReader(vSql, False, "DB_PASSWORD_PLACEHOLDER", "", UserInfo.DataBase)
        vSql = ""
        For i As Integer = 0 To MyDs.Tables("Table").Rows.Count - 1

            For j = 0 To MyDs.Tables("Table").Rows(i).Item("MAT") - 1
                Dim lat As Double = MyDs.Tables("Table").Rows(i).Item("LATITUD")
                Dim lon As Double = MyDs.Tables("Table").Rows(i).Item("LONGITUD")
                ' Calculamos una posición aleatoria en la que se pintará cada punto. 
                ' Esto tiene que ver con un asunto de "privacidad" de las coordenadas de los clientes.
                Call CalcularPosicionAleatoria("Cpostal", lat, lon)

                vSql += "Insert into " & tablaTemp & " VALUES ( "
                vSql += "'" & MyDs.Tables("Table").Rows(i).Item("NPROV").ToString.Replace("'", "''") & "',"
                vSql += "'" & MyDs.Tables("Table").Rows(i).Item("NMUNI").ToString.Replace("'", "''") & "',"
                vSql += MyDs.Tables("Table").Rows(i).Item("CP") & ","
                ' The decimal comma is swapped for a dot so the SQL numeric literal parses;
                ' "40,4168" becomes "40.4168".
                vSql += lat.ToString.Replace(",", ".") & ","
                vSql += lon.ToString.Replace(",", ".") & ")"
                ' INSERT statements accumulate and are sent once the text passes 3500 characters.
                ' This is checked after each row and after each postal code, and whatever remains
                ' is sent after the loop.
                If vSql.Length > 3500 Then
                    WebDs.MyReader(vSql, False, "DB_PASSWORD_PLACEHOLDER", "", UserInfo.DataBase)
                    vSql = ""
                End If
            Next
            If vSql.Length > 3500 Then
                WebDs.MyReader(vSql, False, "DB_PASSWORD_PLACEHOLDER", "", UserInfo.DataBase)
                vSql = ""
            End If
        Next

        If vSql.Length > 0 Then
            WebDs.MyReader(vSql, False, "DB_PASSWORD_PLACEHOLDER", "", UserInfo.DataBase)
            vSql = ""
        End If

    End Sub

    ''' <summary>
    ''' Shifts a coordinate by a uniform amount within ±radLat and ±radLong. Cpostal uses the base
    ''' radii, Poblacion five times them and Provincia twenty times; any other text leaves both at
    ''' zero, so nothing moves. With Rnd 0.75, the latitude shift is (-1 + 1.5) × 0.00903 =
    ''' 0.004515.
    ''' </summary>
    Private Sub CalcularPosicionAleatoria(ByVal EncontradoPor As String, ByRef latitud As Double, ByRef longitud As Double)
        Dim radio As Double
        Dim radio2 As Double = 0.01186
        radio = 0.00903
        Dim radLat As Double
        Dim radLong As Double
        Dim nLat As Double
        Dim nLong As Double

        Select Case EncontradoPor
            Case "Cpostal"
                radLat = radio
                radLong = radio2
            Case "Poblacion"
                radLat = radio * 5
                radLong = radio2 * 5
            Case "Provincia"
                radLat = radio * 20
                radLong = radio2 * 20
        End Select


        ' Randomize reseeds the generator from the system timer before each draw.
        Randomize()
        nLat = ((-1) + (Rnd() * 2)) * radLat
        Randomize()
        nLong = ((-1) + (Rnd() * 2)) * radLong

        latitud = latitud + nLat
        longitud = longitud + nLong

    End Sub

    ''' <summary>
    ''' Same loading and selection checks as btnMapaConcesion, and it also passes the remembered
    ''' brand.
    ''' </summary>
    Private Sub btnMapaMunicipios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMapaMunicipios.Click
        Dim tablaCargando As String
        tablaCargando = GetSetting("MIBERO", "CARGA", "cargando", "0")
        If CDbl(tablaCargando) = 0 Then
            UserInfo.cargandoTabla = False
        Else
            UserInfo.cargandoTabla = True
        End If

        If UserInfo.cargandoTabla = True Then
            MsgBox("No se puede crear un mapa si se están cargando datos de mapas.Espere un momento...", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        If btnElegirConcesion.Text = "Elegir Concesión" Then
            MsgBox("Debe elegir una concesión a representar", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        If btnElegirMarca.Text = "Elegir Marca" Then
            MsgBox("Debe elegir una marca del grupo a representar", MsgBoxStyle.Critical, MyProductOnline)
            Exit Sub
        End If

        generarMapaConcesionMunicipios(MapasCon_IDZONA, MapasCon_IDCON, MapasCon_MARCA)
        frmProgressDialog.Close()

    End Sub

    ''' <summary>
    ''' Matches generarMapaConcesion, except that the third layer is the chosen brand's share map
    ''' rather than points per brand.
    ''' </summary>
    Private Sub generarMapaConcesionMunicipios(ByVal IDZONA As Integer, ByVal IDCON As Integer, ByVal MARCA As String)
        frmProgressDialog.MostrarProgressBar(MyProductOnline, "Generando mapa...", 3, Me, 0, False)
        BorrarCapasMapa(0, False)

        PintarConcesion(IDZONA, IDCON, tipoNivelMapa.cp)

        PintarTerritorioConcesion(IDZONA, IDCON)
        frmProgressDialog.Close()
        PintarMatriculacionesConcesionMunicipios(IDZONA, IDCON, MARCA)
        frmProgressDialog.Close()

        If FormsOpen.DetalleConcesion = True Then
            frmDetalleConcesion.Close()
            FormsOpen.DetalleConcesion = False
        End If

        If FormsOpen.DetalleConcesion = False Then
            With frmDetalleConcesion
                .idZona = IDZONA
                .idConcesion = IDCON
                .tipoInforme = "MapaConcesionMunicipios"
                .databaseRED = UserInfo.databaseRED
                .Show()
            End With
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Computes the brand's share at each territory coordinate inside the concession. #TOTAL sums
    ''' all brands and #TOTALMARCA only the chosen brand, and the right join keeps every total
    ''' coordinate, with DATO 0 where the brand is absent. For example, a total of 200 with 30 for
    ''' the brand gives DATO 3000 and DATO_2 200, shown as 15.
    ''' </summary>
    Private Sub PintarMatriculacionesConcesionMunicipios(ByVal IDZONA As Integer, ByVal IDCON As Integer, ByVal MARCA As String)
        Dim tipoDato As tipoMapa
        Dim MyFileName As String = ""
        Dim MiCapa As MapPoint.DataSet
        Dim sql As String = ""

        frmProgressDialog.PerformStep("Generando datos...")
        MyFileName = PathTemp & "\" & "DATOS_MAPA.txt"
        MyFileName = MyFileName.Replace("\\", "\")
        tipoDato = Nothing

        sql = "SELECT T.LATITUD,T.LONGITUD, SUM(MATRICUL) AS MAT " &
              "INTO #TOTAL " &
              "FROM (SELECT A.*,P.IDPROV FROM ADMINISTRACIONONLINE.DBO.USRDATOSMAPAS A,ADMINISTRACIONONLINE.DBO.PROVINCIASDEFAULTONLINE P WHERE PRODUCTO='" & Replace(UserInfo.Product, "'", "''") & "' AND IDUNICO='" & Replace(UserInfo.IdUnico, "'", "''") & "' AND A.NPROV=P.PROVINCIA) A, " &
              "(SELECT IDPROV,NMUNI,CPOST FROM " & UserInfo.databaseRED & "RED_REDES WHERE IDCONCESION =" & IDCON & " AND IDZONA =" & IDZONA & " AND ID_RED =" & UserInfo.idRed & ") B,ADMINISTRACIONONLINE.DBO.TERRITORIO T " &
              "WHERE A.IDPROV = T.IDPROV And A.NMUNI = T.NMUNI And A.CPOST = T.CPOST " &
              "And A.IDPROV = B.IDPROV AND A.NMUNI=B.NMUNI AND A.CPOST=B.CPOST " &
              "GROUP BY T.LATITUD,T.LONGITUD "
        sql += "SELECT T.LATITUD,T.LONGITUD, SUM(MATRICUL) AS MAT " &
              "INTO #TOTALMARCA " &
              "FROM (SELECT A.*,P.IDPROV FROM ADMINISTRACIONONLINE.DBO.USRDATOSMAPAS A,ADMINISTRACIONONLINE.DBO.PROVINCIASDEFAULTONLINE P WHERE PRODUCTO='" & Replace(UserInfo.Product, "'", "''") & "' AND IDUNICO='" & Replace(UserInfo.IdUnico, "'", "''") & "' AND A.NPROV=P.PROVINCIA AND MARCA='" & MARCA & "') A, " &
              "(SELECT IDPROV,NMUNI,CPOST FROM " & UserInfo.databaseRED & "RED_REDES WHERE IDCONCESION =" & IDCON & " AND IDZONA =" & IDZONA & " AND ID_RED =" & UserInfo.idRed & ") B,ADMINISTRACIONONLINE.DBO.TERRITORIO T " &
              "WHERE A.IDPROV = T.IDPROV And A.NMUNI = T.NMUNI And A.CPOST = T.CPOST " &
              "And A.IDPROV = B.IDPROV AND A.NMUNI=B.NMUNI AND A.CPOST=B.CPOST " &
              "GROUP BY T.LATITUD,T.LONGITUD "
        ' Coordinates are converted to text, with the current culture's group separator replaced
        ' by its decimal separator.
        sql += "select DISTINCT Replace(TOTAL.LATITUD,'" & cultureMillesSeparator & "','" & cultureDecimalSeparator & "') as LATITUD ,Replace(TOTAL.LONGITUD,'" & cultureMillesSeparator & "','" & cultureDecimalSeparator & "') as LONGITUD,DATO=CASE WHEN SUM(TOTMARCA.MAT) is null THEN 0 ELSE SUM(TOTMARCA.MAT)*100 END,SUM(TOTAL.MAT) AS DATO_2 FROM #TOTALMARCA TOTMARCA RIGHT JOIN #TOTAL TOTAL ON TOTMARCA.LATITUD=TOTAL.LATITUD AND TOTMARCA.LONGITUD=TOTAL.LONGITUD GROUP BY TOTAL.LATITUD,TOTAL.LONGITUD"
        If Not CrearFicheroFromSQL(sql, MyFileName, UserInfo.idiomaMappointENG) Then Exit Sub
        MiCapa = MP.ActiveMap.DataSets.ImportData(MyFileName, , MapPoint.GeoCountry.geoCountrySpain, MapPoint.GeoDelimiter.geoDelimiterTab)
        ' The municipio level forces divided shaded circles; the tipoDatoMapa argument does not
        ' affect the display.
        TipoDisposicionDatosMapa(tipoNivelMapa.municipio, tipoDatoMapa.segmento, MiCapa, MARCA)

    End Sub

    ''' <summary>
    ''' Writes the icon bytes to the local path. Any existing file is deleted first, because
    ''' OpenOrCreate does not truncate and a shorter image would otherwise leave old bytes at the
    ''' end. A failed delete shows a message and returns False. When the service returns no bytes,
    ''' no file is written but True comes back, which is why PintarPushPinsRed also checks
    ''' File.Exists. Any other exception returns False.
    ''' </summary>
    Public Function DescargaIcono(ByVal IconoServidor As String, ByVal iconoLocal As String) As Boolean
        Dim image() As Byte = Nothing
        Try
            Try
                File.Delete(iconoLocal)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ReportExcel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End Try

            image = WebIconos.GetIcono("DB_PASSWORD_PLACEHOLDER", IconoServidor)
            If Not image Is Nothing Then

                Dim st As New System.IO.FileStream(iconoLocal, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write)
                st.Write(image, 0, image.Length)
                st.Close()
            End If

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

#End Region

End Class
