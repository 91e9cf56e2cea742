Imports ConfigLoader
Imports LIDAR

''' <summary>The LIDAR client against the stand-in server, started in this process on the port LIDAR.config names.</summary>
Public Class ServicesTests
    Shared Sub New()
        PluginHost.StartServer()
        Config.LoadConfig()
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
