' The concession maps: choosing a concession and a brand, the concession map, the municipal map and the detail window.
Public Class ConcesionTests
    ''' <summary>
    ''' Opens the concession menu and picks the item with the given caption, then does the same in
    ''' the brand menu; Last throws when no caption matches, so a missing concession or brand fails
    ''' the test at once.
    ''' </summary>
    Private Shared Sub ElegirConcesion(ByVal v As Ventana, ByVal concesion As String, ByVal marca As String)
        v.Form.btnElegirConcesion.PerformClick()
        v.ItemsMenu("MenuConcesion").Last(Function(i) i.Caption = concesion).PerformClick()
        v.Form.btnElegirMarca.PerformClick()
        v.ItemsMenu("MenuGrupoMarca").Last(Function(i) i.Caption = marca).PerformClick()
    End Sub

    Private Shared Function Detalle() As IEnumerable(Of String)
        Dim tabla As DataTable = DALRENOR.My.MyProject.Forms.frmDetalleConcesion.grdDetalle.DataSource
        ' Each row of the detail grid as its cells joined by '|', with doubles rounded to two
        ' places so shares compare as text: 16 of 44 registrations gives 36.3636..., written
        ' 36.36.
        Return tabla.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(x) If(TypeOf x Is Double, Math.Round(x, 2), x))))
    End Function

    <Fact>
    Public Sub ElegirConcesion_ListsTheZonesWithDataAndTheirConcessions_ElegirMarcaTheUsersBrands()
        Using v As New Ventana()
            v.Form.btnElegirConcesion.PerformClick()
            Assert.Equal({"ZONA CENTRO", "ZONA ESTE", "ZONA LEVANTE"}, v.ItemsMenu("Zona").Select(Function(i) i.Caption))
            Assert.Equal({"MOTOR MADRID", "AUTO HENARES", "BARNA MOTOR", "GIRONA CARS", "LEVANTE AUTO"}, v.ItemsMenu("MenuConcesion").Select(Function(i) i.Caption))
            ' Index 3 is the fourth concession, GIRONA CARS, whose caption the button then shows.
            v.ItemsMenu("MenuConcesion")(3).PerformClick()
            Assert.Equal("GIRONA CARS", v.Form.btnElegirConcesion.Text)

            v.Form.btnElegirMarca.PerformClick()
            Assert.Equal({"RENAULT", "SEAT", "TOYOTA", "VOLKSWAGEN"}, v.ItemsMenu("MenuGrupoMarca").Select(Function(i) i.Caption))
        End Using
    End Sub

    <Fact>
    Public Sub MapaConcesion_DrawsTheTerritoryAndOnePointPerRegistration_AndOpensTheDetail()
        Dim detalleAbierto As Form
        Using v As New Ventana()
            ElegirConcesion(v, "MOTOR MADRID", "SEAT")
            v.Form.btnMapaConcesion.PerformClick()
            Assert.Equal({"MOTOR MADRID", "Zona de MOTOR MADRID", "RENAULT", "SEAT", "TOYOTA", "VOLKSWAGEN"}, v.Capas.Select(Function(c) c.Name))
            Assert.Equal({"28001|MOTOR MADRID", "28010|MOTOR MADRID"}, Ventana.Filas(v.Capas(0)))
            Assert.Equal({"28001|MOTOR MADRID", "28010|MOTOR MADRID", "28801|AUTO HENARES"}, Ventana.Filas(v.Capas(1)))
            ' The brand layers come as RENAULT, SEAT, TOYOTA, VOLKSWAGEN, and their record counts
            ' match the detail's registrations: 8 + 16 + 15 + 5 = 44, and 16 / 44 gives SEAT's
            ' 36.36.
            Assert.Equal({8, 16, 15, 5}, v.Capas.Skip(2).Select(Function(c) c.RecordCount))

            Assert.True(v.Form.FormsOpen.DetalleConcesion)
            Assert.Equal({"SEAT|16|36.36", "TOYOTA|15|34.09", "RENAULT|8|18.18", "VOLKSWAGEN|5|11.36"}, Detalle())
            ' The detail form is kept so that, once the window is disposed, the test can check it
            ' was closed along with it.
            detalleAbierto = DALRENOR.My.MyProject.Forms.frmDetalleConcesion
        End Using
        Assert.True(detalleAbierto.IsDisposed)
    End Sub

    <Fact>
    Public Sub MapaMunicipios_ShowsTheBrandsSharesInsideTheConcession_AndTheDetailByMunicipality()
        Using v As New Ventana()
            ElegirConcesion(v, "BARNA MOTOR", "SEAT")
            v.Form.btnMapaMunicipios.PerformClick()
            Dim cuotas As MapPoint.DataSet = v.Capas.Last()
            ' The last column adds up to the detail's third figure, 27 + 9 = 36 for BARCELONA and
            ' 6 for SABADELL, and each share is the second figure over the third: 18 / 36 = 50, 2
            ' / 6 = 33.33.
            Assert.Equal({"41.3806|2.1697|1500|27", "41.393|2.175|300|9", "41.5463|2.1086|200|6"}, Ventana.Filas(cuotas))
            Assert.Equal("DATO_2", cuotas.DataMap.DivideByField)
            Assert.Equal({"BARCELONA|18|36|50", "SABADELL|2|6|33.33"}, Detalle())
        End Using

        ' Registrations only in a postcode with no coordinates: the concession is drawn without a layer of shares.
        Try
            ' The Finally deletes both inserted rows by postcode 39300, so later tests see the
            ' original data even when an assertion here fails.
            Ventana.Consultar("INSERT INTO Red_Redes VALUES (1, 'DEMO', 'NORTE', 4, 6, 39, 'TORRELAVEGA', 39300)")
            Ventana.Consultar("INSERT INTO usrDatosMapas VALUES ('TURISMOS', '1001', 'PARTICULARES', 'SUV', 'SUV MEDIO', 'SEAT', 'CANTABRIA', 'TORRELAVEGA', 39300, 3)")
            Using v As New Ventana()
                ElegirConcesion(v, "CANTABRIA AUTO", "SEAT")
                v.Form.btnMapaMunicipios.PerformClick()
                Assert.Equal({"CANTABRIA AUTO", "Zona de CANTABRIA AUTO"}, v.Capas.Select(Function(c) c.Name))
                Assert.Equal({"TORRELAVEGA|3|3|100"}, Detalle())
            End Using
        Finally
            Ventana.Consultar("DELETE FROM Red_Redes WHERE CPOST=39300")
            Ventana.Consultar("DELETE FROM usrDatosMapas WHERE CPOST=39300")
        End Try
    End Sub

    <Fact>
    Public Sub ConcessionMaps_WithNoConcessionChosen_SayHowToGoOn()
        Using v As New Ventana()
            ' Each dialog is closed as it appears and its text collected; the single message and
            ' the empty layer list show that nothing was drawn.
            Dim dialogos As List(Of String) = Ventana.ConDialogos(Sub() v.Form.btnMapaConcesion.PerformClick(), Sub(d) d.Close())
            Assert.Equal({"Debe elegir una concesión a representar"}, dialogos)
            Assert.Empty(v.Capas)
        End Using
    End Sub
End Class
