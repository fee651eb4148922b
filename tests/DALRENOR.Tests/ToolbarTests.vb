Public Class ToolbarTests
    <Fact>
    Public Sub Leyenda_PutsTheMapPaneOnTheLegend()
        Using v As New Ventana()
            v.PulsarBarra("btnLeyenda")
            Assert.Equal(MapPoint.GeoPaneState.geoPaneLegend, v.Form.MP.PaneState)
        End Using
    End Sub
End Class
