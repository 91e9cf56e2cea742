Imports ZwSoft.ZwCAD.ApplicationServices
Imports Config = ConfigLoader.Config

''' <summary>
''' The stand-in CAD loads the plug-in: Initialize opens the palette and trusts the plug-in's folder, and the command
''' G-Irudia shows the palette again.
''' The other command names are run in BackgroundTests (G-Irudia-GetBG, -GetFullBG, -ClearBG) and OptionsTests (-Help).
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub InitializeOpensThePaletteWithTheActiveMapAndTrustsItsFolder()
        PluginHost.Run(Sub()
                           Dim main = PluginHost.Main, palette = G_Irudia.G_Irudia.MyCommands.m_ps
                           Dim service = Config.Services.ItemById(Config.ActServiceID), srs = Config.ActMap.SRS
                           Assert.True(palette.Visible)
                           Assert.EndsWith("|" & Config.ActMapID & "@" & Config.ActServiceID, CStr(main.cbMapas.SelectedItem))
                           Assert.Equal(service.Name, main.lbService.Text)
                           Assert.Equal(service.Abstract, main.lbAbstract.Text)
                           Assert.Equal(Config.Lang.getText4Key("SRS." & srs.Split(":"c).Last()) & " / " & srs, main.lbSRS.Text)
                           palette.Visible = False
                           Host.RunCommand("G-Irudia")
                           Assert.True(palette.Visible)
                           ' The plug-in's folder joins the trusted paths, after a ";" where the list lacks one.
                           Dim folder = Path.GetDirectoryName(GetType(G_Irudia.MyPlugin).Assembly.Location)
                           Assert.Equal(folder & ";", CStr(Application.GetSystemVariable("TRUSTEDPATHS")))
                           Application.SetSystemVariable("TRUSTEDPATHS", "/opt/cad")
                           Call New G_Irudia.MyPlugin().Initialize()
                           Assert.Equal("/opt/cad;" & folder & ";", CStr(Application.GetSystemVariable("TRUSTEDPATHS")))
                       End Sub)
    End Sub
End Class
