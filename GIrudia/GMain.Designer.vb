<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GMain
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmsMaps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddWMTS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsHelp = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.tips = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmsTools = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuGetLidarHeight = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGoToCoordinates = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuIdentify = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTerrainProfile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbLangs = New System.Windows.Forms.ToolStripComboBox()
        Me.mnuAutoRequest = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowToolbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProxyServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuIMAGEFRAMEHeader = New System.Windows.Forms.ToolStripLabel()
        Me.cbIMAGEFRAME = New System.Windows.Forms.ToolStripComboBox()
        Me.pnlMaps = New System.Windows.Forms.Panel()
        Me.lbService = New System.Windows.Forms.TextBox()
        Me.lbAbstract = New System.Windows.Forms.TextBox()
        Me.lbSRS = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbMapas = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbUpdatingBG = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lbTitle = New System.Windows.Forms.Label()
        Me.pnlGotoCoords = New System.Windows.Forms.Panel()
        Me.GoToCoords1 = New Global.G_Irudia.GoToCoords()
        Me.pnlSearches = New System.Windows.Forms.Panel()
        Me.CtlSearches1 = New Global.G_Irudia.ctlSearches()
        Me.pnlProxy = New System.Windows.Forms.Panel()
        Me.ProxySettings1 = New Global.G_Irudia.ProxySettings()
        Me.pnlLIDAR = New System.Windows.Forms.Panel()
        Me.LidarControl1 = New Global.G_Irudia.LIDARControl()
        Me.pnlIdentifications = New System.Windows.Forms.Panel()
        Me.CtlIdentificationsManager1 = New Global.G_Irudia.ctlIdentificationsManager()
        Me.pnlTerrain = New System.Windows.Forms.Panel()
        Me.CtlTerrainProfile1 = New Global.G_Irudia.ctlTerrainProfile()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pnlMenu6 = New System.Windows.Forms.Panel()
        Me.btHelp = New System.Windows.Forms.Label()
        Me.pnlMenu5 = New System.Windows.Forms.Panel()
        Me.btTools = New System.Windows.Forms.Label()
        Me.pnlMenu3 = New System.Windows.Forms.Panel()
        Me.btRequest = New System.Windows.Forms.Label()
        Me.pnlMenu4 = New System.Windows.Forms.Panel()
        Me.btRemove = New System.Windows.Forms.Label()
        Me.pnlMenu1 = New System.Windows.Forms.Panel()
        Me.btMaps = New System.Windows.Forms.Label()
        Me.pnlMenu2 = New System.Windows.Forms.Panel()
        Me.btInitial = New System.Windows.Forms.Label()
        Me.cmsMaps.SuspendLayout()
        Me.cmsHelp.SuspendLayout()
        Me.cmsTools.SuspendLayout()
        Me.pnlMaps.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlGotoCoords.SuspendLayout()
        Me.pnlSearches.SuspendLayout()
        Me.pnlProxy.SuspendLayout()
        Me.pnlLIDAR.SuspendLayout()
        Me.pnlIdentifications.SuspendLayout()
        Me.pnlTerrain.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlMenu6.SuspendLayout()
        Me.pnlMenu5.SuspendLayout()
        Me.pnlMenu3.SuspendLayout()
        Me.pnlMenu4.SuspendLayout()
        Me.pnlMenu1.SuspendLayout()
        Me.pnlMenu2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmsMaps
        '
        Me.cmsMaps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAdd, Me.mnuAddWMTS, Me.mnuEdit, Me.mnuRemove})
        Me.cmsMaps.Name = "ContextMenuStrip1"
        Me.cmsMaps.Size = New System.Drawing.Size(134, 92)
        '
        'mnuAdd
        '
        Me.mnuAdd.Image = My.Resources.Resources.add
        Me.mnuAdd.Name = "mnuAdd"
        Me.mnuAdd.Size = New System.Drawing.Size(133, 22)
        Me.mnuAdd.Tag = "main.mapsmenu.add"
        Me.mnuAdd.Text = "Add WMS"
        '
        'mnuAddWMTS
        '
        Me.mnuAddWMTS.Image = My.Resources.Resources.add
        Me.mnuAddWMTS.Name = "mnuAddWMTS"
        Me.mnuAddWMTS.Size = New System.Drawing.Size(133, 22)
        Me.mnuAddWMTS.Tag = "main.mapsmenu.addWMTS"
        Me.mnuAddWMTS.Text = "Add WMTS"
        '
        'mnuEdit
        '
        Me.mnuEdit.Image = My.Resources.Resources.edit
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(133, 22)
        Me.mnuEdit.Tag = "main.mapsmenu.edit"
        Me.mnuEdit.Text = "Edit"
        '
        'mnuRemove
        '
        Me.mnuRemove.Image = My.Resources.Resources.remove
        Me.mnuRemove.Name = "mnuRemove"
        Me.mnuRemove.Size = New System.Drawing.Size(133, 22)
        Me.mnuRemove.Tag = "main.mapsmenu.remove"
        Me.mnuRemove.Text = "Remove"
        '
        'cmsHelp
        '
        Me.cmsHelp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelp, Me.mnuAbout})
        Me.cmsHelp.Name = "ContextMenuStrip1"
        Me.cmsHelp.Size = New System.Drawing.Size(117, 48)
        '
        'mnuHelp
        '
        Me.mnuHelp.Image = My.Resources.Resources.help
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(116, 22)
        Me.mnuHelp.Tag = "main.helpmenu.help"
        Me.mnuHelp.Text = "Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Image = My.Resources.Resources.about
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(116, 22)
        Me.mnuAbout.Tag = "main.helpmenu.about"
        Me.mnuAbout.Text = "About..."
        '
        'tips
        '
        Me.tips.IsBalloon = True
        '
        'cmsTools
        '
        Me.cmsTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGetLidarHeight, Me.mnuGoToCoordinates, Me.mnuSearch, Me.mnuIdentify, Me.mnuTerrainProfile, Me.mnuOptions})
        Me.cmsTools.Name = "cmsTools"
        Me.cmsTools.Size = New System.Drawing.Size(169, 136)
        '
        'mnuGetLidarHeight
        '
        Me.mnuGetLidarHeight.Image = My.Resources.Resources.lidar
        Me.mnuGetLidarHeight.Name = "mnuGetLidarHeight"
        Me.mnuGetLidarHeight.Size = New System.Drawing.Size(168, 22)
        Me.mnuGetLidarHeight.Tag = "main.toolsmenu.LIDAR"
        Me.mnuGetLidarHeight.Text = "Get Lidar Height"
        '
        'mnuGoToCoordinates
        '
        Me.mnuGoToCoordinates.Image = My.Resources.Resources._goto
        Me.mnuGoToCoordinates.Name = "mnuGoToCoordinates"
        Me.mnuGoToCoordinates.Size = New System.Drawing.Size(168, 22)
        Me.mnuGoToCoordinates.Tag = "main.toolsmenu.searchcoordinates"
        Me.mnuGoToCoordinates.Text = "Go to coordinates"
        '
        'mnuSearch
        '
        Me.mnuSearch.Image = My.Resources.Resources.search
        Me.mnuSearch.Name = "mnuSearch"
        Me.mnuSearch.Size = New System.Drawing.Size(168, 22)
        Me.mnuSearch.Tag = "main.toolsmenu.search"
        Me.mnuSearch.Text = "Search..."
        '
        'mnuIdentify
        '
        Me.mnuIdentify.Image = My.Resources.Resources.identify
        Me.mnuIdentify.Name = "mnuIdentify"
        Me.mnuIdentify.Size = New System.Drawing.Size(168, 22)
        Me.mnuIdentify.Tag = "main.toolsmenu.identify"
        Me.mnuIdentify.Text = "Identify"
        '
        'mnuTerrainProfile
        '
        Me.mnuTerrainProfile.Image = My.Resources.Resources.terrain_profile
        Me.mnuTerrainProfile.Name = "mnuTerrainProfile"
        Me.mnuTerrainProfile.Size = New System.Drawing.Size(168, 22)
        Me.mnuTerrainProfile.Tag = "main.toolsmenu.terrainprofile"
        Me.mnuTerrainProfile.Text = "Terrain profile"
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cbLangs, Me.mnuAutoRequest, Me.mnuShowToolbar, Me.mnuProxyServer, Me.mnuIMAGEFRAMEHeader, Me.cbIMAGEFRAME})
        Me.mnuOptions.Image = My.Resources.Resources.options
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(168, 22)
        Me.mnuOptions.Tag = "main.toolsmenu.options"
        Me.mnuOptions.Text = "Options"
        '
        'cbLangs
        '
        Me.cbLangs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLangs.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbLangs.Name = "cbLangs"
        Me.cbLangs.Size = New System.Drawing.Size(140, 23)
        '
        'mnuAutoRequest
        '
        Me.mnuAutoRequest.Checked = True
        Me.mnuAutoRequest.CheckOnClick = True
        Me.mnuAutoRequest.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuAutoRequest.Name = "mnuAutoRequest"
        Me.mnuAutoRequest.Size = New System.Drawing.Size(202, 22)
        Me.mnuAutoRequest.Tag = "main.toolsmenu.autorequest"
        Me.mnuAutoRequest.Text = "Auto Request"
        '
        'mnuShowToolbar
        '
        Me.mnuShowToolbar.Checked = True
        Me.mnuShowToolbar.CheckOnClick = True
        Me.mnuShowToolbar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuShowToolbar.Name = "mnuShowToolbar"
        Me.mnuShowToolbar.Size = New System.Drawing.Size(202, 22)
        Me.mnuShowToolbar.Tag = "main.toolsmenu.showtoolbar"
        Me.mnuShowToolbar.Text = "Show Toolbar"
        '
        'mnuProxyServer
        '
        Me.mnuProxyServer.Name = "mnuProxyServer"
        Me.mnuProxyServer.Size = New System.Drawing.Size(202, 22)
        Me.mnuProxyServer.Tag = "main.toolsmenu.proxyserver"
        Me.mnuProxyServer.Text = "Proxy Settings"
        '
        'mnuIMAGEFRAMEHeader
        '
        Me.mnuIMAGEFRAMEHeader.Name = "mnuIMAGEFRAMEHeader"
        Me.mnuIMAGEFRAMEHeader.Size = New System.Drawing.Size(142, 15)
        Me.mnuIMAGEFRAMEHeader.Tag = "IMAGEFRAME.header"
        Me.mnuIMAGEFRAMEHeader.Text = "---- IMAGEFRAME -------"
        '
        'cbIMAGEFRAME
        '
        Me.cbIMAGEFRAME.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbIMAGEFRAME.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbIMAGEFRAME.Name = "cbIMAGEFRAME"
        Me.cbIMAGEFRAME.Size = New System.Drawing.Size(140, 23)
        '
        'pnlMaps
        '
        Me.pnlMaps.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMaps.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMaps.Controls.Add(Me.lbService)
        Me.pnlMaps.Controls.Add(Me.lbAbstract)
        Me.pnlMaps.Controls.Add(Me.lbSRS)
        Me.pnlMaps.Controls.Add(Me.Label7)
        Me.pnlMaps.Controls.Add(Me.Label6)
        Me.pnlMaps.Controls.Add(Me.Label3)
        Me.pnlMaps.Controls.Add(Me.cbMapas)
        Me.pnlMaps.Controls.Add(Me.Label2)
        Me.pnlMaps.Location = New System.Drawing.Point(0, 87)
        Me.pnlMaps.Name = "pnlMaps"
        Me.pnlMaps.Size = New System.Drawing.Size(304, 177)
        Me.pnlMaps.TabIndex = 20
        '
        'lbService
        '
        Me.lbService.BackColor = System.Drawing.SystemColors.Window
        Me.lbService.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbService.Location = New System.Drawing.Point(7, 43)
        Me.lbService.Multiline = True
        Me.lbService.Name = "lbService"
        Me.lbService.ReadOnly = True
        Me.lbService.Size = New System.Drawing.Size(283, 28)
        Me.lbService.TabIndex = 21
        '
        'lbAbstract
        '
        Me.lbAbstract.BackColor = System.Drawing.SystemColors.Window
        Me.lbAbstract.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbAbstract.Location = New System.Drawing.Point(7, 87)
        Me.lbAbstract.Multiline = True
        Me.lbAbstract.Name = "lbAbstract"
        Me.lbAbstract.ReadOnly = True
        Me.lbAbstract.Size = New System.Drawing.Size(283, 65)
        Me.lbAbstract.TabIndex = 20
        '
        'lbSRS
        '
        Me.lbSRS.BackColor = System.Drawing.SystemColors.Window
        Me.lbSRS.Location = New System.Drawing.Point(84, 156)
        Me.lbSRS.Name = "lbSRS"
        Me.lbSRS.Size = New System.Drawing.Size(205, 13)
        Me.lbSRS.TabIndex = 19
        Me.lbSRS.Tag = ""
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.SystemColors.Window
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(3, 156)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 13)
        Me.Label7.TabIndex = 18
        Me.Label7.Tag = "main.srs"
        Me.Label7.Text = "SRS:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Window
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(3, 74)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(87, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Tag = "main.serviceabstract"
        Me.Label6.Text = "Service abstract:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Window
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(2, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Tag = "main.service"
        Me.Label3.Text = "Service:"
        '
        'cbMapas
        '
        Me.cbMapas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMapas.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbMapas.FormattingEnabled = True
        Me.cbMapas.Location = New System.Drawing.Point(87, 3)
        Me.cbMapas.Name = "cbMapas"
        Me.cbMapas.Size = New System.Drawing.Size(202, 21)
        Me.cbMapas.Sorted = True
        Me.cbMapas.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Window
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(2, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Tag = "main.actualmap"
        Me.Label2.Text = "Actual Map:"
        '
        'lbUpdatingBG
        '
        Me.lbUpdatingBG.AutoSize = True
        Me.lbUpdatingBG.BackColor = System.Drawing.SystemColors.Window
        Me.lbUpdatingBG.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbUpdatingBG.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lbUpdatingBG.Location = New System.Drawing.Point(3, 3)
        Me.lbUpdatingBG.Name = "lbUpdatingBG"
        Me.lbUpdatingBG.Size = New System.Drawing.Size(141, 13)
        Me.lbUpdatingBG.TabIndex = 21
        Me.lbUpdatingBG.Tag = "main.updating"
        Me.lbUpdatingBG.Text = "Updating background..."
        Me.lbUpdatingBG.Visible = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.lbUpdatingBG)
        Me.Panel2.Location = New System.Drawing.Point(0, 270)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(304, 21)
        Me.Panel2.TabIndex = 22
        '
        'lbTitle
        '
        Me.lbTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTitle.Location = New System.Drawing.Point(61, 2)
        Me.lbTitle.Name = "lbTitle"
        Me.lbTitle.Size = New System.Drawing.Size(243, 23)
        Me.lbTitle.TabIndex = 24
        Me.lbTitle.Text = "G-Irudia"
        Me.lbTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlGotoCoords
        '
        Me.pnlGotoCoords.BackColor = System.Drawing.SystemColors.Window
        Me.pnlGotoCoords.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlGotoCoords.Controls.Add(Me.GoToCoords1)
        Me.pnlGotoCoords.Location = New System.Drawing.Point(0, 87)
        Me.pnlGotoCoords.Name = "pnlGotoCoords"
        Me.pnlGotoCoords.Size = New System.Drawing.Size(304, 177)
        Me.pnlGotoCoords.TabIndex = 25
        Me.pnlGotoCoords.Visible = False
        '
        'GoToCoords1
        '
        Me.GoToCoords1.BackColor = System.Drawing.SystemColors.Window
        Me.GoToCoords1.Location = New System.Drawing.Point(41, 22)
        Me.GoToCoords1.MaximumSize = New System.Drawing.Size(220, 130)
        Me.GoToCoords1.MinimumSize = New System.Drawing.Size(220, 130)
        Me.GoToCoords1.Name = "GoToCoords1"
        Me.GoToCoords1.Size = New System.Drawing.Size(220, 130)
        Me.GoToCoords1.TabIndex = 0
        '
        'pnlSearches
        '
        Me.pnlSearches.BackColor = System.Drawing.SystemColors.Window
        Me.pnlSearches.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSearches.Controls.Add(Me.CtlSearches1)
        Me.pnlSearches.Location = New System.Drawing.Point(0, 87)
        Me.pnlSearches.Name = "pnlSearches"
        Me.pnlSearches.Size = New System.Drawing.Size(304, 177)
        Me.pnlSearches.TabIndex = 26
        Me.pnlSearches.Visible = False
        '
        'CtlSearches1
        '
        Me.CtlSearches1.BackColor = System.Drawing.SystemColors.Window
        Me.CtlSearches1.Location = New System.Drawing.Point(-1, -1)
        Me.CtlSearches1.MaximumSize = New System.Drawing.Size(304, 177)
        Me.CtlSearches1.MinimumSize = New System.Drawing.Size(304, 177)
        Me.CtlSearches1.Name = "CtlSearches1"
        Me.CtlSearches1.Size = New System.Drawing.Size(304, 177)
        Me.CtlSearches1.TabIndex = 0
        '
        'pnlProxy
        '
        Me.pnlProxy.BackColor = System.Drawing.SystemColors.Window
        Me.pnlProxy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlProxy.Controls.Add(Me.ProxySettings1)
        Me.pnlProxy.Location = New System.Drawing.Point(0, 87)
        Me.pnlProxy.Name = "pnlProxy"
        Me.pnlProxy.Size = New System.Drawing.Size(304, 177)
        Me.pnlProxy.TabIndex = 28
        Me.pnlProxy.Visible = False
        '
        'ProxySettings1
        '
        Me.ProxySettings1.BackColor = System.Drawing.SystemColors.Window
        Me.ProxySettings1.Location = New System.Drawing.Point(-1, -1)
        Me.ProxySettings1.MaximumSize = New System.Drawing.Size(304, 177)
        Me.ProxySettings1.MinimumSize = New System.Drawing.Size(304, 177)
        Me.ProxySettings1.Name = "ProxySettings1"
        Me.ProxySettings1.Size = New System.Drawing.Size(304, 177)
        Me.ProxySettings1.TabIndex = 0
        '
        'pnlLIDAR
        '
        Me.pnlLIDAR.BackColor = System.Drawing.SystemColors.Window
        Me.pnlLIDAR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLIDAR.Controls.Add(Me.LidarControl1)
        Me.pnlLIDAR.Location = New System.Drawing.Point(0, 87)
        Me.pnlLIDAR.Name = "pnlLIDAR"
        Me.pnlLIDAR.Size = New System.Drawing.Size(304, 177)
        Me.pnlLIDAR.TabIndex = 29
        Me.pnlLIDAR.Visible = False
        '
        'LidarControl1
        '
        Me.LidarControl1.BackColor = System.Drawing.SystemColors.Window
        Me.LidarControl1.Location = New System.Drawing.Point(1, 0)
        Me.LidarControl1.MaximumSize = New System.Drawing.Size(300, 170)
        Me.LidarControl1.MinimumSize = New System.Drawing.Size(300, 170)
        Me.LidarControl1.Name = "LidarControl1"
        Me.LidarControl1.Size = New System.Drawing.Size(300, 170)
        Me.LidarControl1.TabIndex = 0
        '
        'pnlIdentifications
        '
        Me.pnlIdentifications.BackColor = System.Drawing.SystemColors.Window
        Me.pnlIdentifications.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlIdentifications.Controls.Add(Me.CtlIdentificationsManager1)
        Me.pnlIdentifications.Location = New System.Drawing.Point(0, 87)
        Me.pnlIdentifications.Name = "pnlIdentifications"
        Me.pnlIdentifications.Size = New System.Drawing.Size(304, 177)
        Me.pnlIdentifications.TabIndex = 30
        Me.pnlIdentifications.Visible = False
        '
        'CtlIdentificationsManager1
        '
        Me.CtlIdentificationsManager1.BackColor = System.Drawing.SystemColors.Window
        Me.CtlIdentificationsManager1.Location = New System.Drawing.Point(0, 0)
        Me.CtlIdentificationsManager1.MaximumSize = New System.Drawing.Size(304, 177)
        Me.CtlIdentificationsManager1.MinimumSize = New System.Drawing.Size(304, 177)
        Me.CtlIdentificationsManager1.Name = "CtlIdentificationsManager1"
        Me.CtlIdentificationsManager1.Size = New System.Drawing.Size(304, 177)
        Me.CtlIdentificationsManager1.TabIndex = 0
        '
        'pnlTerrain
        '
        Me.pnlTerrain.BackColor = System.Drawing.SystemColors.Window
        Me.pnlTerrain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTerrain.Controls.Add(Me.CtlTerrainProfile1)
        Me.pnlTerrain.Location = New System.Drawing.Point(0, 87)
        Me.pnlTerrain.Name = "pnlTerrain"
        Me.pnlTerrain.Size = New System.Drawing.Size(304, 177)
        Me.pnlTerrain.TabIndex = 28
        Me.pnlTerrain.Visible = False
        '
        'CtlTerrainProfile1
        '
        Me.CtlTerrainProfile1.BackColor = System.Drawing.SystemColors.Window
        Me.CtlTerrainProfile1.Location = New System.Drawing.Point(0, 0)
        Me.CtlTerrainProfile1.MaximumSize = New System.Drawing.Size(304, 177)
        Me.CtlTerrainProfile1.MinimumSize = New System.Drawing.Size(304, 177)
        Me.CtlTerrainProfile1.Name = "CtlTerrainProfile1"
        Me.CtlTerrainProfile1.Size = New System.Drawing.Size(304, 177)
        Me.CtlTerrainProfile1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Image = My.Resources.Resources.logo
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(-6, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 23)
        Me.Label1.TabIndex = 23
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = My.Resources.Resources.mainToolbarBG
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.pnlMenu6)
        Me.Panel1.Controls.Add(Me.pnlMenu5)
        Me.Panel1.Controls.Add(Me.pnlMenu3)
        Me.Panel1.Controls.Add(Me.pnlMenu4)
        Me.Panel1.Controls.Add(Me.pnlMenu1)
        Me.Panel1.Controls.Add(Me.pnlMenu2)
        Me.Panel1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel1.Location = New System.Drawing.Point(0, 28)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(304, 53)
        Me.Panel1.TabIndex = 16
        '
        'pnlMenu6
        '
        Me.pnlMenu6.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMenu6.Controls.Add(Me.btHelp)
        Me.pnlMenu6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlMenu6.Location = New System.Drawing.Point(251, 8)
        Me.pnlMenu6.Name = "pnlMenu6"
        Me.pnlMenu6.Size = New System.Drawing.Size(50, 42)
        Me.pnlMenu6.TabIndex = 24
        '
        'btHelp
        '
        Me.btHelp.Image = My.Resources.Resources.mnuHelp
        Me.btHelp.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btHelp.Location = New System.Drawing.Point(1, 1)
        Me.btHelp.Name = "btHelp"
        Me.btHelp.Size = New System.Drawing.Size(48, 40)
        Me.btHelp.TabIndex = 22
        Me.btHelp.Tag = "main.help"
        Me.btHelp.Text = "Help"
        Me.btHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pnlMenu5
        '
        Me.pnlMenu5.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMenu5.Controls.Add(Me.btTools)
        Me.pnlMenu5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlMenu5.Location = New System.Drawing.Point(201, 8)
        Me.pnlMenu5.Name = "pnlMenu5"
        Me.pnlMenu5.Size = New System.Drawing.Size(50, 42)
        Me.pnlMenu5.TabIndex = 23
        '
        'btTools
        '
        Me.btTools.Image = My.Resources.Resources.mnuSetup
        Me.btTools.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btTools.Location = New System.Drawing.Point(1, 1)
        Me.btTools.Name = "btTools"
        Me.btTools.Size = New System.Drawing.Size(48, 40)
        Me.btTools.TabIndex = 22
        Me.btTools.Tag = "main.tools"
        Me.btTools.Text = "Tools"
        Me.btTools.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pnlMenu3
        '
        Me.pnlMenu3.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMenu3.Controls.Add(Me.btRequest)
        Me.pnlMenu3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlMenu3.Location = New System.Drawing.Point(101, 8)
        Me.pnlMenu3.Name = "pnlMenu3"
        Me.pnlMenu3.Size = New System.Drawing.Size(50, 42)
        Me.pnlMenu3.TabIndex = 12
        '
        'btRequest
        '
        Me.btRequest.Image = My.Resources.Resources.mnuRequest
        Me.btRequest.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btRequest.Location = New System.Drawing.Point(1, 1)
        Me.btRequest.Name = "btRequest"
        Me.btRequest.Size = New System.Drawing.Size(48, 40)
        Me.btRequest.TabIndex = 21
        Me.btRequest.Tag = "main.request"
        Me.btRequest.Text = "Request"
        Me.btRequest.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pnlMenu4
        '
        Me.pnlMenu4.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMenu4.Controls.Add(Me.btRemove)
        Me.pnlMenu4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlMenu4.Location = New System.Drawing.Point(151, 8)
        Me.pnlMenu4.Name = "pnlMenu4"
        Me.pnlMenu4.Size = New System.Drawing.Size(50, 42)
        Me.pnlMenu4.TabIndex = 13
        '
        'btRemove
        '
        Me.btRemove.Image = My.Resources.Resources.mnuRemove
        Me.btRemove.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btRemove.Location = New System.Drawing.Point(1, 1)
        Me.btRemove.Name = "btRemove"
        Me.btRemove.Size = New System.Drawing.Size(48, 40)
        Me.btRemove.TabIndex = 22
        Me.btRemove.Tag = "main.remove"
        Me.btRemove.Text = "Remove"
        Me.btRemove.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pnlMenu1
        '
        Me.pnlMenu1.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMenu1.Controls.Add(Me.btMaps)
        Me.pnlMenu1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlMenu1.Location = New System.Drawing.Point(1, 8)
        Me.pnlMenu1.Name = "pnlMenu1"
        Me.pnlMenu1.Size = New System.Drawing.Size(50, 42)
        Me.pnlMenu1.TabIndex = 10
        '
        'btMaps
        '
        Me.btMaps.Image = My.Resources.Resources.mnuMaps
        Me.btMaps.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btMaps.Location = New System.Drawing.Point(1, 1)
        Me.btMaps.Name = "btMaps"
        Me.btMaps.Size = New System.Drawing.Size(48, 40)
        Me.btMaps.TabIndex = 19
        Me.btMaps.Tag = "main.maps"
        Me.btMaps.Text = "Maps"
        Me.btMaps.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pnlMenu2
        '
        Me.pnlMenu2.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMenu2.Controls.Add(Me.btInitial)
        Me.pnlMenu2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlMenu2.Location = New System.Drawing.Point(51, 8)
        Me.pnlMenu2.Name = "pnlMenu2"
        Me.pnlMenu2.Size = New System.Drawing.Size(50, 42)
        Me.pnlMenu2.TabIndex = 11
        '
        'btInitial
        '
        Me.btInitial.Image = My.Resources.Resources.mnuFullExtent
        Me.btInitial.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btInitial.Location = New System.Drawing.Point(1, 1)
        Me.btInitial.Name = "btInitial"
        Me.btInitial.Size = New System.Drawing.Size(48, 40)
        Me.btInitial.TabIndex = 20
        Me.btInitial.Tag = "main.initial"
        Me.btInitial.Text = "Initial"
        Me.btInitial.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'GMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlTerrain)
        Me.Controls.Add(Me.pnlIdentifications)
        Me.Controls.Add(Me.pnlLIDAR)
        Me.Controls.Add(Me.pnlProxy)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lbTitle)
        Me.Controls.Add(Me.pnlMaps)
        Me.Controls.Add(Me.pnlSearches)
        Me.Controls.Add(Me.pnlGotoCoords)
        Me.MinimumSize = New System.Drawing.Size(304, 291)
        Me.Name = "GMain"
        Me.Size = New System.Drawing.Size(304, 291)
        Me.cmsMaps.ResumeLayout(False)
        Me.cmsHelp.ResumeLayout(False)
        Me.cmsTools.ResumeLayout(False)
        Me.pnlMaps.ResumeLayout(False)
        Me.pnlMaps.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlGotoCoords.ResumeLayout(False)
        Me.pnlSearches.ResumeLayout(False)
        Me.pnlProxy.ResumeLayout(False)
        Me.pnlLIDAR.ResumeLayout(False)
        Me.pnlIdentifications.ResumeLayout(False)
        Me.pnlTerrain.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.pnlMenu6.ResumeLayout(False)
        Me.pnlMenu5.ResumeLayout(False)
        Me.pnlMenu3.ResumeLayout(False)
        Me.pnlMenu4.ResumeLayout(False)
        Me.pnlMenu1.ResumeLayout(False)
        Me.pnlMenu2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmsMaps As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsHelp As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tips As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pnlMenu6 As System.Windows.Forms.Panel
    Friend WithEvents btHelp As System.Windows.Forms.Label
    Friend WithEvents pnlMenu5 As System.Windows.Forms.Panel
    Friend WithEvents btTools As System.Windows.Forms.Label
    Friend WithEvents pnlMenu3 As System.Windows.Forms.Panel
    Friend WithEvents btRequest As System.Windows.Forms.Label
    Friend WithEvents pnlMenu4 As System.Windows.Forms.Panel
    Friend WithEvents btRemove As System.Windows.Forms.Label
    Friend WithEvents pnlMenu1 As System.Windows.Forms.Panel
    Friend WithEvents btMaps As System.Windows.Forms.Label
    Friend WithEvents pnlMenu2 As System.Windows.Forms.Panel
    Friend WithEvents btInitial As System.Windows.Forms.Label
    Friend WithEvents cmsTools As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuGoToCoordinates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuIdentify As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbLangs As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents mnuAutoRequest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlMaps As System.Windows.Forms.Panel
    Friend WithEvents lbSRS As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbMapas As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbUpdatingBG As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbTitle As System.Windows.Forms.Label
    Friend WithEvents lbAbstract As System.Windows.Forms.TextBox
    Friend WithEvents lbService As System.Windows.Forms.TextBox
    Friend WithEvents pnlGotoCoords As System.Windows.Forms.Panel
    Friend WithEvents GoToCoords1 As GoToCoords
    Friend WithEvents pnlSearches As System.Windows.Forms.Panel
    Friend WithEvents CtlSearches1 As ctlSearches
    Friend WithEvents mnuProxyServer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlProxy As System.Windows.Forms.Panel
    Friend WithEvents ProxySettings1 As ProxySettings
    Friend WithEvents mnuShowToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlLIDAR As System.Windows.Forms.Panel
    Friend WithEvents LidarControl1 As LIDARControl
    Friend WithEvents mnuGetLidarHeight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlIdentifications As System.Windows.Forms.Panel
    Friend WithEvents CtlIdentificationsManager1 As ctlIdentificationsManager
    Friend WithEvents mnuTerrainProfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlTerrain As System.Windows.Forms.Panel
    Friend WithEvents CtlTerrainProfile1 As ctlTerrainProfile
    Friend WithEvents mnuAddWMTS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbIMAGEFRAME As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents mnuIMAGEFRAMEHeader As System.Windows.Forms.ToolStripLabel

End Class
