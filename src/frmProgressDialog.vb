' The progress window that the map buttons show while a map is built.
Public Class frmProgressDialog
    Inherits DevExpress.XtraEditors.XtraForm

    Private lblTexto As New Label With {.Dock = DockStyle.Top, .Height = 28, .TextAlign = ContentAlignment.MiddleLeft}
    Private pbProgreso As New ProgressBar With {.Dock = DockStyle.Bottom, .Step = 1}

    Public Sub New()
        Controls.Add(pbProgreso)
        Controls.Add(lblTexto)
        ClientSize = New Size(320, 56)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Sets the range, position and text in one call and shows the window only the first time, so
    ''' calling it again resets the window. A valor outside 0..pasos throws
    ''' ArgumentOutOfRangeException. Refresh repaints at once, even while the UI thread stays busy.
    ''' </summary>
    Public Sub MostrarProgressBar(ByVal titulo As String, ByVal texto As String, ByVal pasos As Integer, ByVal propietario As Form, ByVal valor As Integer, ByVal encima As Boolean)
        Text = titulo
        lblTexto.Text = texto
        pbProgreso.Maximum = pasos
        pbProgreso.Value = valor
        TopMost = encima
        If Not Visible Then Show(propietario)
        Refresh()
    End Sub

    ''' <summary>
    ''' Advances by Step (1). At Maximum the bar stays full without throwing.
    ''' </summary>
    Public Sub PerformStep(ByVal texto As String)
        lblTexto.Text = texto
        pbProgreso.PerformStep()
        Refresh()
    End Sub
End Class
