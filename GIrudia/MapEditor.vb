''' <summary>
''' Edits an existing WMS map entry: the constructor looks up the service's connection, the service
''' and the map by their IDs, builds a checkbox tree from the server's capabilities layer hierarchy,
''' fills the SRS and image-format lists, and loads the map's current settings into the controls.
''' Each tree node's Tag carries the layer fields that are later written back, so the tree is the
''' only store between loading and saving. Checking a group node cascades to all its descendants,
''' and a locked map disables the inputs and cancels every check change. On the save button, the
''' checked leaf layers and the chosen options replace the map's settings, the service's maps are
''' saved and the configuration reloads its services.
''' </summary>
Public Class MapEditor
    ''' <summary>
    ''' Set while UpdateNodes cascades a check, so that the AfterCheck raised for each descendant
    ''' does not start another cascade.
    ''' </summary>
    Private UpdatingNodes As Boolean = False

    Private CurConn As OgcConnector.OgcConnection = Nothing
    Private CurService As OGCMaps.Service
    Private CurMap As OGCMaps.WMS
    ''' <summary>
    ''' Names of the layers the map already contains, used only to set each tree node's initial
    ''' check state.
    ''' </summary>
    Private LayerList As List(Of String)
    ''' <summary>
    ''' Copied from the map in the constructor; BeforeCheck reads it to cancel check changes.
    ''' </summary>
    Private Locked As Boolean = False

    Private Sub MapEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Public Sub New(ByVal ServiceID As Integer, ByVal MapID As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CurConn = ConfigLoader.Config.getConnection(ServiceID, OGCMaps.MapType.WMS)

        CurService = ConfigLoader.Config.Services.ItemById(ServiceID)
        CurMap = CurService.Maps.ItemById(MapID)
        LayerList = CurMap.Layers.GetNamesAsList

        ' Built only after LayerList is filled, because each node's initial check state is looked
        ' up in it.
        loadLayersTree()

        tvLayersTree.ExpandAll()

        loadCombos()

        tbMapName.Text = CurMap.Name

        For i = 0 To cbSRS.Items.Count - 1
            If cbSRS.Items(i) = CurMap.SRS Then cbSRS.SelectedIndex = i : Exit For
        Next

        For i = 0 To cbImageFormat.Items.Count - 1
            ' Items read as the format, a space and a label, e.g. "image/png PNG", so the first
            ' space-separated token "image/png" is compared with the stored format.
            If cbImageFormat.Items(i).ToString.Split(" ")(0) = CurMap.ImageFormat Then cbImageFormat.SelectedIndex = i : Exit For
        Next

        chkTransparent.Checked = CurMap.Transparent


        Me.Text = ConfigLoader.Config.Lang.getText4Key("Editor")
        ConfigLoader.Config.Lang.setTexts(Me, Nothing)


        If CurMap.MapMode = OGCMaps.MapMode.Full Then
            rbFull.Checked = True
        Else
            rbTiled.Checked = True
        End If

        ' Locked is copied only after the tree is filled, so the node.Checked assignments made
        ' while loading are not cancelled by BeforeCheck.
        Locked = CurMap.Locked

        If Locked Then
            tbMapName.Enabled = False
            chkTransparent.Enabled = False
            cbImageFormat.Enabled = False
            cbSRS.Enabled = False
            btNext2.Enabled = False
            GroupBox1.Enabled = False

            MsgBox(ConfigLoader.Config.Lang.getText4Key("main.mapsmenu.lockedmap"))
        End If

    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel2.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from the capabilities root layer. When the root has no children it becomes
    ''' the only node, a leaf; otherwise a placeholder node holds the top-level layers, leaves with
    ''' image 2 and groups with image 0, whose children LoadSubNodes adds. Missing styles and legend
    ''' objects are created on the capabilities objects themselves so that every tag can be built
    ''' with five fields.
    ''' </summary>
    Private Sub loadLayersTree()
        tvLayersTree.Nodes.Clear()
        Dim mainNode As TreeNode

        'The root layer has no child layers
        If CurConn.Capabilities.Capability.Layer.Layers.Count = 0 Then
            ' A root layer without a style gets "default", as the other leaves do.
            If IsNothing(CurConn.Capabilities.Capability.Layer.Style) Then CurConn.Capabilities.Capability.Layer.Style = New OgcConnector.Capabilities.Style With {.Name = "default"}
            ' The first Nodes.Add argument is the node key, not its tag; here it is
            ' Name|Style|all|all.
            mainNode = tvLayersTree.Nodes.Add(CurConn.Capabilities.Capability.Layer.Name & "|" & _
                    CurConn.Capabilities.Capability.Layer.Style.Name & "|" & _
                    "all|all", "Todas las capas", 2)
            If IsNothing(CurConn.Capabilities.Capability.Layer.Style.LegendUrl) Then
                CurConn.Capabilities.Capability.Layer.Style.LegendUrl = New OgcConnector.Capabilities.LegendUrl
                CurConn.Capabilities.Capability.Layer.Style.LegendUrl.OnlineResource = ""
            End If

            ' The tag holds Name|Style|Title|LegendUrl|Queryable with the fields split by "|". The
            ' save step reads the pieces back by position.
            mainNode.Tag = CurConn.Capabilities.Capability.Layer.Name & "|" & CurConn.Capabilities.Capability.Layer.Style.Name & _
                "|" & CurConn.Capabilities.Capability.Layer.Title & "|" & CurConn.Capabilities.Capability.Layer.Style.LegendUrl.OnlineResource & "|" & CurConn.Capabilities.Capability.Layer.Queryable
            mainNode.StateImageIndex = 2
            mainNode.SelectedImageIndex = 2
        Else

            ' The placeholder's tag stays unset; it always has children here, so GetSelectedNodes
            ' never reads it.
            mainNode = tvLayersTree.Nodes.Add("all|all|all|all|false", "Todas las capas")
            mainNode.StateImageIndex = 0
            mainNode.SelectedImageIndex = 0
            For Each mainLayer As OgcConnector.Capabilities.Layer In CurConn.Capabilities.Capability.Layer.Layers

                'Is the node a final node?
                If mainLayer.Layers.Count = 0 Then
                    Dim node As TreeNode
                    If IsNothing(mainLayer.Style) Then
                        node = mainNode.Nodes.Add(mainLayer.Name & "|" & "default", _
                                                  mainLayer.Title, 2)
                        ' A layer without a style gets "default" both as style and as legend URL
                        ' in its tag.
                        node.Tag = mainLayer.Name & "|" & "default|" & mainLayer.Title & "|default|" & mainLayer.Queryable
                    Else
                        node = mainNode.Nodes.Add(mainLayer.Name & "|" & mainLayer.Style.Name, _
                                                  mainLayer.Title, 2)
                        If IsNothing(mainLayer.Style.LegendUrl) Then
                            ' Creating the object lets the tag line below read OnlineResource
                            ' without a null reference.
                            mainLayer.Style.LegendUrl = New OgcConnector.Capabilities.LegendUrl
                        End If

                        node.Tag = mainLayer.Name & "|" & mainLayer.Style.Name & _
                        "|" & mainLayer.Title & "|" & mainLayer.Style.LegendUrl.OnlineResource & "|" & mainLayer.Queryable
                    End If
                    node.Checked = LayerList.Contains(mainLayer.Name)
                Else
                    Dim node As TreeNode = mainNode.Nodes.Add(mainLayer.Name & "|" & "default", _
                                                              mainLayer.Title, 0)
                    ' Group tags carry placeholder style and legend and a false Queryable; they
                    ' are never saved, since only leaves are collected.
                    node.Tag = mainLayer.Name & "|" & "default|" & mainLayer.Title & "|default|false"
                    ' Checked while the node has no children yet, so AfterCheck does not cascade
                    ' and the sub-nodes keep their own states from LayerList.
                    node.Checked = LayerList.Contains(mainLayer.Name)
                    node.SelectedImageIndex = 1
                    LoadSubNodes(node, mainLayer)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recursive counterpart of the child-level code in loadLayersTree, adding MainLayer's children
    ''' under MainNode with the same key and tag layout to any depth. Unlike the top level, group
    ''' nodes here keep the default selected image.
    ''' </summary>
    Private Sub LoadSubNodes(ByVal MainNode As TreeNode, ByVal MainLayer As OgcConnector.Capabilities.Layer)
        For Each Layer As OgcConnector.Capabilities.Layer In MainLayer.Layers
            'Is the node a final node?
            If Layer.Layers.Count = 0 Then
                Dim node As TreeNode
                If IsNothing(Layer.Style) Then
                    node = MainNode.Nodes.Add(Layer.Name & "|" & "default", _
                                              Layer.Title, 2)
                    node.Tag = Layer.Name & "|" & "default|" & Layer.Title & "|default|" & Layer.Queryable
                Else
                    node = MainNode.Nodes.Add(Layer.Name & "|" & Layer.Style.Name, _
                                              Layer.Title, 2)
                    If IsNothing(Layer.Style.LegendUrl) Then
                        Layer.Style.LegendUrl = New OgcConnector.Capabilities.LegendUrl
                    End If
                    node.Tag = Layer.Name & "|" & Layer.Style.Name & _
                    "|" & Layer.Title & "|" & Layer.Style.LegendUrl.OnlineResource & "|" & Layer.Queryable
                End If


                node.Checked = LayerList.Contains(Layer.Name)
            Else
                Dim node As TreeNode = MainNode.Nodes.Add(Layer.Name & "|" & "default", _
                                                                  Layer.Title, 0)
                node.Tag = Layer.Name & "|" & "default|" & Layer.Title & "|default|false"
                node.Checked = LayerList.Contains(Layer.Name)
                LoadSubNodes(node, Layer)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Offers only four reference systems, and only those the root layer advertises: each SRS entry
    ''' is matched by suffix, then items are added in a fixed order whatever the server's order.
    ''' E.g. capabilities listing "CRS:84" and "EPSG:4326" give two items, 4326 first.
    ''' </summary>
    Private Sub loadCombos()
        cbSRS.Items.Clear()
        Dim SRS23030 = False
        Dim SRS25830 = False
        Dim SRS4326 = False
        Dim SRS84 = False

        For i = 0 To CurConn.Capabilities.Capability.Layer.SRS.Count - 1
            If CurConn.Capabilities.Capability.Layer.SRS(i).ToString.EndsWith(":23030") Then
                SRS23030 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS(i).ToString.EndsWith(":25830") Then
                SRS25830 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS(i).ToString.EndsWith(":4326") Then
                SRS4326 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS(i).ToString.EndsWith(":84") Then
                SRS84 = True
            End If
        Next
        If SRS25830 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.25830") & " / EPSG:25830")
        If SRS23030 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.23030") & " / EPSG:23030")
        If SRS4326 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.4326") & " / EPSG:4326")
        If SRS84 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.84") & " / CRS:84")

        ' When none of the four is advertised, 25830 is offered anyway and pre-selected.
        If cbSRS.Items.Count = 0 Then
            cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.25830") & " / EPSG:25830")
            cbSRS.SelectedIndex = 0
        Else
            For i = 0 To cbSRS.Items.Count - 1
                ' The part after "/" is uppercased and trimmed, e.g. "EPSG:25830", to match the
                ' stored SRS.
                If cbSRS.Items(i).ToString.ToUpper.Split("/")(1).Trim = CurMap.SRS Then cbSRS.SelectedIndex = i : Exit For
            Next
        End If

        cbImageFormat.Items.Clear()
        ' Only GetMap formats with a "/" past the first character and a subtype of exactly jpeg,
        ' png or gif are offered; "image/png; mode=8bit" splits to "png; mode=8bit" and is
        ' skipped.
        For i = 0 To CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Count - 1
            If CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats(i).IndexOf("/") > 0 Then
                Select Case CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats(i).Split("/")(1)
                    Case "jpeg", "png", "gif"
                        ' Item text is the MIME type, a space and a localized label, which the
                        ' constructor and the save step split back at the first space.
                        cbImageFormat.Items.Add(CStr(CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats(i) & " " & ConfigLoader.Config.Lang.getText4Key("format." & CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats(i).Split("/")(1))).Trim)
                        ' Selects the item just added when it is the map's stored format.
                        If CurMap.ImageFormat = CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats(i) Then cbImageFormat.SelectedIndex = cbImageFormat.Items.Count - 1
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Folder images: 0 when collapsed, 1 when expanded; leaves use 2.
    ''' </summary>
    Private Sub tvLayersTree_AfterCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterCollapse
        e.Node.ImageIndex = 0
    End Sub

    Private Sub tvLayersTree_AfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterExpand
        e.Node.ImageIndex = 1
    End Sub

    Private Sub tvLayersTree_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterCheck
        ' Only group nodes cascade; the flag stops each child's AfterCheck from recursing again,
        ' since UpdateNodes already walks the whole subtree.
        If Not UpdatingNodes AndAlso e.Node.Nodes.Count > 0 Then
            UpdatingNodes = True
            UpdateNodes(e.Node)
            UpdatingNodes = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps the selected image in step with the node's state: open or closed folder, or the leaf
    ''' image 2.
    ''' </summary>
    Private Sub tvLayersTree_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterSelect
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
    ''' Copies Parent's check state to every descendant, depth first.
    ''' </summary>
    Private Sub UpdateNodes(ByVal Parent As TreeNode)
        For Each node As TreeNode In Parent.Nodes
            node.Checked = Parent.Checked
            If node.Nodes.Count > 0 Then
                UpdateNodes(node)
            End If
        Next
    End Sub

    Private Sub tvLayersTree_BeforeCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvLayersTree.BeforeCheck
        ' Cancelling here blocks both user clicks and the cascade in UpdateNodes while the map is
        ' locked.
        e.Cancel = Locked
    End Sub

    ''' <summary>
    ''' Validates the form, then overwrites CurMap's transparency, format, SRS, mode and layer list,
    ''' saves the maps of the service whose URL matches the connection's, and reloads the services.
    ''' </summary>
    Private Sub btNext2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext2.Click
        Dim selectedLayers As New List(Of String)
        ' Only checked leaves are collected, so a checked group with no checked leaves counts as
        ' no selection.
        GetSelectedNodes(tvLayersTree.Nodes, selectedLayers)

        ' Save is refused when no leaf layer is checked, the name is empty, or no format or SRS
        ' is selected.
        If selectedLayers.Count = 0 Or tbMapName.Text = "" OrElse IsNothing(cbImageFormat.SelectedItem) OrElse IsNothing(cbSRS.SelectedItem) Then
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), MsgBoxStyle.Information, ConfigLoader.Config.AppName)
            Exit Sub
        End If

        Dim ActService As OGCMaps.Service = Nothing
        ' Services are indexed from 1 here, and the URL match ignores case.
        For i = 1 To ConfigLoader.Config.Services.Count
            If ConfigLoader.Config.Services.Item(i).URL.ToLower = CurConn.Url.ToLower Then
                ActService = ConfigLoader.Config.Services.Item(i)
                Exit For
            End If
        Next

        If Not IsNothing(CurMap) Then
            CurMap.Transparent = chkTransparent.Checked
            ' E.g. "image/png PNG" stores "image/png", and an SRS item ending in "/ EPSG:25830"
            ' stores "EPSG:25830".
            CurMap.ImageFormat = cbImageFormat.SelectedItem.ToString.Split(" ")(0)
            CurMap.SRS = cbSRS.SelectedItem.ToString.Split("/")(1).Trim

            If rbFull.Checked Then
                CurMap.MapMode = OGCMaps.MapMode.Full
            Else
                CurMap.MapMode = OGCMaps.MapMode.Tiled
            End If

            'Selected layers
            CurMap.Layers = New OGCMaps.Layers(ActService)
            For Each layerTag As String In selectedLayers
                Dim tagFields() As String = layerTag.Split("|")
                ' Tag fields are Name, Style, Title, Legend, Queryable; Add takes them as name,
                ' title, style, legend, queryable, hence the order 0, 2, 1, 3, 4.
                CurMap.Layers.Add(tagFields(0), tagFields(2), tagFields(1), tagFields(3), tagFields(4))
            Next

            ActService.Maps.Save()
            ConfigLoader.Config.LoadServices()

            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Depth-first walk that adds the Tag of every checked leaf in tree order, so the saved layers
    ''' follow the tree's order; the check state of group nodes is ignored.
    ''' </summary>
    Private Sub GetSelectedNodes(ByVal nodes As TreeNodeCollection, ByRef list As List(Of String))
        For Each node As TreeNode In nodes
            If node.Nodes.Count > 0 Then
                GetSelectedNodes(node.Nodes, list)
            Else
                If node.Checked Then
                    list.Add(node.Tag)
                End If
            End If
        Next
    End Sub
End Class
