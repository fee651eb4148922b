' Test helpers: the stand-in data service, the sample user's session as the suite's launcher writes it, the
' "Mapas" window opened through its default instance, and answers to the dialogs it shows.
Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Class Ventana
    Implements IDisposable
    Private Shared servidor As String
    Public ReadOnly Form As frmMapas

    ' ajustes: further session lines (application|section|key|value) written after the sample user's.
    Public Sub New(ParamArray ajustes() As String)
        If servidor Is Nothing Then servidor = Server.Program.Iniciar("8731")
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

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Close()
    End Sub
End Class
