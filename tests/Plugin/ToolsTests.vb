Imports System.Globalization
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.Geometry
Imports CadApp = ZwSoft.ZwCAD.ApplicationServices.Application
Imports Config = ConfigLoader.Config

''' <summary>
''' Tools ▸ Go to coordinates, Search, Identify and Get LIDAR height, through the palette's panels against the
''' stand-in server; points are typed at the CAD's prompt.
''' </summary>
Public Class ToolsTests
    ''' <summary>
    ''' View window as XMin, YMin, XMax, YMax that WithView zooms to before a test's steps run; the
    ''' Identify checks at the end of the file use smaller windows of their own.
    ''' </summary>
    Private Shared ReadOnly Spain As Double() = {100000, 3900000, 1100000, 4900000}

    <Fact>
    Public Sub GoToCoordinatesCentresTheViewOnALonLatPointInTheMapsSrs()
        WithView(1, 1, Spain, Sub()
                                  Dim m = PluginHost.Main, g = m.GoToCoords1
                                  PluginHost.Click(m, "mnuGoToCoordinates_Click")
                                  ' The third SRS entry: the typed X and Y below are a longitude
                                  ' and latitude, which OK converts into the active map's SRS.
                                  g.cbSRS.SelectedIndex = 2
                                  g.tbX.Text = "-3.7038"
                                  g.tbY.Text = "40.4168"
                                  ' The view size is read before OK so that the later check can
                                  ' show that going to a point only recentres the view and keeps
                                  ' the zoom, to three decimals.
                                  Dim size As Double = CadApp.GetSystemVariable("VIEWSIZE")
                                  PluginHost.Click(g, "btOK_Click")
                                  ' The point in EPSG:25830 (UTM 30N), the active map's SRS.
                                  Dim c As Point3d = CadApp.GetSystemVariable("VIEWCTR")
                                  ' A window of one unit around each expected coordinate allows
                                  ' for rounding in the projection.
                                  Assert.InRange(c.X, 440289.96, 440290.96)
                                  Assert.InRange(c.Y, 4474256.88, 4474257.88)
                                  Assert.Equal(size, CDbl(CadApp.GetSystemVariable("VIEWSIZE")), 3)
                                  Assert.True(m.pnlMaps.Visible)
                              End Sub)
    End Sub

    <Fact>
    Public Sub SearchFillsLevelByLevelAndZoomsToTheChosenPlace()
        WithView(1, 1, Spain, Sub()
                                  Dim m = PluginHost.Main, s = m.CtlSearches1
                                  ' The Search menu's second drop-down item opens the searches
                                  ' panel with its first level already filled and its second level
                                  ' empty.
                                  m.mnuSearch.DropDownItems(1).PerformClick()
                                  Dim cb1 As ComboBox = s.Panel1.Controls("cb1"), cb2 As ComboBox = s.Panel1.Controls("cb2")
                                  Assert.Equal({"Araba/Álava", "Bizkaia", "Gipuzkoa"}, cb1.Items.Cast(Of Object).Select(Function(i) i.ToString()))
                                  Assert.Empty(cb2.Items)
                                  ' Clicking OK before anything is chosen must raise the
                                  ' EmptyItems message; PluginHost's timer records the box text in
                                  ' Boxes and closes it.
                                  PluginHost.Click(s, "btOK_Click")
                                  Assert.Equal(Config.Lang.getText4Key("Search.ERROR.EmptyItems"), PluginHost.Boxes.Last())
                                  ' Choosing the second first-level entry fills the second level
                                  ' with the places under it.
                                  cb1.SelectedIndex = 1
                                  Assert.Equal({"Bilbao"}, cb2.Items.Cast(Of Object).Select(Function(i) i.ToString()))
                                  cb2.SelectedIndex = 0
                                  PluginHost.Click(s, "btOK_Click")
                                  ' Bilbao's box (500000, 4784000)-(510000, 4793000), whole in the view and filling it one way.
                                  Dim v = PluginHost.CurrentView()
                                  ' The view centre must be the middle of the box: (500000 +
                                  ' 510000) / 2 = 505000 and (4784000 + 4793000) / 2 = 4788500,
                                  ' rounded to three decimals to drop floating noise.
                                  Assert.Equal({505000.0, 4788500.0}, {Math.Round((v(0) + v(2)) / 2, 3), Math.Round((v(1) + v(3)) / 2, 3)})
                                  Assert.True(v(2) - v(0) >= 9999.999 AndAlso v(3) - v(1) >= 8999.999)
                                  ' The screen's aspect ratio decides which side is tight, so only
                                  ' one of the width (10000) or the height (9000) must match; the
                                  ' other is at least as large.
                                  Assert.True(Math.Abs(v(2) - v(0) - 10000) < 0.001 OrElse Math.Abs(v(3) - v(1) - 9000) < 0.001)
                                  Assert.True(m.pnlMaps.Visible)
                              End Sub)
    End Sub

    <Fact>
    Public Sub IdentifyShowsEachLayersFeaturePagedAndEndReturnsToTheMaps()
        WithView(1, 1, Spain, Sub()
                                  Dim m = PluginHost.Main, idm = m.CtlIdentificationsManager1
                                  m.mnuIdentify_Click(Nothing, Nothing)
                                  Assert.Equal({"Active map", "Places"}, idm.pnlAvailableIdentifications.Controls.OfType(Of RadioButton).Select(Function(r) r.Text.Trim()))
                                  ' Host.Answer queues replies to the CAD's prompts: first the
                                  ' point to identify, then ^C to cancel the prompt for a further
                                  ' point so the identification ends.
                                  Host.Answer("512345,4487654")
                                  Host.Answer("^C") ' the next point, asked for after the result
                                  Dim b = IdentButton("activemap")
                                  b.Checked = True
                                  ' WaitFor pumps the UI until the radio button unchecks itself,
                                  ' which marks the end of the identification; after 15 seconds it
                                  ' returns False and the assertion fails.
                                  Assert.True(PluginHost.WaitFor(Function() Not b.Checked))
                                  ' Single also checks that exactly one result window is open.
                                  Dim w = System.Windows.Forms.Application.OpenForms.OfType(Of G_Irudia.featureInfoResponse)().Single()
                                  ' lbTot counts the result pages, one per layer that returned a
                                  ' feature.
                                  Assert.Equal({"Coordinate grid", "2"}, {w.tbTableName.Text, w.lbTot.Text})
                                  Assert.Equal({"minx", "miny", "maxx", "maxy"}, Cells(w, True))
                                  ' The grid cell holding the point: 512345 lies between 500000
                                  ' and 1000000, and 4487654 between 4000000 and 4500000.
                                  Assert.Equal({"500000", "4000000", "1000000", "4500000"}, Cells(w, False))
                                  PluginHost.Click(w, "btNext_Click")
                                  Assert.Equal("Places", w.tbTableName.Text)
                                  Assert.Equal({"Name", "x", "y", "Height (m)"}, Cells(w, True))
                                  Dim h = GIrudiaServices.Terrain.Ground(500000, 4500000).ToString("0.0", CultureInfo.InvariantCulture)
                                  Assert.Equal({"P500-4500", "500000", "4500000", h}, Cells(w, False))
                                  ' Finish must dispose of the result window and bring the maps
                                  ' panel back.
                                  PluginHost.Click(idm, "btFinish_Click")
                                  Assert.True(w.IsDisposed)
                                  Assert.True(m.pnlMaps.Visible)
                              End Sub)
    End Sub

    <Fact>
    Public Sub IdentifyReportsAMapItCannotQueryAPointWithoutFeaturesAndARefusedRequest()
        ' Service 2, map 1 is a map that the first assertions expect to be refused as not
        ' queryable.
        WithView(2, 1, Spain, Sub()
                                  PluginHost.Main.mnuIdentify_Click(Nothing, Nothing)
                                  IdentButton("activemap").Checked = True
                                  Assert.Equal(Config.Lang.getText4Key("FeatureInfo.ERROR.MapNotQueryable"), PluginHost.Boxes.Last())
                                  ' After the refusal the button unchecks itself, so it can be
                                  ' chosen again.
                                  Assert.False(IdentButton("activemap").Checked)
                                  ' An identification with its own service still answers, titled by its layer's name.
                                  Host.Answer("512345,4487654")
                                  Host.Answer("^C")
                                  Dim b = IdentButton("places")
                                  b.Checked = True
                                  Assert.True(PluginHost.WaitFor(Function() Not b.Checked))
                                  ' The title is the lowercase layer name, unlike the "Places"
                                  ' page that the active map's query shows.
                                  Assert.Equal("places", System.Windows.Forms.Application.OpenForms.OfType(Of G_Irudia.featureInfoResponse)().Single().tbTableName.Text)
                                  PluginHost.Click(PluginHost.Main.CtlIdentificationsManager1, "btFinish_Click")
                              End Sub)
        ' No place lies in the first view; the second point lies outside the second view, which the service refuses.
        For Each c In {({520000, 4510000, 521000, 4511000, "520500,4510500", "FeatureInfo.NoResults"}),
                       ({449500, 4449500, 450500, 4450500, "300000,4450000", "FeatureInfo.ERROR.QueryError"})}
            WithView(1, 1, {CDbl(c(0)), CDbl(c(1)), CDbl(c(2)), CDbl(c(3))}, Sub()
                                                                               Dim idm = PluginHost.Main.CtlIdentificationsManager1
                                                                               PluginHost.Main.mnuIdentify_Click(Nothing, Nothing)
                                                                               ' The box count taken before the request lets
                                                                               ' WaitFor detect the new message, whichever one
                                                                               ' arrives.
                                                                               Dim n = PluginHost.Boxes.Count
                                                                               Host.Answer(CStr(c(4)))
                                                                               IdentButton("places").Checked = True
                                                                               Assert.True(PluginHost.WaitFor(Function() PluginHost.Boxes.Count > n))
                                                                               Assert.Equal(Config.Lang.getText4Key(CStr(c(5))), PluginHost.Boxes.Last())
                                                                               ' After an error the identification list must be
                                                                               ' usable again and the busy label hidden.
                                                                               Assert.True(idm.pnlAvailableIdentifications.Enabled)
                                                                               Assert.False(idm.lbIdentifying.Visible)
                                                                               PluginHost.Click(idm, "btFinish_Click")
                                                                           End Sub)
        Next
    End Sub

    <Fact>
    Public Sub LidarGivesTheHeightOfATypedPointForEachModelAndRefusesMissingOrTextCoordinates()
        PluginHost.Run(Sub()
                           Dim m = PluginHost.Main, l = m.LidarControl1
                           PluginHost.Click(m, "GetLidarHeightToolStripMenuItem_Click")
                           Try
                               ' The year list and the two height types are filled when the panel
                               ' opens.
                               Assert.Equal({"2016", "2010"}, l.dupYear.Items.Cast(Of String))
                               Assert.Equal(2, l.cbTipoCota.Items.Count)
                               ' SRS index 0 takes the typed values as projected coordinates, so
                               ' they match the terrain functions' arguments directly.
                               l.cbSRS.SelectedIndex = 0
                               l.tbX.Text = "523456.5"
                               l.tbY.Text = "4512345.5"
                               PluginHost.Click(l, "btOK_Click")
                               ' The expected height is formatted with two decimals in the
                               ' invariant culture, as the result box shows it.
                               Assert.Equal(GIrudiaServices.Terrain.Ground(523456.5, 4512345.5).ToString("0.00", CultureInfo.InvariantCulture), l.tbCota.Text)
                               ' Switching to the other model recomputes the height at once,
                               ' without another OK.
                               l.rbVuelo.Checked = True
                               Assert.Equal(GIrudiaServices.Terrain.Surface(523456.5, 4512345.5).ToString("0.00", CultureInfo.InvariantCulture), l.tbCota.Text)
                               ' An empty coordinate and a non-numeric one must give the two
                               ' different LIDAR error messages.
                               l.tbY.Text = ""
                               PluginHost.Click(l, "btOK_Click")
                               Assert.Equal(Config.Lang.getText4Key("LIDAR.ERROR.EmptyNumbers"), PluginHost.Boxes.Last())
                               l.tbY.Text = "north"
                               PluginHost.Click(l, "btOK_Click")
                               Assert.Equal(Config.Lang.getText4Key("LIDAR.ERROR.NoNumbers"), PluginHost.Boxes.Last())
                           Finally
                               ' The panel is reset even on failure, so later tests start from the
                               ' ground model with empty fields and a closed panel.
                               l.rbSuelo.Checked = True
                               l.tbX.Text = ""
                               l.tbY.Text = ""
                               PluginHost.Click(l, "btCancel_Click")
                           End Try
                       End Sub)
    End Sub

    ''' <summary>Runs the steps on the UI thread with this active map and view; then restores both.</summary>
    Private Shared Sub WithView(service As Integer, map As Integer, box As Double(), steps As Action)
        PluginHost.Run(Sub()
                           ' The active service, the map and the view are saved before any change,
                           ' because Config and the CAD are shared by every test.
                           Dim saved = {Config.ActServiceID, Config.ActMapID}, view = PluginHost.CurrentView()
                           Config.ActServiceID = service
                           Config.ActMapID = map
                           ' Zoom to the requested box so that views and points in the steps have
                           ' a known starting window.
                           G_Irudia.Zooming.ZoomWindow(box(0), box(1), box(2), box(3))
                           Try
                               steps()
                           Finally
                               ' Restored in Finally so that a failing test leaves the next one
                               ' the same map and view.
                               Config.ActServiceID = saved(0)
                               Config.ActMapID = saved(1)
                               G_Irudia.Zooming.ZoomWindow(view(0), view(1), view(2), view(3))
                           End Try
                       End Sub)
    End Sub

    ''' <summary>
    ''' The radio button whose Tag is the IdentifyInfo with this ID; First throws when no such
    ''' identification is listed.
    ''' </summary>
    Private Shared Function IdentButton(id As String) As RadioButton
        Return PluginHost.Main.CtlIdentificationsManager1.pnlAvailableIdentifications.Controls.OfType(Of RadioButton).First(Function(b) CType(b.Tag, G_Irudia.IdentifyInfo).ID = id)
    End Function

    ''' <summary>The column headers, or the first row, of the result page shown.</summary>
    Private Shared Function Cells(w As G_Irudia.featureInfoResponse, headers As Boolean) As String()
        ' Headers give the grid's column titles; otherwise the first row's values are returned as
        ' strings, in column order.
        If headers Then Return w.dgInfo.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText).ToArray()
        Return w.dgInfo.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray()
    End Function
End Class
