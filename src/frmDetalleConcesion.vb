' Detail of the concession drawn by the concession maps: per brand, its registrations and share in the
' concession ("MapaConcesion"); per municipality, the chosen brand's registrations, the total and the
' share ("MapaConcesionMunicipios").
Public Class frmDetalleConcesion
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The caller sets these before showing the form. tipoInforme "MapaConcesion" picks the
    ''' per-brand report; any other value picks the per-municipality one.
    ''' </summary>
    Public idZona As Integer
    Public idConcesion As Integer
    Public tipoInforme As String = ""
    Public databaseRED As String = ""
    Friend grdDetalle As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

    Public Sub New()
        Controls.Add(grdDetalle)
        ClientSize = New Size(460, 300)
        Text = "Detalle de concesión"
    End Sub

    Private Sub frmDetalleConcesion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sql As String
        Dim desde As String

        ' frmMapas sees this flag while the window is open; FormClosed clears it.
        frmMapas.FormsOpen.DetalleConcesion = True
        With frmMapas.UserInfo
            ' Text values have their quotes doubled, while the ids go in as numbers. databaseRED
            ' sits straight before Red_Redes, so it is either empty or ends in a dot.
            desde = "FROM administracionOnline.dbo.usrDatosMapas A,administracionOnline.dbo.ProvinciasDefaultOnline P," & databaseRED & "Red_Redes R " & _
                    "WHERE A.PRODUCTO='" & Replace(.Product, "'", "''") & "' AND A.IDUNICO='" & Replace(.IdUnico, "'", "''") & "' AND A.NPROV=P.provincia " & _
                    "AND R.ID_RED=" & .idRed & " AND R.IDZONA=" & idZona & " AND R.IDCONCESION=" & idConcesion & " " & _
                    "AND R.IDPROV=P.IdProv AND R.NMUNI=A.NMUNI AND R.CPOST=A.CPOST "

            If tipoInforme = "MapaConcesion" Then
                ' This is one batch: brand totals go into #DETALLE, then each share is computed as
                ' total×100.0 over the sum of all totals. Example: totals of 30 and 10 give shares
                ' of 75 and 25, sorted by registrations and then brand.
                sql = "SELECT A.MARCA,SUM(A.MATRICUL) AS MAT INTO #DETALLE " & desde & "GROUP BY A.MARCA " & _
                      "SELECT MARCA,MAT AS MATRICULACIONES,MAT*100.0/(SELECT SUM(MAT) FROM #DETALLE) AS CUOTA FROM #DETALLE ORDER BY 2 DESC,1"
            Else
                ' Counts only the brand shown on the button caption. The 100.0 keeps the division
                ' decimal, so 1 of 3 gives 33.33 rather than 33.
                Dim matMarca As String = "SUM(CASE WHEN A.MARCA='" & Replace(frmMapas.btnElegirMarca.Text, "'", "''") & "' THEN A.MATRICUL ELSE 0 END)"
                sql = "SELECT A.NMUNI AS MUNICIPIO," & matMarca & " AS MATRICULACIONES,SUM(A.MATRICUL) AS TOTAL," & _
                      matMarca & "*100.0/SUM(A.MATRICUL) AS CUOTA " & desde & "GROUP BY A.NMUNI ORDER BY 1"
            End If

            grdDetalle.DataSource = frmMapas.WebDs.MyReader(sql, True, "DB_PASSWORD_PLACEHOLDER", "Table", .DataBase).Tables("Table")
        End With
    End Sub

    Private Sub frmDetalleConcesion_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        frmMapas.FormsOpen.DetalleConcesion = False
    End Sub
End Class
