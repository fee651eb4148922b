<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMapas
    Inherits DevExpress.XtraEditors.XtraForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMapas))
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.btnAbrir = New DevExpress.XtraBars.BarButtonItem()
        Me.btnGrabar = New DevExpress.XtraBars.BarButtonItem()
        Me.btnImprimir = New DevExpress.XtraBars.BarButtonItem()
        Me.btnLeyenda = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPlanearRuta = New DevExpress.XtraBars.BarButtonItem()
        Me.btnBuscarLugaresCercanos = New DevExpress.XtraBars.BarButtonItem()
        Me.btnMostrarOcultarIndicaciones = New DevExpress.XtraBars.BarButtonItem()
        Me.btnExportarExcel = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPushPin = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPushPinCompetencia = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.Image24 = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlContenido = New DevExpress.XtraEditors.PanelControl()
        Me.grpMapa = New DevExpress.XtraEditors.GroupControl()
        Me.lbSender = New DevExpress.XtraEditors.LabelControl()
        Me.lbSenderOwner = New DevExpress.XtraEditors.LabelControl()
        Me.MP = New AxMapPoint.AxMappointControl()
        Me.GbRed = New DevExpress.XtraEditors.GroupControl()
        Me.grpDatosMapa = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.btnElegirMarca = New DevExpress.XtraEditors.SimpleButton()
        Me.btnElegirConcesion = New DevExpress.XtraEditors.SimpleButton()
        Me.btnMapaMunicipios = New DevExpress.XtraEditors.SimpleButton()
        Me.btnMapaConcesion = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.btnCalcular = New DevExpress.XtraEditors.SimpleButton()
        Me.grpDetalle = New DevExpress.XtraEditors.GroupControl()
        Me.btnConcesiones = New System.Windows.Forms.RadioButton()
        Me.btnZonas = New System.Windows.Forms.RadioButton()
        Me.btnRegiones = New System.Windows.Forms.RadioButton()
        Me.btnCodPostales = New System.Windows.Forms.RadioButton()
        Me.btnProvincias = New System.Windows.Forms.RadioButton()
        Me.btnComunidadesAutonomas = New System.Windows.Forms.RadioButton()
        Me.grpDatos = New DevExpress.XtraEditors.GroupControl()
        Me.bntLider = New DevExpress.XtraEditors.CheckButton()
        Me.btnDato = New DevExpress.XtraEditors.CheckButton()
        Me.grpTipoMapa = New DevExpress.XtraEditors.GroupControl()
        Me.btnTartaCuotas = New System.Windows.Forms.RadioButton()
        Me.btnCuotas = New System.Windows.Forms.RadioButton()
        Me.btnTartaMatriculaciones = New System.Windows.Forms.RadioButton()
        Me.btnMatriculaciones = New System.Windows.Forms.RadioButton()
        Me.cmbRed2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.TimerAct = New System.Windows.Forms.Timer(Me.components)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlContenido, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContenido.SuspendLayout()
        CType(Me.grpMapa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMapa.SuspendLayout()
        CType(Me.MP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GbRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpDatosMapa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatosMapa.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.grpDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDetalle.SuspendLayout()
        CType(Me.grpDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatos.SuspendLayout()
        CType(Me.grpTipoMapa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTipoMapa.SuspendLayout()
        CType(Me.cmbRed2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar2})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Images = Me.Image24
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.btnAbrir, Me.btnGrabar, Me.btnImprimir, Me.btnLeyenda, Me.btnPlanearRuta, Me.btnBuscarLugaresCercanos, Me.btnMostrarOcultarIndicaciones, Me.btnExportarExcel, Me.btnPushPin, Me.btnPushPinCompetencia})
        Me.BarManager1.MainMenu = Me.Bar2
        Me.BarManager1.MaxItemId = 10
        '
        'Bar2
        '
        Me.Bar2.BarName = "Main menu"
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btnAbrir), New DevExpress.XtraBars.LinkPersistInfo(Me.btnGrabar), New DevExpress.XtraBars.LinkPersistInfo(Me.btnImprimir), New DevExpress.XtraBars.LinkPersistInfo(Me.btnLeyenda, True), New DevExpress.XtraBars.LinkPersistInfo(Me.btnPlanearRuta), New DevExpress.XtraBars.LinkPersistInfo(Me.btnBuscarLugaresCercanos), New DevExpress.XtraBars.LinkPersistInfo(Me.btnMostrarOcultarIndicaciones), New DevExpress.XtraBars.LinkPersistInfo(Me.btnExportarExcel, True), New DevExpress.XtraBars.LinkPersistInfo(Me.btnPushPin, True), New DevExpress.XtraBars.LinkPersistInfo(Me.btnPushPinCompetencia)})
        Me.Bar2.OptionsBar.AllowQuickCustomization = False
        Me.Bar2.OptionsBar.DrawDragBorder = False
        Me.Bar2.OptionsBar.MultiLine = True
        Me.Bar2.OptionsBar.UseWholeRow = True
        Me.Bar2.Text = "Main menu"
        '
        'btnAbrir
        '
        Me.btnAbrir.Caption = "Abrir"
        Me.btnAbrir.Id = 0
        Me.btnAbrir.ImageIndex = 1
        Me.btnAbrir.Name = "btnAbrir"
        '
        'btnGrabar
        '
        Me.btnGrabar.Caption = "Grabar"
        Me.btnGrabar.Id = 1
        Me.btnGrabar.ImageIndex = 2
        Me.btnGrabar.Name = "btnGrabar"
        '
        'btnImprimir
        '
        Me.btnImprimir.Caption = "Imprimir"
        Me.btnImprimir.Id = 2
        Me.btnImprimir.ImageIndex = 3
        Me.btnImprimir.Name = "btnImprimir"
        '
        'btnLeyenda
        '
        Me.btnLeyenda.Caption = "Leyenda"
        Me.btnLeyenda.Id = 3
        Me.btnLeyenda.ImageIndex = 6
        Me.btnLeyenda.Name = "btnLeyenda"
        '
        'btnPlanearRuta
        '
        Me.btnPlanearRuta.Caption = "PlanearRuta"
        Me.btnPlanearRuta.Id = 4
        Me.btnPlanearRuta.ImageIndex = 7
        Me.btnPlanearRuta.Name = "btnPlanearRuta"
        '
        'btnBuscarLugaresCercanos
        '
        Me.btnBuscarLugaresCercanos.Caption = "Lugares cercanos"
        Me.btnBuscarLugaresCercanos.Id = 5
        Me.btnBuscarLugaresCercanos.ImageIndex = 4
        Me.btnBuscarLugaresCercanos.Name = "btnBuscarLugaresCercanos"
        '
        'btnMostrarOcultarIndicaciones
        '
        Me.btnMostrarOcultarIndicaciones.Caption = "Indicaciones"
        Me.btnMostrarOcultarIndicaciones.Id = 6
        Me.btnMostrarOcultarIndicaciones.ImageIndex = 9
        Me.btnMostrarOcultarIndicaciones.Name = "btnMostrarOcultarIndicaciones"
        '
        'btnExportarExcel
        '
        Me.btnExportarExcel.Caption = "Excel"
        Me.btnExportarExcel.Id = 7
        Me.btnExportarExcel.ImageIndex = 0
        Me.btnExportarExcel.Name = "btnExportarExcel"
        '
        'btnPushPin
        '
        Me.btnPushPin.Caption = "PushPin"
        Me.btnPushPin.Id = 8
        Me.btnPushPin.ImageIndex = 5
        Me.btnPushPin.Name = "btnPushPin"
        '
        'btnPushPinCompetencia
        '
        Me.btnPushPinCompetencia.Caption = "PPCompetencia"
        Me.btnPushPinCompetencia.Id = 9
        Me.btnPushPinCompetencia.ImageIndex = 10
        Me.btnPushPinCompetencia.Name = "btnPushPinCompetencia"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(960, 32)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 699)
        Me.barDockControlBottom.Size = New System.Drawing.Size(960, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 32)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 667)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(960, 32)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 667)
        '
        'Image24
        '
        Me.Image24.ImageStream = CType(resources.GetObject("Image24.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Image24.TransparentColor = System.Drawing.Color.Transparent
        Me.Image24.Images.SetKeyName(0, "excel _2.png")
        Me.Image24.Images.SetKeyName(1, "blue-folder-horizontal-open.png")
        Me.Image24.Images.SetKeyName(2, "disk-black.png")
        Me.Image24.Images.SetKeyName(3, "printer.png")
        Me.Image24.Images.SetKeyName(4, "System-Internet-Search.png")
        Me.Image24.Images.SetKeyName(5, "push-pin_yellow_24.png")
        Me.Image24.Images.SetKeyName(6, "Windows-View-Detail.png")
        Me.Image24.Images.SetKeyName(7, "Misc-Map-2.png")
        Me.Image24.Images.SetKeyName(8, "PushPins.png")
        Me.Image24.Images.SetKeyName(9, "new.ico")
        Me.Image24.Images.SetKeyName(10, "PushPins2.png")
        '
        'pnlContenido
        '
        Me.pnlContenido.Controls.Add(Me.grpMapa)
        Me.pnlContenido.Controls.Add(Me.grpDatosMapa)
        Me.pnlContenido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContenido.Location = New System.Drawing.Point(0, 32)
        Me.pnlContenido.Name = "pnlContenido"
        Me.pnlContenido.Size = New System.Drawing.Size(960, 667)
        Me.pnlContenido.TabIndex = 4
        '
        'grpMapa
        '
        Me.grpMapa.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.grpMapa.AppearanceCaption.Options.UseFont = True
        Me.grpMapa.Controls.Add(Me.lbSender)
        Me.grpMapa.Controls.Add(Me.lbSenderOwner)
        Me.grpMapa.Controls.Add(Me.MP)
        Me.grpMapa.Controls.Add(Me.GbRed)
        Me.grpMapa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpMapa.Location = New System.Drawing.Point(163, 2)
        Me.grpMapa.Name = "grpMapa"
        Me.grpMapa.Size = New System.Drawing.Size(795, 663)
        Me.grpMapa.TabIndex = 1
        Me.grpMapa.Text = "Mapa"
        '
        'lbSender
        '
        Me.lbSender.Location = New System.Drawing.Point(385, 146)
        Me.lbSender.Name = "lbSender"
        Me.lbSender.Size = New System.Drawing.Size(66, 13)
        Me.lbSender.TabIndex = 5
        Me.lbSender.Text = "LabelControl2"
        Me.lbSender.Visible = False
        '
        'lbSenderOwner
        '
        Me.lbSenderOwner.Location = New System.Drawing.Point(385, 126)
        Me.lbSenderOwner.Name = "lbSenderOwner"
        Me.lbSenderOwner.Size = New System.Drawing.Size(66, 13)
        Me.lbSenderOwner.TabIndex = 4
        Me.lbSenderOwner.Text = "LabelControl1"
        Me.lbSenderOwner.Visible = False
        '
        'MP
        '
        Me.MP.Enabled = True
        Me.MP.Location = New System.Drawing.Point(6, 24)
        Me.MP.Name = "MP"
        Me.MP.OcxState = CType(resources.GetObject("MP.OcxState"), System.Windows.Forms.AxHost.State)
        Me.MP.Size = New System.Drawing.Size(357, 240)
        Me.MP.TabIndex = 3
        '
        'GbRed
        '
        Me.GbRed.Location = New System.Drawing.Point(410, 41)
        Me.GbRed.Name = "GbRed"
        Me.GbRed.Size = New System.Drawing.Size(139, 44)
        Me.GbRed.TabIndex = 2
        Me.GbRed.Text = "Elija una red"
        Me.GbRed.Visible = False
        '
        'grpDatosMapa
        '
        Me.grpDatosMapa.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.grpDatosMapa.AppearanceCaption.Options.UseFont = True
        Me.grpDatosMapa.Controls.Add(Me.GroupControl2)
        Me.grpDatosMapa.Controls.Add(Me.GroupControl1)
        Me.grpDatosMapa.Dock = System.Windows.Forms.DockStyle.Left
        Me.grpDatosMapa.Location = New System.Drawing.Point(2, 2)
        Me.grpDatosMapa.Name = "grpDatosMapa"
        Me.grpDatosMapa.Size = New System.Drawing.Size(161, 663)
        Me.grpDatosMapa.TabIndex = 0
        Me.grpDatosMapa.Text = "Asistente de Mapas"
        '
        'GroupControl2
        '
        Me.GroupControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl2.Appearance.Options.UseFont = True
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.btnElegirMarca)
        Me.GroupControl2.Controls.Add(Me.btnElegirConcesion)
        Me.GroupControl2.Controls.Add(Me.btnMapaMunicipios)
        Me.GroupControl2.Controls.Add(Me.btnMapaConcesion)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupControl2.Location = New System.Drawing.Point(2, 510)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(157, 151)
        Me.GroupControl2.TabIndex = 5
        Me.GroupControl2.Text = "Mapas de concesión"
        '
        'btnElegirMarca
        '
        Me.btnElegirMarca.Location = New System.Drawing.Point(3, 54)
        Me.btnElegirMarca.Name = "btnElegirMarca"
        Me.btnElegirMarca.Size = New System.Drawing.Size(151, 23)
        Me.btnElegirMarca.TabIndex = 9
        Me.btnElegirMarca.Text = "Elegir Marca"
        '
        'btnElegirConcesion
        '
        Me.btnElegirConcesion.Location = New System.Drawing.Point(3, 25)
        Me.btnElegirConcesion.Name = "btnElegirConcesion"
        Me.btnElegirConcesion.Size = New System.Drawing.Size(152, 23)
        Me.btnElegirConcesion.TabIndex = 8
        Me.btnElegirConcesion.Text = "Elegir Concesión"
        '
        'btnMapaMunicipios
        '
        Me.btnMapaMunicipios.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.btnMapaMunicipios.Appearance.Options.UseFont = True
        Me.btnMapaMunicipios.Image = CType(resources.GetObject("btnMapaMunicipios.Image"), System.Drawing.Image)
        Me.btnMapaMunicipios.Location = New System.Drawing.Point(3, 116)
        Me.btnMapaMunicipios.Name = "btnMapaMunicipios"
        Me.btnMapaMunicipios.Size = New System.Drawing.Size(150, 30)
        Me.btnMapaMunicipios.TabIndex = 7
        Me.btnMapaMunicipios.Text = "Mapa de Municipios"
        '
        'btnMapaConcesion
        '
        Me.btnMapaConcesion.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.btnMapaConcesion.Appearance.Options.UseFont = True
        Me.btnMapaConcesion.Image = CType(resources.GetObject("btnMapaConcesion.Image"), System.Drawing.Image)
        Me.btnMapaConcesion.Location = New System.Drawing.Point(3, 83)
        Me.btnMapaConcesion.Name = "btnMapaConcesion"
        Me.btnMapaConcesion.Size = New System.Drawing.Size(150, 30)
        Me.btnMapaConcesion.TabIndex = 6
        Me.btnMapaConcesion.Text = "Mapa de Concesión"
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.btnCalcular)
        Me.GroupControl1.Controls.Add(Me.grpDetalle)
        Me.GroupControl1.Controls.Add(Me.grpDatos)
        Me.GroupControl1.Controls.Add(Me.grpTipoMapa)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(2, 21)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(157, 413)
        Me.GroupControl1.TabIndex = 4
        '
        'btnCalcular
        '
        Me.btnCalcular.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.btnCalcular.Appearance.Options.UseFont = True
        Me.btnCalcular.Image = CType(resources.GetObject("btnCalcular.Image"), System.Drawing.Image)
        Me.btnCalcular.Location = New System.Drawing.Point(3, 378)
        Me.btnCalcular.Name = "btnCalcular"
        Me.btnCalcular.Size = New System.Drawing.Size(150, 30)
        Me.btnCalcular.TabIndex = 5
        Me.btnCalcular.Text = "Calcular Mapa"
        '
        'grpDetalle
        '
        Me.grpDetalle.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.grpDetalle.AppearanceCaption.Options.UseFont = True
        Me.grpDetalle.Controls.Add(Me.btnConcesiones)
        Me.grpDetalle.Controls.Add(Me.btnZonas)
        Me.grpDetalle.Controls.Add(Me.btnRegiones)
        Me.grpDetalle.Controls.Add(Me.btnCodPostales)
        Me.grpDetalle.Controls.Add(Me.btnProvincias)
        Me.grpDetalle.Controls.Add(Me.btnComunidadesAutonomas)
        Me.grpDetalle.Location = New System.Drawing.Point(3, 244)
        Me.grpDetalle.Name = "grpDetalle"
        Me.grpDetalle.Size = New System.Drawing.Size(150, 132)
        Me.grpDetalle.TabIndex = 4
        Me.grpDetalle.Text = "Nivel de detalle"
        '
        'btnConcesiones
        '
        Me.btnConcesiones.AutoSize = True
        Me.btnConcesiones.Location = New System.Drawing.Point(7, 109)
        Me.btnConcesiones.Name = "btnConcesiones"
        Me.btnConcesiones.Size = New System.Drawing.Size(85, 17)
        Me.btnConcesiones.TabIndex = 21
        Me.btnConcesiones.Text = "Concesiones"
        Me.btnConcesiones.UseVisualStyleBackColor = True
        '
        'btnZonas
        '
        Me.btnZonas.AutoSize = True
        Me.btnZonas.Location = New System.Drawing.Point(7, 92)
        Me.btnZonas.Name = "btnZonas"
        Me.btnZonas.Size = New System.Drawing.Size(54, 17)
        Me.btnZonas.TabIndex = 20
        Me.btnZonas.Text = "Zonas"
        Me.btnZonas.UseVisualStyleBackColor = True
        '
        'btnRegiones
        '
        Me.btnRegiones.AutoSize = True
        Me.btnRegiones.Location = New System.Drawing.Point(7, 75)
        Me.btnRegiones.Name = "btnRegiones"
        Me.btnRegiones.Size = New System.Drawing.Size(69, 17)
        Me.btnRegiones.TabIndex = 19
        Me.btnRegiones.Text = "Regiones"
        Me.btnRegiones.UseVisualStyleBackColor = True
        '
        'btnCodPostales
        '
        Me.btnCodPostales.AutoSize = True
        Me.btnCodPostales.Location = New System.Drawing.Point(7, 58)
        Me.btnCodPostales.Name = "btnCodPostales"
        Me.btnCodPostales.Size = New System.Drawing.Size(106, 17)
        Me.btnCodPostales.TabIndex = 18
        Me.btnCodPostales.Text = "Códigos Postales"
        Me.btnCodPostales.UseVisualStyleBackColor = True
        '
        'btnProvincias
        '
        Me.btnProvincias.AutoSize = True
        Me.btnProvincias.Checked = True
        Me.btnProvincias.Location = New System.Drawing.Point(7, 41)
        Me.btnProvincias.Name = "btnProvincias"
        Me.btnProvincias.Size = New System.Drawing.Size(73, 17)
        Me.btnProvincias.TabIndex = 17
        Me.btnProvincias.TabStop = True
        Me.btnProvincias.Text = "Provincias"
        Me.btnProvincias.UseVisualStyleBackColor = True
        '
        'btnComunidadesAutonomas
        '
        Me.btnComunidadesAutonomas.AutoSize = True
        Me.btnComunidadesAutonomas.Location = New System.Drawing.Point(7, 24)
        Me.btnComunidadesAutonomas.Name = "btnComunidadesAutonomas"
        Me.btnComunidadesAutonomas.Size = New System.Drawing.Size(93, 17)
        Me.btnComunidadesAutonomas.TabIndex = 16
        Me.btnComunidadesAutonomas.Text = "C. Autónomas"
        Me.btnComunidadesAutonomas.UseVisualStyleBackColor = True
        '
        'grpDatos
        '
        Me.grpDatos.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.grpDatos.AppearanceCaption.Options.UseFont = True
        Me.grpDatos.Controls.Add(Me.bntLider)
        Me.grpDatos.Controls.Add(Me.btnDato)
        Me.grpDatos.Location = New System.Drawing.Point(2, 112)
        Me.grpDatos.Name = "grpDatos"
        Me.grpDatos.Size = New System.Drawing.Size(151, 126)
        Me.grpDatos.TabIndex = 2
        Me.grpDatos.Text = "Dato a representar"
        '
        'bntLider
        '
        Me.bntLider.Location = New System.Drawing.Point(3, 72)
        Me.bntLider.Name = "bntLider"
        Me.bntLider.Size = New System.Drawing.Size(145, 48)
        Me.bntLider.TabIndex = 7
        Me.bntLider.Text = "Lider provincial              " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Grupos, Marcas)"
        '
        'btnDato
        '
        Me.btnDato.Location = New System.Drawing.Point(3, 23)
        Me.btnDato.Name = "btnDato"
        Me.btnDato.Size = New System.Drawing.Size(145, 48)
        Me.btnDato.TabIndex = 6
        Me.btnDato.Text = "Mercado, Segmento, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Subsegmento, Grupos," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Marcas"
        '
        'grpTipoMapa
        '
        Me.grpTipoMapa.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.grpTipoMapa.AppearanceCaption.Options.UseFont = True
        Me.grpTipoMapa.Controls.Add(Me.btnTartaCuotas)
        Me.grpTipoMapa.Controls.Add(Me.btnCuotas)
        Me.grpTipoMapa.Controls.Add(Me.btnTartaMatriculaciones)
        Me.grpTipoMapa.Controls.Add(Me.btnMatriculaciones)
        Me.grpTipoMapa.Location = New System.Drawing.Point(3, 5)
        Me.grpTipoMapa.Name = "grpTipoMapa"
        Me.grpTipoMapa.Size = New System.Drawing.Size(150, 104)
        Me.grpTipoMapa.TabIndex = 1
        Me.grpTipoMapa.Text = "Tipo de Mapa"
        '
        'btnTartaCuotas
        '
        Me.btnTartaCuotas.AutoSize = True
        Me.btnTartaCuotas.Location = New System.Drawing.Point(6, 78)
        Me.btnTartaCuotas.Name = "btnTartaCuotas"
        Me.btnTartaCuotas.Size = New System.Drawing.Size(99, 17)
        Me.btnTartaCuotas.TabIndex = 11
        Me.btnTartaCuotas.Text = "Tarta + Cuotas"
        Me.btnTartaCuotas.UseVisualStyleBackColor = True
        '
        'btnCuotas
        '
        Me.btnCuotas.AutoSize = True
        Me.btnCuotas.Location = New System.Drawing.Point(6, 60)
        Me.btnCuotas.Name = "btnCuotas"
        Me.btnCuotas.Size = New System.Drawing.Size(59, 17)
        Me.btnCuotas.TabIndex = 10
        Me.btnCuotas.Text = "Cuotas"
        Me.btnCuotas.UseVisualStyleBackColor = True
        '
        'btnTartaMatriculaciones
        '
        Me.btnTartaMatriculaciones.AutoSize = True
        Me.btnTartaMatriculaciones.Location = New System.Drawing.Point(6, 42)
        Me.btnTartaMatriculaciones.Name = "btnTartaMatriculaciones"
        Me.btnTartaMatriculaciones.Size = New System.Drawing.Size(138, 17)
        Me.btnTartaMatriculaciones.TabIndex = 9
        Me.btnTartaMatriculaciones.Text = "Tarta + Matriculaciones"
        Me.btnTartaMatriculaciones.UseVisualStyleBackColor = True
        '
        'btnMatriculaciones
        '
        Me.btnMatriculaciones.AutoSize = True
        Me.btnMatriculaciones.Checked = True
        Me.btnMatriculaciones.Location = New System.Drawing.Point(6, 24)
        Me.btnMatriculaciones.Name = "btnMatriculaciones"
        Me.btnMatriculaciones.Size = New System.Drawing.Size(98, 17)
        Me.btnMatriculaciones.TabIndex = 8
        Me.btnMatriculaciones.TabStop = True
        Me.btnMatriculaciones.Text = "Matriculaciones"
        Me.btnMatriculaciones.UseVisualStyleBackColor = True
        '
        'cmbRed2
        '
        Me.cmbRed2.Location = New System.Drawing.Point(433, 6)
        Me.cmbRed2.MenuManager = Me.BarManager1
        Me.cmbRed2.Name = "cmbRed2"
        Me.cmbRed2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbRed2.Size = New System.Drawing.Size(159, 20)
        Me.cmbRed2.TabIndex = 2
        Me.cmbRed2.Visible = False
        '
        'ContextMenu1
        '
        Me.ContextMenu1.Name = "ContextMenu1"
        Me.ContextMenu1.Size = New System.Drawing.Size(61, 4)
        '
        'frmMapas
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(960, 699)
        Me.Controls.Add(Me.cmbRed2)
        Me.Controls.Add(Me.pnlContenido)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frmMapas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Mapas"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlContenido, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContenido.ResumeLayout(False)
        CType(Me.grpMapa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMapa.ResumeLayout(False)
        Me.grpMapa.PerformLayout()
        CType(Me.MP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GbRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpDatosMapa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatosMapa.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.grpDetalle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDetalle.ResumeLayout(False)
        Me.grpDetalle.PerformLayout()
        CType(Me.grpDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatos.ResumeLayout(False)
        CType(Me.grpTipoMapa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTipoMapa.ResumeLayout(False)
        Me.grpTipoMapa.PerformLayout()
        CType(Me.cmbRed2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents btnAbrir As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnGrabar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnImprimir As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnLeyenda As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnPlanearRuta As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnBuscarLugaresCercanos As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnMostrarOcultarIndicaciones As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnExportarExcel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnPushPin As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnPushPinCompetencia As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Image24 As System.Windows.Forms.ImageList
    Friend WithEvents pnlContenido As DevExpress.XtraEditors.PanelControl
    Friend WithEvents grpMapa As DevExpress.XtraEditors.GroupControl
    Friend WithEvents grpDatosMapa As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GbRed As DevExpress.XtraEditors.GroupControl
    Friend WithEvents MP As AxMapPoint.AxMappointControl
    Friend WithEvents lbSender As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lbSenderOwner As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbRed2 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DefaultLookAndFeel1 As DevExpress.LookAndFeel.DefaultLookAndFeel
    Friend WithEvents TimerAct As System.Windows.Forms.Timer
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnCalcular As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents grpDetalle As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnConcesiones As System.Windows.Forms.RadioButton
    Friend WithEvents btnZonas As System.Windows.Forms.RadioButton
    Friend WithEvents btnRegiones As System.Windows.Forms.RadioButton
    Friend WithEvents btnCodPostales As System.Windows.Forms.RadioButton
    Friend WithEvents btnProvincias As System.Windows.Forms.RadioButton
    Friend WithEvents btnComunidadesAutonomas As System.Windows.Forms.RadioButton
    Friend WithEvents grpDatos As DevExpress.XtraEditors.GroupControl
    Friend WithEvents bntLider As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnDato As DevExpress.XtraEditors.CheckButton
    Friend WithEvents grpTipoMapa As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnTartaCuotas As System.Windows.Forms.RadioButton
    Friend WithEvents btnCuotas As System.Windows.Forms.RadioButton
    Friend WithEvents btnTartaMatriculaciones As System.Windows.Forms.RadioButton
    Friend WithEvents btnMatriculaciones As System.Windows.Forms.RadioButton
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnMapaMunicipios As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnMapaConcesion As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnElegirMarca As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnElegirConcesion As DevExpress.XtraEditors.SimpleButton
End Class
