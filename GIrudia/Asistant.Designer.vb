<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Asistant
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Asistant))
        Me.tcAsistant = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btNext1 = New System.Windows.Forms.Button()
        Me.groupWMS = New System.Windows.Forms.GroupBox()
        Me.cbProxy = New System.Windows.Forms.CheckBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.cbWMS = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lbDireccion = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lbMail = New System.Windows.Forms.LinkLabel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lbFax = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lbTel = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lbPosition = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lbOrg = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lbPerson = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbTitle = New System.Windows.Forms.TextBox()
        Me.tbAbstract = New System.Windows.Forms.TextBox()
        Me.lbVersion = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btCancel1 = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbTiled = New System.Windows.Forms.RadioButton()
        Me.rbFull = New System.Windows.Forms.RadioButton()
        Me.btNext2 = New System.Windows.Forms.Button()
        Me.btCancel2 = New System.Windows.Forms.Button()
        Me.cbSRS = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cbImageFormat = New System.Windows.Forms.ComboBox()
        Me.chkTransparent = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tbMapName = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tvLayersTree = New System.Windows.Forms.TreeView()
        Me.treeImages = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tcAsistant.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.groupWMS.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcAsistant
        '
        Me.tcAsistant.Controls.Add(Me.TabPage1)
        Me.tcAsistant.Controls.Add(Me.TabPage2)
        Me.tcAsistant.Location = New System.Drawing.Point(12, 12)
        Me.tcAsistant.Name = "tcAsistant"
        Me.tcAsistant.SelectedIndex = 0
        Me.tcAsistant.Size = New System.Drawing.Size(658, 388)
        Me.tcAsistant.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btNext1)
        Me.TabPage1.Controls.Add(Me.groupWMS)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.btCancel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(650, 362)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = "Asistant.Tab1"
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btNext1
        '
        Me.btNext1.Location = New System.Drawing.Point(440, 335)
        Me.btNext1.Name = "btNext1"
        Me.btNext1.Size = New System.Drawing.Size(105, 22)
        Me.btNext1.TabIndex = 31
        Me.btNext1.Tag = "Asistant.Next"
        Me.btNext1.Text = "Next >>"
        Me.btNext1.UseVisualStyleBackColor = True
        '
        'groupWMS
        '
        Me.groupWMS.Controls.Add(Me.cbProxy)
        Me.groupWMS.Controls.Add(Me.btnConnect)
        Me.groupWMS.Controls.Add(Me.cbWMS)
        Me.groupWMS.Location = New System.Drawing.Point(6, 6)
        Me.groupWMS.Name = "groupWMS"
        Me.groupWMS.Size = New System.Drawing.Size(638, 47)
        Me.groupWMS.TabIndex = 28
        Me.groupWMS.TabStop = False
        Me.groupWMS.Tag = "Asistant.WMSURL"
        Me.groupWMS.Text = "WMS service's URL"
        '
        'cbProxy
        '
        Me.cbProxy.AutoSize = True
        Me.cbProxy.Checked = True
        Me.cbProxy.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbProxy.Location = New System.Drawing.Point(447, 22)
        Me.cbProxy.Name = "cbProxy"
        Me.cbProxy.Size = New System.Drawing.Size(88, 17)
        Me.cbProxy.TabIndex = 2
        Me.cbProxy.Tag = "Asistant.EnableProxy"
        Me.cbProxy.Text = "Enable Proxy"
        Me.cbProxy.UseVisualStyleBackColor = True
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(541, 18)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(91, 22)
        Me.btnConnect.TabIndex = 1
        Me.btnConnect.Tag = "Asistant.ConnectButton"
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'cbWMS
        '
        Me.cbWMS.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cbWMS.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbWMS.FormattingEnabled = True
        Me.cbWMS.Location = New System.Drawing.Point(6, 19)
        Me.cbWMS.Name = "cbWMS"
        Me.cbWMS.Size = New System.Drawing.Size(435, 21)
        Me.cbWMS.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.tbTitle)
        Me.GroupBox2.Controls.Add(Me.tbAbstract)
        Me.GroupBox2.Controls.Add(Me.lbVersion)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 59)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(638, 270)
        Me.GroupBox2.TabIndex = 29
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "Asistant.ConnectionInfo"
        Me.GroupBox2.Text = "WMS Info"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lbDireccion)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.lbMail)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.lbFax)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.lbTel)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.lbPosition)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.lbOrg)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.lbPerson)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Location = New System.Drawing.Point(363, 19)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(269, 245)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "Asistant.ConnectionInfo.Contact"
        Me.GroupBox3.Text = "Contact:"
        '
        'lbDireccion
        '
        Me.lbDireccion.Location = New System.Drawing.Point(19, 184)
        Me.lbDireccion.Name = "lbDireccion"
        Me.lbDireccion.Size = New System.Drawing.Size(244, 54)
        Me.lbDireccion.TabIndex = 21
        Me.lbDireccion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 171)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(56, 13)
        Me.Label11.TabIndex = 20
        Me.Label11.Tag = "Asistant.ConnectionInfo.Contact.Direction"
        Me.Label11.Text = "Address:"
        '
        'lbMail
        '
        Me.lbMail.Location = New System.Drawing.Point(22, 156)
        Me.lbMail.Name = "lbMail"
        Me.lbMail.Size = New System.Drawing.Size(241, 12)
        Me.lbMail.TabIndex = 19
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 139)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(41, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Tag = "Asistant.ConnectionInfo.Contact.ElectronicMailAddress"
        Me.Label10.Text = "eMail:"
        '
        'lbFax
        '
        Me.lbFax.Location = New System.Drawing.Point(84, 124)
        Me.lbFax.Name = "lbFax"
        Me.lbFax.Size = New System.Drawing.Size(179, 13)
        Me.lbFax.TabIndex = 16
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(6, 124)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(31, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Tag = "Asistant.ConnectionInfo.Contact.Fax"
        Me.Label9.Text = "Fax:"
        '
        'lbTel
        '
        Me.lbTel.Location = New System.Drawing.Point(84, 109)
        Me.lbTel.Name = "lbTel"
        Me.lbTel.Size = New System.Drawing.Size(179, 13)
        Me.lbTel.TabIndex = 14
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(4, 109)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(71, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Tag = "Asistant.ConnectionInfo.Contact.Telephone"
        Me.Label8.Text = "Telephone:"
        '
        'lbPosition
        '
        Me.lbPosition.Location = New System.Drawing.Point(84, 94)
        Me.lbPosition.Name = "lbPosition"
        Me.lbPosition.Size = New System.Drawing.Size(179, 13)
        Me.lbPosition.TabIndex = 12
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 94)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Tag = "Asistant.ConnectionInfo.Contact.Position"
        Me.Label7.Text = "Position:"
        '
        'lbOrg
        '
        Me.lbOrg.Location = New System.Drawing.Point(19, 29)
        Me.lbOrg.Name = "lbOrg"
        Me.lbOrg.Size = New System.Drawing.Size(244, 32)
        Me.lbOrg.TabIndex = 10
        Me.lbOrg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Tag = "Asistant.ConnectionInfo.Contact.Organization"
        Me.Label5.Text = "Organization:"
        '
        'lbPerson
        '
        Me.lbPerson.Location = New System.Drawing.Point(19, 76)
        Me.lbPerson.Name = "lbPerson"
        Me.lbPerson.Size = New System.Drawing.Size(244, 16)
        Me.lbPerson.TabIndex = 8
        Me.lbPerson.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 63)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(97, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Tag = "Asistant.ConnectionInfo.Contact.ContactPerson"
        Me.Label4.Text = "Contact person:"
        '
        'tbTitle
        '
        Me.tbTitle.Location = New System.Drawing.Point(83, 36)
        Me.tbTitle.Name = "tbTitle"
        Me.tbTitle.ReadOnly = True
        Me.tbTitle.Size = New System.Drawing.Size(274, 20)
        Me.tbTitle.TabIndex = 6
        '
        'tbAbstract
        '
        Me.tbAbstract.Location = New System.Drawing.Point(83, 62)
        Me.tbAbstract.Multiline = True
        Me.tbAbstract.Name = "tbAbstract"
        Me.tbAbstract.ReadOnly = True
        Me.tbAbstract.Size = New System.Drawing.Size(274, 71)
        Me.tbAbstract.TabIndex = 5
        '
        'lbVersion
        '
        Me.lbVersion.AutoSize = True
        Me.lbVersion.Location = New System.Drawing.Point(80, 16)
        Me.lbVersion.Name = "lbVersion"
        Me.lbVersion.Size = New System.Drawing.Size(31, 13)
        Me.lbVersion.TabIndex = 3
        Me.lbVersion.Text = "1.0.0"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Tag = "Asistant.ConnectionInfo.Abstract"
        Me.Label3.Text = "Abstract:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(30, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Tag = "Asistant.ConnectionInfo.Title"
        Me.Label2.Text = "Title:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Tag = "Asistant.ConnectionInfo.Version"
        Me.Label6.Text = "Version:"
        '
        'btCancel1
        '
        Me.btCancel1.Location = New System.Drawing.Point(105, 335)
        Me.btCancel1.Name = "btCancel1"
        Me.btCancel1.Size = New System.Drawing.Size(105, 22)
        Me.btCancel1.TabIndex = 30
        Me.btCancel1.Tag = "Asistant.CancelButton"
        Me.btCancel1.Text = "Cancel"
        Me.btCancel1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.btNext2)
        Me.TabPage2.Controls.Add(Me.btCancel2)
        Me.TabPage2.Controls.Add(Me.cbSRS)
        Me.TabPage2.Controls.Add(Me.Label16)
        Me.TabPage2.Controls.Add(Me.cbImageFormat)
        Me.TabPage2.Controls.Add(Me.chkTransparent)
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.tbMapName)
        Me.TabPage2.Controls.Add(Me.Label13)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.tvLayersTree)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(650, 362)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Tag = "Asistant.Tab2"
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbTiled)
        Me.GroupBox1.Controls.Add(Me.rbFull)
        Me.GroupBox1.Location = New System.Drawing.Point(359, 226)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(203, 102)
        Me.GroupBox1.TabIndex = 44
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "Asistant.Map.MapMode"
        Me.GroupBox1.Text = "Map request mode"
        '
        'rbTiled
        '
        Me.rbTiled.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.rbTiled.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbTiled.Image = My.Resources.Resources.MapaTiles
        Me.rbTiled.Location = New System.Drawing.Point(115, 21)
        Me.rbTiled.Name = "rbTiled"
        Me.rbTiled.Size = New System.Drawing.Size(82, 71)
        Me.rbTiled.TabIndex = 45
        Me.rbTiled.Tag = "Asistant.Map.TiledMap"
        Me.rbTiled.Text = "Tiled map"
        Me.rbTiled.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.rbTiled.UseVisualStyleBackColor = True
        '
        'rbFull
        '
        Me.rbFull.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.rbFull.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbFull.Checked = True
        Me.rbFull.Image = My.Resources.Resources.MapaCompleto
        Me.rbFull.Location = New System.Drawing.Point(6, 21)
        Me.rbFull.Name = "rbFull"
        Me.rbFull.Size = New System.Drawing.Size(82, 71)
        Me.rbFull.TabIndex = 43
        Me.rbFull.TabStop = True
        Me.rbFull.Tag = "Asistant.Map.FullMap"
        Me.rbFull.Text = "Full map"
        Me.rbFull.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.rbFull.UseVisualStyleBackColor = True
        '
        'btNext2
        '
        Me.btNext2.Location = New System.Drawing.Point(498, 334)
        Me.btNext2.Name = "btNext2"
        Me.btNext2.Size = New System.Drawing.Size(105, 22)
        Me.btNext2.TabIndex = 40
        Me.btNext2.Tag = "Asistant.Save"
        Me.btNext2.Text = "Next >>"
        Me.btNext2.UseVisualStyleBackColor = True
        '
        'btCancel2
        '
        Me.btCancel2.Location = New System.Drawing.Point(302, 334)
        Me.btCancel2.Name = "btCancel2"
        Me.btCancel2.Size = New System.Drawing.Size(105, 22)
        Me.btCancel2.TabIndex = 39
        Me.btCancel2.Tag = "Asistant.CancelButton"
        Me.btCancel2.Text = "Cancel"
        Me.btCancel2.UseVisualStyleBackColor = True
        '
        'cbSRS
        '
        Me.cbSRS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSRS.FormattingEnabled = True
        Me.cbSRS.Location = New System.Drawing.Point(359, 199)
        Me.cbSRS.Name = "cbSRS"
        Me.cbSRS.Size = New System.Drawing.Size(284, 21)
        Me.cbSRS.TabIndex = 38
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(226, 202)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(98, 13)
        Me.Label16.TabIndex = 37
        Me.Label16.Tag = "Asistant.Layers.SRS"
        Me.Label16.Text = "Coordinate System:"
        '
        'cbImageFormat
        '
        Me.cbImageFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbImageFormat.FormattingEnabled = True
        Me.cbImageFormat.Location = New System.Drawing.Point(359, 162)
        Me.cbImageFormat.Name = "cbImageFormat"
        Me.cbImageFormat.Size = New System.Drawing.Size(285, 21)
        Me.cbImageFormat.TabIndex = 36
        '
        'chkTransparent
        '
        Me.chkTransparent.AutoSize = True
        Me.chkTransparent.Location = New System.Drawing.Point(359, 133)
        Me.chkTransparent.Name = "chkTransparent"
        Me.chkTransparent.Size = New System.Drawing.Size(15, 14)
        Me.chkTransparent.TabIndex = 35
        Me.chkTransparent.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(226, 165)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(71, 13)
        Me.Label15.TabIndex = 34
        Me.Label15.Tag = "Asistant.Layers.ImageFormat"
        Me.Label15.Text = "Image format:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(226, 134)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(127, 13)
        Me.Label14.TabIndex = 34
        Me.Label14.Tag = "Asistant.Layers.Transparent"
        Me.Label14.Text = "Transparent background:"
        '
        'tbMapName
        '
        Me.tbMapName.Location = New System.Drawing.Point(359, 99)
        Me.tbMapName.Name = "tbMapName"
        Me.tbMapName.Size = New System.Drawing.Size(285, 20)
        Me.tbMapName.TabIndex = 33
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(226, 102)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 13)
        Me.Label13.TabIndex = 32
        Me.Label13.Tag = "Asistant.Layers.MapName"
        Me.Label13.Text = "Map name:"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(226, 19)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(382, 68)
        Me.Label12.TabIndex = 31
        Me.Label12.Tag = "Asistant.Layers.Help"
        Me.Label12.Text = "Check the layers you want to add to your map and insert other map information"
        '
        'tvLayersTree
        '
        Me.tvLayersTree.CheckBoxes = True
        Me.tvLayersTree.ImageIndex = 0
        Me.tvLayersTree.ImageList = Me.treeImages
        Me.tvLayersTree.Location = New System.Drawing.Point(9, 19)
        Me.tvLayersTree.Name = "tvLayersTree"
        Me.tvLayersTree.SelectedImageIndex = 0
        Me.tvLayersTree.Size = New System.Drawing.Size(211, 337)
        Me.tvLayersTree.TabIndex = 29
        '
        'treeImages
        '
        Me.treeImages.ImageStream = CType(resources.GetObject("treeImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.treeImages.TransparentColor = System.Drawing.Color.Transparent
        Me.treeImages.Images.SetKeyName(0, "closedFolder")
        Me.treeImages.Images.SetKeyName(1, "openFolder")
        Me.treeImages.Images.SetKeyName(2, "layer")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Tag = "Asistant.Layers.Available"
        Me.Label1.Text = "Available layers"
        '
        'Asistant
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(683, 413)
        Me.Controls.Add(Me.tcAsistant)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(689, 445)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(689, 445)
        Me.Name = "Asistant"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Asistant"
        Me.tcAsistant.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.groupWMS.ResumeLayout(False)
        Me.groupWMS.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcAsistant As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btNext1 As System.Windows.Forms.Button
    Friend WithEvents groupWMS As System.Windows.Forms.GroupBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents cbWMS As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lbDireccion As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lbMail As System.Windows.Forms.LinkLabel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lbFax As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lbTel As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lbPosition As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lbOrg As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lbPerson As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbTitle As System.Windows.Forms.TextBox
    Friend WithEvents tbAbstract As System.Windows.Forms.TextBox
    Friend WithEvents lbVersion As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btCancel1 As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btNext2 As System.Windows.Forms.Button
    Friend WithEvents btCancel2 As System.Windows.Forms.Button
    Friend WithEvents cbSRS As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cbImageFormat As System.Windows.Forms.ComboBox
    Friend WithEvents chkTransparent As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents tbMapName As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tvLayersTree As System.Windows.Forms.TreeView
    Friend WithEvents treeImages As System.Windows.Forms.ImageList
    Friend WithEvents cbProxy As System.Windows.Forms.CheckBox
    Friend WithEvents rbFull As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbTiled As System.Windows.Forms.RadioButton
End Class
