Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports AutoCADApplication = Autodesk.AutoCAD.ApplicationServices.Application

Imports System.Windows.Forms

Imports System.IO

Public Class MyPlugin
    Implements IExtensionApplication

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize

        'This Initialization has to be the first in the plugin
        'It loads every setting from file
        ConfigLoader.Config.LoadConfig()

        ' The palette opens by itself on the first run, and on every start when the host is of the
        ' ZRX kind.
        If GenericFunctions.IsFirstRun() Or GenericFunctions.GetCADKind() = GenericFunctions.CADKind.ZRX Then
            Global.G_Irudia.G_Irudia.MyCommands.GIr()
        End If

        '' Added as a fix for the TrustedPath error when running in vlisp with non-trusted folder 09/24/2010
        If (AutoCADApplication.Version.Major = 19 And AutoCADApplication.Version.Minor > 0) Or AutoCADApplication.Version.Major > 19 Then
            ' TRUSTEDPATHS is a semicolon-separated list of folders.
            Dim TrustedPaths As String = CType(AutoCADApplication.GetSystemVariable("TRUSTEDPATHS"), String)

            Dim MyPath As String = GenericFunctions.getMyPath()
            ' Wrapping both the list and the path in ';' makes only a whole entry count as a
            ' match, so a folder that is merely part of a longer entry is still added.
            If (";" & TrustedPaths & ";").IndexOf(";" & MyPath & ";") < 0 Then
                If TrustedPaths <> "" AndAlso Not TrustedPaths.EndsWith(";") Then
                    TrustedPaths = TrustedPaths & ";"
                End If
                AutoCADApplication.SetSystemVariable("TRUSTEDPATHS", TrustedPaths & MyPath & ";")
            End If

        End If

        '' Added in to clean database cache when CAD is exited
        AddHandler AutoCADApplication.QuitWillStart, AddressOf CADExiting

        ' Settings are loaded again only when the flag shows they are not loaded yet.
        If Not ConfigLoader.Config.IsConfigLoaded Then
            ConfigLoader.Config.LoadConfig()
        End If

        ToolbarAndRibbonManager.ShowToolbarOrRibbon(False)

        AddHandler AutoCADApplication.SystemVariableChanged, AddressOf AcApp_SystemVariableChanged

    End Sub

    Private Sub AcApp_SystemVariableChanged(sender As Object, e As SystemVariableChangedEventArgs)

        ' Only a MENUBAR change refreshes the toolbar or ribbon; every other system variable is
        ' ignored.
        If e.Name = "MENUBAR" Then
            ToolbarAndRibbonManager.ShowToolbarOrRibbon(False)
        End If

    End Sub

    ''When CAD is exiting, the plugin will store cache data before exiting
    Private Sub CADExiting()

        ''Save the cache file before CAD is closed for good
        Try
            ' Any error here is swallowed so the plug-in never interrupts the quit.
            ConfigLoader.Config.clearCache()
        Catch ex As Exception
        End Try

    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate

    End Sub
End Class
