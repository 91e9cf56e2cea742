' Runs a two-step wizard that creates a map for a WMS service. Loading fills the URL list from the
' configured WMS services and shows the metadata of the active service, or of the lowest-id WMS
' service as a fallback. btnConnect_Click opens the connection held in CurConn and registers any
' new URL as a service. btNext1_Click and entering the second tab both call btnConnect_Click, and
' that tab then rebuilds the layer tree and the SRS and format lists from the capabilities.
' btNext2_Click turns the checked leaf tags into map layers, saves them, makes the new map active
' and refreshes OwnerTab.
Imports OGCMaps
Imports OgcConnector
Imports OgcConnector.Capabilities
Imports ConfigLoader
Public Class Asistant
    ''' <summary>
    ''' btNext2_Click calls loadMapCombo on this form after saving a map, so it must be set before
    ''' that step can succeed.
    ''' </summary>
    Public OwnerTab As GMain
    ''' <summary>
    ''' True while UpdateNodes pushes a check state down a branch, so the AfterCheck events raised
    ''' by those assignments do not start nested cascades.
    ''' </summary>
    Private UpdatingNodes As Boolean = False
    ''' <summary>
    ''' The connection from the last successful btnConnect_Click, or Nothing. The second tab and
    ''' btNext2_Click read it, so they work only after a connection exists.
    ''' </summary>
    Private CurConn As OgcConnector.OgcConnection = Nothing

    ''' <summary>
    ''' Services is walked from 1 to Count, so its indexer is 1-based here. minID keeps the lowest
    ''' id among the WMS services as a fallback when the active service is not WMS.
    ''' </summary>
    Private Sub Asistant_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim minID As Integer = Integer.MaxValue
        For i As Integer = 1 To Config.Services.Count
            If Config.Services.Item(i).Type = OGCMaps.MapType.WMS Then
                If Config.Services.Item(i).id < minID Then minID = Config.Services.Item(i).id
                Me.cbWMS.Items.Add(Config.Services.Item(i).URL)
                If Config.Services.Item(i).id = Config.ActServiceID Then
                    Me.cbWMS.SelectedIndex = Me.cbWMS.Items.Count - 1
                End If
            End If
        Next
        ' With WMS services 5 and 7 and a non-WMS active service 3, minID is 5, so service 5's URL
        ' is shown and its info is loaded. With no WMS service at all, minID stays at MaxValue and
        ' the info fields stay blank.
        If Config.Services.ItemById(Config.ActServiceID).Type = OGCMaps.MapType.WMS Then
            loadInfo(Config.getConnection(Config.ActServiceID, OGCMaps.MapType.WMS))
        Else
            If minID < Integer.MaxValue Then
                Me.cbWMS.Text = Config.Services.ItemById(minID).URL
                loadInfo(Config.getConnection(minID, OGCMaps.MapType.WMS))
            End If
        End If
        ' The caption is set from its own key before setTexts localizes the rest of the form's
        ' controls.
        Me.Text = Config.Lang.getText4Key("Asistant")
        Config.Lang.setTexts(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Both tab pages' cancel buttons share this handler and close the wizard without creating a
    ''' map.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel1.Click, btCancel2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' A Nothing connection leaves the fields as they were.
    ''' </summary>
    Private Sub loadInfo(ByVal wmsConnection As OgcConnector.OgcConnection)
        If Not IsNothing(wmsConnection) Then
            Dim wmsCapabilities As OgcConnector.OgcCapabilities = wmsConnection.Capabilities
            Me.lbVersion.Text = wmsCapabilities.Version
            Me.tbTitle.Text = wmsCapabilities.Service.Title
            Me.tbAbstract.Text = wmsCapabilities.Service.Abstract
            ' Missing contact parts are replaced with empty strings or empty objects first, so the
            ' chained reads below do not hit Nothing.
            ReviewContact(wmsCapabilities.Service.ContactInformation)
            Me.lbOrg.Text = wmsCapabilities.Service.ContactInformation.ContactPersonPrimary.ContactOrganization
            Me.lbPerson.Text = wmsCapabilities.Service.ContactInformation.ContactPersonPrimary.ContactPerson
            Me.lbPosition.Text = wmsCapabilities.Service.ContactInformation.ContactPosition
            Me.lbMail.Text = wmsCapabilities.Service.ContactInformation.ContactElectronicMailAddress
            Me.lbTel.Text = wmsCapabilities.Service.ContactInformation.ContactVoiceTelephone
            Me.lbFax.Text = wmsCapabilities.Service.ContactInformation.ContactFacsimileTelephone
            ' In VB a Nothing string equals "", so a missing address also takes the Else branch.
            ' Otherwise the text has three lines: address and post code, then city with the
            ' province in parentheses, then country.
            If wmsCapabilities.Service.ContactInformation.ContactAddress.Address <> "" Then
                Me.lbDireccion.Text = wmsCapabilities.Service.ContactInformation.ContactAddress.Address _
                    & " " & wmsCapabilities.Service.ContactInformation.ContactAddress.PostCode & vbCrLf _
                    & wmsCapabilities.Service.ContactInformation.ContactAddress.City _
                    & "(" & wmsCapabilities.Service.ContactInformation.ContactAddress.StateOrProvince & ")" & vbCrLf _
                    & wmsCapabilities.Service.ContactInformation.ContactAddress.Country
            Else
                Me.lbDireccion.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Contact is ByRef, so a newly created ContactInformation reaches the caller's argument. Only
    ''' these top-level members are filled, and the strings inside person and address are left as
    ''' they are.
    ''' </summary>
    Private Sub ReviewContact(ByRef Contact As OgcConnector.Capabilities.ContactInformation)
        If IsNothing(Contact) Then Contact = New Capabilities.ContactInformation
        If IsNothing(Contact.ContactVoiceTelephone) Then Contact.ContactVoiceTelephone = ""
        If IsNothing(Contact.ContactPosition) Then Contact.ContactPosition = ""
        If IsNothing(Contact.ContactFacsimileTelephone) Then Contact.ContactFacsimileTelephone = ""
        If IsNothing(Contact.ContactElectronicMailAddress) Then Contact.ContactElectronicMailAddress = ""
        If IsNothing(Contact.ContactPersonPrimary) Then Contact.ContactPersonPrimary = New OgcConnector.Capabilities.ContactPersonPrimary
        If IsNothing(Contact.ContactAddress) Then Contact.ContactAddress = New OgcConnector.Capabilities.ContactAddress
    End Sub

    ''' <summary>
    ''' The proxy box can be edited only for a URL that is not in the list yet. A selected known URL
    ''' shows its stored UseProxy value, and typed text defaults to checked.
    ''' </summary>
    Private Sub cbWMS_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbWMS.TextChanged
        Me.cbProxy.Enabled = Not Me.cbWMS.Items.Contains(Me.cbWMS.Text)
        If Me.cbWMS.SelectedIndex > -1 Then
            Me.cbProxy.Checked = Config.Services.ItemByURL(Me.cbWMS.Text).UseProxy
        Else
            Me.cbProxy.Checked = True
        End If
    End Sub
    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        ' Proxy stays Nothing unless the global proxy option is on. When it is on, Enable follows
        ' this service's checkbox while the server and credentials come from Config.
        Dim Proxy As OgcConnector.ProxySettings = Nothing
        If Config.UseProxy Then
            Proxy = New OgcConnector.ProxySettings
            Proxy.Enable = Me.cbProxy.Checked
            Proxy.Server = Config.ProxyServer
            Proxy.Port = Config.ProxyPort
            Proxy.User = Config.ProxyUser
            Proxy.Pass = Config.ProxyPwd
            Proxy.BypassList = ""
        End If

        ' Connecting again happens only when there is no connection or the URL differs, ignoring
        ' case. Repeated calls from btNext1_Click and the tab change therefore reuse the open
        ' connection.
        If IsNothing(CurConn) OrElse CurConn.Url.ToLower <> Me.cbWMS.Text.ToLower Then
            Try
                CurConn = Config.WMSConnections.getConnectionByURL(Me.cbWMS.Text, True, Proxy)
            Catch ex As Exception
                ' CurConn is cleared on failure, so callers test it afterwards to learn whether
                ' connecting worked.
                CurConn = Nothing
                MsgBox(Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), MsgBoxStyle.Exclamation, Config.AppName)
                Exit Sub
            End Try
            If Not IsNothing(CurConn) Then
                loadInfo(CurConn)
                ' A URL that is not in the list is saved as a new WMS service with the
                ' capabilities' title, abstract and version, then added to the list and selected,
                ' which stops a second registration.
                If Me.cbWMS.SelectedIndex < 0 Then
                    Dim newID As Integer = Config.Services.Add(CurConn.Capabilities.Service.Title, CurConn.Capabilities.Service.Abstract, _
                                                    Me.cbWMS.Text, "WMS", CurConn.Capabilities.Version)
                    Config.Services.ItemById(newID).UseProxy = Me.cbProxy.Checked
                    Config.Services.Save()
                    Me.cbWMS.Items.Add(Me.cbWMS.Text)
                    Me.cbWMS.SelectedIndex = Me.cbWMS.Items.Count - 1
                End If
                Config.WMSConnections.Add(CurConn)
            Else
                MsgBox(Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), MsgBoxStyle.Exclamation, Config.AppName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves to the second tab only when a connection exists, and any exception is swallowed.
    ''' SelectTab raises SelectedIndexChanged, so TabPage2_Enter then fills the tree through the
    ''' already open connection.
    ''' </summary>
    Private Sub btNext1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext1.Click
        Try
            Me.btnConnect_Click(Nothing, Nothing)
            If Not IsNothing(Me.CurConn) Then
                Me.tcAsistant.SelectTab(1)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles every tab change, including clicks on the tab header, so the connection and data
    ''' checks run however the second tab is reached. The tree and lists are rebuilt each time, so
    ''' earlier checks are lost.
    ''' </summary>
    Private Sub TabPage2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcAsistant.SelectedIndexChanged
        If tcAsistant.SelectedTab IsNot TabPage2 Then Exit Sub
        Me.btnConnect_Click(Nothing, Nothing)
        If Not IsNothing(Me.CurConn) Then
            loadLayersTree()
            loadCombos()
        End If
    End Sub

    ''' <summary>
    ''' Node keys have the form "Name|Style" and tags have the form
    ''' "Name|Style|Title|Legend|Queryable". Image 2 is the leaf icon, and 0 and 1 are the collapsed
    ''' and expanded branch icons set by the expand and collapse handlers.
    ''' </summary>
    Private Sub loadLayersTree()
        Me.tvLayersTree.Nodes.Clear()
        If Me.CurConn.Capabilities.Capability.Layer.Layers.Count = 0 Then
            ' A service with no sublayers gets a single checkable leaf for the top layer. Its tag
            ' uses the same five fields as the other leaves. A top layer without a style gets
            ' "default", as the other leaves do.
            If IsNothing(Me.CurConn.Capabilities.Capability.Layer.Style) Then Me.CurConn.Capabilities.Capability.Layer.Style = New OgcConnector.Capabilities.Style With {.Name = "default"}
            ' This node's key has only four fields. Its tag is what GetSelectedNodes returns,
            ' because the node has no children.
            Dim rootNode As TreeNode = Me.tvLayersTree.Nodes.Add(Me.CurConn.Capabilities.Capability.Layer.Name & "|" & Me.CurConn.Capabilities.Capability.Layer.Style.Name & "|all|all", "Todas las capas", 2)
            If IsNothing(Me.CurConn.Capabilities.Capability.Layer.Style.LegendUrl) Then
                Me.CurConn.Capabilities.Capability.Layer.Style.LegendUrl = New OgcConnector.Capabilities.LegendUrl
                Me.CurConn.Capabilities.Capability.Layer.Style.LegendUrl.OnlineResource = ""
            End If
            rootNode.Tag = Me.CurConn.Capabilities.Capability.Layer.Name & "|" & Me.CurConn.Capabilities.Capability.Layer.Style.Name & "|" & Me.CurConn.Capabilities.Capability.Layer.Title & "|" & Me.CurConn.Capabilities.Capability.Layer.Style.LegendUrl.OnlineResource & "|" & Me.CurConn.Capabilities.Capability.Layer.Queryable
            rootNode.StateImageIndex = 2
            rootNode.SelectedImageIndex = 2

        Else
            ' This root has children, so its own tag is never collected. Checking it only cascades
            ' the state to every layer below.
            Dim rootNode As TreeNode = Me.tvLayersTree.Nodes.Add("all|all|all|all|false", "Todas las capas")
            rootNode.StateImageIndex = 0
            rootNode.SelectedImageIndex = 0
            For Each MainLayer As OgcConnector.Capabilities.Layer In Me.CurConn.Capabilities.Capability.Layer.Layers
                ' A layer without sublayers becomes a checkable leaf. If it has no style,
                ' "default" fills both the style field and the legend field of its tag.
                If MainLayer.Layers.Count = 0 Then
                    If IsNothing(MainLayer.Style) Then
                        rootNode.Nodes.Add(MainLayer.Name & "|default", MainLayer.Title, 2).Tag = MainLayer.Name & "|default|" & MainLayer.Title & "|default|" & MainLayer.Queryable
                    Else
                        Dim node As TreeNode = rootNode.Nodes.Add(MainLayer.Name & "|" & MainLayer.Style.Name, MainLayer.Title, 2)
                        ' An empty LegendUrl is created so that OnlineResource can be read for the
                        ' tag's legend field.
                        If IsNothing(MainLayer.Style.LegendUrl) Then MainLayer.Style.LegendUrl = New LegendUrl
                        node.Tag = MainLayer.Name & "|" & MainLayer.Style.Name & "|" & MainLayer.Title & "|" & MainLayer.Style.LegendUrl.OnlineResource & "|" & MainLayer.Queryable
                    End If
                Else
                    ' A branch's tag ends in "false" but is never collected. Only the leaves under
                    ' it become map layers.
                    Dim node As TreeNode = rootNode.Nodes.Add(MainLayer.Name & "|default", MainLayer.Title, 0)
                    node.Tag = MainLayer.Name & "|default|" & MainLayer.Title & "|default|false"
                    node.SelectedImageIndex = 1
                    LoadSubNodes(node, MainLayer)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Applies the same leaf and branch rules at any depth. SelectedImageIndex is left to the
    ''' AfterSelect handler here.
    ''' </summary>
    Private Sub LoadSubNodes(ByVal MainNode As TreeNode, ByVal MainLayer As OgcConnector.Capabilities.Layer)
        For Each Layer As OgcConnector.Capabilities.Layer In MainLayer.Layers
            If Layer.Layers.Count = 0 Then
                If IsNothing(Layer.Style) Then
                    MainNode.Nodes.Add(Layer.Name & "|default", Layer.Title, 2).Tag = Layer.Name & "|default|" & Layer.Title & "|default|" & Layer.Queryable
                Else
                    Dim node As TreeNode = MainNode.Nodes.Add(Layer.Name & "|" & Layer.Style.Name, Layer.Title, 2)
                    If IsNothing(Layer.Style.LegendUrl) Then Layer.Style.LegendUrl = New LegendUrl
                    node.Tag = Layer.Name & "|" & Layer.Style.Name & "|" & Layer.Title & "|" & Layer.Style.LegendUrl.OnlineResource & "|" & Layer.Queryable
                End If
            Else
                Dim node As TreeNode = MainNode.Nodes.Add(Layer.Name & "|default", Layer.Title, 0)
                node.Tag = Layer.Name & "|default|" & Layer.Title & "|default|false"

                LoadSubNodes(node, Layer)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only the top layer's SRS list is scanned, matched by the code suffix, and each entry sets at
    ''' most one flag. The list order is fixed whatever order the capabilities use. For example,
    ''' {EPSG:4326, EPSG:23030} gives the 23030 entry first and then the 4326 entry.
    ''' </summary>
    Private Sub loadCombos()
        Me.cbSRS.Items.Clear()
        Dim has23030 As Boolean = False, has25830 As Boolean = False, has4326 As Boolean = False, has84 As Boolean = False
        For i As Integer = 0 To Me.CurConn.Capabilities.Capability.Layer.SRS.Count - 1
            If CurConn.Capabilities.Capability.Layer.SRS.Item(i).ToString.EndsWith(":23030") Then
                has23030 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS.Item(i).ToString.EndsWith(":25830") Then
                has25830 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS.Item(i).ToString.EndsWith(":4326") Then
                has4326 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS.Item(i).ToString.EndsWith(":84") Then
                has84 = True
            End If
        Next
        If has25830 Then Me.cbSRS.Items.Add(Config.Lang.getText4Key("SRS.25830") & " / EPSG:25830")
        If has23030 Then Me.cbSRS.Items.Add(Config.Lang.getText4Key("SRS.23030") & " / EPSG:23030")
        If has4326 Then Me.cbSRS.Items.Add(Config.Lang.getText4Key("SRS.4326") & " / EPSG:4326")
        If has84 Then Me.cbSRS.Items.Add(Config.Lang.getText4Key("SRS.84") & " / CRS:84")
        ' When no known code matches, EPSG:25830 is still offered, so the list is never empty.
        ' Clearing resets the selection, so the first entry is always selected.
        If Me.cbSRS.Items.Count = 0 Then Me.cbSRS.Items.Add(Config.Lang.getText4Key("SRS.25830") & " / EPSG:25830")
        If Me.cbSRS.SelectedIndex < 0 Then Me.cbSRS.SelectedIndex = 0
        Me.cbImageFormat.Items.Clear()
        ' Only GetMap formats are used. A MIME type is kept when its subtype after the slash is
        ' exactly jpeg, png or gif. "image/png" becomes "image/png" followed by its localized
        ' label, while "image/png; mode=8bit" is dropped.
        For i As Integer = 0 To Me.CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Count - 1
            If CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(i).IndexOf("/") > 0 Then
                Dim StrFmt As String = CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(i).Split("/"c)(1)
                If StrFmt = "jpeg" OrElse StrFmt = "png" OrElse StrFmt = "gif" Then
                    Me.cbImageFormat.Items.Add((CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(i) _
                    & " " & Config.Lang.getText4Key("format." & CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(i).Split("/"c)(1))).Trim)
                End If
            End If
        Next
        ' If no format passes the filter, the list stays empty and nothing is selected.
        If Me.cbImageFormat.Items.Count > 0 Then Me.cbImageFormat.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' A collapsed branch shows the closed icon, and an expanded branch shows the open icon.
    ''' </summary>
    Private Sub tvLayersTree_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterCollapse
        e.Node.ImageIndex = 0
    End Sub
    Private Sub tvLayersTree_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterExpand
        e.Node.ImageIndex = 1
    End Sub

    ''' <summary>
    ''' Only branches cascade their state. Setting each child's Checked raises this event again, and
    ''' the flag stops those calls from repeating the cascade.
    ''' </summary>
    Private Sub tvLayersTree_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterCheck
        If Not UpdatingNodes AndAlso e.Node.Nodes.Count > 0 Then
            UpdatingNodes = True
            UpdateNodes(e.Node)
            UpdatingNodes = False
        End If
    End Sub
    ''' <summary>
    ''' The selected icon follows the node's state: open or closed for branches, and the leaf icon
    ''' for leaves.
    ''' </summary>
    Private Sub tvLayersTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterSelect
        If e.Node.Nodes.Count > 0 Then
            If e.Node.IsExpanded Then
                e.Node.SelectedImageIndex = 1
            Else
                e.Node.SelectedImageIndex = 0
            End If
        Else
            e.Node.SelectedImageIndex = 2
        End If
    End Sub
    ''' <summary>
    ''' Copies the parent's state to every descendant, depth first. Checking a child never changes
    ''' its parent.
    ''' </summary>
    Private Sub UpdateNodes(ByVal Parent As TreeNode)
        For Each n As TreeNode In Parent.Nodes
            n.Checked = Parent.Checked
            If n.Nodes.Count > 0 Then UpdateNodes(n)
        Next
    End Sub

    Private Sub Select_Map_Layers(ByVal MapID As Integer)

    End Sub
    ''' <summary>
    ''' The selected layers are the tags of the checked leaves. A layer, a map name and an image
    ''' format are all required, while the SRS list always has a selected entry.
    ''' </summary>
    Private Sub btNext2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext2.Click
        Dim selectedLayers As New List(Of String)()
        GetSelectedNodes(tvLayersTree.Nodes, selectedLayers)
        If selectedLayers.Count = 0 Or Me.tbMapName.Text = "" Or Me.cbImageFormat.SelectedIndex < 0 Then
            MsgBox(Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), MsgBoxStyle.Information, Config.AppName)
            Exit Sub
        End If
        ' A space is put in front so that IndexOf is greater than 0 whenever the character occurs,
        ' even at the start. "/x" becomes " /x" with index 1 and is rejected.
        If ((" " & Me.tbMapName.Text).IndexOf("\") > 0 Or (" " & Me.tbMapName.Text).IndexOf("/") > 0 Or (" " & Me.tbMapName.Text).IndexOf(":") > 0 _
            Or (" " & Me.tbMapName.Text).IndexOf("*") > 0 Or (" " & Me.tbMapName.Text).IndexOf("?") > 0 Or (" " & Me.tbMapName.Text).IndexOf("""") > 0 _
            Or (" " & Me.tbMapName.Text).IndexOf("<") > 0 Or (" " & Me.tbMapName.Text).IndexOf(">") > 0 Or (" " & Me.tbMapName.Text).IndexOf("|") > 0 _
            Or (" " & Me.tbMapName.Text).IndexOf("@") > 0) Then MsgBox(Config.Lang.getText4Key("Asistant.ERROR.InvalidMapName").Trim() & " \/:*?""<>|@", MsgBoxStyle.Information, Config.AppName) : Exit Sub
        ' The service is found by comparing the connection's URL with each service URL, ignoring
        ' case.
        Dim WMSService As OGCMaps.Service = Nothing
        For i = 1 To Config.Services.Count
            If Config.Services.Item(i).URL.ToLower = Me.CurConn.Url.ToLower Then
                WMSService = Config.Services.Item(i)
                Exit For
            End If
        Next
        Dim MapMode As OGCMaps.MapMode
        If Me.rbFull.Checked Then
            MapMode = OGCMaps.MapMode.Full
        Else
            MapMode = OGCMaps.MapMode.Tiled
        End If
        ' The format is the first space-separated token, such as "image/png", and the SRS is the
        ' trimmed text after the slash, such as "EPSG:25830". The call returns the new map's id.
        Dim NewMapID As Integer = CType(WMSService.Maps, OGCMaps.WMSMaps).Add(Me.tbMapName.Text, WMSService.id, Me.chkTransparent.Checked, _
                    Me.cbImageFormat.SelectedItem.ToString.Split(" "c)(0), Me.cbSRS.SelectedItem.ToString.Split("/"c)(1).Trim, _
                    MapMode)
        ' If the map cannot be found by that id, nothing is saved and the wizard stays open.
        Dim WMSMap As OGCMaps.WMS = WMSService.Maps.ItemById(NewMapID)
        If Not IsNothing(WMSMap) Then
            For Each sLayer As String In selectedLayers
                ' Leaf tags are "Name|Style|Title|Legend|Queryable", so tagFields(0) is the name,
                ' tagFields(2) the title, tagFields(1) the style, tagFields(3) the legend URL and
                ' tagFields(4) the queryable flag.
                Dim tagFields() As String = sLayer.Split("|"c)
                WMSMap.Layers.Add(tagFields(0), tagFields(2), tagFields(1), tagFields(3), CBool(tagFields(4)))
            Next
            ' The maps are saved before the services are reloaded, so the reloaded configuration
            ' already holds the new map when it becomes active and the owner's list is refreshed.
            WMSService.Maps.Save()
            Config.LoadServices()
            Config.ActServiceID = WMSService.id
            Config.ActMapID = NewMapID
            OwnerTab.loadMapCombo()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Collects only leaves. Branches are searched whatever their own check state, so a partly
    ''' checked branch still gives its checked leaves.
    ''' </summary>
    Private Sub GetSelectedNodes(ByVal nodes As TreeNodeCollection, ByRef list As List(Of String))
        For Each n As TreeNode In nodes
            If n.Nodes.Count > 0 Then
                GetSelectedNodes(n.Nodes, list)
            ElseIf n.Checked Then
                list.Add(CStr(n.Tag))
            End If
        Next
    End Sub
End Class
