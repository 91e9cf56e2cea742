''' <summary>
''' Edits the proxy settings in ConfigLoader.Config. LoadInfo copies the stored values into the
''' controls and lists each distinct service host, checked by that host's proxy flag. OK writes
''' everything back, saves the services and the config, then raises OpEnd. Cancel only raises OpEnd
''' and leaves the config untouched. The enable checkbox switches every other input on or off.
''' </summary>
Public Class ProxySettings

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Event OpEnd()

    Public Sub LoadInfo()
        Me.tbServer.Text = ConfigLoader.Config.ProxyServer
        Me.tbPort.Text = ConfigLoader.Config.ProxyPort
        Me.tbUser.Text = ConfigLoader.Config.ProxyUser
        Me.tbPass.Text = ConfigLoader.Config.ProxyPwd
        Me.cbEnableProxy.Checked = ConfigLoader.Config.UseProxy

        ' The enabled state is applied here directly, because CheckedChanged fires only when
        ' Checked actually changes value.
        ActDesact(Me.cbEnableProxy.Checked)

        Me.lstServices.Items.Clear()
        'Cargar las URLs
        Dim ServerList As String = ",,,"
        ' Services is walked from 1 to Count, as a 1-based collection.
        For i As Integer = 1 To ConfigLoader.Config.Services.Count()
            If ConfigLoader.Config.Services.Item(i).URL.Split("/"c).Length > 2 Then
                Dim Host As String = ConfigLoader.Config.Services.Item(i).URL.Split("/"c)(2)
                ' ServerList holds ",host" entries. The extra ",,," gives the last host a trailing
                ' comma. Example: after "a.com" the list is ",,,,a.com", and ",a.com," is found in
                ' ",,,,a.com,,,", so a second service on that host is skipped.
                If (ServerList & ",,,").IndexOf("," & Host & ",") < 0 Then
                    ' The host's checkbox takes the UseProxy value of the first service that has
                    ' that host.
                    Me.lstServices.Items.Add(ConfigLoader.Config.Services.Item(i).URL.Split("/"c)(2), ConfigLoader.Config.Services.Item(i).UseProxy)
                    ServerList = ServerList & "," & Host
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only digits and backspace reach the box, and MaxLength is 5, so the port is at most 99999.
    ''' </summary>
    Private Sub tbPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbPort.KeyPress
        e.KeyChar = LimitTextInput(e.KeyChar)
    End Sub
    Public Function LimitTextInput(ByVal source As Char) As Char

        ' Backspace passes through so the text can still be edited. Any other non-digit is
        ' replaced by the null char, so no character is inserted.
        If source <> ChrW(Keys.Back) Then
            If InStr("0123456789", CStr(source)) = 0 Then
                Return Nothing

            End If
        End If
        Return source

    End Function

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        RaiseEvent OpEnd() 'La ventana lo controla
    End Sub

    Private Sub cbEnableProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEnableProxy.CheckedChanged
        ActDesact(CType(sender, CheckBox).Checked)
    End Sub

    Private Sub ActDesact(ByVal Enabled As Boolean)
        Me.tbServer.Enabled = Enabled
        Me.tbPort.Enabled = Enabled
        Me.tbUser.Enabled = Enabled
        Me.tbPass.Enabled = Enabled
        Me.lstServices.Enabled = Enabled
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ConfigLoader.Config.ProxyServer = Me.tbServer.Text
        ConfigLoader.Config.ProxyPort = Me.tbPort.Text
        ConfigLoader.Config.ProxyUser = Me.tbUser.Text
        ConfigLoader.Config.ProxyPwd = Me.tbPass.Text
        ConfigLoader.Config.UseProxy = Me.cbEnableProxy.Checked

        ' Every flag is cleared first, so services whose host is unchecked end up False.
        For i As Integer = 1 To ConfigLoader.Config.Services.Count()
            ConfigLoader.Config.Services.Item(i).UseProxy = False
        Next

        For i As Integer = 0 To Me.lstServices.CheckedIndices.Count - 1
            For j As Integer = 1 To ConfigLoader.Config.Services.Count()
                ' Each checked host sets the flag on every service with that host, so services
                ' sharing a host always share the flag.
                If ConfigLoader.Config.Services.Item(j).URL.Split("/"c).Length > 2 AndAlso ConfigLoader.Config.Services.Item(j).URL.Split("/"c)(2) = lstServices.Items(lstServices.CheckedIndices(i)) Then
                    ConfigLoader.Config.Services.Item(j).UseProxy = True
                End If
            Next
        Next

        ConfigLoader.Config.Services.Save()

        ConfigLoader.Config.Save()

        RaiseEvent OpEnd() 'La ventana lo controla

    End Sub
End Class
