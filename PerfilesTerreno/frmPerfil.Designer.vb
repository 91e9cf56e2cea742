<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPerfil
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
        Me.PlotView1 = New OxyPlot.WindowsForms.PlotView()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.btSavePDF = New System.Windows.Forms.Button()
        Me.btSaveSVG = New System.Windows.Forms.Button()
        Me.btSavePNG = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PlotView1
        '
        Me.PlotView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PlotView1.BackColor = System.Drawing.SystemColors.Window
        Me.PlotView1.Location = New System.Drawing.Point(1, 1)
        Me.PlotView1.Name = "PlotView1"
        Me.PlotView1.PanCursor = System.Windows.Forms.Cursors.Hand
        Me.PlotView1.Size = New System.Drawing.Size(766, 309)
        Me.PlotView1.TabIndex = 12
        Me.PlotView1.Text = "PlotView1"
        Me.PlotView1.ZoomHorizontalCursor = System.Windows.Forms.Cursors.SizeWE
        Me.PlotView1.ZoomRectangleCursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.PlotView1.ZoomVerticalCursor = System.Windows.Forms.Cursors.SizeNS
        '
        'btSavePDF
        '
        Me.btSavePDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSavePDF.BackColor = System.Drawing.SystemColors.Window
        Me.btSavePDF.BackgroundImage = My.Resources.Resources.Adobe_PDF_32x32
        Me.btSavePDF.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btSavePDF.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btSavePDF.Image = My.Resources.Resources.save_20x20
        Me.btSavePDF.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btSavePDF.Location = New System.Drawing.Point(668, 316)
        Me.btSavePDF.Name = "btSavePDF"
        Me.btSavePDF.Size = New System.Drawing.Size(97, 42)
        Me.btSavePDF.TabIndex = 17
        Me.btSavePDF.Text = "PDF"
        Me.btSavePDF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btSavePDF.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btSavePDF.UseVisualStyleBackColor = False
        '
        'btSaveSVG
        '
        Me.btSaveSVG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSaveSVG.BackColor = System.Drawing.SystemColors.Window
        Me.btSaveSVG.BackgroundImage = My.Resources.Resources.svg_32x32
        Me.btSaveSVG.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btSaveSVG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btSaveSVG.Image = My.Resources.Resources.save_20x20
        Me.btSaveSVG.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btSaveSVG.Location = New System.Drawing.Point(567, 316)
        Me.btSaveSVG.Name = "btSaveSVG"
        Me.btSaveSVG.Size = New System.Drawing.Size(97, 42)
        Me.btSaveSVG.TabIndex = 16
        Me.btSaveSVG.Text = "SVG"
        Me.btSaveSVG.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btSaveSVG.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btSaveSVG.UseVisualStyleBackColor = False
        '
        'btSavePNG
        '
        Me.btSavePNG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSavePNG.BackColor = System.Drawing.SystemColors.Window
        Me.btSavePNG.BackgroundImage = My.Resources.Resources.png_32x32
        Me.btSavePNG.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btSavePNG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btSavePNG.Image = My.Resources.Resources.save_20x20
        Me.btSavePNG.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btSavePNG.Location = New System.Drawing.Point(464, 316)
        Me.btSavePNG.Name = "btSavePNG"
        Me.btSavePNG.Size = New System.Drawing.Size(97, 42)
        Me.btSavePNG.TabIndex = 15
        Me.btSavePNG.Text = "PNG"
        Me.btSavePNG.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btSavePNG.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btSavePNG.UseVisualStyleBackColor = False
        '
        'frmPerfil
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(769, 362)
        Me.Controls.Add(Me.btSavePDF)
        Me.Controls.Add(Me.btSaveSVG)
        Me.Controls.Add(Me.btSavePNG)
        Me.Controls.Add(Me.PlotView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frmPerfil"
        Me.Text = "Terrain profile"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btSavePNG As System.Windows.Forms.Button
    Friend WithEvents PlotView1 As OxyPlot.WindowsForms.PlotView
    Friend WithEvents btSaveSVG As System.Windows.Forms.Button
    Friend WithEvents btSavePDF As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class
