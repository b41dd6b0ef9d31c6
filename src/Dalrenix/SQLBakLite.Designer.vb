#Region "Imports"

Imports System.ComponentModel

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SQLBakLite
	Inherits System.Windows.Forms.Form

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SQLBakLite))
		Me.lblNomDb = New System.Windows.Forms.Label()
		Me.lblNomArchBak = New System.Windows.Forms.Label()
		Me.txtNomDB = New System.Windows.Forms.TextBox()
		Me.txtnomSrv = New System.Windows.Forms.TextBox()
		Me.lblNomSrv = New System.Windows.Forms.Label()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.Button1 = New System.Windows.Forms.Button()
		Me.TextBox1 = New System.Windows.Forms.TextBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.GroupBox4 = New System.Windows.Forms.GroupBox()
		Me.chkBrrBak = New System.Windows.Forms.CheckBox()
		Me.chkEsCompBak = New System.Windows.Forms.CheckBox()
		Me.grpFmZip = New System.Windows.Forms.GroupBox()
		Me.rbtFmtSQL = New System.Windows.Forms.RadioButton()
		Me.cmdRARPpds = New System.Windows.Forms.Button()
		Me.rbtFmtRAR = New System.Windows.Forms.RadioButton()
		Me.rbtFmtZip = New System.Windows.Forms.RadioButton()
		Me.stMain = New System.Windows.Forms.StatusStrip()
		Me.lblStMsg = New System.Windows.Forms.ToolStripStatusLabel()
		Me.mnuMain = New System.Windows.Forms.MenuStrip()
		Me.mnuArch = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuAbt = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuSal = New System.Windows.Forms.ToolStripMenuItem()
		Me.AcciónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuExeBak = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuTskAgr = New System.Windows.Forms.ToolStripMenuItem()
		Me.GroupBox2 = New System.Windows.Forms.GroupBox()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.txtLstDbAdc = New System.Windows.Forms.TextBox()
		Me.chkEsIclDbAdc = New System.Windows.Forms.CheckBox()
		Me.asNomArchBak = New UC_ArchSel()
		Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
		Me.toolBak = New System.Windows.Forms.ToolStripButton()
		Me.toolCnxTst = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
		Me.toolCfgGrd = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
		Me.toolTskAgr = New System.Windows.Forms.ToolStripButton()
		Me.GroupBox3 = New System.Windows.Forms.GroupBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.chkBrrDsBak = New System.Windows.Forms.CheckBox()
		Me.udDsBak = New System.Windows.Forms.NumericUpDown()
		Me.psFldrCopA = New UC_PthSel()
		Me.chkAnxFchNom = New System.Windows.Forms.CheckBox()
		Me.chkCopA = New System.Windows.Forms.CheckBox()
		Me.gbNtf = New System.Windows.Forms.GroupBox()
		Me.cmdTstNtf = New System.Windows.Forms.Button()
		Me.chkNtfMail = New System.Windows.Forms.CheckBox()
		Me.txtNftA = New System.Windows.Forms.TextBox()
		Me.lblNtfA = New System.Windows.Forms.Label()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.GroupBox1.SuspendLayout()
		Me.GroupBox4.SuspendLayout()
		Me.grpFmZip.SuspendLayout()
		Me.stMain.SuspendLayout()
		Me.mnuMain.SuspendLayout()
		Me.GroupBox2.SuspendLayout()
		Me.ToolStrip1.SuspendLayout()
		Me.GroupBox3.SuspendLayout()
		CType(Me.udDsBak, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.gbNtf.SuspendLayout()
		Me.SuspendLayout()
		'
		'lblNomDb
		'
		Me.lblNomDb.AutoSize = True
		Me.lblNomDb.Location = New System.Drawing.Point(6, 42)
		Me.lblNomDb.Name = "lblNomDb"
		Me.lblNomDb.Size = New System.Drawing.Size(80, 13)
		Me.lblNomDb.TabIndex = 1
		Me.lblNomDb.Text = "Base de Datos:"
		'
		'lblNomArchBak
		'
		Me.lblNomArchBak.AutoSize = True
		Me.lblNomArchBak.Location = New System.Drawing.Point(12, 23)
		Me.lblNomArchBak.Name = "lblNomArchBak"
		Me.lblNomArchBak.Size = New System.Drawing.Size(43, 13)
		Me.lblNomArchBak.TabIndex = 2
		Me.lblNomArchBak.Text = "Archivo"
		'
		'txtNomDB
		'
		Me.txtNomDB.Location = New System.Drawing.Point(114, 39)
		Me.txtNomDB.Name = "txtNomDB"
		Me.txtNomDB.Size = New System.Drawing.Size(227, 20)
		Me.txtNomDB.TabIndex = 3
		'
		'txtnomSrv
		'
		Me.txtnomSrv.Location = New System.Drawing.Point(114, 13)
		Me.txtnomSrv.Name = "txtnomSrv"
		Me.txtnomSrv.Size = New System.Drawing.Size(227, 20)
		Me.txtnomSrv.TabIndex = 7
		'
		'lblNomSrv
		'
		Me.lblNomSrv.AutoSize = True
		Me.lblNomSrv.Location = New System.Drawing.Point(6, 16)
		Me.lblNomSrv.Name = "lblNomSrv"
		Me.lblNomSrv.Size = New System.Drawing.Size(49, 13)
		Me.lblNomSrv.TabIndex = 6
		Me.lblNomSrv.Text = "Servidor:"
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.Button1)
		Me.GroupBox1.Controls.Add(Me.TextBox1)
		Me.GroupBox1.Controls.Add(Me.Label1)
		Me.GroupBox1.Controls.Add(Me.lblNomSrv)
		Me.GroupBox1.Controls.Add(Me.txtnomSrv)
		Me.GroupBox1.Controls.Add(Me.lblNomDb)
		Me.GroupBox1.Controls.Add(Me.txtNomDB)
		Me.GroupBox1.Location = New System.Drawing.Point(6, 82)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(347, 65)
		Me.GroupBox1.TabIndex = 8
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "Conexión"
		'
		'Button1
		'
		Me.Button1.Location = New System.Drawing.Point(314, 74)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(27, 23)
		Me.Button1.TabIndex = 10
		Me.Button1.Text = "..."
		Me.Button1.UseVisualStyleBackColor = True
		'
		'TextBox1
		'
		Me.TextBox1.Location = New System.Drawing.Point(114, 72)
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Size = New System.Drawing.Size(195, 20)
		Me.TextBox1.TabIndex = 9
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(6, 67)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(102, 20)
		Me.Label1.TabIndex = 8
		Me.Label1.Text = "Bases adicionales:"
		'
		'GroupBox4
		'
		Me.GroupBox4.Controls.Add(Me.chkBrrBak)
		Me.GroupBox4.Controls.Add(Me.chkEsCompBak)
		Me.GroupBox4.Controls.Add(Me.grpFmZip)
		Me.GroupBox4.Location = New System.Drawing.Point(359, 86)
		Me.GroupBox4.Name = "GroupBox4"
		Me.GroupBox4.Size = New System.Drawing.Size(253, 181)
		Me.GroupBox4.TabIndex = 9
		Me.GroupBox4.TabStop = False
		'
		'chkBrrBak
		'
		Me.chkBrrBak.Location = New System.Drawing.Point(23, 129)
		Me.chkBrrBak.Name = "chkBrrBak"
		Me.chkBrrBak.Size = New System.Drawing.Size(211, 33)
		Me.chkBrrBak.TabIndex = 2
		Me.chkBrrBak.Text = "Borrar archivo de respaldo luego de comprimir"
		Me.chkBrrBak.UseVisualStyleBackColor = True
		'
		'chkEsCompBak
		'
		Me.chkEsCompBak.AutoSize = True
		Me.chkEsCompBak.Location = New System.Drawing.Point(6, 0)
		Me.chkEsCompBak.Name = "chkEsCompBak"
		Me.chkEsCompBak.Size = New System.Drawing.Size(164, 17)
		Me.chkEsCompBak.TabIndex = 0
		Me.chkEsCompBak.Text = "Comprimir archivo respaldado"
		Me.chkEsCompBak.UseVisualStyleBackColor = True
		'
		'grpFmZip
		'
		Me.grpFmZip.Controls.Add(Me.rbtFmtSQL)
		Me.grpFmZip.Controls.Add(Me.cmdRARPpds)
		Me.grpFmZip.Controls.Add(Me.rbtFmtRAR)
		Me.grpFmZip.Controls.Add(Me.rbtFmtZip)
		Me.grpFmZip.Location = New System.Drawing.Point(23, 23)
		Me.grpFmZip.Name = "grpFmZip"
		Me.grpFmZip.Size = New System.Drawing.Size(175, 93)
		Me.grpFmZip.TabIndex = 1
		Me.grpFmZip.TabStop = False
		Me.grpFmZip.Text = "Formato de compresión"
		'
		'rbtFmtSQL
		'
		Me.rbtFmtSQL.AutoSize = True
		Me.rbtFmtSQL.Location = New System.Drawing.Point(25, 22)
		Me.rbtFmtSQL.Name = "rbtFmtSQL"
		Me.rbtFmtSQL.Size = New System.Drawing.Size(46, 17)
		Me.rbtFmtSQL.TabIndex = 3
		Me.rbtFmtSQL.TabStop = True
		Me.rbtFmtSQL.Text = "SQL"
		Me.rbtFmtSQL.UseVisualStyleBackColor = True
		'
		'cmdRARPpds
		'
		Me.cmdRARPpds.Location = New System.Drawing.Point(79, 64)
		Me.cmdRARPpds.Name = "cmdRARPpds"
		Me.cmdRARPpds.Size = New System.Drawing.Size(27, 23)
		Me.cmdRARPpds.TabIndex = 2
		Me.cmdRARPpds.Text = "..."
		Me.cmdRARPpds.UseVisualStyleBackColor = True
		'
		'rbtFmtRAR
		'
		Me.rbtFmtRAR.AutoSize = True
		Me.rbtFmtRAR.Location = New System.Drawing.Point(25, 67)
		Me.rbtFmtRAR.Name = "rbtFmtRAR"
		Me.rbtFmtRAR.Size = New System.Drawing.Size(48, 17)
		Me.rbtFmtRAR.TabIndex = 1
		Me.rbtFmtRAR.TabStop = True
		Me.rbtFmtRAR.Text = "RAR"
		Me.rbtFmtRAR.UseVisualStyleBackColor = True
		'
		'rbtFmtZip
		'
		Me.rbtFmtZip.AutoSize = True
		Me.rbtFmtZip.Location = New System.Drawing.Point(25, 44)
		Me.rbtFmtZip.Name = "rbtFmtZip"
		Me.rbtFmtZip.Size = New System.Drawing.Size(40, 17)
		Me.rbtFmtZip.TabIndex = 0
		Me.rbtFmtZip.TabStop = True
		Me.rbtFmtZip.Text = "Zip"
		Me.rbtFmtZip.UseVisualStyleBackColor = True
		'
		'stMain
		'
		Me.stMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStMsg})
		Me.stMain.Location = New System.Drawing.Point(0, 434)
		Me.stMain.Name = "stMain"
		Me.stMain.Size = New System.Drawing.Size(624, 22)
		Me.stMain.TabIndex = 10
		Me.stMain.Text = "StatusStrip1"
		'
		'lblStMsg
		'
		Me.lblStMsg.Name = "lblStMsg"
		Me.lblStMsg.Size = New System.Drawing.Size(609, 17)
		Me.lblStMsg.Spring = True
		Me.lblStMsg.Text = "..."
		Me.lblStMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'mnuMain
		'
		Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuArch, Me.AcciónToolStripMenuItem})
		Me.mnuMain.Location = New System.Drawing.Point(0, 0)
		Me.mnuMain.Name = "mnuMain"
		Me.mnuMain.Size = New System.Drawing.Size(624, 24)
		Me.mnuMain.TabIndex = 11
		Me.mnuMain.Text = "MenuStrip1"
		'
		'mnuArch
		'
		Me.mnuArch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator1, Me.mnuAbt, Me.ToolStripSeparator2, Me.mnuSal})
		Me.mnuArch.Name = "mnuArch"
		Me.mnuArch.Size = New System.Drawing.Size(60, 20)
		Me.mnuArch.Text = "&Archivo"
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(132, 6)
		'
		'mnuAbt
		'
		Me.mnuAbt.Name = "mnuAbt"
		Me.mnuAbt.Size = New System.Drawing.Size(135, 22)
		Me.mnuAbt.Text = "&Acerca de..."
		'
		'ToolStripSeparator2
		'
		Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
		Me.ToolStripSeparator2.Size = New System.Drawing.Size(132, 6)
		'
		'mnuSal
		'
		Me.mnuSal.Name = "mnuSal"
		Me.mnuSal.Size = New System.Drawing.Size(135, 22)
		Me.mnuSal.Text = "&Salir"
		'
		'AcciónToolStripMenuItem
		'
		Me.AcciónToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExeBak, Me.ToolStripSeparator3, Me.mnuTskAgr})
		Me.AcciónToolStripMenuItem.Name = "AcciónToolStripMenuItem"
		Me.AcciónToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
		Me.AcciónToolStripMenuItem.Text = "A&cción"
		'
		'mnuExeBak
		'
		Me.mnuExeBak.Image = My.Resources.Data_Down
		Me.mnuExeBak.Name = "mnuExeBak"
		Me.mnuExeBak.Size = New System.Drawing.Size(301, 22)
		Me.mnuExeBak.Text = "&Respaldar"
		'
		'ToolStripSeparator3
		'
		Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
		Me.ToolStripSeparator3.Size = New System.Drawing.Size(298, 6)
		'
		'mnuTskAgr
		'
		Me.mnuTskAgr.Image = My.Resources.ClockPlus
		Me.mnuTskAgr.Name = "mnuTskAgr"
		Me.mnuTskAgr.Size = New System.Drawing.Size(301, 22)
		Me.mnuTskAgr.Text = "Agregar a &Tareas programadas de Windows"
		'
		'GroupBox2
		'
		Me.GroupBox2.Controls.Add(Me.Label3)
		Me.GroupBox2.Controls.Add(Me.txtLstDbAdc)
		Me.GroupBox2.Controls.Add(Me.chkEsIclDbAdc)
		Me.GroupBox2.Controls.Add(Me.asNomArchBak)
		Me.GroupBox2.Controls.Add(Me.lblNomArchBak)
		Me.GroupBox2.Location = New System.Drawing.Point(6, 153)
		Me.GroupBox2.Name = "GroupBox2"
		Me.GroupBox2.Size = New System.Drawing.Size(347, 114)
		Me.GroupBox2.TabIndex = 12
		Me.GroupBox2.TabStop = False
		Me.GroupBox2.Text = "Archivo de respaldo"
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Location = New System.Drawing.Point(8, 71)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(107, 13)
		Me.Label3.TabIndex = 6
		Me.Label3.Text = "Otras bases de datos"
		'
		'txtLstDbAdc
		'
		Me.txtLstDbAdc.Location = New System.Drawing.Point(9, 87)
		Me.txtLstDbAdc.Name = "txtLstDbAdc"
		Me.txtLstDbAdc.Size = New System.Drawing.Size(332, 20)
		Me.txtLstDbAdc.TabIndex = 5
		Me.ToolTip1.SetToolTip(Me.txtLstDbAdc, "Lista de Nombres de bases de datos separadas por comas")
		'
		'chkEsIclDbAdc
		'
		Me.chkEsIclDbAdc.AutoSize = True
		Me.chkEsIclDbAdc.Location = New System.Drawing.Point(11, 46)
		Me.chkEsIclDbAdc.Name = "chkEsIclDbAdc"
		Me.chkEsIclDbAdc.Size = New System.Drawing.Size(248, 17)
		Me.chkEsIclDbAdc.TabIndex = 4
		Me.chkEsIclDbAdc.Text = "Incluir bases adicionales model, master y  msdb"
		Me.chkEsIclDbAdc.UseVisualStyleBackColor = True
		'
		'asNomArchBak
		'
		Me.asNomArchBak.Location = New System.Drawing.Point(61, 19)
		Me.asNomArchBak.Name = "asNomArchBak"
		Me.asNomArchBak.SelArch = Nothing
		Me.asNomArchBak.Size = New System.Drawing.Size(280, 21)
		Me.asNomArchBak.TabIndex = 3
		'
		'ToolStrip1
		'
		Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(48, 48)
		Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolBak, Me.toolCnxTst, Me.ToolStripSeparator4, Me.toolCfgGrd, Me.ToolStripSeparator5, Me.toolTskAgr})
		Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
		Me.ToolStrip1.Name = "ToolStrip1"
		Me.ToolStrip1.Size = New System.Drawing.Size(624, 55)
		Me.ToolStrip1.TabIndex = 13
		Me.ToolStrip1.Text = "ToolStrip1"
		'
		'toolBak
		'
		Me.toolBak.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolBak.Image = CType(resources.GetObject("toolBak.Image"), System.Drawing.Image)
		Me.toolBak.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolBak.Name = "toolBak"
		Me.toolBak.Size = New System.Drawing.Size(52, 52)
		Me.toolBak.Text = "&Respaldo"
		Me.toolBak.ToolTipText = "Iniciar Respaldo"
		'
		'toolCnxTst
		'
		Me.toolCnxTst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolCnxTst.Image = My.Resources.Plug
		Me.toolCnxTst.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolCnxTst.Name = "toolCnxTst"
		Me.toolCnxTst.Size = New System.Drawing.Size(52, 52)
		Me.toolCnxTst.Text = "Probrar conexión"
		'
		'ToolStripSeparator4
		'
		Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
		Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 55)
		'
		'toolCfgGrd
		'
		Me.toolCfgGrd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolCfgGrd.Image = CType(resources.GetObject("toolCfgGrd.Image"), System.Drawing.Image)
		Me.toolCfgGrd.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolCfgGrd.Name = "toolCfgGrd"
		Me.toolCfgGrd.Size = New System.Drawing.Size(52, 52)
		Me.toolCfgGrd.Text = "Guardar configuración"
		'
		'ToolStripSeparator5
		'
		Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
		Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 55)
		'
		'toolTskAgr
		'
		Me.toolTskAgr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolTskAgr.Image = My.Resources.ClockPlus
		Me.toolTskAgr.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolTskAgr.Name = "toolTskAgr"
		Me.toolTskAgr.Size = New System.Drawing.Size(52, 52)
		Me.toolTskAgr.Text = "Agregar tarea a las tareas programadas"
		'
		'GroupBox3
		'
		Me.GroupBox3.Controls.Add(Me.Label2)
		Me.GroupBox3.Controls.Add(Me.chkBrrDsBak)
		Me.GroupBox3.Controls.Add(Me.udDsBak)
		Me.GroupBox3.Controls.Add(Me.psFldrCopA)
		Me.GroupBox3.Controls.Add(Me.chkAnxFchNom)
		Me.GroupBox3.Controls.Add(Me.chkCopA)
		Me.GroupBox3.Location = New System.Drawing.Point(4, 266)
		Me.GroupBox3.Name = "GroupBox3"
		Me.GroupBox3.Size = New System.Drawing.Size(608, 103)
		Me.GroupBox3.TabIndex = 14
		Me.GroupBox3.TabStop = False
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(239, 74)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(28, 13)
		Me.Label2.TabIndex = 0
		Me.Label2.Text = "días"
		'
		'chkBrrDsBak
		'
		Me.chkBrrDsBak.AutoSize = True
		Me.chkBrrDsBak.Location = New System.Drawing.Point(30, 73)
		Me.chkBrrDsBak.Name = "chkBrrDsBak"
		Me.chkBrrDsBak.Size = New System.Drawing.Size(160, 17)
		Me.chkBrrDsBak.TabIndex = 2
		Me.chkBrrDsBak.Text = "Borrar respaldos anteriores a"
		Me.chkBrrDsBak.UseVisualStyleBackColor = True
		'
		'udDsBak
		'
		Me.udDsBak.Location = New System.Drawing.Point(190, 72)
		Me.udDsBak.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.udDsBak.Name = "udDsBak"
		Me.udDsBak.Size = New System.Drawing.Size(43, 20)
		Me.udDsBak.TabIndex = 1
		Me.udDsBak.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.udDsBak.Value = New Decimal(New Integer() {5, 0, 0, 0})
		'
		'psFldrCopA
		'
		Me.psFldrCopA.Location = New System.Drawing.Point(13, 23)
		Me.psFldrCopA.Name = "psFldrCopA"
		Me.psFldrCopA.SelPth = Nothing
		Me.psFldrCopA.Size = New System.Drawing.Size(576, 21)
		Me.psFldrCopA.TabIndex = 4
		Me.ToolTip1.SetToolTip(Me.psFldrCopA, "Carpeta a la que se copiará el respaldo despues de realizado.")
		'
		'chkAnxFchNom
		'
		Me.chkAnxFchNom.AutoSize = True
		Me.chkAnxFchNom.Location = New System.Drawing.Point(30, 50)
		Me.chkAnxFchNom.Name = "chkAnxFchNom"
		Me.chkAnxFchNom.Size = New System.Drawing.Size(138, 17)
		Me.chkAnxFchNom.TabIndex = 3
		Me.chkAnxFchNom.Text = "Anexar fecha al nombre"
		Me.chkAnxFchNom.UseVisualStyleBackColor = True
		'
		'chkCopA
		'
		Me.chkCopA.AutoSize = True
		Me.chkCopA.Location = New System.Drawing.Point(9, 0)
		Me.chkCopA.Name = "chkCopA"
		Me.chkCopA.Size = New System.Drawing.Size(66, 17)
		Me.chkCopA.TabIndex = 1
		Me.chkCopA.Text = "Copiar A"
		Me.chkCopA.UseVisualStyleBackColor = True
		'
		'gbNtf
		'
		Me.gbNtf.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gbNtf.Controls.Add(Me.cmdTstNtf)
		Me.gbNtf.Controls.Add(Me.chkNtfMail)
		Me.gbNtf.Controls.Add(Me.txtNftA)
		Me.gbNtf.Controls.Add(Me.lblNtfA)
		Me.gbNtf.Location = New System.Drawing.Point(6, 376)
		Me.gbNtf.Name = "gbNtf"
		Me.gbNtf.Size = New System.Drawing.Size(607, 55)
		Me.gbNtf.TabIndex = 15
		Me.gbNtf.TabStop = False
		'
		'cmdTstNtf
		'
		Me.cmdTstNtf.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdTstNtf.Location = New System.Drawing.Point(543, 22)
		Me.cmdTstNtf.Name = "cmdTstNtf"
		Me.cmdTstNtf.Size = New System.Drawing.Size(57, 21)
		Me.cmdTstNtf.TabIndex = 3
		Me.cmdTstNtf.Text = "&Probar"
		Me.cmdTstNtf.UseVisualStyleBackColor = True
		'
		'chkNtfMail
		'
		Me.chkNtfMail.AutoSize = True
		Me.chkNtfMail.BackColor = System.Drawing.Color.Transparent
		Me.chkNtfMail.Location = New System.Drawing.Point(9, -1)
		Me.chkNtfMail.Name = "chkNtfMail"
		Me.chkNtfMail.Size = New System.Drawing.Size(65, 17)
		Me.chkNtfMail.TabIndex = 0
		Me.chkNtfMail.Text = "Notificar"
		Me.chkNtfMail.UseVisualStyleBackColor = False
		'
		'txtNftA
		'
		Me.txtNftA.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtNftA.Location = New System.Drawing.Point(30, 23)
		Me.txtNftA.Name = "txtNftA"
		Me.txtNftA.Size = New System.Drawing.Size(507, 20)
		Me.txtNftA.TabIndex = 2
		'
		'lblNtfA
		'
		Me.lblNtfA.AutoSize = True
		Me.lblNtfA.Location = New System.Drawing.Point(6, 26)
		Me.lblNtfA.Name = "lblNtfA"
		Me.lblNtfA.Size = New System.Drawing.Size(17, 13)
		Me.lblNtfA.TabIndex = 1
		Me.lblNtfA.Text = "A:"
		'
		'SQLBakLite
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(624, 456)
		Me.Controls.Add(Me.gbNtf)
		Me.Controls.Add(Me.GroupBox3)
		Me.Controls.Add(Me.ToolStrip1)
		Me.Controls.Add(Me.GroupBox2)
		Me.Controls.Add(Me.stMain)
		Me.Controls.Add(Me.mnuMain)
		Me.Controls.Add(Me.GroupBox4)
		Me.Controls.Add(Me.GroupBox1)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MainMenuStrip = Me.mnuMain
		Me.MinimumSize = New System.Drawing.Size(640, 480)
		Me.Name = "SQLBakLite"
		Me.Text = "SQLBak Lite"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.GroupBox4.ResumeLayout(False)
		Me.GroupBox4.PerformLayout()
		Me.grpFmZip.ResumeLayout(False)
		Me.grpFmZip.PerformLayout()
		Me.stMain.ResumeLayout(False)
		Me.stMain.PerformLayout()
		Me.mnuMain.ResumeLayout(False)
		Me.mnuMain.PerformLayout()
		Me.GroupBox2.ResumeLayout(False)
		Me.GroupBox2.PerformLayout()
		Me.ToolStrip1.ResumeLayout(False)
		Me.ToolStrip1.PerformLayout()
		Me.GroupBox3.ResumeLayout(False)
		Me.GroupBox3.PerformLayout()
		CType(Me.udDsBak, System.ComponentModel.ISupportInitialize).EndInit()
		Me.gbNtf.ResumeLayout(False)
		Me.gbNtf.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents lblNomDb As Label
	Friend WithEvents lblNomArchBak As Label
	Friend WithEvents txtNomDB As TextBox
	Friend WithEvents txtnomSrv As TextBox
	Friend WithEvents lblNomSrv As Label
	Friend WithEvents GroupBox1 As GroupBox
	Friend WithEvents GroupBox4 As GroupBox
	Friend WithEvents chkBrrBak As CheckBox
	Friend WithEvents chkEsCompBak As CheckBox
	Friend WithEvents grpFmZip As GroupBox
	Friend WithEvents cmdRARPpds As Button
	Friend WithEvents rbtFmtRAR As RadioButton
	Friend WithEvents rbtFmtZip As RadioButton
	Friend WithEvents rbtFmtSQL As RadioButton
	Friend WithEvents stMain As StatusStrip
	Friend WithEvents lblStMsg As ToolStripStatusLabel
	Friend WithEvents mnuMain As MenuStrip
	Friend WithEvents mnuArch As ToolStripMenuItem
	Friend WithEvents mnuSal As ToolStripMenuItem
	Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
	Friend WithEvents GroupBox2 As GroupBox
	Friend WithEvents ToolStrip1 As ToolStrip
	Friend WithEvents toolBak As ToolStripButton
	Friend WithEvents asNomArchBak As UC_ArchSel
	Friend WithEvents GroupBox3 As GroupBox
	Friend WithEvents psFldrCopA As UC_PthSel
	Friend WithEvents chkAnxFchNom As CheckBox
	Friend WithEvents chkCopA As CheckBox
	Friend WithEvents toolCfgGrd As ToolStripButton
	Friend WithEvents mnuAbt As ToolStripMenuItem
	Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
	Friend WithEvents toolCnxTst As ToolStripButton
	Friend WithEvents Label2 As Label
	Friend WithEvents chkBrrDsBak As CheckBox
	Friend WithEvents udDsBak As NumericUpDown
	Friend WithEvents gbNtf As GroupBox
	Friend WithEvents cmdTstNtf As Button
	Friend WithEvents chkNtfMail As CheckBox
	Friend WithEvents txtNftA As TextBox
	Friend WithEvents lblNtfA As Label
	Friend WithEvents AcciónToolStripMenuItem As ToolStripMenuItem
	Friend WithEvents mnuExeBak As ToolStripMenuItem
	Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
	Friend WithEvents mnuTskAgr As ToolStripMenuItem
	Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
	Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
	Friend WithEvents toolTskAgr As ToolStripButton
	Friend WithEvents Label1 As Label
	Friend WithEvents Button1 As Button
	Friend WithEvents TextBox1 As TextBox
	Friend WithEvents chkEsIclDbAdc As CheckBox
	Friend WithEvents txtLstDbAdc As TextBox
	Friend WithEvents Label3 As Label

	Friend WithEvents ToolTip1 As ToolTip
End Class
