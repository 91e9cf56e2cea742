' Registers AutoCAD commands that all work through one shared GMain control, created lazily by
' whichever command runs first. G-Irudia wraps that control in a palette set on its first call and
' only reshows it afterwards. The background and help commands create the control if needed and
' then delegate to it. Because both fields are shared statics, every command in the session reuses
' the same control and palette.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports System.Resources

Namespace G_Irudia
Public Class MyCommands

    Friend Shared myMain As GMain = Nothing

    Friend Shared WithEvents m_ps As PaletteSet = Nothing

    Private Shared tmr As System.Windows.Forms.Timer

    <CommandMethod("G-Irudia", CommandFlags.Modal)> _
    Public Shared Sub GIr()
        ' The palette is built and styled only on the first call, and later calls skip to showing
        ' it.
        If m_ps Is Nothing Then
            m_ps = New PaletteSet(ConfigLoader.Config.AppName, New Guid("c6896a92-a945-b131-c372-5f587cce2829"))
            m_ps.Name = ConfigLoader.Config.AppName
            ' A background or help command may already have created the control, so that instance
            ' is reused instead of being replaced.
            If IsNothing(myMain) Then
                myMain = New GMain()
            End If
            ' Copying the control's minimum size stops the palette from being shrunk below what
            ' the control needs.
            m_ps.MinimumSize = New System.Drawing.Size(myMain.MinimumSize.Width, myMain.MinimumSize.Height)
            m_ps.Style = PaletteSetStyles.ShowPropertiesMenu Or PaletteSetStyles.ShowAutoHideButton Or PaletteSetStyles.ShowCloseButton
            m_ps.KeepFocus = True
            m_ps.Add(ConfigLoader.Config.AppName, myMain).Name = ConfigLoader.Config.AppName
            ' The size is set after Add and pads the control's minimum by 31 and 13 pixels; for
            ' example, a 300x400 minimum gives 331x413.
            m_ps.Size = New System.Drawing.Size(myMain.MinimumSize.Width + 31, myMain.MinimumSize.Height + 13)
        End If
        ' This runs on every call, so issuing the command again reopens a palette the user closed.
        m_ps.Visible = True
    End Sub

    ''' <summary>
    ''' Acts as a one-shot: the timer is stopped, disposed and cleared so it cannot tick again. The
    ''' palette is resized only while floating (Dock None), with smaller padding of 10 and 6 pixels.
    ''' </summary>
    Private Shared Sub tmrTick()
        tmr.Stop()
        tmr.Dispose()
        tmr = Nothing
        If m_ps.Dock = DockSides.None Then
            m_ps.Size = New System.Drawing.Size(myMain.MinimumSize.Width + 10, myMain.MinimumSize.Height + 6)
        End If
    End Sub

    <CommandMethod("G-Irudia-GetBG", CommandFlags.Modal)> _
    Public Shared Sub GetBackground()
        ' Creates the control the same way GIr does, so this command works even if the palette was
        ' never opened.
        If IsNothing(myMain) Then
            myMain = New GMain()
        End If
        myMain.GetBG_ActualExtent()
    End Sub

    <CommandMethod("G-Irudia-GetFullBG", CommandFlags.Modal)> _
    Public Shared Sub GetFullExtentBackground()
        If IsNothing(myMain) Then
            myMain = New GMain()
        End If
        myMain.GetBG_FullExtent()
    End Sub

    <CommandMethod("G-Irudia-ClearBG", CommandFlags.Modal)> _
    Public Shared Sub ClearBackground()
        If IsNothing(myMain) Then
            myMain = New GMain()
        End If
        myMain.ClearBG()
    End Sub

    <CommandMethod("G-Irudia-Help", CommandFlags.Modal)> _
    Public Shared Sub ShowHelp()
        If IsNothing(myMain) Then
            myMain = New GMain()
        End If
        myMain.OpenHelp()
    End Sub

End Class
End Namespace
