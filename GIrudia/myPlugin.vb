' Connects the plugin to the CAD load cycle. Initialize loads the config, may open the palette,
' adds the plugin folder to TRUSTEDPATHS on newer versions, and registers handlers. Those handlers
' hide the toolbar or ribbon through ToolbarAndRibbonManager once the ribbon exists and again on
' every MENUBAR change, and clear the config cache when the CAD quits. Terminate does nothing.
Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.ApplicationServices

Public Class MyPlugin
    Implements ZwSoft.ZwCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' This runs as ribbon items initialize. The first time the ribbon exists, it hides it and
    ''' unsubscribes, so the work happens once.
    ''' </summary>
    Private Sub ComponentManager_ItemInitialized(sender As Object, e As ZwSoft.Windows.RibbonItemEventArgs)
        If Not IsNothing(ZwSoft.Windows.ComponentManager.Ribbon) Then
            ToolbarAndRibbonManager.ShowToolbarOrRibbon(False)
            RemoveHandler ZwSoft.Windows.ComponentManager.ItemInitialized, AddressOf ComponentManager_ItemInitialized
        End If
    End Sub

    Private Sub AcApp_SystemVariableChanged(sender As Object, e As ZwSoft.ZwCAD.ApplicationServices.SystemVariableChangedEventArgs)
        If e.Name = "MENUBAR" Then
            ToolbarAndRibbonManager.ShowToolbarOrRibbon(False)
        End If
    End Sub

    Private Sub CADExiting()
        Try
            ' Any exception is swallowed so it does not escape from the quit event.
            ConfigLoader.Config.clearCache()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        ConfigLoader.Config.LoadConfig()

        ' Or does not short-circuit, so both functions are always evaluated.
        If GenericFunctions.IsFirstRun() Or GenericFunctions.GetCADKind = GenericFunctions.CADKind.ZRX Then
            G_Irudia.MyCommands.GIr()
        End If

        ' And binds tighter than Or, so this reads (Major = 19 And Minor > 0) Or Major > 19.
        ' Version 19.0 is skipped, while 19.1 and 20.x pass.
        If ZwSoft.ZwCAD.ApplicationServices.Application.Version.Major = 19 And ZwSoft.ZwCAD.ApplicationServices.Application.Version.Minor > 0 Or ZwSoft.ZwCAD.ApplicationServices.Application.Version.Major > 19 Then
            Dim TrustedPaths As String = CType(ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("TRUSTEDPATHS"), String)
            Dim MyPath As String = GenericFunctions.getMyPath()
            ' Both strings are wrapped in semicolons so only a whole entry matches. Example: for
            ' "C:\a;C:\b", ";C:\b;" is found in ";C:\a;C:\b;;". The match is exact and
            ' case-sensitive.
            If (";" & TrustedPaths & ";").IndexOf(";" & MyPath & ";") < 0 Then
                ' A separator is added only to a non-empty list that lacks one, so the new value
                ' always ends with ";".
                If TrustedPaths <> "" AndAlso Not TrustedPaths.EndsWith(";") Then
                    TrustedPaths = TrustedPaths & ";"
                End If
                ZwSoft.ZwCAD.ApplicationServices.Application.SetSystemVariable("TRUSTEDPATHS", TrustedPaths & MyPath & ";")
            End If
        End If

        AddHandler ZwSoft.ZwCAD.ApplicationServices.Application.QuitWillStart, Sub(a, b) CADExiting()

        If Not ConfigLoader.Config.IsConfigLoaded Then
            ConfigLoader.Config.LoadConfig()
        End If

        ' When the ribbon is not built yet at load time, hiding it is deferred to ItemInitialized.
        If IsNothing(ZwSoft.Windows.ComponentManager.Ribbon) Then
            AddHandler ZwSoft.Windows.ComponentManager.ItemInitialized, AddressOf ComponentManager_ItemInitialized
        Else
            ToolbarAndRibbonManager.ShowToolbarOrRibbon(False)
        End If

        AddHandler ZwSoft.ZwCAD.ApplicationServices.Application.SystemVariableChanged, AddressOf AcApp_SystemVariableChanged 'Enmascaramiento de la cinta si se oculta la barra de menús

    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

End Class
