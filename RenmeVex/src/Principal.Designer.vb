Partial Class Principal
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Principal))
        Me.Pestañas = New System.Windows.Forms.TabControl()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LimpiarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReenviarPendientesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabEnvios = New System.Windows.Forms.TabPage()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.butLimpiar = New System.Windows.Forms.Button()
        Me.butReenviar = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabImpresion = New System.Windows.Forms.TabPage()
        Me.lblProgreso = New System.Windows.Forms.Label()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.TabConfiguracion = New System.Windows.Forms.TabPage()
        Me.butCambiarAdobe = New System.Windows.Forms.Button()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtRutaAdobe = New System.Windows.Forms.TextBox()
        Me.txtURLWacom = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtIgnorar = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.chkVisorTrazos = New System.Windows.Forms.CheckBox()
        Me.chkap701c = New System.Windows.Forms.CheckBox()
        Me.RadioAdobe = New System.Windows.Forms.RadioButton()
        Me.chkFirmaWacom = New System.Windows.Forms.CheckBox()
        Me.chkMultiinstancia = New System.Windows.Forms.CheckBox()
        Me.chkCertificado = New System.Windows.Forms.CheckBox()
        Me.chkIniciarMinimizado = New System.Windows.Forms.CheckBox()
        Me.cmbBPP = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtPasswordProxy = New System.Windows.Forms.TextBox()
        Me.butBorrarEnviosPendientes = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtUsuarioProxy = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtUrlProxy = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.butCambiarImpresion = New System.Windows.Forms.Button()
        Me.chkPenStrokes = New System.Windows.Forms.CheckBox()
        Me.txtLimpiar = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtBooks = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtReintentos = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.RadioPs2Write = New System.Windows.Forms.RadioButton()
        Me.butCambiarFolder = New System.Windows.Forms.Button()
        Me.txtRutaEscucha = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkConfiguracion = New System.Windows.Forms.CheckBox()
        Me.chkImprimir = New System.Windows.Forms.CheckBox()
        Me.RadioWinPr2 = New System.Windows.Forms.RadioButton()
        Me.RadioDirecto = New System.Windows.Forms.RadioButton()
        Me.cmbImpresora = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtIDPuesto = New System.Windows.Forms.TextBox()
        Me.txtUrlEnvio = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtURLImpresion = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TabCertificado = New System.Windows.Forms.TabPage()
        Me.lblProgresoCert = New System.Windows.Forms.Label()
        Me.btnCerrarCert = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.btnAccederCert = New System.Windows.Forms.Button()
        Me.txtPasswordCert = New System.Windows.Forms.TextBox()
        Me.txtUsuarioCert = New System.Windows.Forms.TextBox()
        Me.WebBrowserCert = New System.Windows.Forms.WebBrowser()
        Me.TabHDFirma = New System.Windows.Forms.TabPage()
        Me.btnSeleccionarPDF = New System.Windows.Forms.Button()
        Me.TabFirmaWacom = New System.Windows.Forms.TabPage()
        Me.lblProgresoFirmaWacom = New System.Windows.Forms.Label()
        Me.btnCerrarFirmaWacom = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.btnAccederFirmaWacom = New System.Windows.Forms.Button()
        Me.txtPasswordFirmaWacom = New System.Windows.Forms.TextBox()
        Me.txtUsuarioFirmaWacom = New System.Windows.Forms.TextBox()
        Me.WebBrowserFirmaWacom = New System.Windows.Forms.WebBrowser()
        Me.oTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FSW = New System.IO.FileSystemWatcher()
        Me.FSWSplit = New System.IO.FileSystemWatcher()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.FSWGetstrokes = New System.IO.FileSystemWatcher()
        Me.TimerWEB = New System.Windows.Forms.Timer(Me.components)
        Me.TimerWEBCert = New System.Windows.Forms.Timer(Me.components)
        Me.TimerWEBFirmaWacom = New System.Windows.Forms.Timer(Me.components)
        Me.Pestañas.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.TabEnvios.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.TabImpresion.SuspendLayout()
        Me.TabConfiguracion.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabCertificado.SuspendLayout()
        Me.TabHDFirma.SuspendLayout()
        Me.TabFirmaWacom.SuspendLayout()
        CType(Me.FSW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FSWSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FSWGetstrokes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Pestañas
        '
        Me.Pestañas.ContextMenuStrip = Me.ContextMenuStrip2
        Me.Pestañas.Controls.Add(Me.TabEnvios)
        Me.Pestañas.Controls.Add(Me.TabImpresion)
        Me.Pestañas.Controls.Add(Me.TabConfiguracion)
        Me.Pestañas.Controls.Add(Me.TabCertificado)
        Me.Pestañas.Controls.Add(Me.TabHDFirma)
        Me.Pestañas.Controls.Add(Me.TabFirmaWacom)
        Me.Pestañas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pestañas.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Pestañas.Location = New System.Drawing.Point(0, 0)
        Me.Pestañas.Margin = New System.Windows.Forms.Padding(2)
        Me.Pestañas.Name = "Pestañas"
        Me.Pestañas.Padding = New System.Drawing.Point(20, 5)
        Me.Pestañas.SelectedIndex = 0
        Me.Pestañas.ShowToolTips = True
        Me.Pestañas.Size = New System.Drawing.Size(699, 453)
        Me.Pestañas.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.Pestañas.TabIndex = 0
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LimpiarToolStripMenuItem, Me.ReenviarPendientesToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(181, 48)
        '
        'LimpiarToolStripMenuItem
        '
        Me.LimpiarToolStripMenuItem.Name = "LimpiarToolStripMenuItem"
        Me.LimpiarToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.LimpiarToolStripMenuItem.Text = "Limpiar"
        '
        'ReenviarPendientesToolStripMenuItem
        '
        Me.ReenviarPendientesToolStripMenuItem.Name = "ReenviarPendientesToolStripMenuItem"
        Me.ReenviarPendientesToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ReenviarPendientesToolStripMenuItem.Text = "Reenviar pendientes"
        '
        'TabEnvios
        '
        Me.TabEnvios.Controls.Add(Me.SplitContainer1)
        Me.TabEnvios.Controls.Add(Me.StatusStrip1)
        Me.TabEnvios.Location = New System.Drawing.Point(4, 30)
        Me.TabEnvios.Margin = New System.Windows.Forms.Padding(2)
        Me.TabEnvios.Name = "TabEnvios"
        Me.TabEnvios.Padding = New System.Windows.Forms.Padding(2)
        Me.TabEnvios.Size = New System.Drawing.Size(691, 419)
        Me.TabEnvios.TabIndex = 0
        Me.TabEnvios.Text = "Envíos"
        Me.TabEnvios.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(2, 2)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(2)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.dgv)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBox2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.butLimpiar)
        Me.SplitContainer1.Panel2.Controls.Add(Me.butReenviar)
        Me.SplitContainer1.Size = New System.Drawing.Size(687, 393)
        Me.SplitContainer1.SplitterDistance = 344
        Me.SplitContainer1.SplitterWidth = 3
        Me.SplitContainer1.TabIndex = 3
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AllowUserToResizeColumns = False
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv.Location = New System.Drawing.Point(0, 0)
        Me.dgv.Margin = New System.Windows.Forms.Padding(2)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv.RowHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.dgv.RowHeadersVisible = False
        Me.dgv.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgv.RowTemplate.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.dgv.RowTemplate.Height = 24
        Me.dgv.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgv.ShowCellErrors = False
        Me.dgv.ShowCellToolTips = False
        Me.dgv.ShowEditingIcon = False
        Me.dgv.ShowRowErrors = False
        Me.dgv.Size = New System.Drawing.Size(687, 344)
        Me.dgv.TabIndex = 0
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.SystemColors.GrayText
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(160, 0)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(5)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Padding = New System.Windows.Forms.Padding(5)
        Me.PictureBox2.Size = New System.Drawing.Size(367, 46)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 10
        Me.PictureBox2.TabStop = False
        '
        'butLimpiar
        '
        Me.butLimpiar.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.butLimpiar.Dock = System.Windows.Forms.DockStyle.Right
        Me.butLimpiar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butLimpiar.Location = New System.Drawing.Point(527, 0)
        Me.butLimpiar.Margin = New System.Windows.Forms.Padding(2)
        Me.butLimpiar.Name = "butLimpiar"
        Me.butLimpiar.Size = New System.Drawing.Size(160, 46)
        Me.butLimpiar.TabIndex = 1
        Me.butLimpiar.Text = "Limpiar lista"
        Me.butLimpiar.UseVisualStyleBackColor = True
        '
        'butReenviar
        '
        Me.butReenviar.Dock = System.Windows.Forms.DockStyle.Left
        Me.butReenviar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butReenviar.Location = New System.Drawing.Point(0, 0)
        Me.butReenviar.Margin = New System.Windows.Forms.Padding(2)
        Me.butReenviar.Name = "butReenviar"
        Me.butReenviar.Size = New System.Drawing.Size(160, 46)
        Me.butReenviar.TabIndex = 0
        Me.butReenviar.Text = "Reenviar pendientes"
        Me.butReenviar.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripProgressBar1, Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(2, 395)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 10, 0)
        Me.StatusStrip1.Size = New System.Drawing.Size(687, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(75, 16)
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(32, 17)
        Me.ToolStripStatusLabel1.Text = "Listo"
        '
        'TabImpresion
        '
        Me.TabImpresion.Controls.Add(Me.lblProgreso)
        Me.TabImpresion.Controls.Add(Me.WebBrowser1)
        Me.TabImpresion.Location = New System.Drawing.Point(4, 30)
        Me.TabImpresion.Margin = New System.Windows.Forms.Padding(2)
        Me.TabImpresion.Name = "TabImpresion"
        Me.TabImpresion.Padding = New System.Windows.Forms.Padding(2)
        Me.TabImpresion.Size = New System.Drawing.Size(691, 419)
        Me.TabImpresion.TabIndex = 1
        Me.TabImpresion.Text = "Impresión"
        Me.TabImpresion.UseVisualStyleBackColor = True
        '
        'lblProgreso
        '
        Me.lblProgreso.BackColor = System.Drawing.Color.Transparent
        Me.lblProgreso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProgreso.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblProgreso.Location = New System.Drawing.Point(2, 2)
        Me.lblProgreso.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblProgreso.Name = "lblProgreso"
        Me.lblProgreso.Size = New System.Drawing.Size(687, 415)
        Me.lblProgreso.TabIndex = 1
        Me.lblProgreso.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(2, 2)
        Me.WebBrowser1.Margin = New System.Windows.Forms.Padding(2)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(15, 16)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScriptErrorsSuppressed = True
        Me.WebBrowser1.Size = New System.Drawing.Size(688, 349)
        Me.WebBrowser1.TabIndex = 0
        '
        'TabConfiguracion
        '
        Me.TabConfiguracion.BackColor = System.Drawing.SystemColors.Control
        Me.TabConfiguracion.Controls.Add(Me.butCambiarAdobe)
        Me.TabConfiguracion.Controls.Add(Me.Label20)
        Me.TabConfiguracion.Controls.Add(Me.txtRutaAdobe)
        Me.TabConfiguracion.Controls.Add(Me.txtURLWacom)
        Me.TabConfiguracion.Controls.Add(Me.Label15)
        Me.TabConfiguracion.Controls.Add(Me.GroupBox1)
        Me.TabConfiguracion.Controls.Add(Me.PictureBox1)
        Me.TabConfiguracion.Location = New System.Drawing.Point(4, 30)
        Me.TabConfiguracion.Margin = New System.Windows.Forms.Padding(2)
        Me.TabConfiguracion.Name = "TabConfiguracion"
        Me.TabConfiguracion.Size = New System.Drawing.Size(691, 419)
        Me.TabConfiguracion.TabIndex = 2
        Me.TabConfiguracion.Text = "Configuración"
        '
        'butCambiarAdobe
        '
        Me.butCambiarAdobe.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCambiarAdobe.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butCambiarAdobe.Location = New System.Drawing.Point(596, 388)
        Me.butCambiarAdobe.Margin = New System.Windows.Forms.Padding(2)
        Me.butCambiarAdobe.Name = "butCambiarAdobe"
        Me.butCambiarAdobe.Size = New System.Drawing.Size(69, 23)
        Me.butCambiarAdobe.TabIndex = 45
        Me.butCambiarAdobe.Text = "Cambiar"
        Me.butCambiarAdobe.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(2, 388)
        Me.Label20.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(125, 21)
        Me.Label20.TabIndex = 46
        Me.Label20.Text = "Adobe Reader:"
        '
        'txtRutaAdobe
        '
        Me.txtRutaAdobe.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRutaAdobe.Location = New System.Drawing.Point(127, 388)
        Me.txtRutaAdobe.Margin = New System.Windows.Forms.Padding(2)
        Me.txtRutaAdobe.MaxLength = 2048
        Me.txtRutaAdobe.Name = "txtRutaAdobe"
        Me.txtRutaAdobe.Size = New System.Drawing.Size(465, 24)
        Me.txtRutaAdobe.TabIndex = 45
        '
        'txtURLWacom
        '
        Me.txtURLWacom.Location = New System.Drawing.Point(127, 351)
        Me.txtURLWacom.Margin = New System.Windows.Forms.Padding(2)
        Me.txtURLWacom.MaxLength = 2048
        Me.txtURLWacom.Name = "txtURLWacom"
        Me.txtURLWacom.Size = New System.Drawing.Size(465, 24)
        Me.txtURLWacom.TabIndex = 41
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(2, 354)
        Me.Label15.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(107, 21)
        Me.Label15.TabIndex = 41
        Me.Label15.Text = "URL Wacom:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.txtIgnorar)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.chkVisorTrazos)
        Me.GroupBox1.Controls.Add(Me.chkap701c)
        Me.GroupBox1.Controls.Add(Me.RadioAdobe)
        Me.GroupBox1.Controls.Add(Me.chkFirmaWacom)
        Me.GroupBox1.Controls.Add(Me.chkMultiinstancia)
        Me.GroupBox1.Controls.Add(Me.chkCertificado)
        Me.GroupBox1.Controls.Add(Me.chkIniciarMinimizado)
        Me.GroupBox1.Controls.Add(Me.cmbBPP)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.txtPasswordProxy)
        Me.GroupBox1.Controls.Add(Me.butBorrarEnviosPendientes)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.txtUsuarioProxy)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.txtUrlProxy)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.butCambiarImpresion)
        Me.GroupBox1.Controls.Add(Me.chkPenStrokes)
        Me.GroupBox1.Controls.Add(Me.txtLimpiar)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.txtBooks)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.txtReintentos)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.RadioPs2Write)
        Me.GroupBox1.Controls.Add(Me.butCambiarFolder)
        Me.GroupBox1.Controls.Add(Me.txtRutaEscucha)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.chkConfiguracion)
        Me.GroupBox1.Controls.Add(Me.chkImprimir)
        Me.GroupBox1.Controls.Add(Me.RadioWinPr2)
        Me.GroupBox1.Controls.Add(Me.RadioDirecto)
        Me.GroupBox1.Controls.Add(Me.cmbImpresora)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtIDPuesto)
        Me.GroupBox1.Controls.Add(Me.txtUrlEnvio)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtURLImpresion)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 46)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(693, 377)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        '
        'txtIgnorar
        '
        Me.txtIgnorar.Location = New System.Drawing.Point(606, 136)
        Me.txtIgnorar.Margin = New System.Windows.Forms.Padding(2)
        Me.txtIgnorar.MaxLength = 50
        Me.txtIgnorar.Name = "txtIgnorar"
        Me.txtIgnorar.Size = New System.Drawing.Size(83, 21)
        Me.txtIgnorar.TabIndex = 48
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(551, 136)
        Me.Label21.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(64, 23)
        Me.Label21.TabIndex = 47
        Me.Label21.Text = "Ignorar:"
        '
        'chkVisorTrazos
        '
        Me.chkVisorTrazos.AutoSize = True
        Me.chkVisorTrazos.Location = New System.Drawing.Point(572, 66)
        Me.chkVisorTrazos.Margin = New System.Windows.Forms.Padding(2)
        Me.chkVisorTrazos.Name = "chkVisorTrazos"
        Me.chkVisorTrazos.Size = New System.Drawing.Size(93, 19)
        Me.chkVisorTrazos.TabIndex = 46
        Me.chkVisorTrazos.Text = "Visor Trazos"
        Me.chkVisorTrazos.UseVisualStyleBackColor = True
        '
        'chkap701c
        '
        Me.chkap701c.AutoSize = True
        Me.chkap701c.Checked = True
        Me.chkap701c.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkap701c.Location = New System.Drawing.Point(304, 240)
        Me.chkap701c.Margin = New System.Windows.Forms.Padding(2)
        Me.chkap701c.Name = "chkap701c"
        Me.chkap701c.Size = New System.Drawing.Size(70, 19)
        Me.chkap701c.TabIndex = 45
        Me.chkap701c.Text = "AP701C"
        Me.chkap701c.UseVisualStyleBackColor = True
        '
        'RadioAdobe
        '
        Me.RadioAdobe.AutoSize = True
        Me.RadioAdobe.Checked = True
        Me.RadioAdobe.Location = New System.Drawing.Point(475, 184)
        Me.RadioAdobe.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioAdobe.Name = "RadioAdobe"
        Me.RadioAdobe.Size = New System.Drawing.Size(60, 19)
        Me.RadioAdobe.TabIndex = 44
        Me.RadioAdobe.TabStop = True
        Me.RadioAdobe.Text = "Adobe"
        Me.RadioAdobe.UseVisualStyleBackColor = True
        '
        'chkFirmaWacom
        '
        Me.chkFirmaWacom.AutoSize = True
        Me.chkFirmaWacom.Checked = True
        Me.chkFirmaWacom.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFirmaWacom.Location = New System.Drawing.Point(493, 211)
        Me.chkFirmaWacom.Margin = New System.Windows.Forms.Padding(2)
        Me.chkFirmaWacom.Name = "chkFirmaWacom"
        Me.chkFirmaWacom.Size = New System.Drawing.Size(68, 19)
        Me.chkFirmaWacom.TabIndex = 43
        Me.chkFirmaWacom.Text = "Wacom"
        Me.chkFirmaWacom.UseVisualStyleBackColor = True
        '
        'chkMultiinstancia
        '
        Me.chkMultiinstancia.AutoSize = True
        Me.chkMultiinstancia.Location = New System.Drawing.Point(305, 211)
        Me.chkMultiinstancia.Name = "chkMultiinstancia"
        Me.chkMultiinstancia.Size = New System.Drawing.Size(106, 19)
        Me.chkMultiinstancia.TabIndex = 42
        Me.chkMultiinstancia.Text = "Multi-instancia"
        Me.chkMultiinstancia.UseVisualStyleBackColor = True
        '
        'chkCertificado
        '
        Me.chkCertificado.AutoSize = True
        Me.chkCertificado.Checked = True
        Me.chkCertificado.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCertificado.Location = New System.Drawing.Point(411, 211)
        Me.chkCertificado.Margin = New System.Windows.Forms.Padding(2)
        Me.chkCertificado.Name = "chkCertificado"
        Me.chkCertificado.Size = New System.Drawing.Size(84, 19)
        Me.chkCertificado.TabIndex = 41
        Me.chkCertificado.Text = "Certificado"
        Me.chkCertificado.UseVisualStyleBackColor = True
        '
        'chkIniciarMinimizado
        '
        Me.chkIniciarMinimizado.AutoSize = True
        Me.chkIniciarMinimizado.Location = New System.Drawing.Point(565, 211)
        Me.chkIniciarMinimizado.Margin = New System.Windows.Forms.Padding(2)
        Me.chkIniciarMinimizado.Name = "chkIniciarMinimizado"
        Me.chkIniciarMinimizado.Size = New System.Drawing.Size(127, 19)
        Me.chkIniciarMinimizado.TabIndex = 40
        Me.chkIniciarMinimizado.Text = "Iniciar minimizado"
        Me.chkIniciarMinimizado.UseVisualStyleBackColor = True
        '
        'cmbBPP
        '
        Me.cmbBPP.FormattingEnabled = True
        Me.cmbBPP.Location = New System.Drawing.Point(518, 240)
        Me.cmbBPP.Margin = New System.Windows.Forms.Padding(2)
        Me.cmbBPP.Name = "cmbBPP"
        Me.cmbBPP.Size = New System.Drawing.Size(74, 23)
        Me.cmbBPP.TabIndex = 39
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(443, 241)
        Me.Label14.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(86, 19)
        Me.Label14.TabIndex = 38
        Me.Label14.Text = "Prof. color:"
        '
        'txtPasswordProxy
        '
        Me.txtPasswordProxy.Location = New System.Drawing.Point(518, 271)
        Me.txtPasswordProxy.Margin = New System.Windows.Forms.Padding(2)
        Me.txtPasswordProxy.MaxLength = 20
        Me.txtPasswordProxy.Name = "txtPasswordProxy"
        Me.txtPasswordProxy.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordProxy.Size = New System.Drawing.Size(74, 21)
        Me.txtPasswordProxy.TabIndex = 13
        '
        'butBorrarEnviosPendientes
        '
        Me.butBorrarEnviosPendientes.Location = New System.Drawing.Point(596, 239)
        Me.butBorrarEnviosPendientes.Margin = New System.Windows.Forms.Padding(2)
        Me.butBorrarEnviosPendientes.Name = "butBorrarEnviosPendientes"
        Me.butBorrarEnviosPendientes.Size = New System.Drawing.Size(93, 83)
        Me.butBorrarEnviosPendientes.TabIndex = 10
        Me.butBorrarEnviosPendientes.Text = "Borrar envíos pendientes"
        Me.butBorrarEnviosPendientes.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(447, 271)
        Me.Label13.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(104, 16)
        Me.Label13.TabIndex = 37
        Me.Label13.Text = "Password:"
        '
        'txtUsuarioProxy
        '
        Me.txtUsuarioProxy.Location = New System.Drawing.Point(362, 271)
        Me.txtUsuarioProxy.Margin = New System.Windows.Forms.Padding(2)
        Me.txtUsuarioProxy.MaxLength = 20
        Me.txtUsuarioProxy.Name = "txtUsuarioProxy"
        Me.txtUsuarioProxy.Size = New System.Drawing.Size(74, 21)
        Me.txtUsuarioProxy.TabIndex = 12
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(304, 271)
        Me.Label12.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(96, 16)
        Me.Label12.TabIndex = 35
        Me.Label12.Text = "Usuario:"
        '
        'txtUrlProxy
        '
        Me.txtUrlProxy.Location = New System.Drawing.Point(127, 271)
        Me.txtUrlProxy.Margin = New System.Windows.Forms.Padding(2)
        Me.txtUrlProxy.MaxLength = 255
        Me.txtUrlProxy.Name = "txtUrlProxy"
        Me.txtUrlProxy.Size = New System.Drawing.Size(165, 21)
        Me.txtUrlProxy.TabIndex = 11
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(2, 271)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(121, 16)
        Me.Label11.TabIndex = 33
        Me.Label11.Text = "URL Proxy:"
        '
        'butCambiarImpresion
        '
        Me.butCambiarImpresion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCambiarImpresion.Location = New System.Drawing.Point(596, 99)
        Me.butCambiarImpresion.Margin = New System.Windows.Forms.Padding(2)
        Me.butCambiarImpresion.Name = "butCambiarImpresion"
        Me.butCambiarImpresion.Size = New System.Drawing.Size(69, 23)
        Me.butCambiarImpresion.TabIndex = 32
        Me.butCambiarImpresion.Text = "Cambiar"
        Me.butCambiarImpresion.UseVisualStyleBackColor = True
        '
        'chkPenStrokes
        '
        Me.chkPenStrokes.AutoSize = True
        Me.chkPenStrokes.Checked = True
        Me.chkPenStrokes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPenStrokes.Location = New System.Drawing.Point(208, 240)
        Me.chkPenStrokes.Margin = New System.Windows.Forms.Padding(2)
        Me.chkPenStrokes.Name = "chkPenStrokes"
        Me.chkPenStrokes.Size = New System.Drawing.Size(92, 19)
        Me.chkPenStrokes.TabIndex = 30
        Me.chkPenStrokes.Text = "Pen Strokes"
        Me.chkPenStrokes.UseVisualStyleBackColor = True
        '
        'txtLimpiar
        '
        Me.txtLimpiar.Location = New System.Drawing.Point(127, 239)
        Me.txtLimpiar.Margin = New System.Windows.Forms.Padding(2)
        Me.txtLimpiar.MaxLength = 5
        Me.txtLimpiar.Name = "txtLimpiar"
        Me.txtLimpiar.Size = New System.Drawing.Size(68, 21)
        Me.txtLimpiar.TabIndex = 10
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(4, 240)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(121, 16)
        Me.Label10.TabIndex = 28
        Me.Label10.Text = "Limpiar después de:"
        '
        'txtBooks
        '
        Me.txtBooks.Location = New System.Drawing.Point(428, 136)
        Me.txtBooks.Margin = New System.Windows.Forms.Padding(2)
        Me.txtBooks.MaxLength = 50
        Me.txtBooks.Name = "txtBooks"
        Me.txtBooks.Size = New System.Drawing.Size(119, 21)
        Me.txtBooks.TabIndex = 5
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(380, 136)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 16)
        Me.Label9.TabIndex = 26
        Me.Label9.Text = "Books:"
        '
        'txtReintentos
        '
        Me.txtReintentos.Location = New System.Drawing.Point(345, 136)
        Me.txtReintentos.Margin = New System.Windows.Forms.Padding(2)
        Me.txtReintentos.MaxLength = 2
        Me.txtReintentos.Name = "txtReintentos"
        Me.txtReintentos.Size = New System.Drawing.Size(29, 21)
        Me.txtReintentos.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(278, 136)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(75, 16)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "Reintentos:"
        '
        'RadioPs2Write
        '
        Me.RadioPs2Write.AutoSize = True
        Me.RadioPs2Write.Location = New System.Drawing.Point(606, 161)
        Me.RadioPs2Write.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioPs2Write.Name = "RadioPs2Write"
        Me.RadioPs2Write.Size = New System.Drawing.Size(76, 19)
        Me.RadioPs2Write.TabIndex = 23
        Me.RadioPs2Write.Text = "PS2Write"
        Me.RadioPs2Write.UseVisualStyleBackColor = True
        '
        'butCambiarFolder
        '
        Me.butCambiarFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCambiarFolder.Location = New System.Drawing.Point(596, 28)
        Me.butCambiarFolder.Margin = New System.Windows.Forms.Padding(2)
        Me.butCambiarFolder.Name = "butCambiarFolder"
        Me.butCambiarFolder.Size = New System.Drawing.Size(69, 23)
        Me.butCambiarFolder.TabIndex = 22
        Me.butCambiarFolder.Text = "Cambiar"
        Me.butCambiarFolder.UseVisualStyleBackColor = True
        '
        'txtRutaEscucha
        '
        Me.txtRutaEscucha.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRutaEscucha.Location = New System.Drawing.Point(127, 30)
        Me.txtRutaEscucha.Margin = New System.Windows.Forms.Padding(2)
        Me.txtRutaEscucha.MaxLength = 2048
        Me.txtRutaEscucha.Name = "txtRutaEscucha"
        Me.txtRutaEscucha.ReadOnly = True
        Me.txtRutaEscucha.Size = New System.Drawing.Size(465, 21)
        Me.txtRutaEscucha.TabIndex = 21
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(413, 173)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 19)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "Método:"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(4, 208)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 21)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Pestaña:"
        '
        'chkConfiguracion
        '
        Me.chkConfiguracion.AutoSize = True
        Me.chkConfiguracion.Checked = True
        Me.chkConfiguracion.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConfiguracion.Location = New System.Drawing.Point(208, 211)
        Me.chkConfiguracion.Margin = New System.Windows.Forms.Padding(2)
        Me.chkConfiguracion.Name = "chkConfiguracion"
        Me.chkConfiguracion.Size = New System.Drawing.Size(102, 19)
        Me.chkConfiguracion.TabIndex = 18
        Me.chkConfiguracion.Text = "Configuración"
        Me.chkConfiguracion.UseVisualStyleBackColor = True
        '
        'chkImprimir
        '
        Me.chkImprimir.AutoSize = True
        Me.chkImprimir.Checked = True
        Me.chkImprimir.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkImprimir.Location = New System.Drawing.Point(128, 211)
        Me.chkImprimir.Margin = New System.Windows.Forms.Padding(2)
        Me.chkImprimir.Name = "chkImprimir"
        Me.chkImprimir.Size = New System.Drawing.Size(81, 19)
        Me.chkImprimir.TabIndex = 17
        Me.chkImprimir.Text = "Impresión"
        Me.chkImprimir.UseVisualStyleBackColor = True
        '
        'RadioWinPr2
        '
        Me.RadioWinPr2.AutoSize = True
        Me.RadioWinPr2.Location = New System.Drawing.Point(537, 161)
        Me.RadioWinPr2.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioWinPr2.Name = "RadioWinPr2"
        Me.RadioWinPr2.Size = New System.Drawing.Size(65, 19)
        Me.RadioWinPr2.TabIndex = 16
        Me.RadioWinPr2.Text = "WinPr2"
        Me.RadioWinPr2.UseVisualStyleBackColor = True
        '
        'RadioDirecto
        '
        Me.RadioDirecto.AutoSize = True
        Me.RadioDirecto.Checked = True
        Me.RadioDirecto.Location = New System.Drawing.Point(475, 161)
        Me.RadioDirecto.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioDirecto.Name = "RadioDirecto"
        Me.RadioDirecto.Size = New System.Drawing.Size(64, 19)
        Me.RadioDirecto.TabIndex = 15
        Me.RadioDirecto.TabStop = True
        Me.RadioDirecto.Text = "Directo"
        Me.RadioDirecto.UseVisualStyleBackColor = True
        '
        'cmbImpresora
        '
        Me.cmbImpresora.FormattingEnabled = True
        Me.cmbImpresora.Location = New System.Drawing.Point(127, 171)
        Me.cmbImpresora.Margin = New System.Windows.Forms.Padding(2)
        Me.cmbImpresora.Name = "cmbImpresora"
        Me.cmbImpresora.Size = New System.Drawing.Size(283, 23)
        Me.cmbImpresora.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(4, 173)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(97, 21)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Impresora:"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(4, 28)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 22)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Ruta de escucha:"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(4, 64)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 21)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "URL de envío:"
        '
        'txtIDPuesto
        '
        Me.txtIDPuesto.Location = New System.Drawing.Point(127, 136)
        Me.txtIDPuesto.Margin = New System.Windows.Forms.Padding(2)
        Me.txtIDPuesto.MaxLength = 50
        Me.txtIDPuesto.Name = "txtIDPuesto"
        Me.txtIDPuesto.Size = New System.Drawing.Size(142, 21)
        Me.txtIDPuesto.TabIndex = 3
        '
        'txtUrlEnvio
        '
        Me.txtUrlEnvio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUrlEnvio.Location = New System.Drawing.Point(127, 64)
        Me.txtUrlEnvio.Margin = New System.Windows.Forms.Padding(2)
        Me.txtUrlEnvio.MaxLength = 2048
        Me.txtUrlEnvio.Name = "txtUrlEnvio"
        Me.txtUrlEnvio.Size = New System.Drawing.Size(434, 21)
        Me.txtUrlEnvio.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(4, 136)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(97, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "ID Puesto:"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(4, 101)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(119, 21)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "URL impresión:"
        '
        'txtURLImpresion
        '
        Me.txtURLImpresion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtURLImpresion.Location = New System.Drawing.Point(127, 101)
        Me.txtURLImpresion.Margin = New System.Windows.Forms.Padding(2)
        Me.txtURLImpresion.MaxLength = 2048
        Me.txtURLImpresion.Name = "txtURLImpresion"
        Me.txtURLImpresion.Size = New System.Drawing.Size(465, 21)
        Me.txtURLImpresion.TabIndex = 2
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.GrayText
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Padding = New System.Windows.Forms.Padding(5)
        Me.PictureBox1.Size = New System.Drawing.Size(691, 46)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'TabCertificado
        '
        Me.TabCertificado.Controls.Add(Me.lblProgresoCert)
        Me.TabCertificado.Controls.Add(Me.btnCerrarCert)
        Me.TabCertificado.Controls.Add(Me.Label17)
        Me.TabCertificado.Controls.Add(Me.Label16)
        Me.TabCertificado.Controls.Add(Me.btnAccederCert)
        Me.TabCertificado.Controls.Add(Me.txtPasswordCert)
        Me.TabCertificado.Controls.Add(Me.txtUsuarioCert)
        Me.TabCertificado.Controls.Add(Me.WebBrowserCert)
        Me.TabCertificado.Location = New System.Drawing.Point(4, 30)
        Me.TabCertificado.Name = "TabCertificado"
        Me.TabCertificado.Padding = New System.Windows.Forms.Padding(3)
        Me.TabCertificado.Size = New System.Drawing.Size(691, 419)
        Me.TabCertificado.TabIndex = 4
        Me.TabCertificado.Text = "Certificado"
        Me.TabCertificado.UseVisualStyleBackColor = True
        '
        'lblProgresoCert
        '
        Me.lblProgresoCert.BackColor = System.Drawing.Color.Transparent
        Me.lblProgresoCert.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblProgresoCert.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblProgresoCert.Location = New System.Drawing.Point(3, 3)
        Me.lblProgresoCert.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblProgresoCert.Name = "lblProgresoCert"
        Me.lblProgresoCert.Size = New System.Drawing.Size(685, 372)
        Me.lblProgresoCert.TabIndex = 8
        Me.lblProgresoCert.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnCerrarCert
        '
        Me.btnCerrarCert.Location = New System.Drawing.Point(479, 23)
        Me.btnCerrarCert.Name = "btnCerrarCert"
        Me.btnCerrarCert.Size = New System.Drawing.Size(75, 23)
        Me.btnCerrarCert.TabIndex = 7
        Me.btnCerrarCert.Text = "Cerrar"
        Me.btnCerrarCert.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(207, 26)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(79, 18)
        Me.Label17.TabIndex = 6
        Me.Label17.Text = "Password:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(27, 26)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(64, 18)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "Usuario:"
        '
        'btnAccederCert
        '
        Me.btnAccederCert.Location = New System.Drawing.Point(398, 23)
        Me.btnAccederCert.Name = "btnAccederCert"
        Me.btnAccederCert.Size = New System.Drawing.Size(75, 23)
        Me.btnAccederCert.TabIndex = 4
        Me.btnAccederCert.Text = "Acceder"
        Me.btnAccederCert.UseVisualStyleBackColor = True
        '
        'txtPasswordCert
        '
        Me.txtPasswordCert.Location = New System.Drawing.Point(292, 23)
        Me.txtPasswordCert.Name = "txtPasswordCert"
        Me.txtPasswordCert.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordCert.Size = New System.Drawing.Size(100, 24)
        Me.txtPasswordCert.TabIndex = 3
        '
        'txtUsuarioCert
        '
        Me.txtUsuarioCert.Location = New System.Drawing.Point(92, 23)
        Me.txtUsuarioCert.Name = "txtUsuarioCert"
        Me.txtUsuarioCert.Size = New System.Drawing.Size(100, 24)
        Me.txtUsuarioCert.TabIndex = 2
        '
        'WebBrowserCert
        '
        Me.WebBrowserCert.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowserCert.Location = New System.Drawing.Point(0, 65)
        Me.WebBrowserCert.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserCert.Name = "WebBrowserCert"
        Me.WebBrowserCert.ScriptErrorsSuppressed = True
        Me.WebBrowserCert.Size = New System.Drawing.Size(688, 313)
        Me.WebBrowserCert.TabIndex = 1
        '
        'TabHDFirma
        '
        Me.TabHDFirma.Controls.Add(Me.btnSeleccionarPDF)
        Me.TabHDFirma.Location = New System.Drawing.Point(4, 30)
        Me.TabHDFirma.Margin = New System.Windows.Forms.Padding(2)
        Me.TabHDFirma.Name = "TabHDFirma"
        Me.TabHDFirma.Padding = New System.Windows.Forms.Padding(2)
        Me.TabHDFirma.Size = New System.Drawing.Size(691, 419)
        Me.TabHDFirma.TabIndex = 3
        Me.TabHDFirma.Text = "HDFirma"
        Me.TabHDFirma.UseVisualStyleBackColor = True
        '
        'btnSeleccionarPDF
        '
        Me.btnSeleccionarPDF.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnSeleccionarPDF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccionarPDF.Location = New System.Drawing.Point(2, 2)
        Me.btnSeleccionarPDF.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSeleccionarPDF.Name = "btnSeleccionarPDF"
        Me.btnSeleccionarPDF.Size = New System.Drawing.Size(691, 415)
        Me.btnSeleccionarPDF.TabIndex = 1
        Me.btnSeleccionarPDF.Text = "Seleccionar PDF"
        Me.btnSeleccionarPDF.UseVisualStyleBackColor = True
        '
        'TabFirmaWacom
        '
        Me.TabFirmaWacom.Controls.Add(Me.lblProgresoFirmaWacom)
        Me.TabFirmaWacom.Controls.Add(Me.btnCerrarFirmaWacom)
        Me.TabFirmaWacom.Controls.Add(Me.Label18)
        Me.TabFirmaWacom.Controls.Add(Me.Label19)
        Me.TabFirmaWacom.Controls.Add(Me.btnAccederFirmaWacom)
        Me.TabFirmaWacom.Controls.Add(Me.txtPasswordFirmaWacom)
        Me.TabFirmaWacom.Controls.Add(Me.txtUsuarioFirmaWacom)
        Me.TabFirmaWacom.Controls.Add(Me.WebBrowserFirmaWacom)
        Me.TabFirmaWacom.Location = New System.Drawing.Point(4, 30)
        Me.TabFirmaWacom.Name = "TabFirmaWacom"
        Me.TabFirmaWacom.Padding = New System.Windows.Forms.Padding(3)
        Me.TabFirmaWacom.Size = New System.Drawing.Size(691, 419)
        Me.TabFirmaWacom.TabIndex = 5
        Me.TabFirmaWacom.Text = "Firma Wacom"
        Me.TabFirmaWacom.UseVisualStyleBackColor = True
        '
        'lblProgresoFirmaWacom
        '
        Me.lblProgresoFirmaWacom.BackColor = System.Drawing.Color.Transparent
        Me.lblProgresoFirmaWacom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProgresoFirmaWacom.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblProgresoFirmaWacom.Location = New System.Drawing.Point(3, 3)
        Me.lblProgresoFirmaWacom.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblProgresoFirmaWacom.Name = "lblProgresoFirmaWacom"
        Me.lblProgresoFirmaWacom.Size = New System.Drawing.Size(685, 413)
        Me.lblProgresoFirmaWacom.TabIndex = 14
        Me.lblProgresoFirmaWacom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnCerrarFirmaWacom
        '
        Me.btnCerrarFirmaWacom.Location = New System.Drawing.Point(479, 23)
        Me.btnCerrarFirmaWacom.Name = "btnCerrarFirmaWacom"
        Me.btnCerrarFirmaWacom.Size = New System.Drawing.Size(75, 23)
        Me.btnCerrarFirmaWacom.TabIndex = 13
        Me.btnCerrarFirmaWacom.Text = "Cerrar"
        Me.btnCerrarFirmaWacom.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(207, 26)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(79, 18)
        Me.Label18.TabIndex = 12
        Me.Label18.Text = "Password:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(27, 26)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(64, 18)
        Me.Label19.TabIndex = 11
        Me.Label19.Text = "Usuario:"
        '
        'btnAccederFirmaWacom
        '
        Me.btnAccederFirmaWacom.Location = New System.Drawing.Point(398, 23)
        Me.btnAccederFirmaWacom.Name = "btnAccederFirmaWacom"
        Me.btnAccederFirmaWacom.Size = New System.Drawing.Size(75, 23)
        Me.btnAccederFirmaWacom.TabIndex = 10
        Me.btnAccederFirmaWacom.Text = "Acceder"
        Me.btnAccederFirmaWacom.UseVisualStyleBackColor = True
        '
        'txtPasswordFirmaWacom
        '
        Me.txtPasswordFirmaWacom.Location = New System.Drawing.Point(292, 23)
        Me.txtPasswordFirmaWacom.Name = "txtPasswordFirmaWacom"
        Me.txtPasswordFirmaWacom.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordFirmaWacom.Size = New System.Drawing.Size(100, 24)
        Me.txtPasswordFirmaWacom.TabIndex = 9
        '
        'txtUsuarioFirmaWacom
        '
        Me.txtUsuarioFirmaWacom.Location = New System.Drawing.Point(92, 23)
        Me.txtUsuarioFirmaWacom.Name = "txtUsuarioFirmaWacom"
        Me.txtUsuarioFirmaWacom.Size = New System.Drawing.Size(100, 24)
        Me.txtUsuarioFirmaWacom.TabIndex = 8
        '
        'WebBrowserFirmaWacom
        '
        Me.WebBrowserFirmaWacom.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowserFirmaWacom.Location = New System.Drawing.Point(3, 53)
        Me.WebBrowserFirmaWacom.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserFirmaWacom.Name = "WebBrowserFirmaWacom"
        Me.WebBrowserFirmaWacom.Size = New System.Drawing.Size(685, 325)
        Me.WebBrowserFirmaWacom.TabIndex = 20
        '
        'oTimer
        '
        Me.oTimer.Interval = 500
        '
        'FSW
        '
        Me.FSW.EnableRaisingEvents = True
        Me.FSW.Filter = "*.pgc"
        Me.FSW.NotifyFilter = System.IO.NotifyFilters.FileName
        Me.FSW.SynchronizingObject = Me
        '
        'FSWSplit
        '
        Me.FSWSplit.EnableRaisingEvents = True
        Me.FSWSplit.NotifyFilter = System.IO.NotifyFilters.FileName
        Me.FSWSplit.SynchronizingObject = Me
        '
        'BackgroundWorker2
        '
        Me.BackgroundWorker2.WorkerReportsProgress = True
        '
        'FSWGetstrokes
        '
        Me.FSWGetstrokes.EnableRaisingEvents = True
        Me.FSWGetstrokes.Filter = "GetStrokes.log"
        Me.FSWGetstrokes.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.FSWGetstrokes.SynchronizingObject = Me
        '
        'TimerWEB
        '
        Me.TimerWEB.Interval = 1000
        '
        'TimerWEBCert
        '
        Me.TimerWEBCert.Interval = 1000
        '
        'TimerWEBFirmaWacom
        '
        Me.TimerWEBFirmaWacom.Interval = 1000
        '
        'Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(699, 453)
        Me.Controls.Add(Me.Pestañas)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Principal"
        Me.Text = "RenmeVex"
        Me.Pestañas.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.TabEnvios.ResumeLayout(False)
        Me.TabEnvios.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabImpresion.ResumeLayout(False)
        Me.TabConfiguracion.ResumeLayout(False)
        Me.TabConfiguracion.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabCertificado.ResumeLayout(False)
        Me.TabCertificado.PerformLayout()
        Me.TabHDFirma.ResumeLayout(False)
        Me.TabFirmaWacom.ResumeLayout(False)
        Me.TabFirmaWacom.PerformLayout()
        CType(Me.FSW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FSWSplit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FSWGetstrokes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
