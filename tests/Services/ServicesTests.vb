Imports System.Drawing
Imports ConfigLoader
Imports LIDAR
Imports OgcConnector

''' <summary>The WMS and LIDAR clients against the stand-in server, started in this process on the port LIDAR.config names.</summary>
Public Class ServicesTests
    Private Const Url As String = "http://127.0.0.1:8765/"

    Shared Sub New()
        PluginHost.StartServer()
        Config.LoadConfig()
    End Sub

    <Fact>
    Public Sub ReadsWmsCapabilitiesAndGetsMap()
        Dim conn As OgcConnection = Config.WMSConnections.getConnectionByURL(Url & "wms", True, Nothing)
        Dim caps = conn.Capabilities
        Assert.Equal({"grid", "places"}, caps.Capability.Layer.Layers.Select(Function(l) l.Name))
        Assert.Equal("G-Irudia test services", caps.Service.ContactInformation.ContactPersonPrimary.ContactOrganization)
        Assert.Contains("text/xml", caps.Capability.Request.Operations(Capabilities.OperationName.GetFeatureInfo).Formats)

        Dim request As New OgcMapRequest With {.Width = 300, .Height = 200, .Format = "image/png", .Transparent = True, .Version = caps.Version,
            .BoundingBox = New BoundingBox(-3.5, 43.25, -3, 43.5, "EPSG:4326")}
        request.Layers.Add("grid")
        request.Styles.Add("default")
        Using image As New Bitmap(New MemoryStream(New Net.WebClient().DownloadData(conn.Url & "?" & request.ToUrlEncodedString())))
            Assert.Equal(New Size(300, 200), image.Size)
        End Using
    End Sub

    <Fact>
    Public Sub GetsLidarHeights()
        For Each p As Double() In {New Double() {450000, 4400000}, New Double() {700000, 4700000}}
            Dim ground = ObtenerCota.getCota(p(0), p(1), "orthometric", ObtenerCota.TipoSRS.EPSG25830, ObtenerCota.ModeloLidar.Suelo, "2016")
            Dim surface = ObtenerCota.getCota(p(0), p(1), "orthometric", ObtenerCota.TipoSRS.EPSG25830, ObtenerCota.ModeloLidar.Vuelo, "2016")
            Assert.InRange(ground, GIrudiaServices.Terrain.Ground(p(0), p(1)) - 0.01, GIrudiaServices.Terrain.Ground(p(0), p(1)) + 0.01)
            Assert.InRange(surface, GIrudiaServices.Terrain.Surface(p(0), p(1)) - 0.01, GIrudiaServices.Terrain.Surface(p(0), p(1)) + 0.01)
        Next
    End Sub

    <Fact>
    Public Sub ReportsLidarErrors()
        Dim ex = Assert.Throws(Of LidarException)(Function() ObtenerCota.getCota(450000, 4400000, "sea", ObtenerCota.TipoSRS.EPSG25830, ObtenerCota.ModeloLidar.Suelo, "2016"))
        Assert.Equal(Config.Lang.getText4Key("LIDAR.BadCota"), ex.Message)
        ' Outside the LIDAR coverage the service answers a line of text, not a height.
        ex = Assert.Throws(Of LidarException)(Function() ObtenerCota.getCota(0, 0, "orthometric", ObtenerCota.TipoSRS.EPSG25830, ObtenerCota.ModeloLidar.Suelo, "2016"))
        Assert.StartsWith(Config.Lang.getText4Key("LIDAR.BadResponseFormat") & vbCrLf & vbCrLf & "Error:", ex.Message)
    End Sub
End Class
