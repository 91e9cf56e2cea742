<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class featureInfoResponse
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.wb = New System.Windows.Forms.WebBrowser
        Me.dgInfo = New System.Windows.Forms.DataGridView
        Me.btPrev = New System.Windows.Forms.Button
        Me.btNext = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lbAct = New System.Windows.Forms.Label
        Me.lbTot = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tbTableName = New System.Windows.Forms.Label
        Me.gbInfo = New System.Windows.Forms.GroupBox
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.dgInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(579, 274)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(74, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "FeatureInfo.OK"
        Me.OK_Button.Text = "OK"
        '
        'wb
        '
        Me.wb.Location = New System.Drawing.Point(12, 12)
        Me.wb.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wb.Name = "wb"
        Me.wb.Size = New System.Drawing.Size(641, 256)
        Me.wb.TabIndex = 1
        Me.wb.Visible = False
        '
        'dgInfo
        '
        Me.dgInfo.AllowUserToOrderColumns = True
        Me.dgInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgInfo.Location = New System.Drawing.Point(6, 40)
        Me.dgInfo.Name = "dgInfo"
        Me.dgInfo.Size = New System.Drawing.Size(629, 210)
        Me.dgInfo.TabIndex = 2
        '
        'btPrev
        '
        Me.btPrev.Location = New System.Drawing.Point(462, 11)
        Me.btPrev.Name = "btPrev"
        Me.btPrev.Size = New System.Drawing.Size(35, 23)
        Me.btPrev.TabIndex = 3
        Me.btPrev.Text = "<<"
        Me.btPrev.UseVisualStyleBackColor = True
        '
        'btNext
        '
        Me.btNext.Location = New System.Drawing.Point(600, 11)
        Me.btNext.Name = "btNext"
        Me.btNext.Size = New System.Drawing.Size(35, 23)
        Me.btNext.TabIndex = 4
        Me.btNext.Text = ">>"
        Me.btNext.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(554, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 23)
        Me.Label1.TabIndex = 7
        Me.Label1.Tag = ""
        Me.Label1.Text = "/"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(503, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 23)
        Me.Label3.TabIndex = 8
        Me.Label3.Tag = "FeatureInfo.Layer"
        Me.Label3.Text = "Layer"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbAct
        '
        Me.lbAct.Location = New System.Drawing.Point(535, 11)
        Me.lbAct.Name = "lbAct"
        Me.lbAct.Size = New System.Drawing.Size(22, 23)
        Me.lbAct.TabIndex = 6
        Me.lbAct.Text = "99"
        Me.lbAct.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbTot
        '
        Me.lbTot.Location = New System.Drawing.Point(572, 11)
        Me.lbTot.Name = "lbTot"
        Me.lbTot.Size = New System.Drawing.Size(22, 23)
        Me.lbTot.TabIndex = 7
        Me.lbTot.Text = "99"
        Me.lbTot.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Tag = "FeatureInfo.LayerTitle"
        Me.Label2.Text = "Layer:"
        '
        'tbTableName
        '
        Me.tbTableName.AutoSize = True
        Me.tbTableName.Location = New System.Drawing.Point(66, 16)
        Me.tbTableName.Name = "tbTableName"
        Me.tbTableName.Size = New System.Drawing.Size(59, 13)
        Me.tbTableName.TabIndex = 10
        Me.tbTableName.Text = "[LayerTitle]"
        '
        'gbInfo
        '
        Me.gbInfo.Controls.Add(Me.tbTableName)
        Me.gbInfo.Controls.Add(Me.Label2)
        Me.gbInfo.Controls.Add(Me.lbTot)
        Me.gbInfo.Controls.Add(Me.lbAct)
        Me.gbInfo.Controls.Add(Me.Label3)
        Me.gbInfo.Controls.Add(Me.Label1)
        Me.gbInfo.Controls.Add(Me.btNext)
        Me.gbInfo.Controls.Add(Me.btPrev)
        Me.gbInfo.Controls.Add(Me.dgInfo)
        Me.gbInfo.Location = New System.Drawing.Point(12, 12)
        Me.gbInfo.Name = "gbInfo"
        Me.gbInfo.Size = New System.Drawing.Size(641, 256)
        Me.gbInfo.TabIndex = 3
        Me.gbInfo.TabStop = False
        Me.gbInfo.Visible = False
        '
        'featureInfoResponse
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(665, 315)
        Me.Controls.Add(Me.gbInfo)
        Me.Controls.Add(Me.wb)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "featureInfoResponse"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "featureInfoResponse"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.dgInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbInfo.ResumeLayout(False)
        Me.gbInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents wb As System.Windows.Forms.WebBrowser
    Friend WithEvents dgInfo As System.Windows.Forms.DataGridView
    Friend WithEvents btPrev As System.Windows.Forms.Button
    Friend WithEvents btNext As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbAct As System.Windows.Forms.Label
    Friend WithEvents lbTot As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbTableName As System.Windows.Forms.Label
    Friend WithEvents gbInfo As System.Windows.Forms.GroupBox
End Class
