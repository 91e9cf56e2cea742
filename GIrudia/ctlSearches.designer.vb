<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlSearches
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
        Me.btOK = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lbBusqueda = New System.Windows.Forms.Label()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(188, 152)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(113, 22)
        Me.btOK.TabIndex = 5
        Me.btOK.Tag = "Search.OK"
        Me.btOK.Text = "Search"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Location = New System.Drawing.Point(3, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(298, 130)
        Me.Panel1.TabIndex = 6
        '
        'lbBusqueda
        '
        Me.lbBusqueda.Location = New System.Drawing.Point(3, 1)
        Me.lbBusqueda.Name = "lbBusqueda"
        Me.lbBusqueda.Size = New System.Drawing.Size(304, 13)
        Me.lbBusqueda.TabIndex = 7
        Me.lbBusqueda.Text = "SearchTitle"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(3, 152)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(113, 22)
        Me.btCancel.TabIndex = 8
        Me.btCancel.Tag = "Search.Cancel"
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'ctlSearches
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.lbBusqueda)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btOK)
        Me.MaximumSize = New System.Drawing.Size(304, 177)
        Me.MinimumSize = New System.Drawing.Size(304, 177)
        Me.Name = "ctlSearches"
        Me.Size = New System.Drawing.Size(304, 177)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lbBusqueda As System.Windows.Forms.Label
    Friend WithEvents btCancel As System.Windows.Forms.Button

End Class
