' Test helpers: the stand-in data service, the sample user's session as the suite's launcher writes it, the
' "Mapas" window opened through its default instance, and answers to the dialogs it shows.
Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Class Ventana
    Implements IDisposable
    Public ReadOnly Form As frmMapas

    Shared Sub New()
        Server.Program.Iniciar("8731")
    End Sub

    ' ajustes: further session lines (application|section|key|value) written after the sample user's.
    Public Sub New(ParamArray ajustes() As String)
        Launcher.Program.EscribirSesion(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "session.txt"))
        For Each ajuste As String In ajustes
            Dim campos() As String = ajuste.Split("|"c)
            SaveSetting(campos(0), campos(1), campos(2), campos(3))
        Next
        Form = DALRENOR.My.MyProject.Forms.frmMapas
        Form.Show()
        Application.DoEvents()
    End Sub

    Public ReadOnly Property Capas As List(Of MapPoint.DataSet)
        Get
            Return Form.MP.ActiveMap.DataSets
        End Get
    End Property

    ' A layer's rows, each as its fields joined by "|".
    Public Shared Function Filas(ByVal capa As MapPoint.DataSet) As IEnumerable(Of String)
        Return capa.Rows.Select(Function(r) String.Join("|", r))
    End Function

    ' Runs SQL on the data service, as the window does.
    Public Shared Function Consultar(ByVal sql As String) As DataSet
        Return New DALRENOR.ConexionWeb.Service().MyReader(sql, True, "DB_PASSWORD_PLACEHOLDER", "Table", "MERCADO")
    End Function

    ' A click as the user gives it (CheckButton has no PerformClick).
    Public Shared Sub Pulsar(ByVal control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    Public Sub PulsarBarra(ByVal nombre As String)
        CType(Form.barDockControlTop.Controls(0), ToolStrip).Items(nombre).PerformClick()
    End Sub

    ' Runs accion while answering each modal dialog that it opens with respuesta; returns the dialogs' texts.
    Public Shared Function ConDialogos(ByVal accion As Action, ByVal respuesta As Action(Of Form)) As List(Of String)
        Dim vistos As New List(Of String)
        Dim reloj As New Timer With {.Interval = 200}
        AddHandler reloj.Tick, Sub()
                                   For Each abierto As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If abierto.Modal Then
                                           vistos.Add(TextoDialogo(abierto))
                                           respuesta(abierto)
                                       End If
                                   Next
                               End Sub
        reloj.Start()
        Try
            accion()
        Finally
            reloj.Dispose()
        End Try
        Return vistos
    End Function

    Private Shared Function TextoDialogo(ByVal dialogo As Form) As String
        Dim campo As FieldInfo = dialogo.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(campo Is Nothing, dialogo.Text, CStr(campo.GetValue(dialogo)))
    End Function

    ' Answers a file dialog with a path and its Save or Open button.
    Public Shared Function ElegirFichero(ByVal ruta As String) As Action(Of Form)
        Return Sub(dialogo)
                   dialogo.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = ruta
                   dialogo.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
               End Sub
    End Function

    ' Chooses an entry of a menu by the texts on the way to it.
    Public Shared Sub ElegirMenu(ByVal items As ToolStripItemCollection, ParamArray ruta() As String)
        Dim item As ToolStripMenuItem = items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = ruta(0))
        If ruta.Length = 1 Then item.PerformClick() Else ElegirMenu(item.DropDownItems, ruta.Skip(1).ToArray())
    End Sub

    ' Picks the dato in btnDato's menu (or bntLider's) as the user does.
    Public Sub ElegirDato(ByVal boton As CheckBox, ParamArray ruta() As String)
        Pulsar(boton)
        ElegirMenu(Form.ContextMenu1.Items, ruta)
    End Sub

    ' The items that the toolbar's popup menus put on the bar manager, by their Name.
    Public Function ItemsMenu(ByVal nombre As String) As List(Of DevExpress.XtraBars.BarItem)
        Return Form.BarManager1.Items.Where(Function(i) i.Name = nombre).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Close()
    End Sub
End Class
