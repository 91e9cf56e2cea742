<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LIDARControl
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dupYear = New System.Windows.Forms.DomainUpDown()
        Me.lbYear = New System.Windows.Forms.Label()
        Me.cbSRS = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btGetFromDrawing = New System.Windows.Forms.Button()
        Me.tbX = New System.Windows.Forms.TextBox()
        Me.tbY = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbSuelo = New System.Windows.Forms.RadioButton()
        Me.rbVuelo = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cbTipoCota = New System.Windows.Forms.ComboBox()
        Me.btOK = New System.Windows.Forms.Button()
        Me.lbSRS = New System.Windows.Forms.Label()
        Me.lbX = New System.Windows.Forms.Label()
        Me.lbY = New System.Windows.Forms.Label()
        Me.lbCota = New System.Windows.Forms.Label()
        Me.tbCota = New System.Windows.Forms.TextBox()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Window
        Me.GroupBox1.Controls.Add(Me.dupYear)
        Me.GroupBox1.Controls.Add(Me.lbYear)
        Me.GroupBox1.Controls.Add(Me.cbSRS)
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.btOK)
        Me.GroupBox1.Controls.Add(Me.lbSRS)
        Me.GroupBox1.Controls.Add(Me.lbX)
        Me.GroupBox1.Controls.Add(Me.lbY)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(294, 141)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "LIDAR.Caption"
        Me.GroupBox1.Text = "LIDAR"
        '
        'dupYear
        '
        Me.dupYear.Location = New System.Drawing.Point(242, 54)
        Me.dupYear.Name = "dupYear"
        Me.dupYear.Size = New System.Drawing.Size(46, 20)
        Me.dupYear.TabIndex = 22
        '
        'lbYear
        '
        Me.lbYear.AutoSize = True
        Me.lbYear.Location = New System.Drawing.Point(206, 57)
        Me.lbYear.Name = "lbYear"
        Me.lbYear.Size = New System.Drawing.Size(32, 13)
        Me.lbYear.TabIndex = 21
        Me.lbYear.Tag = "LIDAR.año"
        Me.lbYear.Text = "Year:"
        '
        'cbSRS
        '
        Me.cbSRS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSRS.FormattingEnabled = True
        Me.cbSRS.Location = New System.Drawing.Point(82, 54)
        Me.cbSRS.Name = "cbSRS"
        Me.cbSRS.Size = New System.Drawing.Size(118, 21)
        Me.cbSRS.TabIndex = 2
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.btGetFromDrawing)
        Me.GroupBox4.Controls.Add(Me.tbX)
        Me.GroupBox4.Controls.Add(Me.tbY)
        Me.GroupBox4.Location = New System.Drawing.Point(82, 74)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(154, 62)
        Me.GroupBox4.TabIndex = 20
        Me.GroupBox4.TabStop = False
        '
        'btGetFromDrawing
        '
        Me.btGetFromDrawing.BackgroundImage = Global.G_Irudia.My.Resources.Resources.GetFromMap
        Me.btGetFromDrawing.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btGetFromDrawing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.btGetFromDrawing.Location = New System.Drawing.Point(124, 21)
        Me.btGetFromDrawing.Name = "btGetFromDrawing"
        Me.btGetFromDrawing.Size = New System.Drawing.Size(24, 24)
        Me.btGetFromDrawing.TabIndex = 5
        Me.btGetFromDrawing.Tag = "LIDAR.GetFromDrawing"
        Me.btGetFromDrawing.UseVisualStyleBackColor = True
        '
        'tbX
        '
        Me.tbX.Location = New System.Drawing.Point(6, 11)
        Me.tbX.Name = "tbX"
        Me.tbX.Size = New System.Drawing.Size(112, 20)
        Me.tbX.TabIndex = 3
        '
        'tbY
        '
        Me.tbY.Location = New System.Drawing.Point(6, 37)
        Me.tbY.Name = "tbY"
        Me.tbY.Size = New System.Drawing.Size(112, 20)
        Me.tbY.TabIndex = 4
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbSuelo)
        Me.GroupBox3.Controls.Add(Me.rbVuelo)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(135, 36)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "LIDAR.TipoLIDAR"
        Me.GroupBox3.Text = "LIDAR Model"
        '
        'rbSuelo
        '
        Me.rbSuelo.AutoSize = True
        Me.rbSuelo.Checked = True
        Me.rbSuelo.Location = New System.Drawing.Point(67, 13)
        Me.rbSuelo.Name = "rbSuelo"
        Me.rbSuelo.Size = New System.Drawing.Size(60, 17)
        Me.rbSuelo.TabIndex = 1
        Me.rbSuelo.TabStop = True
        Me.rbSuelo.Tag = "LIDAR.Suelo"
        Me.rbSuelo.Text = "Ground"
        Me.rbSuelo.UseVisualStyleBackColor = True
        '
        'rbVuelo
        '
        Me.rbVuelo.AutoSize = True
        Me.rbVuelo.Location = New System.Drawing.Point(6, 13)
        Me.rbVuelo.Name = "rbVuelo"
        Me.rbVuelo.Size = New System.Drawing.Size(50, 17)
        Me.rbVuelo.TabIndex = 0
        Me.rbVuelo.Tag = "LIDAR.Vuelo"
        Me.rbVuelo.Text = "Flight"
        Me.rbVuelo.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbTipoCota)
        Me.GroupBox2.Location = New System.Drawing.Point(153, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(135, 36)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "LIDAR.TipoCota"
        Me.GroupBox2.Text = "Tipo Cota"
        '
        'cbTipoCota
        '
        Me.cbTipoCota.FormattingEnabled = True
        Me.cbTipoCota.Location = New System.Drawing.Point(6, 12)
        Me.cbTipoCota.Name = "cbTipoCota"
        Me.cbTipoCota.Size = New System.Drawing.Size(123, 21)
        Me.cbTipoCota.TabIndex = 23
        '
        'btOK
        '
        Me.btOK.BackgroundImage = Global.G_Irudia.My.Resources.Resources.iconRequestTracker
        Me.btOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btOK.Location = New System.Drawing.Point(242, 84)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(46, 47)
        Me.btOK.TabIndex = 6
        Me.btOK.Tag = "LIDAR.GetInfo"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'lbSRS
        '
        Me.lbSRS.AutoSize = True
        Me.lbSRS.BackColor = System.Drawing.SystemColors.Window
        Me.lbSRS.Location = New System.Drawing.Point(6, 57)
        Me.lbSRS.Name = "lbSRS"
        Me.lbSRS.Size = New System.Drawing.Size(32, 13)
        Me.lbSRS.TabIndex = 14
        Me.lbSRS.Tag = "SearchCoordinates.SRS"
        Me.lbSRS.Text = "SRS:"
        '
        'lbX
        '
        Me.lbX.AutoSize = True
        Me.lbX.BackColor = System.Drawing.SystemColors.Window
        Me.lbX.Location = New System.Drawing.Point(6, 88)
        Me.lbX.Name = "lbX"
        Me.lbX.Size = New System.Drawing.Size(17, 13)
        Me.lbX.TabIndex = 8
        Me.lbX.Tag = "SearchCoordinates.X"
        Me.lbX.Text = "X:"
        '
        'lbY
        '
        Me.lbY.AutoSize = True
        Me.lbY.BackColor = System.Drawing.SystemColors.Window
        Me.lbY.Location = New System.Drawing.Point(6, 114)
        Me.lbY.Name = "lbY"
        Me.lbY.Size = New System.Drawing.Size(17, 13)
        Me.lbY.TabIndex = 10
        Me.lbY.Tag = "SearchCoordinates.Y"
        Me.lbY.Text = "Y:"
        '
        'lbCota
        '
        Me.lbCota.AutoSize = True
        Me.lbCota.Location = New System.Drawing.Point(9, 153)
        Me.lbCota.Name = "lbCota"
        Me.lbCota.Size = New System.Drawing.Size(41, 13)
        Me.lbCota.TabIndex = 18
        Me.lbCota.Tag = "LIDAR.Cota"
        Me.lbCota.Text = "Height:"
        '
        'tbCota
        '
        Me.tbCota.BackColor = System.Drawing.SystemColors.Window
        Me.tbCota.Location = New System.Drawing.Point(91, 149)
        Me.tbCota.Name = "tbCota"
        Me.tbCota.ReadOnly = True
        Me.tbCota.Size = New System.Drawing.Size(112, 20)
        Me.tbCota.TabIndex = 7
        '
        'btCancel
        '
        Me.btCancel.BackgroundImage = Global.G_Irudia.My.Resources.Resources.quit
        Me.btCancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btCancel.Location = New System.Drawing.Point(273, 146)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(24, 24)
        Me.btCancel.TabIndex = 8
        Me.btCancel.Tag = "LIDAR.Quit"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'LIDARControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.tbCota)
        Me.Controls.Add(Me.lbCota)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btCancel)
        Me.MaximumSize = New System.Drawing.Size(300, 172)
        Me.MinimumSize = New System.Drawing.Size(300, 172)
        Me.Name = "LIDARControl"
        Me.Size = New System.Drawing.Size(300, 172)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents lbSRS As System.Windows.Forms.Label
    Friend WithEvents cbSRS As System.Windows.Forms.ComboBox
    Friend WithEvents lbX As System.Windows.Forms.Label
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents lbY As System.Windows.Forms.Label
    Friend WithEvents lbCota As System.Windows.Forms.Label
    Friend WithEvents tbCota As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbSuelo As System.Windows.Forms.RadioButton
    Friend WithEvents rbVuelo As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btGetFromDrawing As System.Windows.Forms.Button
    Friend WithEvents tbX As System.Windows.Forms.TextBox
    Friend WithEvents tbY As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lbYear As Windows.Forms.Label
    Friend WithEvents dupYear As Windows.Forms.DomainUpDown
    Friend WithEvents cbTipoCota As Windows.Forms.ComboBox
End Class
