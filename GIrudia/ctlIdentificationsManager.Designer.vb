<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlIdentificationsManager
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlIdentificationsManager))
        Me.btFinish = New System.Windows.Forms.Button()
        Me.chkNewWindow = New System.Windows.Forms.CheckBox()
        Me.ilIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.timRepeat = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.pnlAvailableIdentifications = New System.Windows.Forms.Panel()
        Me.lbIdentifying = New System.Windows.Forms.Label()
        Me.lbConectingService = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btFinish
        '
        Me.btFinish.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btFinish.Image = My.Resources.Resources.quit
        Me.btFinish.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btFinish.Location = New System.Drawing.Point(232, 149)
        Me.btFinish.Name = "btFinish"
        Me.btFinish.Size = New System.Drawing.Size(68, 24)
        Me.btFinish.TabIndex = 9
        Me.btFinish.Tag = "Identifications.finish"
        Me.btFinish.Text = "End"
        Me.btFinish.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btFinish.UseVisualStyleBackColor = True
        '
        'chkNewWindow
        '
        Me.chkNewWindow.AutoSize = True
        Me.chkNewWindow.Location = New System.Drawing.Point(3, 154)
        Me.chkNewWindow.Name = "chkNewWindow"
        Me.chkNewWindow.Size = New System.Drawing.Size(154, 17)
        Me.chkNewWindow.TabIndex = 10
        Me.chkNewWindow.Tag = "Identifications.shownewwindow"
        Me.chkNewWindow.Text = "Show result in new window"
        Me.chkNewWindow.UseVisualStyleBackColor = True
        '
        'ilIcons
        '
        Me.ilIcons.ImageStream = CType(resources.GetObject("ilIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.ilIcons.Images.SetKeyName(0, "noicon")
        '
        'timRepeat
        '
        Me.timRepeat.Interval = 500
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(-2, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 26)
        Me.Label1.TabIndex = 13
        Me.Label1.Tag = "Identifications.identify"
        Me.Label1.Text = "Identify..."
        '
        'RadioButton3
        '
        Me.RadioButton3.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RadioButton3.ImageIndex = 0
        Me.RadioButton3.ImageList = Me.ilIcons
        Me.RadioButton3.Location = New System.Drawing.Point(205, 34)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(95, 23)
        Me.RadioButton3.TabIndex = 17
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "RadioButton3"
        Me.RadioButton3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RadioButton2.ImageIndex = 0
        Me.RadioButton2.ImageList = Me.ilIcons
        Me.RadioButton2.Location = New System.Drawing.Point(104, 34)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(95, 23)
        Me.RadioButton2.TabIndex = 16
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "RadioButton2"
        Me.RadioButton2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RadioButton1.ImageIndex = 0
        Me.RadioButton1.ImageList = Me.ilIcons
        Me.RadioButton1.Location = New System.Drawing.Point(3, 34)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(95, 23)
        Me.RadioButton1.TabIndex = 15
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "RadioButton1"
        Me.RadioButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'pnlAvailableIdentifications
        '
        Me.pnlAvailableIdentifications.AutoScroll = True
        Me.pnlAvailableIdentifications.AutoScrollMargin = New System.Drawing.Size(0, 3)
        Me.pnlAvailableIdentifications.Location = New System.Drawing.Point(3, 34)
        Me.pnlAvailableIdentifications.Name = "pnlAvailableIdentifications"
        Me.pnlAvailableIdentifications.Size = New System.Drawing.Size(297, 109)
        Me.pnlAvailableIdentifications.TabIndex = 18
        '
        'lbIdentifying
        '
        Me.lbIdentifying.AutoSize = True
        Me.lbIdentifying.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbIdentifying.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lbIdentifying.Location = New System.Drawing.Point(4, 123)
        Me.lbIdentifying.Name = "lbIdentifying"
        Me.lbIdentifying.Size = New System.Drawing.Size(130, 17)
        Me.lbIdentifying.TabIndex = 19
        Me.lbIdentifying.Tag = "Identifications.identifying"
        Me.lbIdentifying.Text = "Getting results..."
        Me.lbIdentifying.Visible = False
        '
        'lbConectingService
        '
        Me.lbConectingService.AutoSize = True
        Me.lbConectingService.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbConectingService.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lbConectingService.Location = New System.Drawing.Point(4, 123)
        Me.lbConectingService.Name = "lbConectingService"
        Me.lbConectingService.Size = New System.Drawing.Size(161, 17)
        Me.lbConectingService.TabIndex = 20
        Me.lbConectingService.Tag = "Identifications.connecting"
        Me.lbConectingService.Text = "Connecting service..."
        Me.lbConectingService.Visible = False
        '
        'ctlIdentificationsManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lbConectingService)
        Me.Controls.Add(Me.lbIdentifying)
        Me.Controls.Add(Me.pnlAvailableIdentifications)
        Me.Controls.Add(Me.RadioButton3)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkNewWindow)
        Me.Controls.Add(Me.btFinish)
        Me.MaximumSize = New System.Drawing.Size(304, 177)
        Me.MinimumSize = New System.Drawing.Size(304, 177)
        Me.Name = "ctlIdentificationsManager"
        Me.Size = New System.Drawing.Size(304, 177)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btFinish As System.Windows.Forms.Button
    Friend WithEvents chkNewWindow As System.Windows.Forms.CheckBox
    Friend WithEvents ilIcons As System.Windows.Forms.ImageList
    Friend WithEvents timRepeat As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents pnlAvailableIdentifications As System.Windows.Forms.Panel
    Friend WithEvents lbIdentifying As System.Windows.Forms.Label
    Friend WithEvents lbConectingService As System.Windows.Forms.Label

End Class
