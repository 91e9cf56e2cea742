' Registers the CAD commands that show a dockable palette hosting one shared GMain control, and
' the commands that pass background and help requests to that control. Every command creates GMain
' on demand into the shared myMain field, so the palette and the command-only entry points use the
' same instance whichever runs first. The palette set is built only on the first GIr call. Later
' calls only make it visible again. A one-shot timer corrects the floating palette's size half a
' second after it is created.
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.Windows
Imports ZwSoft.ZwCAD.Runtime

Namespace G_Irudia
Public Class MyCommands
    Friend Shared myMain As GMain = Nothing
    Friend Shared WithEvents m_ps As PaletteSet = Nothing
    Private Shared tmr As System.Windows.Forms.Timer

    <CommandMethod("G-Irudia")>
    Public Shared Sub GIr()
        If m_ps Is Nothing Then

            ' The fixed GUID gives the palette set the same identity to the host on every run.
            m_ps = New PaletteSet(ConfigLoader.Config.AppName, New Guid("c6896a92-a945-b131-c372-5f587cce2829"))
            m_ps.Name = ConfigLoader.Config.AppName

            If IsNothing(myMain) Then
                myMain = New GMain
            End If
            m_ps.MinimumSize = New Drawing.Size(myMain.MinimumSize.Width, myMain.MinimumSize.Height)

            ' Adding the styles gives the same result as Or only while each flag is a separate
            ' bit.
            m_ps.Style = PaletteSetStyles.ShowPropertiesMenu + PaletteSetStyles.ShowAutoHideButton +
                PaletteSetStyles.ShowCloseButton + PaletteSetStyles.SingleRowDock
            m_ps.KeepFocus = True

            m_ps.Add(ConfigLoader.Config.AppName, myMain).Name = ConfigLoader.Config.AppName

            m_ps.Size = New Drawing.Size(myMain.MinimumSize.Width, myMain.MinimumSize.Height)

            'No cabe de otro modo (tamaño dialog fijo 460x304)
            tmr = New System.Windows.Forms.Timer
            ' The handler stops the timer on its first tick, so the resize runs once, 500 ms after
            ' the palette is built.
            tmr.Interval = 500
            AddHandler tmr.Tick, AddressOf tmrTick
            tmr.Enabled = True
        End If
        m_ps.Visible = True
    End Sub

    ''' <summary>
    ''' The handler takes no parameters, which VB's relaxed delegate conversion allows. It disposes
    ''' of the timer before resizing so that it cannot fire again.
    ''' </summary>
    Private Shared Sub tmrTick()
        tmr.Stop()
        tmr.Dispose()
        tmr = Nothing

        ' The size is changed only while the palette floats. With a 460x304 minimum it becomes
        ' 470x310.
        If m_ps.Dock = DockSides.None Then
            m_ps.Size = New Drawing.Size(myMain.MinimumSize.Width + 10, myMain.MinimumSize.Height + 6)
        End If
    End Sub


    <CommandMethod("G-Irudia-GetBG")>
    Public Shared Sub GetBackground()
        If IsNothing(myMain) Then
            myMain = New GMain
        End If
        myMain.GetBG_ActualExtent()
    End Sub

    <CommandMethod("G-Irudia-GetFullBG")>
    Public Shared Sub GetFullExtentBackground()
        If IsNothing(myMain) Then
            myMain = New GMain
        End If
        myMain.GetBG_FullExtent()
    End Sub

    <CommandMethod("G-Irudia-ClearBG")>
    Public Shared Sub ClearBackground()
        If IsNothing(myMain) Then
            myMain = New GMain
        End If
        myMain.ClearBG()
    End Sub

    <CommandMethod("G-Irudia-Help")>
    Public Shared Sub ShowHelp()
        If IsNothing(myMain) Then
            myMain = New GMain
        End If
        myMain.OpenHelp()
    End Sub

End Class

End Namespace
