''' <summary>
''' Edits one saved WMTS map of a configured service, found by service and map IDs through the
''' shared configuration. The constructor loads the service's layers into a list. Each layer
''' selection refills the image format and tile matrix lists from the connection, preselecting the
''' values already stored on the map. The Next button writes the chosen format and matrix back onto
''' the map, saves the service's maps, reloads the services and closes with OK. A locked map gets
''' its name, format, matrix and Next controls disabled, so it can only be viewed or cancelled.
''' </summary>
Public Class WMTSMapEditor



    Private UpdatingNodes As Boolean = False
    Private CurConn As OGCConnections.WMTSServiceInfo = Nothing
    Private CurService As OGCMaps.Service
    Private CurMap As OGCMaps.WMTS
    ''' <summary>
    ''' Copied from the map in the constructor; only the enabled state of the controls depends on
    ''' it.
    ''' </summary>
    Private Locked As Boolean = False

    Private Sub MapEditor_Load(sender As Object, e As EventArgs)

    End Sub


    Sub New(ByVal ServiceID As Integer, ByVal MapID As Integer)
        InitializeComponent()


        CurConn = ConfigLoader.Config.getConnection(ServiceID, OGCMaps.MapType.WMTS)

        CurService = ConfigLoader.Config.Services.ItemById(ServiceID)
        CurMap = CurService.Maps.ItemById(MapID)

        ' CurConn and CurMap must be set first, since each layer is matched against
        ' CurMap.LayerName and setting the list's index raises the selection handler that fills
        ' the format and matrix lists.
        loadLayers()
        ' Assigned after loadLayers so the stored name replaces whatever the selection handler
        ' wrote into the box.
        tbMapName.Text = CurMap.Name

        'languaje
        Me.Text = ConfigLoader.Config.Lang.getText4Key("Editor")
        ConfigLoader.Config.Lang.setTexts(Me, Nothing)

        'Check locked maps
        Me.Locked = CurMap.Locked
        If Me.Locked Then
            tbMapName.Enabled = False
            cbImageFormat.Enabled = False
            cbSRS.Enabled = False
            btNext2.Enabled = False
            MsgBox(ConfigLoader.Config.Lang.getText4Key("main.mapsmenu.lockedmap"))
        End If 'If Me.Locked

    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub loadLayers()
        Dim LayerSelectedIndex As Integer = -1

        Dim dtLayers As New DataTable()
        dtLayers.Columns.Add("layer", GetType(String))

        For Each layer In CurConn.GetLayers
            Dim r As DataRow = dtLayers.NewRow
            r("layer") = layer
            dtLayers.Rows.Add(r)
            ' The match ignores case, and a later match overwrites an earlier one: with layers
            ' "roads" and "Roads" and a stored "roads", index 1 is chosen.
            If layer.Equals(Me.CurMap.LayerName, StringComparison.InvariantCultureIgnoreCase) Then
                LayerSelectedIndex = dtLayers.Rows.Count - 1
            End If
        Next

        rblLayersList.DataSource = dtLayers
        rblLayersList.DisplayMember = "layer"
        rblLayersList.SelectedIndex = -1

        ' When the saved layer is not among the service's layers, the first layer is selected.
        If LayerSelectedIndex > -1 Then
            rblLayersList.SelectedIndex = LayerSelectedIndex
        ElseIf rblLayersList.Items.Count > 0 Then
            rblLayersList.SelectedIndex = 0
        End If
    End Sub


    Private Sub rblLayersList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rblLayersList.SelectedIndexChanged

        If rblLayersList.SelectedIndex >= 0 Then
            ' The name follows the layer only while it is empty or still equals one of the
            ' service's layer names (a case-sensitive test). With the name "roads", choosing
            ' "rivers" renames it to "rivers", but a typed name such as "My map" is kept.
            If String.IsNullOrEmpty(tbMapName.Text) OrElse CurConn.GetLayers.Contains(tbMapName.Text) Then
                tbMapName.Text = CType(rblLayersList.SelectedValue, DataRowView)("layer")
            End If 'If String.IsNullOrEmpty(tbMapName.Text) OrElse CurConn.GetLayers.Contains(tbMapName.Text) Then

            'Image FOrmat
            Dim ImageFormatSelectedIndex As Integer = -1

            Dim dtFormats As New DataTable()
            dtFormats.Columns.Add("format", GetType(String))

            For Each layerFormat In CurConn.GetLayerFormats(CType(rblLayersList.SelectedValue, DataRowView)("layer"))
                Dim r As DataRow = dtFormats.NewRow
                r("format") = layerFormat
                dtFormats.Rows.Add(r)
                ' As with layers, the stored format is preselected if this layer offers it,
                ' otherwise the first format, and none if the list is empty.
                If layerFormat.Equals(Me.CurMap.ImageFormat, StringComparison.InvariantCultureIgnoreCase) Then
                    ImageFormatSelectedIndex = dtFormats.Rows.Count - 1
                End If
            Next

            cbImageFormat.DataSource = dtFormats
            cbImageFormat.DisplayMember = "format"
            cbImageFormat.SelectedIndex = -1
            If ImageFormatSelectedIndex > -1 Then
                cbImageFormat.SelectedIndex = ImageFormatSelectedIndex
            ElseIf cbImageFormat.Items.Count > 0 Then
                cbImageFormat.SelectedIndex = 0
            End If
            '--Image FOrmat

            'SRS
            Dim SRSSelectedIndex As Integer = -1

            Dim dtTileMatrixes As New DataTable()
            dtTileMatrixes.Columns.Add("matrix", GetType(String))

            For Each layerMatrix As String In CurConn.GetLayerTileMatrixes(CType(rblLayersList.SelectedValue, DataRowView)("layer"))
                Dim r As DataRow = dtTileMatrixes.NewRow
                r("matrix") = layerMatrix
                dtTileMatrixes.Rows.Add(r)
                ' The map's SRS is compared with the layer's tile matrix names, so the stored
                ' value is a matrix name.
                If layerMatrix.Equals(Me.CurMap.SRS, StringComparison.InvariantCultureIgnoreCase) Then
                    SRSSelectedIndex = dtTileMatrixes.Rows.Count - 1
                End If
            Next

            cbSRS.DataSource = dtTileMatrixes
            cbSRS.DisplayMember = "matrix"
            cbSRS.SelectedIndex = -1
            If SRSSelectedIndex > -1 Then
                cbSRS.SelectedIndex = SRSSelectedIndex
            ElseIf cbSRS.Items.Count > 0 Then
                cbSRS.SelectedIndex = 0
            End If
            '--SRS


        Else
            ' With no layer selected, neither list has anything to show.
            cbImageFormat.DataSource = Nothing
            cbSRS.DataSource = Nothing
        End If
    End Sub


    Private Sub btNext2_Click(sender As Object, e As EventArgs) Handles btNext2.Click
        If tbMapName.Text = "" Then
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), MsgBoxStyle.Information, ConfigLoader.Config.AppName)
        Else

            ' The service is found again by URL, ignoring case.
            Dim service As OGCMaps.Service = Nothing
            ' The collection is read from index 1 through Count, and the first service whose URL
            ' matches the connection's URL, ignoring case, is used.
            For s As Integer = 1 To ConfigLoader.Config.Services.Count
                If ConfigLoader.Config.Services.Item(s).URL.ToLower = Me.CurConn.URL.ToLower Then
                    service = ConfigLoader.Config.Services.Item(s)
                    Exit For
                End If
            Next 's

            If Not IsNothing(Me.CurMap) Then
                ' Only the format and matrix are copied onto the map here; the map is then saved
                ' through the matched service's map collection and the configuration reloads its
                ' services.
                Me.CurMap.ImageFormat = CType(cbImageFormat.SelectedValue, DataRowView)("format")
                Me.CurMap.SRS = CType(cbSRS.SelectedValue, DataRowView)("matrix")

                service.Maps.Save()
                ConfigLoader.Config.LoadServices()
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    'Gets a list of the tags of the checked leaf nodes in a treeview.
    Private Sub GetSelectedNodes(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByRef list As List(Of String))
        ' Nodes with children are only descended into and never added themselves, so tags come
        ' from checked leaves alone, in tree order.
        For Each layer As TreeNode In nodes
            If layer.Nodes.Count > 0 Then
                GetSelectedNodes(layer.Nodes, list)
            ElseIf layer.Checked Then
                list.Add(layer.Tag)
            End If
        Next
    End Sub


End Class
