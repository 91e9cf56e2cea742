' Docked panel inside ZwCAD that lets the user pick a map from the configured services, fetch or
' clear its background image in the active drawing, and switch among tool panels (go to
' coordinates, search, proxy, LIDAR, identify, terrain profile). GMain_Load reads the
' configuration, fills the language, image-frame and map combos and builds the search menu.
' Changing the selected map goes through cbMapas_SelectedIndexChanged, which stores the active map
' and service IDs and refreshes the background through the DocHandlers map getter, passing along
' the captured synchronization context. ShowPnl keeps only one panel visible, and most setting
' changes are written out at once with Config.Save.
Imports System.Threading
Imports G_Irudia.ConfigLoader
Imports G_Irudia.Internationalization
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.Geometry
Imports ZwSoft.ZwCAD.DatabaseServices
Imports OGCMaps
Imports OGCConnections
Imports IRFConexion
Imports ZwApplication = ZwSoft.ZwCAD.ApplicationServices.Application
Public Class GMain

    ''' <summary>
    ''' Captured once, when the instance is created, from the creating thread's current context, and
    ''' handed to every map getter this form asks DocHandlers for.
    ''' </summary>
    Dim context As SynchronizationContext = SynchronizationContext.Current

    ''' <summary>
    ''' Stays True until the end of GMain_Load so that the language combo's first selection, made
    ''' while filling it, does not call Config.Save.
    ''' </summary>
    Dim Loading As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Relabels the form from Config.Lang. It runs on every language change, including the first
    ''' one fired from GMain_Load before the image-frame items and search submenu exist.
    ''' </summary>
    Public Sub loadLang()

        Config.Lang.setTexts(Me, tips)

        mnuAdd.Text = Config.Lang.getText4Key(mnuAdd.Tag)
        mnuAddWMTS.Text = Config.Lang.getText4Key(mnuAddWMTS.Tag)

        mnuEdit.Text = Config.Lang.getText4Key(mnuEdit.Tag)
        mnuRemove.Text = Config.Lang.getText4Key(mnuRemove.Tag)

        mnuGoToCoordinates.Text = Config.Lang.getText4Key(mnuGoToCoordinates.Tag)

        Dim Title As String

        ' With no searches the menu was hidden at load time, so there is nothing to relabel.
        If Config.Searches.Count = 0 Then

        ElseIf Config.Searches.Count = 1 Then

            If Config.Searches(1).Traductions.ContainsKey(Config.ActLang) Then
                Title = Config.Searches(1).Traductions(Config.ActLang)
            Else
                Title = Config.Searches(1).Traductions(Config.Searches(1).Traductions(0))
            End If

            mnuSearch.Text = Title

        Else

            mnuSearch.Text = Config.Lang.getText4Key(mnuSearch.Tag)

            ' Each submenu item's Tag holds a search ID set in GMain_Load, so it indexes
            ' Config.Searches directly. During the first call from GMain_Load the submenu is still
            ' empty and the loop does nothing.
            For Each mnu As ToolStripItem In mnuSearch.DropDownItems

                If Config.Searches(mnu.Tag).Traductions.ContainsKey(Config.ActLang) Then
                    mnu.Text = Config.Searches(mnu.Tag).Traductions(Config.ActLang)
                Else
                    mnu.Text = Config.Searches(mnu.Tag).Traductions(Config.Searches(mnu.Tag).Traductions(0))
                End If

            Next

        End If

        mnuIMAGEFRAMEHeader.Text = Config.Lang.getText4Key(mnuIMAGEFRAMEHeader.Tag)
        ' The guard is needed because the language combo's initial selection triggers this method
        ' before GMain_Load has added the three items. Without it, assigning Items(0) would fail.
        If cbIMAGEFRAME.Items.Count > 0 Then
            cbIMAGEFRAME.Items(0) = Config.Lang.getText4Key("IMAGEFRAME.0")
            cbIMAGEFRAME.Items(1) = Config.Lang.getText4Key("IMAGEFRAME.1")
            cbIMAGEFRAME.Items(2) = Config.Lang.getText4Key("IMAGEFRAME.2")
        End If

        For Each mnu As ToolStripItem In mnuIdentify.DropDownItems
            mnu.Text = Config.Lang.getText4Key(mnu.Tag)
        Next

        mnuTerrainProfile.Text = Config.Lang.getText4Key(mnuTerrainProfile.Tag)
        mnuOptions.Text = Config.Lang.getText4Key(mnuOptions.Tag)
        mnuGetLidarHeight.Text = Config.Lang.getText4Key(mnuGetLidarHeight.Tag)
        mnuIdentify.Text = Config.Lang.getText4Key(mnuIdentify.Tag)
        mnuAutoRequest.Text = Config.Lang.getText4Key(mnuAutoRequest.Tag)
        mnuShowToolbar.Text = Config.Lang.getText4Key(mnuShowToolbar.Tag)
        mnuProxyServer.Text = Config.Lang.getText4Key(mnuProxyServer.Tag)

        mnuHelp.Text = Config.Lang.getText4Key(mnuHelp.Tag)
        mnuAbout.Text = Config.Lang.getText4Key(mnuAbout.Tag)

        ToolbarAndRibbonManager.ShowToolbarOrRibbon(False)
    End Sub
    Private Sub GMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Sets the protocols for every web request in the process, replacing the previous value
        ' rather than adding to it.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls11

        ' Configuration is loaded only the first time. Later loads of the form reuse what is
        ' already in Config.
        If Not Config.IsConfigLoaded Then
            Config.LoadConfig()
        End If
        lbTitle.Text = Config.AppName

        ' Combo index i matches row i of the language table. cbLangs_SelectedIndexChanged relies
        ' on this to map the selected index back to a LangCode.
        For i = 0 To Language.getAvailables.Tables(0).Rows.Count - 1

            cbLangs.Items.Add(Language.getAvailables.Tables(0).Rows(i)("LangName"))

            If Language.getAvailables.Tables(0).Rows(i)("LangCode") = Config.Lang.LanguageCode Then
                ' Fires cbLangs_SelectedIndexChanged, and through it loadLang, while Loading is
                ' still True.
                cbLangs.SelectedIndex = i
            End If

        Next

        mnuAutoRequest.Checked = Config.AutoRequest
        mnuShowToolbar.Checked = Config.MostrarToolbar
        cbIMAGEFRAME.Items.Add(Config.Lang.getText4Key("IMAGEFRAME.0"))
        cbIMAGEFRAME.Items.Add(Config.Lang.getText4Key("IMAGEFRAME.1"))
        cbIMAGEFRAME.Items.Add(Config.Lang.getText4Key("IMAGEFRAME.2"))
        ' Setting the index fires cbIMAGEFRAME_SelectedIndexChanged, which saves the configuration
        ' and applies the IMAGEFRAME system variable even during load.
        cbIMAGEFRAME.SelectedIndex = Config.IMAGEFRAME
        ' Selecting the active map inside loadMapCombo fires cbMapas_SelectedIndexChanged, so the
        ' service labels are filled in here. A background is also requested if the drawing already
        ' has maps.
        loadMapCombo()
        'Search
        If Config.Searches.Count = 0 Then

            mnuSearch.Visible = False

        ElseIf Config.Searches.Count = 1 Then

            Dim Title As String

            If Config.Searches(1).Traductions.ContainsKey(Config.ActLang) Then
                Title = Config.Searches(1).Traductions(Config.ActLang)
            Else
                Title = Config.Searches(1).Traductions(Config.Searches(1).Traductions(0))
            End If

            mnuSearch.Text = Title
            ' With a single search the top menu item itself is clickable. Its Tag is a text key,
            ' not a number, so SearchClick falls back to search 1.
            AddHandler mnuSearch.Click, AddressOf SearchClick

        Else

            For i = 1 To Config.Searches.Count

                Dim Title As String

                If Config.Searches(i).Traductions.ContainsKey(Config.ActLang) Then
                    Title = Config.Searches(i).Traductions(Config.ActLang)
                Else
                    Title = Config.Searches(i).Traductions(Config.Searches(i).Traductions(0))
                End If

                ' Searches are numbered from 1 to Count. The item's Tag keeps the search ID for
                ' SearchClick and loadLang.
                mnuSearch.DropDownItems.Add(Title, Nothing, AddressOf SearchClick).Tag = Config.Searches(i).ID

            Next

        End If
        Loading = False
    End Sub

    ''' <summary>
    ''' Shared visual feedback for the six toolbar buttons. Sender is used late-bound, so each
    ''' handled control must expose BackgroundImage and Parent.
    ''' </summary>
    Private Sub bt_MouseDown(sender As Object, e As MouseEventArgs) Handles btTools.MouseDown, btRemove.MouseDown, btRequest.MouseDown, btMaps.MouseDown, btInitial.MouseDown, btHelp.MouseDown
        sender.BackgroundImage = My.Resources.botonpresionado
    End Sub

    Private Sub bt_MouseEnter(sender As Object, e As EventArgs) Handles btTools.MouseEnter, btRequest.MouseEnter, btRemove.MouseEnter, btMaps.MouseEnter, btInitial.MouseEnter, btHelp.MouseEnter
        sender.BackgroundImage = My.Resources.botonhover
        sender.Parent.BackColor = Color.Gray
    End Sub

    Private Sub bt_MouseLeave(sender As Object, e As EventArgs) Handles btTools.MouseLeave, btRequest.MouseLeave, btRemove.MouseLeave, btMaps.MouseLeave, btInitial.MouseLeave, btHelp.MouseLeave
        sender.BackgroundImage = My.Resources.boton
        sender.Parent.BackColor = Color.White
    End Sub

    Private Sub bt_MouseUp(sender As Object, e As MouseEventArgs) Handles btTools.MouseUp, btRequest.MouseUp, btRemove.MouseUp, btMaps.MouseUp, btInitial.MouseUp, btHelp.MouseUp
        sender.BackgroundImage = My.Resources.botonhover
    End Sub

    Private Sub btMaps_Click(sender As System.Object, e As System.EventArgs) Handles btMaps.Click
        ' Drops the menu near the button's bottom-right corner, 5 pixels in from the edge.
        cmsMaps.Show(sender, sender.DisplayRectangle.Right - 5, sender.DisplayRectangle.Bottom - 5)

    End Sub

    Private Sub btInitial_Click(sender As System.Object, e As System.EventArgs) Handles btInitial.Click
        GetBG_FullExtent()
        ' Activates the CAD main window by its title so keyboard focus returns to the drawing.
        AppActivate(ZwApplication.MainWindow.Text)
    End Sub

    Private Sub btRequest_Click(sender As System.Object, e As System.EventArgs) Handles btRequest.Click
        GetBG_ActualExtent()
        AppActivate(ZwApplication.MainWindow.Text)
    End Sub

    Private Sub btRemove_Click(sender As System.Object, e As System.EventArgs) Handles btRemove.Click
        ClearBG()
        AppActivate(ZwApplication.MainWindow.Text)
    End Sub

    Private Sub btTools_Click(sender As System.Object, e As System.EventArgs) Handles btTools.Click
        ' Cancels any running CAD command before the tools menu opens, because its entries start
        ' their own interactions.
        DocHandlers.CancelCommands()
        cmsTools.Show(sender, sender.DisplayRectangle.Right - 5, sender.DisplayRectangle.Bottom - 5)

    End Sub

    Private Sub btHelp_Click(sender As System.Object, e As System.EventArgs) Handles btHelp.Click

        cmsHelp.Show(sender, sender.DisplayRectangle.Right - 5, sender.DisplayRectangle.Bottom - 5)

    End Sub
    Private Sub mnuAdd_Click(sender As System.Object, e As System.EventArgs) Handles mnuAdd.Click
        Dim wizard As New Asistant()
        wizard.OwnerTab = Me
        ' Shown modeless so the drawing stays usable. OwnerTab gives the wizard a reference back
        ' to this form.
        ZwApplication.ShowModelessDialog(wizard)
    End Sub

    Private Sub mnuAddWMTS_Click(sender As System.Object, e As System.EventArgs) Handles mnuAddWMTS.Click
        Dim wizard As New WMTSAsistant()
        wizard.OwnerTab = Me
        ZwApplication.ShowModelessDialog(wizard)
    End Sub

    Private Sub mnuEdit_Click(sender As System.Object, e As System.EventArgs) Handles mnuEdit.Click

        ' Only WMS and WMTS services have an editor; every other type is reported as
        ' locked.
        If Config.Services.ItemById(Config.ActServiceID).Type = MapType.WMS Then

            Dim editor As New MapEditor(Config.ActServiceID, Config.ActMapID)
            ' MapChanged runs when the editor closes and acts only if it closed with OK.
            AddHandler editor.FormClosed, AddressOf MapChanged
            ZwApplication.ShowModelessDialog(editor)

        ElseIf Config.Services.ItemById(Config.ActServiceID).Type = MapType.WMTS Then
            Dim editor As New WMTSMapEditor(Config.ActServiceID, Config.ActMapID)
            AddHandler editor.FormClosed, AddressOf MapChanged
            ZwApplication.ShowModelessDialog(editor)

        Else

            MsgBox(Config.Lang.getText4Key("main.mapsmenu.lockedmap"), MsgBoxStyle.Information, Config.AppName)

        End If
    End Sub

    ''' <summary>
    ''' On OK it removes the existing background, drops the cached tiles for the current map, then
    ''' reruns the map-selection handler to refresh the labels and the background. The Boolean
    ''' return value goes unused by the event.
    ''' </summary>
    Private Function MapChanged(ByVal sender As Object, ByVal e As FormClosedEventArgs) As Boolean
        If sender.DialogResult = Windows.Forms.DialogResult.OK Then
            If DocHandlers.HasMaps() Then
                DocHandlers.getActiveDocMapGetter(Nothing, context).RemoveBG()
            End If
            Config.clearCurrentMapCache()
            cbMapas_SelectedIndexChanged(Nothing, Nothing)
        End If
        Return True
    End Function

    Private Sub mnuRemove_Click(sender As System.Object, e As System.EventArgs) Handles mnuRemove.Click

        ' Locked maps cannot be removed and only produce the message.
        If Config.Services.ItemById(Config.ActServiceID).Maps.ItemById(Config.ActMapID).Locked = True Then
            MsgBox(Config.Lang.getText4Key("main.mapsmenu.lockedmap"), MsgBoxStyle.Information, Config.AppName)

        Else
            If MsgBox(Config.Lang.getText4Key("main.mapsmenu.remove.msg"), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Config.AppName) = MsgBoxResult.Yes Then
                ' The background and the map's downloaded tiles are cleared before the map is deleted
                ' from its service.
                If DocHandlers.HasMaps() Then
                    ClearBG()
                End If
                Config.clearCurrentMapCache()
                Config.Services.ItemById(Config.ActServiceID).Maps.DeleteById(Config.ActMapID)
                ' The rebuilt combo no longer holds the deleted ID, so no item is selected until
                ' index 0 is set below. That selection fires cbMapas_SelectedIndexChanged and
                ' makes its map active. If no maps remain, ActMapID still names the deleted map.
                loadMapCombo()
                If cbMapas.Items.Count > 0 Then
                    cbMapas.SelectedIndex = 0
                End If
            End If
        End If
    End Sub

    Private Sub mnuGoToCoordinates_Click(sender As Object, e As System.EventArgs) Handles mnuGoToCoordinates.Click
        ShowPnl(pnlGotoCoords)

    End Sub

    Private Sub SearchClick(sender As Object, e As System.EventArgs)

        ' Submenu items carry a numeric search ID. The single top-level item carries a text key
        ' and therefore opens search 1.
        If IsNumeric(sender.tag) Then
            CtlSearches1.Prepare(sender.tag)
        Else
            CtlSearches1.Prepare(1)
        End If
        ShowPnl(pnlSearches)

    End Sub

    Private Sub cbLangs_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbLangs.SelectedIndexChanged
        ' SelectedIndex matches the row order of the language table filled in GMain_Load.
        Config.Lang = New Language(Language.getAvailables.Tables(0).Rows(cbLangs.SelectedIndex)("LangCode"))
        loadLang()
        cmsHelp.Hide()
        ' Skipped during GMain_Load so that restoring the saved language does not rewrite the
        ' configuration.
        If Not Loading Then
            Config.Save()
        End If
    End Sub

    Private Sub cbIMAGEFRAME_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cbIMAGEFRAME.SelectedIndexChanged
        Config.IMAGEFRAME = cbIMAGEFRAME.SelectedIndex
        Config.Save()
        ' Pushes the choice (0, 1 or 2, the combo index) into the CAD system variable of the same
        ' name after saving it.
        ZwApplication.SetSystemVariable("IMAGEFRAME", Config.IMAGEFRAME)
    End Sub

    Private Sub mnuAutoRequest_Click(sender As System.Object, e As System.EventArgs) Handles mnuAutoRequest.Click
        Config.AutoRequest = mnuAutoRequest.Checked
        Config.Save()
    End Sub

    Private Sub mnuShowToolbar_Click(sender As Object, e As EventArgs) Handles mnuShowToolbar.Click
        Config.MostrarToolbar = mnuShowToolbar.Checked
        ToolbarAndRibbonManager.ShowToolbarOrRibbon(Config.MostrarToolbar)
        Config.Save()
    End Sub

    Private Sub mnuProxyServer_Click(sender As Object, e As System.EventArgs) Handles mnuProxyServer.Click
        ShowPnl(pnlProxy)
    End Sub

    Friend Sub mnuIdentify_Click(sender As Object, e As System.EventArgs) Handles mnuIdentify.Click
        ShowPnl(pnlIdentifications)
    End Sub

    Private Sub mnuTerrainProfile_Click(sender As Object, e As System.EventArgs) Handles mnuTerrainProfile.Click
        ShowPnl(pnlTerrain)
        ' The profile is initialised after ShowPnl, which cancels any profile only when a
        ' different panel is shown.
        CtlTerrainProfile1.InitProfile()
    End Sub

    Private Sub mnuHelp_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelp.Click
        OpenHelp()
    End Sub

    Public Sub OpenHelp()
        ' URLs starting with http get the version appended as giver. Any other value is treated as
        ' a file path relative to Config.getMyPath. In both cases each * becomes the language
        ' code, so help_*.pdf with code es opens help_es.pdf.
        If Config.HelpURL.ToLower.StartsWith("http") Then

            Dim Vsn As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString


            ' Uses & when the URL already has a query part, otherwise ?. A ? at position 0 counts
            ' as no query.
            If Config.HelpURL.IndexOf("?") > 0 Then
                System.Diagnostics.Process.Start(Config.HelpURL.Replace("*", Config.Lang.LanguageCode) & "&giver=" & Vsn, "")
            Else
                System.Diagnostics.Process.Start(Config.HelpURL.Replace("*", Config.Lang.LanguageCode) & "?giver=" & Vsn, "")
            End If

        Else
            System.Diagnostics.Process.Start(Config.getMyPath & Config.HelpURL.Replace("*", Config.Lang.LanguageCode), "")
        End If

    End Sub


    Private Sub mnuAbout_Click(sender As System.Object, e As System.EventArgs) Handles mnuAbout.Click

        ' An empty AboutURL shows the built-in about box instead of opening a page.
        If Config.AboutURL = "" Then

            ZwApplication.ShowModelessDialog(New AboutBox)

        Else
            Dim Vsn As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString


            If Config.AboutURL.IndexOf("?") > 0 Then
                System.Diagnostics.Process.Start(Config.AboutURL & "&giver=" & Vsn, "")
            Else
                System.Diagnostics.Process.Start(Config.AboutURL & "?giver=" & Vsn, "")
            End If
        End If
    End Sub

    Sub loadMapCombo()

        cbMapas.Items.Clear()

        For Each mapRow As System.Data.DataRow In Config.Services.getAllMapsAsDataSet.Tables(0).Rows
            ' Each item's text is the map name, 250 padding spaces, then "|" and the composite id
            ' "map@service", which keeps the id out of view. For example, "Ortho" + spaces +
            ' "|3@7" means map 3 of service 7. Parsing takes the field after the first "|", so a
            ' name containing "|" would break it.
            cbMapas.Items.Add(mapRow("name") & Space(250) & "|" & mapRow("id"))
            ' Matches the active map. Items are searched by their parsed id, and the match is the
            ' item just added.
            If mapRow("id") = Config.ActMapID & "@" & Config.ActServiceID Then

                For i = 0 To cbMapas.Items.Count - 1

                    If cbMapas.Items(i).ToString.Split("|")(1) = mapRow("id") Then
                        ' Setting the index here fires cbMapas_SelectedIndexChanged while the
                        ' combo is still being filled.
                        cbMapas.SelectedIndex = i
                    End If

                Next

            End If

        Next

    End Sub

    Private Sub cbMapas_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbMapas.SelectedIndexChanged

        ' Recovers the pair from the item text. For "...|3@7", ID(0) is "3" (map) and ID(1) is "7"
        ' (service).
        Dim ID() As String = cbMapas.SelectedItem.ToString.Split("|")(1).Split("@")

        ' Saves only when the selection actually changes, since this handler also runs when the
        ' same map is reselected, for example after MapChanged.
        If Config.ActMapID <> ID(0) Or Config.ActServiceID <> ID(1) Then

            Config.ActMapID = ID(0)
            Config.ActServiceID = ID(1)
            Config.Save()

        End If

        Dim Srv As OGCMaps.Service = Config.Services.ItemById(Config.ActServiceID)

        lbService.Text = Srv.Name

        lbAbstract.Text = Srv.Abstract

        ' For "EPSG:25830" the text is the translation of key "SRS.25830", then " / EPSG:25830".
        ' An SRS without a colon is shown as it is.
        If Config.ActMap.SRS.IndexOf(":") >= 0 Then
            lbSRS.Text = Config.Lang.getText4Key("SRS." & Config.ActMap.SRS.Split(":")(1)) & " / " & Config.ActMap.SRS
        Else
            lbSRS.Text = Config.ActMap.SRS
        End If

        ' Only drawings that already show a map get refreshed. The old background is removed
        ' first, then the current view is requested with the newly selected map.
        If DocHandlers.HasMaps() Then
            DocHandlers.getActiveDocMapGetter(lbUpdatingBG, context).RemoveBG()
            GetBG_ActualExtent()
        End If

    End Sub

    Sub GetBG_FullExtent()

        ' Zooms to the service's bounding box, then requests the background for that new view.
        Dim Box As OGCConnections.BoundingBox = Config.getServiceBox
        Zooming.ZoomWindow(Box.XMin, Box.YMin, Box.XMax, Box.YMax)
        GetBG_ActualExtent()
    End Sub

    Sub GetBG_ActualExtent()

        DocHandlers.getActiveDocMapGetter(lbUpdatingBG, context).GetBG(False)

    End Sub

    Sub ClearBG()
        ' Removes the document's map getter and hides the updating label so no stale progress
        ' stays visible.
        DocHandlers.RemoveMapGetter()
        lbUpdatingBG.Visible = False
        AppActivate(ZwApplication.MainWindow.Text)
    End Sub


    Friend Sub GoToCoords(X As Double, Y As Double, SRS As String) Handles GoToCoords1.SearchMade
        Dim ActMapSRS As String
        ' And binds tighter than Or, so coordinates are transformed whenever SRS differs from
        ' ActSRID; the explicit 4326/84 pairs are already covered by that test. For example, SRS
        ' "4326" with ActSRID 25830 is transformed, and SRS equal to ActSRID is used unchanged.
        If Not SRS = Config.ActSRID.ToString Or SRS = "4326" And Config.ActSRID.ToString = "84" Or SRS = "84" And Config.ActSRID.ToString = "4326" Then

            Dim orig As New CSTransform.CSPoint(X, Y, SRS)

            If Config.ActMap.GetType Is GetType(WMTS) Then

                ' WMTS maps take their SRS from the tile schema and keep only the text after the
                ' last colon, so a schema SRS ending in ":25830" becomes "EPSG:25830".
                ActMapSRS = TryCast(Config.ActMap, WMTS).tileSource.Schema.Srs
                ActMapSRS = "EPSG:" & ActMapSRS.Substring(ActMapSRS.LastIndexOf(":") + 1)

            Else

                ActMapSRS = Config.ActMap.SRS

            End If

            Dim dest As CSTransform.CSPoint = orig.TransformToCS(ActMapSRS)
            X = dest.X
            Y = dest.Y
        End If

        AppActivate(ZwApplication.MainWindow.Text)

        ShowPnl(pnlMaps)

        ' Centers the view on the point, now in the active map's coordinate system.
        Zooming.Center(X, Y)

    End Sub

    ''' <summary>
    ''' Both corners of the found extent are transformed into ActSRID using the same condition as
    ''' GoToCoords, then the view is zoomed to that window.
    ''' </summary>
    Private Sub CtlSearches1_SearchMade(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, SRS As String) Handles CtlSearches1.SearchMade

        Dim orig1 As New CSTransform.CSPoint(X1, Y1, SRS)
        Dim orig2 As New CSTransform.CSPoint(X2, Y2, SRS)

        If Not SRS = Config.ActSRID.ToString Or SRS = "4326" And Config.ActSRID.ToString = "84" Or SRS = "84" And Config.ActSRID.ToString = "4326" Then

            orig1 = orig1.TransformToCS(Config.ActSRID)
            orig2 = orig2.TransformToCS(Config.ActSRID)

        End If

        AppActivate(ZwApplication.MainWindow.Text)

        ShowPnl(pnlMaps)

        Zooming.ZoomWindow(orig1.X, orig1.Y, orig2.X, orig2.Y)

    End Sub

    ''' <summary>
    ''' Shared by the go-to, search and terrain-profile cancel events: return to the map panel and
    ''' give focus back to the drawing.
    ''' </summary>
    Private Sub GoToCoords1_SearchCancelled() Handles GoToCoords1.SearchCancelled, CtlSearches1.SearchCancelled, CtlTerrainProfile1.ProfileCancelled
        ShowPnl(pnlMaps)

        AppActivate(ZwApplication.MainWindow.Text)

    End Sub

    Private Sub ProxySettings1_OpEnd() Handles ProxySettings1.OpEnd
        ShowPnl(pnlMaps)
    End Sub

    Private Sub CtlIdentificationsManager1_IdentificationFinished() Handles CtlIdentificationsManager1.IdentificationFinished
        ShowPnl(pnlMaps)
        AppActivate(ZwApplication.MainWindow.Text)
    End Sub

    ''' <summary>
    ''' Shows exactly the given panel and hides the other six. Hiding the identification or terrain
    ''' panel also cancels its operation, on every call that targets another panel, even if that
    ''' panel was already hidden.
    ''' </summary>
    Private Sub ShowPnl(pnl As Panel)


        If pnl Is pnlMaps Then
            pnlMaps.Visible = True
        Else
            pnlMaps.Visible = False
        End If

        If pnl Is pnlGotoCoords Then
            pnlGotoCoords.Visible = True
        Else
            pnlGotoCoords.Visible = False
        End If

        If pnl Is pnlSearches Then
            pnlSearches.Visible = True
        Else
            pnlSearches.Visible = False
        End If

        If pnl Is pnlProxy Then
            ' Proxy settings are reloaded each time the panel opens, so it shows the current
            ' values.
            ProxySettings1.LoadInfo()
            pnlProxy.Visible = True
        Else
            pnlProxy.Visible = False
        End If

        If pnl Is pnlLIDAR Then
            pnlLIDAR.Visible = True
        Else
            pnlLIDAR.Visible = False
        End If

        If pnl Is pnlIdentifications Then
            pnlIdentifications.Visible = True
        Else
            pnlIdentifications.Visible = False
            CtlIdentificationsManager1.CancelIdentification()
        End If

        If pnl Is pnlTerrain Then
            pnlTerrain.Visible = True
        Else
            pnlTerrain.Visible = False
            CtlTerrainProfile1.CancelProfile()
        End If

    End Sub

    Private Sub GetLidarHeightToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles mnuGetLidarHeight.Click
        ShowPnl(pnlLIDAR)
    End Sub

    Private Sub LidarControl1_SearchCancelled() Handles LidarControl1.SearchCancelled
        ShowPnl(pnlMaps)
    End Sub

End Class
