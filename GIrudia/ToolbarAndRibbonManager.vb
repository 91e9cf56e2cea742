' Chooses between a classic toolbar and a ribbon tab based on the MENUBAR system variable, and
' keeps whichever is shown in the active language. When MENUBAR is 1, it loads or reuses the menu
' group whose file name contains G-IRUDIA_3 and shows only the toolbars for the current language.
' Otherwise it builds or relabels a ribbon tab and hides those toolbars. The tab holds a command
' panel and, once identifications are supplied, a second panel of toggle buttons. Every button
' click goes through MyCmdHandler to either G_Irudia.MyCommands or the identifications control,
' and that control's events keep the toggle states in step, with applyingChanges muting command
' handling while states are reset.
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports ZwSoft.Internal.Text
Imports ZwSoft.Windows
Imports Application = ZwSoft.ZwCAD.ApplicationServices.Application

Module ToolbarAndRibbonManager
    ''' <summary>
    ''' Kept at module level so a LoadRibbon call that creates the tab after
    ''' AddIdentificationsToRibbon can still build the identification panel, and so MyCmdHandler can
    ''' reach the control.
    ''' </summary>
    Private _identifyInfos As List(Of IdentifyInfo) = Nothing
    ''' <summary>
    ''' Declared WithEvents so IdentificationCancelled and IdentificationStart follow whichever
    ''' control was last assigned in AddIdentificationsToRibbon.
    ''' </summary>
    Private WithEvents _identControl As ctlIdentificationsManager = Nothing
    ''' <summary>
    ''' Tab found or created by LoadRibbon; the code treats panel 0 as the command panel and panel 1
    ''' as the identification panel.
    ''' </summary>
    Private _tab As RibbonTab = Nothing
    ''' <summary>
    ''' Raised only while IdentificationStart unchecks every toggle, so any command executed in that
    ''' window is ignored by MyCmdHandler.Execute.
    ''' </summary>
    Private applyingChanges As Boolean = False

    ''' <summary>
    ''' Only the ribbon branch uses activateRibbon; after building the ribbon, the toolbars of the
    ''' menu group are hidden so both interfaces are not shown at once.
    ''' </summary>
    Friend Sub ShowToolbarOrRibbon(Optional activateRibbon As Boolean = False)
        If Application.GetSystemVariable("MENUBAR") = 1 Then
            LoadToolbar()
        Else
            LoadRibbon(activateRibbon)
            HideAllBars()
        End If
    End Sub

    ''' <summary>
    ''' In toolbar mode nothing is stored, so _identifyInfos stays Nothing and LoadRibbon later adds
    ''' no identification panel; if the tab does not exist yet, AddIdentifyInfos does nothing and
    ''' LoadRibbon uses the stored values when it creates the tab.
    ''' </summary>
    Friend Sub AddIdentificationsToRibbon(identifyInfos As List(Of IdentifyInfo), identControl As ctlIdentificationsManager)
        If Application.GetSystemVariable("MENUBAR") <> 1 Then
            _identifyInfos = identifyInfos
            _identControl = identControl
            AddIdentifyInfos()
        End If
    End Sub

    ''' <summary>
    ''' Reuses a loaded menu group when one matches; otherwise, if the toolbar is enabled, it
    ''' generates the .mns from the .mnt template, loads it and calls itself once with Returning set
    ''' so the new group gets its language filtering; Returning stops further recursion if the load
    ''' produces no matching group.
    ''' </summary>
    Private Sub LoadToolbar(Optional Returning As Boolean = False)
        Dim NewLoad As Boolean = False
        For i As Integer = 0 To Application.MenuGroups.Count - 1
            ' The match is case-insensitive through ToUpper, and the leading backslash requires
            ' the name to start a path segment, e.g. "C:\APPS\G-IRUDIA_3.MNS" gives a positive
            ' index.
            If Application.MenuGroups.Item(i).MenuFileName.ToUpper.IndexOf("\G-IRUDIA_3.") > 0 Then
                showLanguageToolBar(Application.MenuGroups.Item(i))
                NewLoad = True
                Exit For
            End If
        Next

        If Not (NewLoad) And ConfigLoader.Config.MostrarToolbar Then
            ' The .mns is generated only when it does not exist yet, so an existing file is reused
            ' as is; an empty template writes nothing.
            If Not (IO.File.Exists(GenericFunctions.getMyPath & "\ToolBar\G-Irudia_3.mns")) Then
                Dim Tdata = GenericFunctions.GetFileContents(GenericFunctions.getMyPath & "\ToolBar\G-Irudia_3.mnt")
                If Tdata <> "" Then
                    ' For example, getMyPath "C:\Apps\GIr" gives "C:/Apps/GIr/Toolbar/", so a
                    ' template entry "~icon.bmp" becomes "C:/Apps/GIr/Toolbar/icon.bmp".
                    Dim AbsPath As String = GenericFunctions.getMyPath.Replace("\", "/") & "/Toolbar/"
                    Tdata = Tdata.Replace("~", AbsPath)
                    GenericFunctions.SaveTextToFile(Tdata, GenericFunctions.getMyPath & "\ToolBar\G-Irudia_3.mns")
                End If
            End If
            Application.MenuGroups.Load(GenericFunctions.getMyPath & "\ToolBar\G-Irudia_3.mns")
            If Not (Returning) Then LoadToolbar(True)
        End If
    End Sub

    ''' <summary>
    ''' Toolbars are matched by a "-" plus language suffix, e.g. with ActLang "es" a toolbar named
    ''' "Main-ES" follows MostrarToolbar and every other toolbar is hidden; MenuGroup is typed
    ''' Object, so these members are late bound.
    ''' </summary>
    Private Sub showLanguageToolBar(MenuGroup As Object)
        For i = 0 To MenuGroup.Toolbars.Count - 1
            If MenuGroup.Toolbars.Item(i).Name.ToUpper.EndsWith("-" & ConfigLoader.Config.ActLang.ToUpper) Then
                MenuGroup.Toolbars.Item(i).Visible() = ConfigLoader.Config.MostrarToolbar
            Else
                MenuGroup.Toolbars.Item(i).Visible() = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' If reading MenuGroups throws, the exception is swallowed and nothing is hidden; groups are
    ''' selected with the same file-name test as LoadToolbar.
    ''' </summary>
    Private Sub HideAllBars()
        Dim MenuGroups As Object = Nothing
        Try
            MenuGroups = Application.MenuGroups
        Catch ex As Exception
        End Try
        If Not IsNothing(MenuGroups) Then
            For j As Integer = 0 To MenuGroups.Count - 1
                If Application.MenuGroups.Item(j).MenuFileName.ToUpper.IndexOf("\G-IRUDIA_3.") > 0 Then
                    Dim menuGroup As Object = MenuGroups.Item(j)
                    For i = 0 To menuGroup.Toolbars.Count - 1
                        menuGroup.Toolbars.Item(i).Visible() = False
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Icons are read from the Toolbar folder beside the executing assembly; CodeBase is a file
    ''' URI, and the Replace strips the "file:\" prefix left after GetDirectoryName, while any
    ''' failure yields Nothing so the button just has no image.
    ''' </summary>
    Private Function getBitmap(fileName As String) As BitmapImage
        Try
            Dim folder As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).Replace("file:\", "") & "\Toolbar\"
            Return New BitmapImage((New Uri(folder & fileName)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' One instance is attached to each ribbon button; CanExecute always returns True and
    ''' CanExecuteChanged is never raised, so buttons are never disabled through the command.
    ''' </summary>
    Private Class MyCmdHandler
        Implements ICommand

        Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        ''' <summary>
        ''' The parameter is the clicked button itself; a checked toggle activates the IdentifyInfo
        ''' in its Tag and an unchecked one passes Nothing, while plain buttons are dispatched on
        ''' the trimmed CommandParameter set by GetRibbonButton.
        ''' </summary>
        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            If Not ToolbarAndRibbonManager.applyingChanges Then
                Dim btn As RibbonToggleButton = TryCast(parameter, RibbonToggleButton)
                If Not IsNothing(btn) Then
                    If btn.IsChecked Then
                        _identControl.ActivateInfo(btn.Tag)
                    Else
                        _identControl.ActivateInfo(Nothing)
                    End If
                Else
                    Dim btn2 As RibbonButton = TryCast(parameter, RibbonButton)
                    If Not IsNothing(btn2) Then
                        Select Case btn2.CommandParameter
                            Case "G-Irudia"
                                G_Irudia.MyCommands.GIr()
                            Case "G-Irudia-GetFullBG"
                                G_Irudia.MyCommands.GetFullExtentBackground()
                            Case "G-Irudia-GetBG"
                                G_Irudia.MyCommands.GetBackground()
                            Case "G-Irudia-ClearBG"
                                G_Irudia.MyCommands.ClearBackground()
                            Case "G-Irudia-Help"
                                G_Irudia.MyCommands.ShowHelp()
                            ' Activates the IdentifyInfo held in the button's Tag without any
                            ' checked state.
                            Case "Ident"
                                _identControl.ActivateInfo(btn2.Tag)
                            ' An unknown CommandParameter shows a warning naming the parameter
                            ' instead of failing silently.
                            Case Else
                                MsgBox("Method '" & btn2.CommandParameter & "' not supported", MsgBoxStyle.Exclamation, "G-Irudia")
                        End Select
                    End If
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Builds a large vertical button with the same icon for both sizes; e.g. command
    ''' "G-Irudia-Help" gives Id "rbG-Irudia-Help", and CommandParameter must stay equal to the Case
    ''' strings in Execute and in LoadRibbon's relabelling switch.
    ''' </summary>
    Private Function GetRibbonButton(command As String, smallIcon As String, bigIcon As String, title As String, content As String) As RibbonButton
        Dim button As New RibbonButton()
        button.Id = "rb" & command
        button.CommandParameter = command.Trim
        button.ShowText = True
        button.Text = title
        button.Image = getBitmap(smallIcon)
        button.LargeImage = getBitmap(bigIcon)
        button.ShowImage = True
        button.Size = RibbonItemSize.Large
        button.ShowToolTipOnDisabled = True
        button.CommandHandler = New MyCmdHandler
        button.Name = title
        button.Description = content
        button.Orientation = System.Windows.Controls.Orientation.Vertical
        Return button
    End Function

    ''' <summary>
    ''' Does nothing when no ribbon is available; the first call creates the tab, and later calls
    ''' (for instance after a language change) find it by Id and only replace texts from the
    ''' language table.
    ''' </summary>
    Private Sub LoadRibbon(activateRibbon As Boolean)
        Dim myRibbon As RibbonControl = ComponentManager.Ribbon
        If Not IsNothing(myRibbon) Then
            _tab = myRibbon.Tabs.FirstOrDefault(Function(aTab) aTab.Id = "G-IRUDIA_TAB")
            If (IsNothing(_tab)) OrElse (Not (_tab.Id.Equals("G-IRUDIA_TAB", StringComparison.InvariantCultureIgnoreCase))) Then
                _tab = New RibbonTab()
                _tab.Tag = "G-Irudia"
                _tab.Title = "G-Irudia"
                _tab.Id = "G-IRUDIA_TAB"
                myRibbon.Tabs.Add(_tab)
                Dim SourcePanel As New RibbonPanelSource()
                Dim Panel As New RibbonPanel()
                SourcePanel.Title = "G-Irudia"
                Panel.Source = SourcePanel
                _tab.Panels.Add(Panel)

                SourcePanel.Items.Add(GetRibbonButton("G-Irudia", "paleta.ico", "paleta.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.palette.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.palette.Description")))
                SourcePanel.Items.Add(GetRibbonButton("G-Irudia-GetFullBG", "inicial.ico", "inicial.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.GetFullBG.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.GetFullBG.Description")))
                SourcePanel.Items.Add(GetRibbonButton("G-Irudia-GetBG", "obtener.ico", "obtener.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.GetBG.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.GetBG.Description")))
                SourcePanel.Items.Add(GetRibbonButton("G-Irudia-ClearBG", "eliminar.ico", "eliminar.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.ClearBG.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.ClearBG.Description")))
                SourcePanel.Items.Add(GetRibbonButton("G-Irudia-Help", "about.ico", "about.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.Help.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.Help.Description")))

                ' Adds the identification panel only if AddIdentificationsToRibbon already stored
                ' a non-empty list.
                AddIdentifyInfos()
            Else
                ' Relabelling relies on the command panel being the first panel, as the creation
                ' branch adds it.
                Dim SourcePanel As RibbonPanelSource = _tab.Panels.ElementAt(0).Source
                For Each LstButton As Object In SourcePanel.Items
                    Dim Button As RibbonButton = TryCast(LstButton, RibbonButton)
                    If Not IsNothing(Button) Then
                        Select Case Button.CommandParameter
                            Case "G-Irudia"
                                Button.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.palette.Title")
                                Button.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.palette.Description")
                            Case "G-Irudia-GetFullBG"
                                Button.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.GetFullBG.Title")
                                Button.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.GetFullBG.Description")
                            Case "G-Irudia-GetBG"
                                Button.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.GetBG.Title")
                                Button.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.GetBG.Description")
                            Case "G-Irudia-ClearBG"
                                Button.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.ClearBG.Title")
                                Button.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.ClearBG.Description")
                            Case "G-Irudia-Help"
                                Button.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.Help.Title")
                                Button.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.Help.Description")
                        End Select
                    End If
                Next
                ' The identification panel exists only when identifications were added.
                If _tab.Panels.Count > 1 Then
                    SourcePanel = _tab.Panels.ElementAt(1).Source

                    ' The panel's Tag holds its language key, set by AddIdentifyInfos, so the
                    ' title can be translated again.
                    SourcePanel.Title = ConfigLoader.Config.Lang.getText4Key(SourcePanel.Tag)
                    For Each Itm As RibbonItem In SourcePanel.Items
                        For Each SItm As RibbonItem In CType(Itm, RibbonRowPanel).Items
                            If SItm.GetType Is GetType(RibbonToggleButton) Then
                                ' Rows also contain RibbonRowBreak items, hence the type test;
                                ' each toggle's Tag holds its IdentifyInfo, whose IdentNames is
                                ' indexed by the active language code.
                                CType(SItm, RibbonToggleButton).Text = CType(SItm.Tag, IdentifyInfo).IdentNames.Item(ConfigLoader.Config.ActLang)
                            End If
                        Next
                    Next
                End If
            End If
            ' _tab is set in both branches here, so activation needs no null test.
            If activateRibbon Then
                _tab.IsActive = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each button is followed by a RibbonRowBreak and a row is closed at 6 items, so rows hold 3
    ''' buttons; e.g. 7 identifications give rows of 3, 3 and 1.
    ''' </summary>
    Private Sub AddIdentifyInfos()
        If Not IsNothing(_tab) AndAlso Not IsNothing(_identifyInfos) AndAlso _identifyInfos.Count > 0 Then
            Dim SourcePanel As New RibbonPanelSource()
            SourcePanel.Tag = "ribbon.IdentifyInfosPnl"
            SourcePanel.Title = ConfigLoader.Config.Lang.getText4Key(SourcePanel.Tag)
            Dim Panel As New RibbonPanel()
            Panel.Source = SourcePanel
            _tab.Panels.Add(Panel)
            Dim Row As New RibbonRowPanel()
            SourcePanel.Items.Add(Row)
            For Each IdtInfo As IdentifyInfo In _identifyInfos
                If Row.Items.Count >= 6 Then
                    Row = New RibbonRowPanel()
                    SourcePanel.Items.Add(Row)
                End If
                Dim toggleButton As New RibbonToggleButton
                ' The Tag keeps the IdentifyInfo so Execute, relabelling and IdentificationStart
                ' can map the button back to its identification.
                toggleButton.Id = "rbIdent" & IdtInfo.ID
                toggleButton.CommandParameter = "Ident"
                toggleButton.ShowText = True
                toggleButton.Text = IdtInfo.IdentNames.Item(ConfigLoader.Config.ActLang)
                ' IconURL must be an absolute URI, since the Uri constructor throws on a relative
                ' string and, unlike getBitmap, nothing here catches it.
                toggleButton.Image = New BitmapImage((New Uri(IdtInfo.IconURL)))
                toggleButton.LargeImage = New BitmapImage((New Uri(IdtInfo.IconURL)))
                toggleButton.ShowImage = True
                toggleButton.Size = RibbonItemSize.Standard
                toggleButton.CommandHandler = New MyCmdHandler
                toggleButton.Name = IdtInfo.IdentNames.Item(ConfigLoader.Config.ActLang)
                toggleButton.Orientation = System.Windows.Controls.Orientation.Horizontal
                toggleButton.IsToolTipEnabled = False
                toggleButton.Tag = IdtInfo
                Row.Items.Add(toggleButton)
                Row.Items.Add(New RibbonRowBreak)
            Next
        End If
    End Sub

    Private Sub IdentificationCancelled() Handles _identControl.IdentificationCancelled
        ' The identification panel is assumed to be the second panel, because LoadRibbon always
        ' adds the command panel first and AddIdentifyInfos adds its panel after it; with no
        ' identifications there is no such panel.
        If _tab.Panels.Count < 2 Then Exit Sub
        ' Unchecks every toggle in every row, leaving row breaks untouched.
        Dim SourcePanel As RibbonPanelSource = _tab.Panels.ElementAt(1).Source
        For Each Itm As RibbonItem In SourcePanel.Items
            For Each SItm As RibbonItem In CType(Itm, RibbonRowPanel).Items
                If SItm.GetType Is GetType(RibbonToggleButton) Then
                    CType(SItm, RibbonToggleButton).IsChecked = False
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Unchecks all toggles with applyingChanges raised so the resets are not turned into
    ''' ActivateInfo calls, then checks each toggle whose Tag equals identInfo; panel 1 is read
    ''' directly, so identifications must already be on the ribbon.
    ''' </summary>
    Private Sub IdentificationStart(identInfo As IdentifyInfo) Handles _identControl.IdentificationStart
        applyingChanges = True
        IdentificationCancelled()
        applyingChanges = False
        Dim SourcePanel As RibbonPanelSource = _tab.Panels.ElementAt(1).Source
        For Each Itm As RibbonItem In SourcePanel.Items
            For Each SItm As RibbonItem In CType(Itm, RibbonRowPanel).Items
                If SItm.GetType Is GetType(RibbonToggleButton) AndAlso SItm.Tag.Equals(identInfo) Then
                    CType(SItm, RibbonToggleButton).IsChecked = True
                End If
            Next
        Next
    End Sub

End Module
