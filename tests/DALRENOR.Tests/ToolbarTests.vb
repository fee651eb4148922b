Imports System.IO

' The toolbar and the map control, through frmMapas' own handlers.
Public Class ToolbarTests
    <Fact>
    Public Sub Leyenda_PutsTheMapPaneOnTheLegend()
        Using v As New Ventana()
            v.PulsarBarra("btnLeyenda")
            Assert.Equal(MapPoint.GeoPaneState.geoPaneLegend, v.Form.MP.PaneState)
        End Using
    End Sub

    <Fact>
    Public Sub Imprimir_PassesA4AndTheLegendFlagOfThePane()
        Using v As New Ventana()
            v.PulsarBarra("btnLeyenda")
            v.PulsarBarra("btnImprimir")
            ' LastPrintOut starts with the paper size and ends with the legend flag, as in
            ' "geoPaperA4, área geoPrintMapArea, ..., leyenda True", so these asserts read the
            ' first and last settings passed to PrintOut.
            Assert.StartsWith("geoPaperA4,", v.Form.MP.ActiveMap.LastPrintOut)
            Assert.EndsWith("leyenda True", v.Form.MP.ActiveMap.LastPrintOut)
            ' Opening the route planner takes the pane off the legend, so the next print passes
            ' IncludeLegend as False.
            v.PulsarBarra("btnPlanearRuta")
            v.PulsarBarra("btnImprimir")
            Assert.EndsWith("leyenda False", v.Form.MP.ActiveMap.LastPrintOut)
        End Using
    End Sub

    <Fact>
    Public Sub GrabarThenAbrir_BringsBackTheSameLayers()
        Dim fichero As String = Path.Combine(Path.GetTempPath(), "prueba-mapa.ptm")
        ' Deleting first keeps a file from an earlier run from passing the test; File.Delete does
        ' nothing when the file is missing.
        File.Delete(fichero)
        Using v As New Ventana()
            v.ElegirDato(v.Form.btnDato, "Mercados", "PARTICULARES")
            v.Form.btnCalcular.PerformClick()
            v.PulsarBarra("btnPushPin")
            ' Each layer is kept as its summary text (name, row count, symbol, display settings)
            ' plus its rows, so the reopened map must match in all of them.
            Dim antes As String() = v.Capas.Select(Function(c) c.ToString() & String.Concat(Ventana.Filas(c))).ToArray()
            Ventana.ConDialogos(Sub() v.PulsarBarra("btnGrabar"), Ventana.ElegirFichero(fichero))
            v.Form.MP.CloseMap()
            Ventana.ConDialogos(Sub() v.PulsarBarra("btnAbrir"), Ventana.ElegirFichero(fichero))
            Assert.Equal(fichero, v.Form.MP.ActiveMap.FullName)
            Assert.Equal(antes, v.Capas.Select(Function(c) c.ToString() & String.Concat(Ventana.Filas(c))))
            ' Two layers are expected, so the comparison cannot pass on an empty map.
            Assert.Equal(2, antes.Length)
        End Using
    End Sub

    <Fact>
    Public Sub PushPin_PutsOnePointPerDealerOfTheUsersNetworkWithTheServedIcon()
        Using v As New Ventana()
            v.PulsarBarra("btnPushPin")
            Dim capa As MapPoint.DataSet = v.Capas.Single()
            Assert.Equal("SEAT", capa.Name)
            Assert.Equal({"SEAT BARNA", "SEAT LEVANTE", "SEAT MOTOR MADRID"}, capa.Rows.Select(Function(r) r(0)).OrderBy(Function(n) n))
            Dim simbolo As MapPoint.Symbol = v.Form.MP.ActiveMap.Symbols.Single(Function(s) s.ID = capa.Symbol)
            ' The symbol's Name is the path of an image file, whose bytes must equal SEAT.bmp in
            ' the icons folder beside the tests.
            Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "icons", "SEAT.bmp")), File.ReadAllBytes(simbolo.Name))
        End Using
    End Sub

    <Fact>
    Public Sub PPCompetencia_ShowsTheCombo_ChoosingABrandPutsItsDealersOnTheMap()
        Using v As New Ventana()
            v.PulsarBarra("btnPushPinCompetencia")
            Assert.True(v.Form.cmbRed2.Visible)
            Assert.Empty(v.Capas)
            v.Form.cmbRed2.SelectedIndex = v.Form.cmbRed2.Properties.Items.IndexOf("RENAULT")
            Assert.False(v.Form.cmbRed2.Visible)
            Assert.Equal({"RENAULT CASTELLANA", "RENAULT DIAGONAL"}, v.Capas.Single(Function(c) c.Name = "RENAULT").Rows.Select(Function(r) r(0)).OrderBy(Function(n) n))
            v.PulsarBarra("btnPushPinCompetencia")
            ' Pressing the button again shows the combo with no selection, while the RENAULT layer
            ' stays on the map.
            Assert.True(v.Form.cmbRed2.Visible)
            Assert.Equal(-1, v.Form.cmbRed2.SelectedIndex)
            Assert.Single(v.Capas)
        End Using
    End Sub
End Class
