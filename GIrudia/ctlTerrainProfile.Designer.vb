<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlTerrainProfile
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbDraw = New System.Windows.Forms.Label()
        Me.lbCounter = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btFinish = New System.Windows.Forms.Button()
        Me.btRestart = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "TerrainProfile"
        Me.Label1.Text = "Terrain profile"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Tag = "TerrainProfile.Instructions"
        Me.Label2.Text = "Instructions:"
        '
        'lbDraw
        '
        Me.lbDraw.Location = New System.Drawing.Point(19, 41)
        Me.lbDraw.Name = "lbDraw"
        Me.lbDraw.Size = New System.Drawing.Size(226, 29)
        Me.lbDraw.TabIndex = 11
        Me.lbDraw.Tag = "TerrainProfile.SelectionDescription"
        Me.lbDraw.Text = "Draw a polyline up to 10 points to define profile."
        '
        'lbCounter
        '
        Me.lbCounter.AutoSize = True
        Me.lbCounter.Location = New System.Drawing.Point(3, 152)
        Me.lbCounter.Name = "lbCounter"
        Me.lbCounter.Size = New System.Drawing.Size(136, 13)
        Me.lbCounter.TabIndex = 11
        Me.lbCounter.Tag = "TerrainProfile.CurrentVertexCount"
        Me.lbCounter.Text = "Vértices actuales: 10 de 10"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(19, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Tag = "TerrainProfile.FinishOptions"
        Me.Label5.Text = "To finish polyline:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(45, 93)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(67, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Tag = "TerrainProfile.FinisIntro"
        Me.Label6.Text = "Press ""Intro"""
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(45, 110)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(87, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Tag = "TerrainProfile.FinisRightMouse"
        Me.Label7.Text = "Mouse right click"
        '
        'btFinish
        '
        Me.btFinish.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btFinish.Image = Global.G_Irudia.My.Resources.Resources.quit
        Me.btFinish.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btFinish.Location = New System.Drawing.Point(233, 142)
        Me.btFinish.Name = "btFinish"
        Me.btFinish.Size = New System.Drawing.Size(68, 32)
        Me.btFinish.TabIndex = 10
        Me.btFinish.Tag = "TerrainProfile.finish"
        Me.btFinish.Text = "End"
        Me.btFinish.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btFinish.UseVisualStyleBackColor = True
        '
        'btRestart
        '
        Me.btRestart.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btRestart.Image = Global.G_Irudia.My.Resources.Resources.restart
        Me.btRestart.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btRestart.Location = New System.Drawing.Point(145, 142)
        Me.btRestart.Name = "btRestart"
        Me.btRestart.Size = New System.Drawing.Size(82, 32)
        Me.btRestart.TabIndex = 12
        Me.btRestart.Tag = "TerrainProfile.restart"
        Me.btRestart.Text = "Restart"
        Me.btRestart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btRestart.UseVisualStyleBackColor = True
        '
        'ctlTerrainProfile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.btRestart)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lbDraw)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lbCounter)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btFinish)
        Me.Controls.Add(Me.Label1)
        Me.MaximumSize = New System.Drawing.Size(304, 177)
        Me.MinimumSize = New System.Drawing.Size(304, 177)
        Me.Name = "ctlTerrainProfile"
        Me.Size = New System.Drawing.Size(304, 177)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btFinish As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbDraw As System.Windows.Forms.Label
    Friend WithEvents lbCounter As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btRestart As System.Windows.Forms.Button

End Class
