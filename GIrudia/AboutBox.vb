''' <summary>
''' About box shown by Help > About when Config.AboutURL is empty: product, version and copyright
''' of the plug-in assembly.
''' </summary>
Public Class AboutBox
    Inherits Form

    Public Sub New()
        Dim plugin As New ApplicationServices.AssemblyInfo(GetType(AboutBox).Assembly)
        Text = plugin.Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(320, 130)
        Dim info As New Label With {.Left = 12, .Top = 12, .Width = 296, .Height = 70,
            .Text = plugin.ProductName & vbCrLf & "Version " & plugin.Version.ToString & vbCrLf & plugin.Copyright}
        Dim ok As New Button With {.Text = "OK", .Left = 233, .Top = 95, .DialogResult = DialogResult.OK}
        AddHandler ok.Click, Sub() Close()
        Controls.Add(info)
        Controls.Add(ok)
        AcceptButton = ok
    End Sub
End Class
