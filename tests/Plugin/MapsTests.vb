Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports CadApp = ZwSoft.ZwCAD.ApplicationServices.Application
Imports Config = ConfigLoader.Config

''' <summary>
''' Maps ▸ Add WMS, Add WMTS, Edit and Remove, through the forms as the palette opens them, against the stand-in
''' server; what they write is read back from the settings file.
''' </summary>
Public Class MapsTests
    Private Const Wms As String = "http://127.0.0.1:8765/wms"

    ''' <summary>
    ''' Walks the Add WMS wizard from a typed URL to a saved map. Page one fetches the capabilities,
    ''' and page two picks a layer, a name, an SRS and tiled mode. The checks then reload the
    ''' settings file, so they test what was written rather than what the objects in memory hold.
    ''' </summary>
    <Fact>
    Public Sub AddWmsRegistersTheServiceAndSavesTheActiveMap()
        WithSettings(Sub()
                         Dim w = Open(Of G_Irudia.Asistant)("mnuAdd_Click")
                         w.cbWMS.SelectedIndex = -1 ' a URL typed in, as a user clears the box and types
                         w.cbWMS.Text = Wms & "?"
                         ' The capability labels and the layer tree are checked straight after
                         ' this click with no wait, so connecting on page one finishes before the
                         ' handler returns.
                         PluginHost.Click(w, "btNext1_Click")
                         Assert.Equal({"1.3.0", "G-Irudia stand-in WMS", "G-Irudia test services", "maps@example.org"},
                                      {w.lbVersion.Text, w.tbTitle.Text, w.lbOrg.Text, w.lbMail.Text})
                         ' The service's layers hang as children under the one root node, and the
                         ' child checked next is the second of them.
                         Assert.Equal({"Coordinate grid", "Places"}, w.tvLayersTree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                         w.tvLayersTree.Nodes(0).Nodes(1).Checked = True
                         w.tbMapName.Text = "Places test"
                         w.tbMapName.Focus() ' moving the focus inside the page keeps the checks
                         ' Index 2 of this service's SRS list is saved as EPSG:4326 in the checks
                         ' below, so the test relies on the order of that list.
                         w.cbSRS.SelectedIndex = 2
                         w.rbTiled.Checked = True
                         ' Next on page two saves the service and the map, makes the map active
                         ' and closes the wizard, as the disposed check confirms.
                         PluginHost.Click(w, "btNext2_Click")
                         Assert.True(w.IsDisposed)
                         ' Compared by prefix because the combo entry carries more text after the
                         ' map name.
                         Assert.StartsWith("Places test", PluginHost.Main.cbMapas.Text)
                         ' Reloading the services from the settings file drops the objects in
                         ' memory, so the checks that follow see only what was persisted,
                         ' including the "?" typed after the URL.
                         Config.LoadServices()
                         Assert.Equal(Wms & "?", Config.Services.ItemById(Config.ActServiceID).URL)
                         Dim map As OGCMaps.WMS = Config.ActMap
                         Assert.Equal({"Places test", "EPSG:4326", "image/png", "places"}, {map.Name, map.SRS, map.ImageFormat, map.Layers.Item(1).Name})
                         Assert.Equal(OGCMaps.MapMode.Tiled, map.MapMode)
                     End Sub)
    End Sub

    ''' <summary>
    ''' Three refusals in one wizard session. An address that does not answer leaves the service
    ''' count as it was. Next with no layer checked shows NoMapInfo. A name containing "/" shows
    ''' InvalidMapName and keeps the form open.
    ''' </summary>
    <Fact>
    Public Sub AddWmsRefusesMissingInfoABadNameAndAServiceThatDoesNotAnswer()
        WithSettings(Sub()
                         Dim w = Open(Of G_Irudia.Asistant)("mnuAdd_Click")
                         Dim count = Config.Services.Count
                         w.cbWMS.SelectedIndex = -1
                         ' Port 1 on the loopback address is expected to refuse the connection,
                         ' which leads to the ConnectionError box.
                         w.cbWMS.Text = "http://127.0.0.1:1/wms"
                         PluginHost.Click(w, "btnConnect_Click")
                         ' PluginHost.Boxes records the plugin's message boxes in the order they
                         ' were shown, so Last() is the newest.
                         Assert.Equal(Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), PluginHost.Boxes.Last())
                         Assert.Equal(count, Config.Services.Count)
                         ' The working URL is typed into the same wizard instance, so page one
                         ' connects again on the same form.
                         w.cbWMS.Text = Wms
                         PluginHost.Click(w, "btNext1_Click")
                         PluginHost.Click(w, "btNext2_Click")
                         Assert.Equal(Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), PluginHost.Boxes.Last())
                         ' Checking the root node gets past the layer check, which leaves the map
                         ' name as the only thing that fails next.
                         w.tvLayersTree.Nodes(0).Checked = True
                         w.tbMapName.Text = "grid/places"
                         PluginHost.Click(w, "btNext2_Click")
                         ' The localized text is trimmed and compared by prefix, so only the start
                         ' of the shown message has to match.
                         Assert.StartsWith(Config.Lang.getText4Key("Asistant.ERROR.InvalidMapName").Trim(), PluginHost.Boxes.Last())
                         Assert.False(w.IsDisposed)
                         ' None of the refused attempts saved a map under id 3 of service 1.
                         Assert.Null(Config.Services.ItemById(1).Maps.ItemById(3))
                         ' Closed here on purpose; WithSettings would also close any plugin form
                         ' left open.
                         w.Close()
                     End Sub)
    End Sub

    ''' <summary>
    ''' The WMTS wizard opens with the test URL already in the box. Page one fills in the layer, the
    ''' name and the matrix set from the capabilities. Format index 1 is saved as image/jpeg.
    ''' </summary>
    <Fact>
    Public Sub AddWmtsSavesTheLayerFormatAndTileMatrixSet()
        WithSettings(Sub()
                         Dim w = Open(Of G_Irudia.WMTSAsistant)("mnuAddWMTS_Click")
                         Assert.Equal("http://127.0.0.1:8765/wmts", w.cbWMTS.Text)
                         PluginHost.Click(w, "btNext1_Click")
                         ' After connecting, the map name defaults to the layer name, and the SRS
                         ' box shows the service's tile matrix set.
                         Assert.Equal({"1.0.0", "G-Irudia stand-in WMTS", "grid", "UTM25830"}, {w.lbVersion.Text, w.tbTitle.Text, w.tbMapName.Text, w.cbSRS.Text})
                         w.cbImageFormat.SelectedIndex = 1
                         w.tbMapName.Text = "Grid test"
                         PluginHost.Click(w, "btNext2_Click")
                         Assert.StartsWith("Grid test", PluginHost.Main.cbMapas.Text)
                         Config.LoadServices()
                         ' Config.ActMap is cast to the kind of map the active service holds,
                         ' which here is WMTS.
                         Dim map As OGCMaps.WMTS = Config.ActMap
                         Assert.Equal({"Grid test", "grid", "image/jpeg", "UTM25830"}, {map.Name, map.LayerName, map.ImageFormat, map.SRS})
                     End Sub)
    End Sub

    ''' <summary>
    ''' Builds a map through the collection, draws the background, then edits the map three times. A
    ''' change of layers and transparency must delete the map's tile folder and redraw. With the
    ''' background cleared, an edit places nothing until the next request. An SRS the service does
    ''' not list blocks saving.
    ''' </summary>
    <Fact>
    Public Sub EditWmsSavesTheMapClearsItsCacheAndRedrawsTheBackground()
        WithSettings(Sub()
                         ' WMSMaps.Add returns the new map's id, and AddMap saves and activates it
                         ' so the Edit menu opens this map.
                         Dim id = AddMap(CType(Config.Services.ItemById(1).Maps, OGCMaps.WMSMaps).Add("Edit test", 1, False, "image/png", "EPSG:25830", OGCMaps.MapMode.Tiled), 1)
                         CType(Config.Services.ItemById(1).Maps.ItemById(id), OGCMaps.WMS).Layers.Add("places", "Places", "default", "", True)
                         ' Zooming first fixes the view that CurrentView captures and that Drawn
                         ' later requires to be covered by images.
                         G_Irudia.Zooming.ZoomWindow(420000, 4420000, 460000, 4450000)
                         Dim v = PluginHost.CurrentView()
                         ' The background is drawn asynchronously, hence WaitFor; Date.MinValue
                         ' accepts images of any age.
                         Host.RunCommand("G-Irudia-GetBG")
                         Try
                             Assert.True(PluginHost.WaitFor(Function() Drawn(v, Date.MinValue)))
                             ' A map's tiles sit under TempPath in a folder named
                             ' "mapId@serviceId". A file written there shows whether the edit
                             ' emptied the folder.
                             Dim marker = Config.TempPath & id & "@1" & Path.DirectorySeparatorChar & "marker"
                             IO.File.WriteAllText(marker, "")
                             Dim e = Open(Of G_Irudia.MapEditor)("mnuEdit_Click")
                             ' Unlike the locked maps in the next test, a map added by the test is
                             ' editable, so Save is enabled.
                             Assert.True(e.btNext2.Enabled)
                             ' The format box shows the MIME type followed by more text after a
                             ' space, so only its first word is compared.
                             Assert.Equal({"Edit test", "image/png"}, {e.tbMapName.Text, e.cbImageFormat.Text.Split(" "c)(0)})
                             e.tvLayersTree.Nodes(0).Nodes(0).Checked = True
                             e.chkTransparent.Checked = True
                             ' Taken before the click, so tiles written by the redraw that the
                             ' edit starts pass the time check.
                             Dim edited = Date.Now
                             PluginHost.Click(e, "btNext2_Click")
                             ' Every tile of the view placed, each downloaded after the edit.
                             Assert.True(PluginHost.WaitFor(Function() Drawn(v, edited)))
                             Assert.False(IO.File.Exists(marker))
                             Config.LoadServices()
                             Dim map As OGCMaps.WMS = Config.ActMap
                             Assert.True(map.Transparent)
                             Assert.Equal("EPSG:25830", map.SRS)
                             ' Both layers are saved: grid, checked in the editor, and places,
                             ' added before the edit.
                             Assert.Equal({"grid", "places"}, map.Layers.GetNamesAsList())
                             ' With no background shown, the next request draws the edited map too.
                             Host.RunCommand("G-Irudia-ClearBG")
                             e = Open(Of G_Irudia.MapEditor)("mnuEdit_Click")
                             ' The second child layer is unchecked, so the redraw below has to
                             ' come from a map saved with one layer fewer.
                             e.tvLayersTree.Nodes(0).Nodes(1).Checked = False
                             edited = Date.Now
                             PluginHost.Click(e, "btNext2_Click")
                             ' With no background shown, saving the edit must not place any images
                             ' by itself.
                             Assert.Empty(Images())
                             Host.RunCommand("G-Irudia-GetBG")
                             Assert.True(PluginHost.WaitFor(Function() Drawn(v, edited)))
                             ' An SRS the service does not offer is not saved until one is chosen.
                             CType(Config.ActMap, OGCMaps.WMS).SRS = "EPSG:3857"
                             e = Open(Of G_Irudia.MapEditor)("mnuEdit_Click")
                             PluginHost.Click(e, "btNext2_Click")
                             Assert.Equal(Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), PluginHost.Boxes.Last())
                             ' Index 0 of this service's list is EPSG:25830, as the reload below
                             ' confirms.
                             e.cbSRS.SelectedIndex = 0
                             PluginHost.Click(e, "btNext2_Click")
                             Config.LoadServices()
                             Assert.Equal("EPSG:25830", Config.ActMap.SRS)
                         Finally
                             ' Clearing in Finally removes the images from the drawing, so later
                             ' tests start with no background.
                             Host.RunCommand("G-Irudia-ClearBG")
                         End Try
                     End Sub)
    End Sub

    ''' <summary>
    ''' Map 1 of service 1 and map 1 of service 2 are locked. The editor of each kind opens with
    ''' Save disabled and shows the lockedmap box. A new WMTS map then saves a changed format. One
    ''' whose layer, format and matrix set the service lacks is saved with the service's first
    ''' choices.
    ''' </summary>
    <Fact>
    Public Sub EditShowsLockedMapsLockedAndWmtsSavesFormatAndMatrixSet()
        WithSettings(Sub()
                         For Each s In {1, 2}
                             Config.ActServiceID = s
                             Config.ActMapID = 1
                             ' The box count is taken before the click, so the locked message is
                             ' read at that index even if more boxes follow.
                             Dim boxes = PluginHost.Boxes.Count
                             PluginHost.Click(PluginHost.Main, "mnuEdit_Click")
                             ' The newest open form is the editor the click created, and its type
                             ' depends on the kind of service.
                             Dim f As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form).Last()
                             Assert.Equal(If(s = 1, "MapEditor", "WMTSMapEditor"), f.GetType().Name)
                             Assert.False(If(s = 1, CType(f, G_Irudia.MapEditor).btNext2, CType(f, G_Irudia.WMTSMapEditor).btNext2).Enabled)
                             Assert.Equal(Config.Lang.getText4Key("main.mapsmenu.lockedmap"), PluginHost.Boxes(boxes))
                             f.Close()
                         Next
                         ' WMTSMaps.Add takes the service object itself, where WMSMaps.Add takes a
                         ' service id.
                         AddMap(CType(Config.Services.ItemById(2).Maps, OGCMaps.WMTSMaps).Add("Wmts edit", Config.Services.ItemById(2), "grid", "image/png", "UTM25830"), 2)
                         Dim e = Open(Of G_Irudia.WMTSMapEditor)("mnuEdit_Click")
                         Assert.Equal({"Wmts edit", "UTM25830"}, {e.tbMapName.Text, e.cbSRS.Text})
                         e.cbImageFormat.SelectedIndex = 1
                         PluginHost.Click(e, "btNext2_Click")
                         Config.LoadServices()
                         Assert.Equal("image/jpeg", CType(Config.ActMap, OGCMaps.WMTS).ImageFormat)
                         ' A layer, format and matrix set the service does not offer give way to its first ones.
                         AddMap(CType(Config.Services.ItemById(2).Maps, OGCMaps.WMTSMaps).Add("Wmts gone", Config.Services.ItemById(2), "none", "image/tiff", "NONE"), 2)
                         e = Open(Of G_Irudia.WMTSMapEditor)("mnuEdit_Click")
                         ' Saving without touching any field is enough to replace the values the
                         ' service does not offer.
                         PluginHost.Click(e, "btNext2_Click")
                         Config.LoadServices()
                         Assert.Equal({"image/png", "UTM25830"}, {CType(Config.ActMap, OGCMaps.WMTS).ImageFormat, Config.ActMap.SRS})
                     End Sub)
    End Sub

    ''' <summary>
    ''' A locked map only shows the lockedmap box. A tiled map is then added and drawn, and after
    ''' the Yes answer it leaves the combo and the file. The active ids move to the combo's first
    ''' entry. The next map added reuses the freed id and draws from tiles written after the
    ''' removal.
    ''' </summary>
    <Fact>
    Public Sub RemoveRefusesALockedMapAndAfterYesDropsTheMapAndItsTiles()
        WithSettings(Sub()
                         ' The box count is recorded first, so the locked message is read at its
                         ' own index.
                         Dim main = PluginHost.Main, boxes = PluginHost.Boxes.Count
                         Config.ActServiceID = 1
                         Config.ActMapID = 1
                         PluginHost.Click(main, "mnuRemove_Click")
                         Assert.Equal(Config.Lang.getText4Key("main.mapsmenu.lockedmap"), PluginHost.Boxes(boxes))
                         ' The combo item count is compared before and after: adding a map brings
                         ' one more entry, and removing it one less.
                         Dim items = main.cbMapas.Items.Count
                         Dim id = AddTiledMap("Remove test", "grid")
                         Assert.Equal(items + 1, main.cbMapas.Items.Count)
                         G_Irudia.Zooming.ZoomWindow(420000, 4420000, 460000, 4450000)
                         Dim v = PluginHost.CurrentView()
                         Host.RunCommand("G-Irudia-GetBG")
                         Try
                             Assert.True(PluginHost.WaitFor(Function() Drawn(v, Date.MinValue)))
                             Dim removed = Date.Now
                             PluginHost.Click(main, "mnuRemove_Click") ' the question gets PluginHost.Answer, Yes
                             Assert.Equal(Config.Lang.getText4Key("main.mapsmenu.remove.msg"), PluginHost.Boxes.Last())
                             Assert.Equal(items, main.cbMapas.Items.Count)
                             ' After the removal the combo selects its first entry, and that entry
                             ' becomes the active map, whose "|map@service" suffix the next check
                             ' reads.
                             Assert.Equal(0, main.cbMapas.SelectedIndex)
                             Assert.EndsWith("|" & Config.ActMapID & "@" & Config.ActServiceID, CStr(main.cbMapas.Items(0)))
                             ' The active ids are checked in the raw text of the settings file, as
                             ' two attributes written next to each other in this order.
                             Assert.Contains("activeService=""" & Config.ActServiceID & """ activeMap=""" & Config.ActMapID & """", IO.File.ReadAllText(Config.getMyPath() & "G-Irudia.config"))
                             Config.LoadServices()
                             Assert.Null(Config.Services.ItemById(1).Maps.ItemById(id))
                             ' A map added next takes the removed one's id, and gets tiles of its own.
                             Assert.Equal(id, AddTiledMap("Places test", "places"))
                             Host.RunCommand("G-Irudia-GetBG")
                             Assert.True(PluginHost.WaitFor(Function() Drawn(v, removed)))
                         Finally
                             Host.RunCommand("G-Irudia-ClearBG")
                         End Try
                     End Sub)
    End Sub

    ''' <summary>
    ''' Adds a tiled PNG map in EPSG:25830 with one visible layer to service 1, then saves and
    ''' activates it through AddMap. Returns the new id.
    ''' </summary>
    Private Shared Function AddTiledMap(name As String, layer As String) As Integer
        Dim id = CType(Config.Services.ItemById(1).Maps, OGCMaps.WMSMaps).Add(name, 1, False, "image/png", "EPSG:25830", OGCMaps.MapMode.Tiled)
        CType(Config.Services.ItemById(1).Maps.ItemById(id), OGCMaps.WMS).Layers.Add(layer, layer, "default", "", True)
        Return AddMap(id, 1)
    End Function

    ''' <summary>The view lies wholly on images whose files were written since the time given.</summary>
    Private Shared Function Drawn(view As Double(), since As Date) As Boolean
        ' Both conditions are needed. Coverage alone would pass on tiles left from before, and the
        ' time check alone passes on an empty drawing, since All is true when there are no images.
        Return BackgroundTests.Covered(view) AndAlso Images().All(Function(i) IO.File.GetLastWriteTime(BackgroundTests.FileOf(i)) >= since)
    End Function

    ''' <summary>Saves a map just added to a service's maps and makes it the active one.</summary>
    Private Shared Function AddMap(id As Integer, service As Integer) As Integer
        ' The whole collection is written to the settings file. loadMapCombo then rebuilds the
        ' palette list with the new map active.
        Config.Services.Save()
        Config.ActServiceID = service
        Config.ActMapID = id
        PluginHost.Main.loadMapCombo()
        Return id
    End Function

    ''' <summary>Clicks a Maps menu item of the palette and returns the form it opened.</summary>
    Private Shared Function Open(Of T As Form)(handler As String) As T
        PluginHost.Click(PluginHost.Main, handler)
        ' Last() takes the newest form of the type, in case an earlier one of the same type is
        ' still open.
        Return System.Windows.Forms.Application.OpenForms.OfType(Of T)().Last()
    End Function

    Private Shared Function Images() As List(Of RasterImage)
        ' Only raster images in model space of the active drawing count as background tiles.
        Return CadApp.DocumentManager.MdiActiveDocument.Database.Model.Entities.OfType(Of RasterImage).ToList()
    End Function

    ''' <summary>Runs the steps on the UI thread, then puts back the settings file, the services and the active map.</summary>
    Private Shared Sub WithSettings(steps As Action)
        ' The settings text is read before the steps run, so it can be written back exactly as it
        ' was.
        Dim file = Config.getMyPath() & "G-Irudia.config", text = IO.File.ReadAllText(file)
        PluginHost.Run(Sub()
                           ' Kept in memory and set again after the reload, which overrides
                           ' whatever the reloaded file marks as active.
                           Dim saved = {Config.ActServiceID, Config.ActMapID}
                           Try
                               steps()
                           Finally
                               ' Only forms from the plugin's assembly are closed, so the host's
                               ' own forms stay open. ToList copies the list first, because
                               ' closing a form changes OpenForms.
                               For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Assembly Is GetType(G_Irudia.GMain).Assembly).ToList() : f.Close() : Next
                               IO.File.WriteAllText(file, text)
                               Config.LoadServices()
                               Config.ActServiceID = saved(0)
                               Config.ActMapID = saved(1)
                               PluginHost.Main.loadMapCombo()
                           End Try
                       End Sub)
    End Sub
End Class
