<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxySettings
    Inherits System.Windows.Forms.UserControl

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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.tbServer = New System.Windows.Forms.TextBox
        Me.tbPort = New System.Windows.Forms.TextBox
        Me.cbEnableProxy = New System.Windows.Forms.CheckBox
        Me.tbUser = New System.Windows.Forms.TextBox
        Me.tbPass = New System.Windows.Forms.TextBox
        Me.btCancel = New System.Windows.Forms.Button
        Me.btOK = New System.Windows.Forms.Button
        Me.lstServices = New System.Windows.Forms.CheckedListBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "Proxy.Server"
        Me.Label1.Text = "Server:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(222, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Tag = "Proxy.Port"
        Me.Label2.Text = "Port:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(0, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Tag = "Proxy.User"
        Me.Label3.Text = "User:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(154, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Tag = "Proxy.Pwd"
        Me.Label4.Text = "Password:"
        '
        'tbServer
        '
        Me.tbServer.Location = New System.Drawing.Point(66, 26)
        Me.tbServer.Name = "tbServer"
        Me.tbServer.Size = New System.Drawing.Size(150, 20)
        Me.tbServer.TabIndex = 4
        '
        'tbPort
        '
        Me.tbPort.Location = New System.Drawing.Point(270, 26)
        Me.tbPort.MaxLength = 5
        Me.tbPort.Name = "tbPort"
        Me.tbPort.Size = New System.Drawing.Size(31, 20)
        Me.tbPort.TabIndex = 5
        '
        'cbEnableProxy
        '
        Me.cbEnableProxy.AutoSize = True
        Me.cbEnableProxy.Location = New System.Drawing.Point(3, 3)
        Me.cbEnableProxy.Name = "cbEnableProxy"
        Me.cbEnableProxy.Size = New System.Drawing.Size(106, 17)
        Me.cbEnableProxy.TabIndex = 6
        Me.cbEnableProxy.Tag = "Proxy.UseProxy"
        Me.cbEnableProxy.Text = "Use Proxy server"
        Me.cbEnableProxy.UseVisualStyleBackColor = True
        '
        'tbUser
        '
        Me.tbUser.Location = New System.Drawing.Point(66, 52)
        Me.tbUser.Name = "tbUser"
        Me.tbUser.Size = New System.Drawing.Size(82, 20)
        Me.tbUser.TabIndex = 7
        '
        'tbPass
        '
        Me.tbPass.Location = New System.Drawing.Point(219, 52)
        Me.tbPass.Name = "tbPass"
        Me.tbPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbPass.Size = New System.Drawing.Size(82, 20)
        Me.tbPass.TabIndex = 8
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(1, 152)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(113, 22)
        Me.btCancel.TabIndex = 10
        Me.btCancel.Tag = "Proxy.Cancel"
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(188, 152)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(113, 22)
        Me.btOK.TabIndex = 9
        Me.btOK.Tag = "Proxy.OK"
        Me.btOK.Text = "OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'lstServices
        '
        Me.lstServices.CheckOnClick = True
        Me.lstServices.FormattingEnabled = True
        Me.lstServices.Location = New System.Drawing.Point(3, 97)
        Me.lstServices.Name = "lstServices"
        Me.lstServices.Size = New System.Drawing.Size(298, 64)
        Me.lstServices.TabIndex = 12
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(0, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Tag = "Proxy.ApplyTo"
        Me.Label5.Text = "Apply to services::"
        '
        'ProxySettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lstServices)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.tbPass)
        Me.Controls.Add(Me.tbUser)
        Me.Controls.Add(Me.cbEnableProxy)
        Me.Controls.Add(Me.tbPort)
        Me.Controls.Add(Me.tbServer)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.MaximumSize = New System.Drawing.Size(304, 177)
        Me.MinimumSize = New System.Drawing.Size(304, 177)
        Me.Name = "ProxySettings"
        Me.Size = New System.Drawing.Size(304, 177)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbServer As System.Windows.Forms.TextBox
    Friend WithEvents tbPort As System.Windows.Forms.TextBox
    Friend WithEvents cbEnableProxy As System.Windows.Forms.CheckBox
    Friend WithEvents tbUser As System.Windows.Forms.TextBox
    Friend WithEvents tbPass As System.Windows.Forms.TextBox
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents lstServices As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label

End Class
