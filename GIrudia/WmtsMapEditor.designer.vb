<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WMTSMapEditor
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
        Me.btNext2 = New System.Windows.Forms.Button()
        Me.btCancel2 = New System.Windows.Forms.Button()
        Me.cbSRS = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cbImageFormat = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.tbMapName = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rblLayersList = New Global.G_Irudia.RadioButtonList()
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
        'rblLayersList
        '
        Me.rblLayersList.FormattingEnabled = True
        Me.rblLayersList.Location = New System.Drawing.Point(15, 28)
        Me.rblLayersList.Name = "rblLayersList"
        Me.rblLayersList.Size = New System.Drawing.Size(211, 334)
        Me.rblLayersList.TabIndex = 55
        Me.rblLayersList.Enabled = False
        '
        'WMTSMapEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(654, 371)
        Me.Controls.Add(Me.rblLayersList)
        Me.Controls.Add(Me.btNext2)
        Me.Controls.Add(Me.btCancel2)
        Me.Controls.Add(Me.cbSRS)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.cbImageFormat)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.tbMapName)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(670, 410)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(670, 410)
        Me.Name = "WMTSMapEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MapEditor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btNext2 As System.Windows.Forms.Button
    Friend WithEvents btCancel2 As System.Windows.Forms.Button
    Friend WithEvents cbSRS As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cbImageFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents tbMapName As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rblLayersList As RadioButtonList
End Class
