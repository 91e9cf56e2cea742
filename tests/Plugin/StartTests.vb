Imports ZwSoft.ZwCAD.ApplicationServices
Imports Config = ConfigLoader.Config

''' <summary>
''' The stand-in CAD loads the plug-in: Initialize opens the palette, and the command G-Irudia shows it again.
''' The other command names are run in BackgroundTests (G-Irudia-GetBG, -GetFullBG, -ClearBG) and OptionsTests (-Help).
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub InitializeOpensThePaletteWithTheActiveMap()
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
                       End Sub)
    End Sub
End Class
