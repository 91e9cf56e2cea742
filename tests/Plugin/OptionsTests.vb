Imports System.Xml.Linq
Imports ConfigLoader
Imports ZwSoft.ZwCAD.ApplicationServices

''' <summary>The palette's Options and Help menus: each choice as the settings file keeps it and as the program shows it.</summary>
Public Class OptionsTests
    ''' <summary>
    ''' Every check reads the file fresh through Saved, so a handler passes only if it writes its
    ''' setting at once.
    ''' </summary>
    Private Shared ReadOnly SettingsFile As String = Config.getMyPath() & "G-Irudia.config"

    ''' <summary>An element of the settings file as last written.</summary>
    Private Shared Function Saved(name As String) As XElement
        ' Loaded from disk on each call, so the result reflects only what a handler has already
        ' saved.
        Return XDocument.Load(SettingsFile).Root.Element(name)
    End Function

    Private Shared Function LanguageIndex(code As String) As Integer
        ' Finds the row of the first table of available languages whose LangCode matches, in the
        ' order the combo lists them. FindIndex gives -1 when no row matches.
        Return Internationalization.Language.getAvailables.Tables(0).Rows.Cast(Of DataRow)().ToList().FindIndex(Function(r) CStr(r("LangCode")) = code)
    End Function

    ''' <summary>Names of the stand-in CAD's visible toolbars.</summary>
    Private Shared Function VisibleToolbars() As List(Of String)
        ' Bound late through Object, so Count, Item, Toolbars and Visible resolve at run time on
        ' the host's menu groups. Both loops count from 0.
        Dim groups As Object = Application.MenuGroups
        Dim names As New List(Of String)
        For i = 0 To groups.Count - 1
            For j = 0 To groups.Item(i).Toolbars.Count - 1
                If groups.Item(i).Toolbars.Item(j).Visible Then names.Add(groups.Item(i).Toolbars.Item(j).Name)
            Next
        Next
        Return names
    End Function

    ''' <summary>
    ''' Choosing Spanish must at once save the language and relabel the menus, panels and
    ''' identification choices, and show only the Spanish toolbar. Restoring the old index is itself
    ''' checked afterwards.
    ''' </summary>
    <Fact>
    Public Sub LanguageRelabelsPalettePanelsMenusAndToolbarAndIsSaved()
        PluginHost.Run(Sub()
                           Dim main = PluginHost.Main
                           Dim before = main.cbLangs.SelectedIndex
                           Try
                               main.cbLangs.SelectedIndex = LanguageIndex("es")
                               Assert.Equal("es", Saved("user").@language)
                               Assert.Equal("Opciones", main.mnuOptions.Text)
                               Assert.Equal("Terminar", main.CtlTerrainProfile1.btFinish.Text)
                               Dim idents = main.CtlIdentificationsManager1.pnlAvailableIdentifications.Controls.OfType(Of RadioButton)().Select(Function(r) r.Text.Trim())
                               Assert.Contains("Lugares", idents)
                               Assert.Contains("Mapa activo", idents)
                               ' Only the toolbar named after the language stays visible, so
                               ' switching hides the one shown before.
                               Assert.Equal({"G-Irudia-ES"}, VisibleToolbars())
                           Finally
                               main.cbLangs.SelectedIndex = before
                           End Try
                           ' Checked after Finally: putting the old index back writes the setting
                           ' again, and the test expects the run to have started in English.
                           Assert.Equal("en", Saved("user").@language)
                           Assert.Equal("Options", main.mnuOptions.Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub ImageFrameIsSavedAndSetInTheDrawing()
        PluginHost.Run(Sub()
                           Dim main = PluginHost.Main
                           Dim before = main.cbIMAGEFRAME.SelectedIndex
                           Try
                               ' Mod 3 cycles the three IMAGEFRAME values 0, 1 and 2, so the new
                               ' index always differs from the old one; from 2 it wraps to 0.
                               main.cbIMAGEFRAME.SelectedIndex = (before + 1) Mod 3
                               Assert.Equal((before + 1) Mod 3, CInt(Saved("user").@imageFrame))
                               Assert.Equal((before + 1) Mod 3, CInt(Application.GetSystemVariable("IMAGEFRAME")))
                           Finally
                               main.cbIMAGEFRAME.SelectedIndex = before
                           End Try
                       End Sub)
    End Sub

    <Fact>
    Public Sub AutoRequestIsSaved()
        PluginHost.Run(Sub()
                           Dim main = PluginHost.Main
                           Dim before = main.mnuAutoRequest.Checked
                           Try
                               ' The state is set first and the handler only invoked, so the saved
                               ' value follows Checked as set rather than a toggle.
                               main.mnuAutoRequest.Checked = Not before
                               PluginHost.Click(main, "mnuAutoRequest_Click")
                               Assert.Equal(Not before, CBool(Saved("user").@autoRequest))
                           Finally
                               main.mnuAutoRequest.Checked = before
                               PluginHost.Click(main, "mnuAutoRequest_Click")
                           End Try
                       End Sub)
    End Sub

    <Fact>
    Public Sub ShowToolbarShowsTheToolbarOfTheLanguageAndIsSaved()
        PluginHost.Run(Sub()
                           Dim main = PluginHost.Main
                           Dim before = main.mnuShowToolbar.Checked
                           Try
                               ' Same pattern: with the item unchecked, no toolbar stays visible
                               ' and the file records false.
                               main.mnuShowToolbar.Checked = False
                               PluginHost.Click(main, "mnuShowToolbar_Click")
                               Assert.False(CBool(Saved("user").@showToolbar))
                               Assert.Empty(VisibleToolbars())
                               main.mnuShowToolbar.Checked = True
                               PluginHost.Click(main, "mnuShowToolbar_Click")
                               Assert.True(CBool(Saved("user").@showToolbar))
                               ' The toolbar name is "G-Irudia-" followed by the active language
                               ' code in upper case.
                               Assert.Equal({"G-Irudia-" & Config.ActLang.ToUpper()}, VisibleToolbars())
                           Finally
                               main.mnuShowToolbar.Checked = before
                               PluginHost.Click(main, "mnuShowToolbar_Click")
                           End Try
                       End Sub)
    End Sub

    <Fact>
    Public Sub ProxySettingsAreSavedAndMapRequestsUseThem()
        PluginHost.Run(Sub()
                           Dim main = PluginHost.Main
                           ' Raw bytes are kept so the file is restored exactly. The proxy fields
                           ' and each service's flag are kept as well, because the test changes
                           ' them in memory.
                           Dim settings = File.ReadAllBytes(SettingsFile)
                           Dim before = (Config.UseProxy, Config.ProxyServer, Config.ProxyPort, Config.ProxyUser, Config.ProxyPwd)
                           ' Services are read from 1 to Count, so service i's flag is stored at
                           ' position i - 1.
                           Dim flags = Enumerable.Range(1, Config.Services.Count()).Select(Function(i) Config.Services.Item(i).UseProxy).ToList()
                           Try
                               ' Opening the proxy settings replaces the maps panel with the proxy
                               ' panel, and OK brings the maps panel back.
                               PluginHost.Click(main, "mnuProxyServer_Click")
                               With main.ProxySettings1
                                   Assert.True(main.pnlProxy.Visible)
                                   .cbEnableProxy.Checked = True
                                   .tbServer.Text = "proxy.example"
                                   .tbPort.Text = "3128"
                                   .tbUser.Text = "user"
                                   .tbPass.Text = "secret"
                                   ' The port box takes digits only.
                                   Assert.Equal(ChrW(0), .LimitTextInput("x"c))
                                   ' Services are listed by host and port. Checking an entry sets
                                   ' the proxy flag of the services under it, and the file is then
                                   ' expected to mark every saved service.
                                   .lstServices.SetItemChecked(.lstServices.Items.IndexOf("127.0.0.1:8765"), True)
                                   PluginHost.Click(main.ProxySettings1, "btOK_Click")
                               End With
                               Assert.True(main.pnlMaps.Visible)
                               Dim written = Saved("proxy")
                               Assert.Equal({"true", "proxy.example", "3128", "user", "secret"},
                                            {written.@use.ToLower(), written.@server, written.@port, written.@user, written.@password})
                               Assert.All(Saved("services").Elements("service"), Sub(s) Assert.True(CBool(s.@useProxy)))

                               ' Initial: the map requests carry the proxy (Mono itself sends requests to 127.0.0.1 directly).
                               PluginHost.Click(main, "btInitial_Click")
                               ' The proxy is read from the getter's private "proxy" field,
                               ' because requests to the loopback address never pass through it.
                               Dim getter = G_Irudia.DocHandlers.getActiveDocMapGetter(Nothing, Nothing)
                               Dim used = CType(getter.GetType().GetField("proxy", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(getter), Net.WebProxy)
                               Assert.Equal(New Uri("http://proxy.example:3128/"), used.Address)
                               Assert.Equal({"user", "secret"}, {CType(used.Credentials, Net.NetworkCredential).UserName, CType(used.Credentials, Net.NetworkCredential).Password})
                               ' Waits until the background update indicator hides before the next
                               ' step.
                               PluginHost.WaitFor(Function() Not main.lbUpdatingBG.Visible)

                               ' A service URL with no host part is listed under none and keeps its flag off.
                               Dim id = Config.Services.Add("No host", "", "nohost/wms", "WMS", "1.3.0")
                               PluginHost.Click(main, "mnuProxyServer_Click")
                               PluginHost.Click(main.ProxySettings1, "btOK_Click")
                               Assert.True(main.pnlMaps.Visible)
                               Assert.False(Config.Services.ItemById(id).UseProxy)
                           Finally
                               ' Removes the images the Initial request placed in the drawing.
                               main.ClearBG()
                               File.WriteAllBytes(SettingsFile, settings)
                               Config.LoadServices()
                               ' Set back after the reload, so the values in memory match those
                               ' from before the test.
                               Config.UseProxy = before.UseProxy
                               Config.ProxyServer = before.ProxyServer
                               Config.ProxyPort = before.ProxyPort
                               Config.ProxyUser = before.ProxyUser
                               Config.ProxyPwd = before.ProxyPwd
                               For i = 1 To flags.Count
                                   Config.Services.Item(i).UseProxy = flags(i - 1)
                               Next
                           End Try
                       End Sub)
    End Sub

    ''' <summary>
    ''' Mono 6.8 opens a target by running it when it is executable, and a page never; here a script stands for
    ''' the page of the language.
    ''' </summary>
    <Fact>
    Public Sub HelpOpensThePageOfTheLanguage()
        ' The script appends one line to this file each time it runs.
        Dim opened = Path.GetTempFileName()
        Dim helpUrl = Config.HelpURL
        ' HelpURL's "*" is replaced by the active language code, and the path is resolved from
        ' getMyPath, so this file is the target.
        Dim script = Config.getMyPath() & "helptest_" & Config.ActLang
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "echo opened >> '" & opened & "'" & vbLf)
        ' Made executable, which is the case in which the host runs the target.
        Diagnostics.Process.Start("chmod", "+x " & script).WaitForExit()
        PluginHost.Run(Sub()
                           Try
                               Config.HelpURL = "helptest_*"
                               Host.RunCommand("G-Irudia-Help")
                               ' Exactly one line shows the target ran once.
                               Assert.True(PluginHost.WaitFor(Function() File.ReadAllLines(opened).Length = 1))
                           Finally
                               Config.HelpURL = helpUrl
                           End Try
                       End Sub)
        File.Delete(script)
        File.Delete(opened)
    End Sub

    <Fact>
    Public Sub AboutWithoutUrlOpensTheAboutBox()
        PluginHost.Run(Sub()
                           ' An empty AboutURL selects the built-in about box over opening a page.
                           Assert.Equal("", Config.AboutURL)
                           PluginHost.Click(PluginHost.Main, "mnuAbout_Click")
                           ' Single fails if no box or more than one opened, and Using disposes it
                           ' afterwards.
                           Using box = Windows.Forms.Application.OpenForms.OfType(Of G_Irudia.AboutBox)().Single()
                               Assert.True(box.Visible)
                               Assert.Equal("G-Irudia", box.Text)
                               Assert.StartsWith("G-Irudia" & vbCrLf & "Version 3.0.0", box.Controls.OfType(Of Label).Single().Text)
                           End Using
                       End Sub)
    End Sub
End Class
