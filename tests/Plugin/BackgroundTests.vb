Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.Geometry
Imports CadApp = ZwSoft.ZwCAD.ApplicationServices.Application
Imports Config = ConfigLoader.Config

''' <summary>
''' Background maps in the drawing: the commands and the palette of the plug-in in the stand-in CAD, against the
''' stand-in server (WMS layers over Spain, box 100000,3900000 - 1100000,4900000 in EPSG:25830).
''' </summary>
Public Class BackgroundTests
    ''' <summary>
    ''' Used only by the last data row: that grid's top-left corner is (-M, M) and a level-0 tile
    ''' spans 2*M, so one tile covers the whole square from -M to M.
    ''' </summary>
    Private Const M As Double = 20037508.342789

    ''' <summary>
    ''' Per map: its tile grid's top-left corner and a tile's span in metres (WMS: per unit of scale, WMTS and TMS: at
    ''' level 0); span 0 is the WMS full image, one image for the view. A tile's file is named scale or level-column-row.
    ''' </summary>
    <Theory>
    <InlineData(1, 1, 0, 0, 0)>
    <InlineData(1, 2, 100000, 4900000, 256 * 0.00028)>
    <InlineData(2, 1, 0, 5000000, 256 * 2048)>
    <InlineData(3, 1, -M, M, 2 * M)>
    Public Sub RequestPlacesTheViewOnceBehindOtherObjects(service As Integer, map As Integer, left As Double, top As Double, span As Double)
        ' Auto request is off, so only the commands below draw. The rows cover service 1 as one
        ' full image (span 0) and as a tiled map whose 256-pixel tile spans 0.07168 m per unit of
        ' scale, and services 2 and 3 with level-0 spans of 524288 m and 2*M.
        WithMap(service, map, False,
                Sub()
                    Dim doc = CadApp.DocumentManager.MdiActiveDocument
                    ' An empty polyline is added before any image so that, after the first
                    ' request, the test can check that the images went in without moving it from
                    ' the end of model space.
                    Dim line As New Polyline
                    Using tr = doc.TransactionManager.StartTransaction()
                        CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(doc.Database), OpenMode.ForWrite), BlockTableRecord).AppendEntity(line)
                        tr.Commit()
                    End Using
                    Try
                        Dim v = View(420000, 4420000, 460000, 4450000)
                        Host.RunCommand("G-Irudia-GetBG")
                        ' WaitFor reports whether its condition became true in time; the view
                        ' counts as covered when every point of Covered's 5 x 5 grid lies on some
                        ' image.
                        Assert.True(PluginHost.WaitFor(Function() Covered(v)))
                        Dim first = Images()
                        For Each img In first
                            Dim file = FileOf(img)
                            Assert.True(IO.File.Exists(file) AndAlso file.StartsWith(Config.TempPath), file)
                            If span = 0 Then
                                ' The full image must match the view as read back from the CAD,
                                ' not the window that was asked for.
                                Near(v, Corners(img))
                            Else
                                ' WMS tiles grow by one pixel a side; WMTS and TMS tiles halve at each level.
                                Dim n = Path.GetFileNameWithoutExtension(file).Split("-"c).Select(Function(s) CDbl(s)).ToArray()
                                ' Example for the tiled WMS row: tile "25000-3-5" gives size
                                ' 0.07168 * 25000 = 1792 m and grow 1792 / 256 = 7 m, so X runs
                                ' from 100000 + 3*1792 - 7 = 105369 to 107175; rows count down
                                ' from the top, so row 5 spans top - 6*size to top - 5*size. At
                                ' level 3 of service 2, size is 524288 / 8 = 65536 m.
                                Dim size = If(service = 1, span * n(0), span / 2 ^ n(0)), grow = If(service = 1, size / 256, 0)
                                Near({left + n(1) * size - grow, top - (n(2) + 1) * size - grow, left + (n(1) + 1) * size + grow, top - n(2) * size + grow}, Corners(img))
                            End If
                        Next
                        ' The polyline must still be the model's last entity after the images were
                        ' inserted.
                        Assert.Same(line, doc.Database.Model.Entities.Last())

                        Host.RunCommand("G-Irudia-GetBG")
                        ' Asking again for the same view: a full image is replaced by a new one,
                        ' while tiles already drawn are kept, so the image count stays the same in
                        ' both cases.
                        If span = 0 Then Assert.True(PluginHost.WaitFor(Function() Not first.Contains(Images().Single())))
                        Assert.Equal(first.Count, Images().Count)
                        Assert.False(PluginHost.Main.lbUpdatingBG.Visible)

                        v = View(380000, 4390000, 500000, 4480000)
                        Host.RunCommand("G-Irudia-GetBG")
                        ' A wider view at another scale must be covered by new images only, with
                        ' none from the first request left.
                        Assert.True(PluginHost.WaitFor(Function() Covered(v) AndAlso Not Images().Any(AddressOf first.Contains)))
                    Finally
                        ' The polyline is removed even when an assertion fails, so it cannot carry
                        ' over into the next test.
                        doc.Database.Model.Entities.Remove(line)
                    End Try
                End Sub)
    End Sub

    <Fact>
    Public Sub InitialZoomsToTheMapAndRequests()
        WithMap(1, 1, False,
                Sub()
                    ' Starting far from the map means the full-map command has to move the view
                    ' itself.
                    View(0, 0, 100, 100)
                    Host.RunCommand("G-Irudia-GetFullBG")
                    Dim b = Config.getServiceBox(), box = {b.XMin, b.YMin, b.XMax, b.YMax}
                    Assert.True(PluginHost.WaitFor(Function() Covered(box)))
                    Dim v = PluginHost.CurrentView()
                    ' v holds XMin, YMin, XMax, YMax: the view's X centre and its height must
                    ' match the service box, while its width may differ with the screen's
                    ' proportions.
                    Near({(b.XMin + b.XMax) / 2, b.YMax - b.YMin}, {(v(0) + v(2)) / 2, v(3) - v(1)})
                    ' Exactly one image must exist, and its corners must match the service box.
                    Near(box, Corners(Images().Single()))
                End Sub)
    End Sub

    <Fact>
    Public Sub RemoveTakesTheImagesAwayAndStopsAutoRequest()
        WithMap(1, 2, True,
                Sub()
                    Dim v = View(420000, 4420000, 460000, 4450000)
                    Host.RunCommand("G-Irudia-GetBG")
                    Assert.True(PluginHost.WaitFor(Function() Covered(v)))
                    Host.RunCommand("G-Irudia-ClearBG")
                    ' ClearBG removes the images before it returns, so no wait is needed here.
                    Assert.Empty(Images())
                    Dim db = CadApp.DocumentManager.MdiActiveDocument.Database
                    Dim dict = CType(RasterImageDef.GetImageDictionary(db).Object, DBDictionary)
                    ' The image definitions whose dictionary keys start with AppName and _ must be
                    ' gone as well, not only the images.
                    Assert.DoesNotContain(dict.Cast(Of DictionaryEntry), Function(e) CStr(e.Key).StartsWith(Config.AppName & "_"))
                    View(500000, 4500000, 540000, 4530000)
                    ' After clearing, a new view must not bring images back: this 1500 ms wait is
                    ' expected to run out.
                    Assert.False(PluginHost.WaitFor(Function() Images().Any(), 1500))
                End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingAMapSavesItAndRedrawsTheBackground()
        WithMap(1, 1, Nothing,
                Sub()
                    Dim main = PluginHost.Main, before = main.cbMapas.SelectedIndex
                    Dim v = View(420000, 4420000, 460000, 4450000)
                    Host.RunCommand("G-Irudia-GetBG")
                    Assert.True(PluginHost.WaitFor(Function() Covered(v)))
                    Try
                        ' Selects the entry whose text ends in |1@2; the checks below tie it to
                        ' service 2.
                        main.cbMapas.SelectedIndex = main.cbMapas.Items.Cast(Of Object).ToList().FindIndex(Function(i) i.ToString().EndsWith("|1@2"))
                        Assert.Equal(Config.Services.ItemById(2).Name, main.lbService.Text)
                        ' The choice is saved to G-Irudia.config at once, as activeService="2".
                        Assert.Contains("activeService=""2""", File.ReadAllText(Config.getMyPath() & "G-Irudia.config"))
                        ' The background is redrawn from the new map, so every image file now
                        ' starts with TempPath followed by 1@2.
                        Assert.True(PluginHost.WaitFor(Function() Covered(v) AndAlso Images().All(Function(i) FileOf(i).StartsWith(Config.TempPath & "1@2"))))
                    Finally
                        Host.RunCommand("G-Irudia-ClearBG")
                        ' WithMap restores Config's IDs but not the combo box, so the combo's
                        ' selection is put back here.
                        main.cbMapas.SelectedIndex = before
                    End Try
                End Sub)
    End Sub

    <Fact>
    Public Sub AutoRequestFollowsTheViewOnceItSettles()
        WithMap(1, 1, True,
                Sub()
                    Dim v = View(420000, 4420000, 460000, 4450000)
                    Host.RunCommand("G-Irudia-GetBG")
                    Assert.True(PluginHost.WaitFor(Function() Covered(v)))
                    v = View(500000, 4500000, 540000, 4530000)
                    ' With auto request on, moving the view is enough; no command is run for the
                    ' second view.
                    Assert.True(PluginHost.WaitFor(Function() Covered(v)))
                End Sub)
    End Sub

    <Fact>
    Public Sub OutsideTheMapAndFailedDownloadsAreReported()
        WithMap(1, 1, False,
                Sub()
                    ' Only messages written after this offset are searched, so earlier output
                    ' cannot satisfy the checks.
                    Dim log = Host.Messages.Length
                    ' This window lies far outside the service box, so the request is refused with
                    ' a message instead of a download.
                    View(-3000000, -3000000, -2900000, -2900000)
                    Host.RunCommand("G-Irudia-GetBG")
                    Assert.Contains(Config.Lang.getText4Key("maps.ERROR.OutsideMapExtent"), Host.Messages.Substring(log))

                    ' An unknown layer: the server answers with an exception report, not an image.
                    Dim layer = CType(Config.ActMap, OGCMaps.WMS).Layers.Item(1), name = layer.Name
                    ' The second layer of the active WMS map gets a name the server does not know;
                    ' Finally restores the real name for later tests.
                    layer.Name = "none"
                    Try
                        View(420000, 4420000, 460000, 4450000)
                        Host.RunCommand("G-Irudia-GetBG")
                        ' The failure is reported as the getTile text followed by (-99).
                        Assert.True(PluginHost.WaitFor(Function() Host.Messages.Substring(log).Contains(Config.Lang.getText4Key("main.ERROR.getTile") & "(-99)")))
                        Assert.Empty(Images())
                    Finally
                        layer.Name = name
                    End Try
                End Sub)
    End Sub

    <Fact>
    Public Sub TilesTakeTheConfiguredScaleNearestTheView()
        WithMap(1, 2, False,
                Sub()
                    ' 846.67 units a pixel makes scale 3,000,000: nearer 2,500,000 than 5,000,000, the last one.
                    Dim s As Point2d = CadApp.GetSystemVariable("SCREENSIZE"), w = 846.67 * s.X
                    ' SCREENSIZE gives the viewport's size in pixels, so a window w units wide
                    ' yields 846.67 units a pixel, which at 0.00028 m a pixel is a scale of 846.67
                    ' / 0.00028 = 3,023,821; the window is one unit high, so its width sets the
                    ' zoom.
                    Dim v = View(600000 - w / 2, 4400000, 600000 + w / 2, 4400001)
                    Host.RunCommand("G-Irudia-GetBG")
                    Assert.True(PluginHost.WaitFor(Function() Covered(v)))
                    Assert.All(Images(), Sub(i) Assert.StartsWith("2500000-", Path.GetFileName(FileOf(i))))
                End Sub)
    End Sub

    ''' <summary>The same file placed twice: two images, each on a definition of its own.</summary>
    <Fact>
    Public Sub ImagesOfOneFileKeepTheirDefinitions()
        ' A 2 x 2 bitmap saved once in the temp path serves as the shared source file for both
        ' images.
        Dim file = Path.Combine(Config.TempPath, "twice.png")
        Using b As New Drawing.Bitmap(2, 2)
            b.Save(file)
        End Using
        WithMap(1, 1, False,
                Sub()
                    G_Irudia.RasterManager.InsertRaster(file, False, New Point3d(0, 0, 0), New Point3d(10, 10, 0))
                    G_Irudia.RasterManager.InsertRaster(file, False, New Point3d(20, 0, 0), New Point3d(30, 10, 0))
                    ' Distinct, non-erased definition objects are counted, so two images sharing a
                    ' single definition would give 1.
                    Assert.Equal(2, Images().Select(Function(i) i.ImageDefId.Object).Where(Function(d) d IsNot Nothing AndAlso Not d.IsErased).Distinct().Count())
                End Sub)
    End Sub

    <Fact>
    Public Sub QuitEmptiesTheCache()
        Dim file = Config.TempPath & "tile.png"
        ' Any file in the temp path must be deleted once quitting starts.
        IO.File.WriteAllText(file, "")
        PluginHost.Run(Sub() CadApp.RaiseQuitWillStart())
        Assert.False(IO.File.Exists(file))
    End Sub

    ''' <summary>Runs the steps with this active map and auto request (Nothing: as set); then removes the background and restores both.</summary>
    Private Shared Sub WithMap(service As Integer, map As Integer, autoRequest As Boolean?, steps As Action)
        PluginHost.Run(Sub()
                           ' Both IDs and the auto-request flag are saved first, so the Finally
                           ' block can restore them whatever the steps do.
                           Dim saved = {Config.ActServiceID, Config.ActMapID}, auto = Config.AutoRequest
                           Config.ActServiceID = service
                           Config.ActMapID = map
                           ' If with a Nullable: Nothing keeps the current setting, while True or
                           ' False overrides it.
                           Config.AutoRequest = If(autoRequest, auto)
                           Try
                               steps()
                           Finally
                               ' The background is cleared while the test's map is still active,
                               ' before the saved IDs are restored.
                               Host.RunCommand("G-Irudia-ClearBG")
                               Config.ActServiceID = saved(0)
                               Config.ActMapID = saved(1)
                               Config.AutoRequest = auto
                           End Try
                       End Sub)
    End Sub

    Private Shared Function Images() As List(Of RasterImage)
        Return CadApp.DocumentManager.MdiActiveDocument.Database.Model.Entities.OfType(Of RasterImage).ToList()
    End Function

    Friend Shared Function FileOf(img As RasterImage) As String
        Return CType(img.ImageDefId.Object, RasterImageDef).SourceFileName
    End Function

    ''' <summary>XMin, YMin, XMax, YMax.</summary>
    Private Shared Function Corners(img As RasterImage) As Double()
        Dim o = img.Orientation
        ' Width and height are read from Xaxis.X and Yaxis.Y, which holds only for images placed
        ' without rotation.
        Return {o.Origin.X, o.Origin.Y, o.Origin.X + o.Xaxis.X, o.Origin.Y + o.Yaxis.Y}
    End Function

    ''' <summary>Zooms with the plug-in's Zooming; returns the view as the CAD's system variables give it.</summary>
    Private Shared Function View(xMin As Double, yMin As Double, xMax As Double, yMax As Double) As Double()
        G_Irudia.Zooming.ZoomWindow(xMin, yMin, xMax, yMax)
        Return PluginHost.CurrentView()
    End Function

    ''' <summary>Every point of a 5 x 5 grid inside the box lies on an image.</summary>
    Friend Shared Function Covered(box As Double()) As Boolean
        Dim all = Images().Select(AddressOf Corners).ToList()
        For i = 0 To 4
            For j = 0 To 4
                ' The sample fractions 0.05, 0.275, 0.5, 0.725 and 0.95 keep clear of the edges;
                ' for X from 420000 to 460000 they give 422000, 431000, 440000, 449000 and 458000.
                Dim x = box(0) + (box(2) - box(0)) * (0.05 + 0.225 * i), y = box(1) + (box(3) - box(1)) * (0.05 + 0.225 * j)
                If Not all.Any(Function(c) c(0) <= x AndAlso x <= c(2) AndAlso c(1) <= y AndAlso y <= c(3)) Then Return False
            Next
        Next
        Return True
    End Function

    Private Shared Sub Near(expected As Double(), actual As Double())
        ' Every coordinate must agree within 0.01 unit; Zip stops at the shorter array, so any
        ' extra values are not compared.
        Assert.True(expected.Zip(actual, Function(a, b) Math.Abs(a - b) < 0.01).All(Function(ok) ok), String.Join(", ", expected) & " <> " & String.Join(", ", actual))
    End Sub
End Class
