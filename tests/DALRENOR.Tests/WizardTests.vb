' The map wizard: the dato menus, Calcular Mapa and Líder provincial, against the stand-in service and map control.
Public Class WizardTests
    ''' <summary>
    ''' Finds the first top-level entry of the dato menu with this text and returns its children's
    ''' texts in menu order. It throws if no entry matches, so the menu must already have been
    ''' filled by a click on its button.
    ''' </summary>
    Private Shared Function Submenu(ByVal v As Ventana, ByVal texto As String) As IEnumerable(Of String)
        Return v.Form.ContextMenu1.Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = texto).DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text)
    End Function

    <Fact>
    Public Sub DatoMenu_ListsTheUsersDataAndTheChoiceLandsOnTheButton()
        ' Each Ventana writes the sample user's session and then shows the window. Disposing it
        ' closes the window, so the later Using blocks start from a fresh form.
        Using v As New Ventana()
            Ventana.Pulsar(v.Form.btnDato)
            Assert.Equal({"Todos", "Mercados", "Segmentos", "Subsegmentos", "GRUPO VW"}, v.Form.ContextMenu1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
            Assert.Equal({"EMPRESAS", "PARTICULARES"}, Submenu(v, "Mercados"))
            Assert.Equal({"COMPACTO", "SUV"}, Submenu(v, "Segmentos"))
            Assert.Equal({"COMPACTO BASICO", "SUV MEDIO"}, Submenu(v, "Subsegmentos"))
            Assert.Equal({"SEAT", "VOLKSWAGEN"}, Submenu(v, "GRUPO VW"))
            Ventana.ElegirMenu(v.Form.ContextMenu1.Items, "Mercados", "PARTICULARES")
            ' The button shows the parent entry and the chosen child joined by " --> ".
            Assert.Equal("Mercados --> PARTICULARES", v.Form.btnDato.Text)

            ' A second click that picks nothing keeps the choice whole.
            Ventana.Pulsar(v.Form.btnDato)
            ' The two labels keep the parent and the child apart. Opening the menu again without
            ' choosing must leave both as they were.
            Assert.Equal("Mercados", v.Form.lbSenderOwner.Text)
            Assert.Equal("PARTICULARES", v.Form.lbSender.Text)
        End Using
        ' Saving an empty varCubo value adds a Marcas group to the menu, with the brands listed
        ' alphabetically.
        Using v As New Ventana("DalreNor|VARIABLES|varCubo|")
            Ventana.Pulsar(v.Form.btnDato)
            Assert.Equal({"RENAULT", "SEAT", "TOYOTA", "VOLKSWAGEN"}, Submenu(v, "Marcas"))
        End Using
    End Sub

    <Fact>
    Public Sub Calcular_MarketByProvince_GivesEachProvincesRegistrations()
        Using v As New Ventana()
            v.ElegirDato(v.Form.btnDato, "Mercados", "PARTICULARES")
            v.Form.btnCalcular.PerformClick()
            Dim capa As MapPoint.DataSet = v.Capas.Single()
            ' Each row holds a province and its count, in province-name order.
            Assert.Equal({"BARCELONA|32", "GIRONA|5", "MADRID|36", "VALENCIA|14"}, Ventana.Filas(capa))
            Assert.Equal("PARTICULARES", capa.DataMap.LegendTitle)
            Assert.Equal(MapPoint.GeoShowDataBy.geoShowByRegion2, capa.DataMap.ShowDataBy)
            ' An empty DivideByField means the counts are drawn as they are, not as a share.
            Assert.Equal("", capa.DataMap.DivideByField)
        End Using
    End Sub

    <Fact>
    Public Sub Calcular_SharesByPostcode_DivideTheBrandByEachPostcodesTotal()
        Using v As New Ventana()
            v.Form.btnCuotas.Checked = True
            v.Form.btnCodPostales.Checked = True
            v.ElegirDato(v.Form.btnDato, "GRUPO VW", "SEAT")
            v.Form.btnCalcular.PerformClick()
            Dim capa As MapPoint.DataSet = v.Capas.Single()
            ' Each row holds a postcode, its total and the brand's count. For 08001, 27 of 1500 is
            ' drawn. A postcode whose total is 0, such as 46701, still gets a row.
            Assert.Equal({"08001|1500|27", "08010|300|9", "08201|200|6", "17001|200|5", "28001|1200|31", "28010|400|13", "28801|300|5", "46001|500|16", "46701|0|2"}, Ventana.Filas(capa))
            ' DATO_2 names the second column, the postcode's total, so the map divides the brand's
            ' count by it.
            Assert.Equal("DATO_2", capa.DataMap.DivideByField)
            Assert.Equal(MapPoint.GeoShowDataBy.geoShowByZipCode, capa.DataMap.ShowDataBy)
        End Using
    End Sub

    <Fact>
    Public Sub Calcular_ByZone_GivesOnePointPerZoneOfTheNetwork()
        Using v As New Ventana()
            v.Form.btnTartaMatriculaciones.Checked = True
            v.Form.btnZonas.Checked = True
            v.ElegirDato(v.Form.btnDato, "Segmentos", "SUV")
            v.Form.btnCalcular.PerformClick()
            Dim capa As MapPoint.DataSet = v.Capas.Single()
            ' Only the zone name in column 0 and the count in column 3 are compared.
            Assert.Equal({"ZONA CENTRO|20", "ZONA ESTE|16", "ZONA LEVANTE|6"}, capa.Rows.Select(Function(r) r(0) & "|" & r(3)))
            Assert.Equal(MapPoint.GeoDataMapType.geoDataMapTypePie, capa.DataMap.DataMapType)
        End Using
    End Sub

    <Fact>
    Public Sub Calcular_WithNoDatoChosen_SaysSoAndDrawsNothing()
        Using v As New Ventana()
            ' Every modal box gets closed as it appears, and the list holds each box's text. The
            ' assertion therefore also checks that exactly one message was shown.
            Dim dialogos As List(Of String) = Ventana.ConDialogos(Sub() v.Form.btnCalcular.PerformClick(), Sub(d) d.Close())
            Assert.Equal({"Debe elegir un dato a representar"}, dialogos)
            ' The message ends the calculation before any layer is added.
            Assert.Empty(v.Capas)
        End Using
    End Sub

    <Fact>
    Public Sub LiderProvincial_GivesEachProvincesLeaderAmongTheUsersBrandsOrTheGroups()
        Using v As New Ventana("DalreNor|VARIABLES|varCubo|")
            v.ElegirDato(v.Form.bntLider, "Marcas", "RENAULT")
            v.Form.btnCalcular.PerformClick()
            ' Each row holds a province, its leading brand and two figures. The leader need not be
            ' the picked brand: Girona is led by RENAULT, the others are not.
            Assert.Equal({"BARCELONA|SEAT|1100|20", "GIRONA|RENAULT|300|3", "MADRID|SEAT|800|19", "VALENCIA|TOYOTA|200|7"}, Ventana.Filas(v.Capas.Single()))
        End Using
        ' With a group, Líder's menu offers no brands of its own: the brand picked under the group in the Dato menu stays.
        Using v As New Ventana()
            v.ElegirDato(v.Form.btnDato, "GRUPO VW", "VOLKSWAGEN")
            ' This click only opens Líder's menu and nothing is chosen from it.
            Ventana.Pulsar(v.Form.bntLider)
            v.Form.btnCalcular.PerformClick()
            Assert.Equal("VALENCIA|SEAT|400|5", Ventana.Filas(v.Capas.Single()).Last())
        End Using
        ' Past 15 brands the menu groups them by initial letters: a brand picked under a letter group is led as under Marcas.
        Dim filas As New List(Of String)
        ' The first six entries carry brand, province and count. The bare names become one
        ' registration in MALAGA each once "|MALAGA|1" is appended. That gives 17 brands, enough
        ' for letter groups. Extra fields after index 2 are ignored.
        For Each fila As String In {"RENAULT|MALAGA|9", "FORD|MALAGA|2", "FORD|SEVILLA|10", "SKODA|SEVILLA|6", "FIAT|ZARAGOZA|8", "FORD|ZARAGOZA|1",
                                    "ALFA ROMEO", "AUDI", "BMW", "CITROEN", "DACIA", "HONDA", "KIA", "MAZDA", "NISSAN", "OPEL", "PEUGEOT", "TOYOTA", "VOLVO"}
            Dim campos() As String = (fila & "|MALAGA|1").Split("|"c)
            ' The province fills two columns, and every row uses postcode 29001.
            filas.Add("('TURISMOS','1002','PARTICULARES','SUV','SUV MEDIO','" & campos(0) & "','" & campos(1) & "','" & campos(1) & "',29001," & campos(2) & ")")
        Next
        ' Finally removes user 1002's rows even when an assertion fails, because the data service
        ' persists between tests.
        Try
            Ventana.Consultar("INSERT INTO administracionOnline.dbo.usrDatosMapas VALUES " & String.Join(",", filas))
            ' IdUnico 1002 makes the session belong to the user whose rows were just inserted.
            Using v As New Ventana("MIBERO|USUARIO|IdUnico|1002", "DalreNor|VARIABLES|varCubo|")
                ' FORD sits under the "{E F G H}" letter group.
                v.ElegirDato(v.Form.bntLider, "Marcas", "{E F G H}", "FORD")
                v.Form.btnCalcular.PerformClick()
                ' MALAGA is led by RENAULT with 9, ahead of the brands that have 1 registration
                ' there.
                Assert.Equal({"MALAGA|RENAULT|200|9", "SEVILLA|FORD|1000|10", "ZARAGOZA|FIAT|100|8"}, Ventana.Filas(v.Capas.Single()))
            End Using
        Finally
            Ventana.Consultar("DELETE FROM administracionOnline.dbo.usrDatosMapas WHERE IDUNICO='1002'")
        End Try
    End Sub
End Class
