<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MapEditor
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MapEditor))
        Me.btNext2 = New System.Windows.Forms.Button
        Me.btCancel2 = New System.Windows.Forms.Button
        Me.cbSRS = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.cbImageFormat = New System.Windows.Forms.ComboBox
        Me.chkTransparent = New System.Windows.Forms.CheckBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.tbMapName = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.tvLayersTree = New System.Windows.Forms.TreeView
        Me.treeImages = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbTiled = New System.Windows.Forms.RadioButton
        Me.rbFull = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btNext2
        '
        Me.btNext2.Location = New System.Drawing.Point(504, 340)
        Me.btNext2.Name = "btNext2"
        Me.btNext2.Size = New System.Drawing.Size(105, 22)
        Me.btNext2.TabIndex = 53
        Me.btNext2.Tag = "Asistant.Save"
        Me.btNext2.Text = "Next >>"
        Me.btNext2.UseVisualStyleBackColor = True
        '
        'btCancel2
        '
        Me.btCancel2.Location = New System.Drawing.Point(308, 340)
        Me.btCancel2.Name = "btCancel2"
        Me.btCancel2.Size = New System.Drawing.Size(105, 22)
        Me.btCancel2.TabIndex = 52
        Me.btCancel2.Tag = "Asistant.CancelButton"
        Me.btCancel2.Text = "Cancel"
        Me.btCancel2.UseVisualStyleBackColor = True
        '
        'cbSRS
        '
        Me.cbSRS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSRS.FormattingEnabled = True
        Me.cbSRS.Location = New System.Drawing.Point(367, 205)
        Me.cbSRS.Name = "cbSRS"
        Me.cbSRS.Size = New System.Drawing.Size(285, 21)
        Me.cbSRS.TabIndex = 51
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(232, 208)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(32, 13)
        Me.Label16.TabIndex = 50
        Me.Label16.Tag = "Asistant.Layers.SRS"
        Me.Label16.Text = "SRS:"
        '
        'cbImageFormat
        '
        Me.cbImageFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbImageFormat.FormattingEnabled = True
        Me.cbImageFormat.Location = New System.Drawing.Point(367, 168)
        Me.cbImageFormat.Name = "cbImageFormat"
        Me.cbImageFormat.Size = New System.Drawing.Size(285, 21)
        Me.cbImageFormat.TabIndex = 49
        '
        'chkTransparent
        '
        Me.chkTransparent.AutoSize = True
        Me.chkTransparent.Location = New System.Drawing.Point(367, 140)
        Me.chkTransparent.Name = "chkTransparent"
        Me.chkTransparent.Size = New System.Drawing.Size(15, 14)
        Me.chkTransparent.TabIndex = 48
        Me.chkTransparent.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(232, 171)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(71, 13)
        Me.Label15.TabIndex = 47
        Me.Label15.Tag = "Asistant.Layers.ImageFormat"
        Me.Label15.Text = "Image format:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(232, 140)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(127, 13)
        Me.Label14.TabIndex = 46
        Me.Label14.Tag = "Asistant.Layers.Transparent"
        Me.Label14.Text = "Transparent background:"
        '
        'tbMapName
        '
        Me.tbMapName.BackColor = System.Drawing.SystemColors.Window
        Me.tbMapName.Location = New System.Drawing.Point(367, 105)
        Me.tbMapName.Name = "tbMapName"
        Me.tbMapName.ReadOnly = True
        Me.tbMapName.Size = New System.Drawing.Size(285, 20)
        Me.tbMapName.TabIndex = 45
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(232, 108)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 13)
        Me.Label13.TabIndex = 44
        Me.Label13.Tag = "Asistant.Layers.MapName"
        Me.Label13.Text = "Map name:"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(232, 25)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(382, 68)
        Me.Label12.TabIndex = 43
        Me.Label12.Tag = "Asistant.Layers.Help"
        Me.Label12.Text = "Check the layers you want to add to your map and insert other map information"
        '
        'tvLayersTree
        '
        Me.tvLayersTree.CheckBoxes = True
        Me.tvLayersTree.ImageIndex = 0
        Me.tvLayersTree.ImageList = Me.treeImages
        Me.tvLayersTree.Location = New System.Drawing.Point(15, 25)
        Me.tvLayersTree.Name = "tvLayersTree"
        Me.tvLayersTree.SelectedImageIndex = 0
        Me.tvLayersTree.Size = New System.Drawing.Size(211, 337)
        Me.tvLayersTree.TabIndex = 41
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
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 42
        Me.Label1.Tag = "Asistant.Layers.Available"
        Me.Label1.Text = "Available layers"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbTiled)
        Me.GroupBox1.Controls.Add(Me.rbFull)
        Me.GroupBox1.Location = New System.Drawing.Point(367, 232)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(203, 102)
        Me.GroupBox1.TabIndex = 54
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "Asistant.Map.MapMode"
        Me.GroupBox1.Text = "Map request mode"
        '
        'rbTiled
        '
        Me.rbTiled.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.rbTiled.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.rbTiled.Image = Global.G_Irudia.My.Resources.Resources.MapaTiles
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
        Me.rbFull.Image = Global.G_Irudia.My.Resources.Resources.MapaCompleto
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
        'MapEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(664, 378)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btNext2)
        Me.Controls.Add(Me.btCancel2)
        Me.Controls.Add(Me.cbSRS)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.cbImageFormat)
        Me.Controls.Add(Me.chkTransparent)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.tbMapName)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.tvLayersTree)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(670, 410)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(670, 410)
        Me.Name = "MapEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MapEditor"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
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
    Friend WithEvents tvLayersTree As System.Windows.Forms.TreeView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents treeImages As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbTiled As System.Windows.Forms.RadioButton
    Friend WithEvents rbFull As System.Windows.Forms.RadioButton
End Class
