Imports BruTile
Imports ConfigLoader
Imports Internationalization

' Config is one shared state read from one settings file, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Config and its services against the shipped settings file, restored after each test, and the stand-in server.</summary>
Public Class ConfigTests
    Implements IDisposable
    Private ReadOnly settings As String = Config.getMyPath() & "G-Irudia.config"
    Private ReadOnly backup As String = Path.GetTempFileName()

    Shared Sub New()
        PluginHost.StartServer()
    End Sub

    Public Sub New()
        File.Copy(settings, backup, True)
        Config.LoadConfig()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Copy(backup, settings, True)
        File.Delete(backup)
        Config.LoadConfig()
    End Sub

    <Fact>
    Public Sub SavesAndReloadsUserSettings()
        Config.ActServiceID = 2
        Config.ActMapID = 1
        Config.Lang = New Language("es")
        Config.UseProxy = True
        Config.ProxyServer = "proxy.example.org"
        Config.ProxyPort = "3128"
        Config.Save()
        Config.LoadConfig()
        Assert.Equal({2, 1}, {Config.ActServiceID, Config.ActMapID})
        Assert.Equal("es", Config.ActLang)
        Assert.True(Config.UseProxy)
        Assert.Equal("proxy.example.org:3128", Config.ProxyServer & ":" & Config.ProxyPort)
        Assert.Equal(3, Config.Services.Count)
    End Sub

    <Fact>
    Public Sub AddsSavesReloadsAndDeletesMap()
        Dim id As Integer = Config.Services.Add("Other", "Another WMS", "http://maps.example.org/wms?map=a", "WMS", "1.1.1")
        Config.Services.ItemById(id).UseProxy = True
        Config.Services.Save()
        Dim maps = CType(Config.Services.ItemById(id).Maps, OGCMaps.WMSMaps)
        Dim mapId As Integer = maps.Add("Roads", id, True, "image/jpeg", "EPSG:23030", OGCMaps.MapMode.FullMap)
        CType(maps.ItemById(mapId), OGCMaps.WMS).Layers.Add("roads", "Roads", "red", "http://maps.example.org/legend.png", False)
        maps.Save()
        Config.LoadServices()

        Dim svc As OGCMaps.Service = Config.Services.ItemByURL("HTTP://maps.example.org/wms?map=a")
        Assert.Equal(OGCMaps.MapType.WMS, svc.Type)
        Assert.Equal("127.0.0.1:8765", Config.Services.getProxyBypassList())
        Dim map = CType(svc.Maps.ItemById(mapId), OGCMaps.WMS)
        Assert.Equal(OGCMaps.MapMode.Image, map.MapMode)
        Assert.Equal({"roads"}, map.Layers.GetNamesAsList())
        Assert.Empty(map.Layers.GetNamesAsListForFeatureInfo())
        Assert.False(map.Locked)
        Assert.Contains(mapId & "@" & id, Config.Services.getAllMapsAsDataSet().Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("id"))))

        svc.Maps.DeleteById(mapId)
        Config.LoadServices()
        Assert.Null(Config.Services.ItemById(id).Maps.ItemById(mapId))
    End Sub

    <Fact>
    Public Sub WmtsMapGivesTileUrlsOfALevel()
        Config.ActServiceID = 2
        Config.ActMapID = 1
        Dim source = CType(Config.ActMap, OGCMaps.WMTS).tileSource
        Dim level As String = Utilities.GetNearestLevel(source.Schema.Resolutions, 60)
        Dim tile As TileInfo = source.Schema.GetTileInfos(New Extent(500000, 4700000, 520000, 4720000), level).First()
        Assert.Equal("http://127.0.0.1:8765/wmts/UTM25830/5/17/30.png", source.GetUri(tile).AbsoluteUri)
        Assert.Equal({491520.0, 4721472}, {Math.Round(tile.Extent.MinX), Math.Round(tile.Extent.MaxY)})
        Using image As New Drawing.Bitmap(New MemoryStream(New Net.WebClient().DownloadData(source.GetUri(tile))))
            Assert.Equal(256, image.Width)
        End Using
    End Sub

    <Fact>
    Public Sub SridAndServiceBoxFollowActiveMap()
        Dim expected = {({1, 2}, 25830, {100000.0, 3900000, 1100000, 4900000}),
                        ({2, 1}, 25830, {0, 5000000 - 3 * 524288.0, 3 * 524288.0, 5000000}),
                        ({3, 1}, 3857, {-20037508.0, -20037508, 20037508, 20037508})}
        For Each e In expected
            Config.ActServiceID = e.Item1(0)
            Config.ActMapID = e.Item1(1)
            Dim box As OGCConnections.BoundingBox = Config.getServiceBox
            Assert.Equal(e.Item2, Config.ActSRID)
            Assert.Equal(e.Item3, {box.XMin, box.YMin, box.XMax, box.YMax}.Select(Function(v) Math.Round(v)))
        Next
    End Sub
End Class
