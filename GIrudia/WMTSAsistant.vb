' Guides the user through adding a WMTS map in two tabs: choose or type a service URL, connect and
' see its capabilities, then pick a layer, image format and tile matrix set and name the map. Load
' fills the URL combo from the configured WMTS services and shows the active or lowest-id one.
' btnConnect_Click keeps the shared CurConn and registers new URLs as services. Entering the
' second tab reconnects only if the URL changed and binds the layer list, whose selection drives
' the format and matrix combos. btNext2_Click saves the map, makes it active and refreshes the
' owner's map combo before closing with OK.
Imports ConfigLoader
Imports System.Windows.Forms

Public Class WMTSAsistant
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its loadMapCombo is called once a map is saved, so it must be set before the second Next is
    ''' pressed.
    ''' </summary>
    Public OwnerTab As GMain
    Private UpdatingNodes As Boolean = False
    ''' <summary>
    ''' Connection whose capabilities are shown and whose layers are listed; it is shared by
    ''' connecting, layer loading and map saving, and stays Nothing until a connection succeeds.
    ''' </summary>
    Private CurConn As OGCConnections.WMTSServiceInfo = Nothing

#Region "Events"
    Private Sub WMTSAsistant_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Tracks the smallest id among WMTS services so that one can be shown when the active
        ' service is of another type; MaxValue means none was found.
        Dim FirstWMTSId As Integer = Integer.MaxValue

        For j As Integer = 1 To Config.Services.Count
            If Config.Services.Item(j).Type = OGCMaps.MapType.WMTS Then
                If Config.Services.Item(j).id < FirstWMTSId Then
                    FirstWMTSId = Config.Services.Item(j).id
                End If
                cbWMTS.Items.Add(Config.Services.Item(j).URL)
                ' Selecting the item as it is added keeps the combo on the active service.
                If Config.Services.Item(j).id = Config.ActServiceID Then
                    cbWMTS.SelectedIndex = cbWMTS.Items.Count - 1
                End If
            End If
        Next
        ' Example: the active service id 3 is not WMTS and the WMTS ids are 7 and 5; FirstWMTSId
        ' ends at 5 and that service's information is shown.
        If Config.Services.ItemById(Config.ActServiceID).Type = OGCMaps.MapType.WMTS Then
            loadInfo(Config.getConnection(Config.ActServiceID, OGCMaps.MapType.WMTS))
        ElseIf FirstWMTSId < Integer.MaxValue Then
            ' The combo shows the URL of the service whose information is loaded.
            cbWMTS.Text = Config.Services.ItemById(FirstWMTSId).URL
            loadInfo(Config.getConnection(FirstWMTSId, OGCMaps.MapType.WMTS))
        End If

        Me.Text = Config.Lang.getText4Key("Asistant")
        Config.Lang.setTexts(Me, Nothing)
        ' The proxy choice starts disabled; the explicit TextChanged call then enables it only for
        ' a URL not in the list and sets its check state.
        cbProxy.Enabled = False
        cbWMTS_TextChanged(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Both tabs' Cancel buttons share this handler.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel1.Click, btCancel2.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub loadInfo(ByVal wmtsConnection As OGCConnections.WMTSServiceInfo)
        ' With no connection only the address label is cleared; the other fields keep their
        ' previous text.
        If IsNothing(wmtsConnection) Then
            lbDireccion.Text = ""
            Return
        End If
        lbVersion.Text = wmtsConnection.Version
        tbTitle.Text = wmtsConnection.Title
        tbAbstract.Text = wmtsConnection.Abstract
        lbOrg.Text = wmtsConnection.ContactOrganization
        lbPerson.Text = wmtsConnection.ContactPerson
        lbPosition.Text = wmtsConnection.ContactPosition
        lbMail.Text = wmtsConnection.ContactElectronicMailAddress
        lbTel.Text = wmtsConnection.ContactVoiceTelephone
        lbFax.Text = wmtsConnection.ContactFacsimileTelephone
        lbDireccion.Text = wmtsConnection.Address
    End Sub

    Private Sub cbWMTS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbWMTS.TextChanged
        'Establezco el proxy en funcion de si existe o no (si existe debo obtenerlo)
        cbProxy.Enabled = Not (cbWMTS.Items.Contains(cbWMTS.Text))
        ' A listed URL shows its saved UseProxy setting; a typed, unknown URL defaults to using
        ' the proxy.
        If cbWMTS.SelectedIndex > -1 Then
            cbProxy.Checked = Config.Services.ItemByURL(cbWMTS.Text).UseProxy
        Else
            cbProxy.Checked = True
        End If
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        ' The proxy stays Nothing when the configuration uses no proxy; otherwise it carries the
        ' global server and credentials, with Enable taken from the checkbox.
        Dim proxy As OgcConnector.ProxySettings = Nothing
        'Compruebo si hay proxy
        'Si hay
        If Config.UseProxy Then
            proxy = New OgcConnector.ProxySettings
            proxy.Enable = cbProxy.Checked
            proxy.Server = Config.ProxyServer
            proxy.Port = Config.ProxyPort
            proxy.User = Config.ProxyUser
            proxy.Pass = Config.ProxyPwd
            proxy.BypassList = ""
        End If

        ' Connects only when there is no connection yet or the URL differs, ignoring case, so the
        ' repeated calls from Next and entering the second tab reuse the current one. If the
        ' lookup throws, CurConn is cleared, so no other service's layers are shown or saved.
        If IsNothing(CurConn) OrElse CurConn.URL.ToLower <> cbWMTS.Text.ToLower Then
            Try
                CurConn = Config.WMTSConnections.getConnectionByURL(cbWMTS.Text, True, proxy)
            Catch ex As Exception
                CurConn = Nothing
                MsgBox(Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), MsgBoxStyle.Exclamation, Config.AppName)
                Return
            End Try

            If Not IsNothing(CurConn) Then
                loadInfo(CurConn)
                ' A typed URL not yet listed is saved as a new WMTS service with the checkbox as
                ' its proxy setting, then added to the combo and selected, so later calls treat it
                ' as known.
                If cbWMTS.SelectedIndex < 0 Then
                    Dim wmtsId As Integer = Config.Services.Add(CurConn.Title, CurConn.Abstract, cbWMTS.Text, "WMTS", CurConn.Version)
                    Config.Services.ItemById(wmtsId).UseProxy = cbProxy.Checked
                    Config.Services.Save()
                    cbWMTS.Items.Add(cbWMTS.Text)
                    cbWMTS.SelectedIndex = cbWMTS.Items.Count - 1
                End If
                Config.WMTSConnections.Add(CurConn)
            Else
                MsgBox(Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), MsgBoxStyle.Exclamation, Config.AppName)
            End If
        End If
    End Sub

    Private Sub btNext1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext1.Click
        Try
            ' btnConnect_Click shows its own error messages; the move to the second tab happens
            ' only on success, and that tab change runs TabPage2_Enter.
            btnConnect_Click(Nothing, Nothing)
            If Not IsNothing(CurConn) Then
                tcAsistant.SelectTab(1)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TabPage2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcAsistant.SelectedIndexChanged
        ' SelectedIndexChanged fires for any tab, so work is done only on the second one;
        ' btnConnect_Click reconnects only if the URL changed, for example after the user edits
        ' the URL and selects the second tab directly.
        If tcAsistant.SelectedTab IsNot TabPage2 Then Exit Sub
        btnConnect_Click(Nothing, Nothing)
        If Not IsNothing(CurConn) Then
            loadLayers()
        End If
    End Sub
#End Region

    Private Sub loadLayers()
        Dim dtLayers As DataTable = New DataTable()
        dtLayers.Columns.Add("layer", GetType(String))
        'Cargo la lista de las capas
        For Each Layer As String In CurConn.GetLayers
            Dim drLayerRow As DataRow = dtLayers.NewRow
            drLayerRow("layer") = Layer
            dtLayers.Rows.Add(drLayerRow)
        Next
        rblLayersList.DataSource = dtLayers
        rblLayersList.DisplayMember = "layer"
        ' Setting -1 then 0 makes SelectedIndexChanged fire even when index 0 was already
        ' selected, so the format and matrix lists are rebuilt for the first layer.
        If rblLayersList.Items.Count > 0 Then
            rblLayersList.SelectedIndex = -1
            rblLayersList.SelectedIndex = 0
        End If
    End Sub

    Private Sub rblLayersList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rblLayersList.SelectedIndexChanged
        If rblLayersList.SelectedIndex >= 0 Then
            ' The map name follows the layer only while it is empty or equal to a layer name: with
            ' the name 'roads' (a layer), choosing 'rivers' renames it, but a typed name like 'My
            ' map' is kept.
            If String.IsNullOrEmpty(tbMapName.Text) OrElse CurConn.GetLayers.Contains(tbMapName.Text) Then
                tbMapName.Text = CStr(CType(rblLayersList.SelectedValue, DataRowView)("layer"))
            End If

            Dim dtFormats As DataTable = New DataTable()
            dtFormats.Columns.Add("format", GetType(String))
            'Cargo los formatos de imagen de la capa
            For Each Format As String In CurConn.GetLayerFormats(CStr(CType(rblLayersList.SelectedValue, DataRowView)("layer")))
                Dim drFormatRow As DataRow = dtFormats.NewRow
                drFormatRow("format") = Format
                dtFormats.Rows.Add(drFormatRow)
            Next

            cbImageFormat.DataSource = dtFormats
            cbImageFormat.DisplayMember = "format"
            If cbImageFormat.Items.Count > 0 Then
                cbImageFormat.SelectedIndex = -1
                cbImageFormat.SelectedIndex = 0
            End If

            Dim dtTileMatrixes As New DataTable

            dtTileMatrixes.Columns.Add("matrix", GetType(String))
            'Cargo las matrices de teselas de la capa
            For Each Matrix As String In CurConn.GetLayerTileMatrixes(CStr(CType(rblLayersList.SelectedValue, DataRowView)("layer")))
                Dim drMatrixRow As DataRow = dtTileMatrixes.NewRow
                drMatrixRow("matrix") = Matrix
                dtTileMatrixes.Rows.Add(drMatrixRow)
            Next
            ' cbSRS lists the layer's tile matrix sets; its value is passed as the matrix when the
            ' map is added.
            cbSRS.DataSource = dtTileMatrixes
            cbSRS.DisplayMember = "matrix"
            If cbSRS.Items.Count > 0 Then
                cbSRS.SelectedIndex = -1
                cbSRS.SelectedIndex = 0
            End If
        Else
            ' With no layer selected, both dependent lists are emptied.
            cbImageFormat.DataSource = Nothing
            cbSRS.DataSource = Nothing
        End If

    End Sub

    Private Sub btNext2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext2.Click
        ' All three selections and a name are required before saving.
        If rblLayersList.SelectedIndex < 0 OrElse cbImageFormat.SelectedIndex < 0 OrElse _
            cbSRS.SelectedIndex < 0 OrElse tbMapName.Text = "" Then
            MsgBox(Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), MsgBoxStyle.Information, Config.AppName)
        Else
            ' A leading space makes any found character return an index of at least 1, so the test
            ' > 0 also catches a character in the first position: '/a' becomes ' /a' and IndexOf
            ' gives 1.
            If (" " & tbMapName.Text).IndexOf("\") > 0 _
                Or (" " & tbMapName.Text).IndexOf("/") > 0 _
                Or (" " & tbMapName.Text).IndexOf(":") > 0 _
                Or (" " & tbMapName.Text).IndexOf("*") > 0 _
                Or (" " & tbMapName.Text).IndexOf("?") > 0 _
                Or (" " & tbMapName.Text).IndexOf("""") > 0 _
                Or (" " & tbMapName.Text).IndexOf("<") > 0 _
                Or (" " & tbMapName.Text).IndexOf(">") > 0 _
                Or (" " & tbMapName.Text).IndexOf("|") > 0 _
                Or (" " & tbMapName.Text).IndexOf("@") > 0 Then

                MsgBox(Config.Lang.getText4Key("Asistant.ERROR.InvalidMapName").Trim & " \/:*?""<>|@", MsgBoxStyle.Information, Config.AppName)
            Else
                Dim Service As OGCMaps.Service = Nothing
                ' The service is found by URL ignoring case, the same comparison btnConnect_Click
                ' uses.
                For i As Integer = 1 To Config.Services.Count
                    If Config.Services.Item(i).URL.ToLower = CurConn.URL.ToLower Then
                        Service = Config.Services.Item(i)
                        Exit For
                    End If
                Next
                Dim wmtsLayerName As String = CStr(CType(rblLayersList.SelectedValue, DataRowView)("layer"))
                Dim wmtsFormat As String = CStr(CType(cbImageFormat.SelectedValue, DataRowView)("format"))
                Dim wmtsMatrix As String = CStr(CType(cbSRS.SelectedValue, DataRowView)("matrix"))
                ' The new map is added to the service's WMTS map collection and fetched back by
                ' the returned id; it is saved only if that lookup finds it.
                Dim wmtsMapId As Integer = CType(Service.Maps, OGCMaps.WMTSMaps).Add(tbMapName.Text, Service, wmtsLayerName, wmtsFormat, wmtsMatrix)
                Dim wmtsMap As OGCMaps.WMTS = CType(Service.Maps.ItemById(wmtsMapId), OGCMaps.WMTS)
                If Not IsNothing(wmtsMap) Then
                    Service.Maps.Save()
                    ' After saving, services are reloaded and the new service and map are made
                    ' active before the owner rebuilds its map combo.
                    Config.LoadServices()
                    Config.ActServiceID = Service.id
                    Config.ActMapID = wmtsMapId
                    OwnerTab.loadMapCombo()
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                End If
            End If
        End If
    End Sub

End Class
