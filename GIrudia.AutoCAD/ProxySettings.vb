''' <summary>
''' Edits the proxy settings held in ConfigLoader.Config. LoadInfo fills the fields and a checklist
''' of distinct service hosts, and OK writes them back and saves both the services and the config.
''' OK and Cancel both raise OpEnd so the host can close the view, but Cancel writes nothing. The
''' constructor does not fill the fields, so LoadInfo must run before the view is shown.
''' </summary>
Public Class ProxySettings

    Public Event OpEnd()

    Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

    End Sub

    Public Sub LoadInfo()
        tbServer.Text = ConfigLoader.Config.ProxyServer
        tbPort.Text = ConfigLoader.Config.ProxyPort
        tbUser.Text = ConfigLoader.Config.ProxyUser
        tbPass.Text = ConfigLoader.Config.ProxyPwd
        cbEnableProxy.Checked = ConfigLoader.Config.UseProxy

        ' Called directly because assigning Checked raises no CheckedChanged when the value is
        ' unchanged, which would leave the fields' enabled state stale.
        ActDesact(cbEnableProxy.Checked)

        lstServices.Items.Clear()

        ' Holds the hosts seen so far, joined by commas. Padding with ",,," lets every host be
        ' matched as ",host,"; for example, after adding a.com the search of ",,,,a.com,,," finds
        ' ",a.com,", so the duplicate is skipped.
        Dim ServerList As String = ",,,"

        For index As Integer = 1 To ConfigLoader.Config.Services.Count
            If ConfigLoader.Config.Services.Item(index).URL.Split("/"c).Length > 2 Then
                Dim Host As String = ConfigLoader.Config.Services.Item(index).URL.Split("/"c)(2)
                If (ServerList & ",,,").IndexOf("," & Host & ",") < 0 Then
                    ' The checked state comes from the first service with this host, and later
                    ' services sharing the host do not change it.
                    lstServices.Items.Add(ConfigLoader.Config.Services.Item(index).URL.Split("/"c)(2), ConfigLoader.Config.Services.Item(index).UseProxy)
                    ServerList &= "," & Host
                End If
            End If
        Next
    End Sub

    Private Sub tbPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbPort.KeyPress
        e.KeyChar = LimitTextInput(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Any character other than a digit or backspace becomes vbNullChar; tbPort_KeyPress assigns
    ''' the result to KeyChar.
    ''' </summary>
    Public Function LimitTextInput(ByVal source As Char) As Char
        ' Allow the backspace key
        If source <> ChrW(Keys.Back) AndAlso InStr("0123456789", source) = 0 Then
            LimitTextInput = vbNullChar
        Else
            LimitTextInput = source
        End If
    End Function

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        RaiseEvent OpEnd()
    End Sub

    Private Sub cbEnableProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEnableProxy.CheckedChanged
        ActDesact(DirectCast(sender, CheckBox).Checked)
    End Sub

    Private Sub ActDesact(ByVal Enabled As Boolean)
        tbServer.Enabled = Enabled
        tbPort.Enabled = Enabled
        tbUser.Enabled = Enabled
        tbPass.Enabled = Enabled
        lstServices.Enabled = Enabled
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ConfigLoader.Config.ProxyServer = tbServer.Text
        ConfigLoader.Config.ProxyPort = tbPort.Text
        ConfigLoader.Config.ProxyUser = tbUser.Text
        ConfigLoader.Config.ProxyPwd = tbPass.Text

        ConfigLoader.Config.UseProxy = cbEnableProxy.Checked

        ' Every flag is cleared first so that services whose host is unchecked end up with
        ' UseProxy False.
        For index As Integer = 1 To ConfigLoader.Config.Services.Count
            ConfigLoader.Config.Services.Item(index).UseProxy = False

        Next

        ' Each checked host sets UseProxy on every service with a matching host, so services
        ' sharing a host always get the same setting.
        For index As Integer = 0 To lstServices.CheckedIndices.Count - 1
            For service As Integer = 1 To ConfigLoader.Config.Services.Count
                If ConfigLoader.Config.Services.Item(service).URL.Split("/"c).Length > 2 AndAlso ConfigLoader.Config.Services.Item(service).URL.Split("/"c)(2) = lstServices.Items(lstServices.CheckedIndices(index)) Then
                    ConfigLoader.Config.Services.Item(service).UseProxy = True

                End If
            Next
        Next
        ConfigLoader.Config.Services.Save()
        ConfigLoader.Config.Save()

        RaiseEvent OpEnd()
    End Sub
End Class
