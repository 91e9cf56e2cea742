' Keeps one map-fetching object per drawing in the document's UserData and connects editor events
' to it, so the background map is requested again when the view changes. Callers create the getter
' by passing a label. The event handlers pass Nothing, so they only find an existing getter, and
' they act only when the sending document's getter is the same object as the active document's.
' Command ends, pointer moves and view changes each lead to GetBG(True); view changes go through a
' shared 500 ms timer that waits until all mouse buttons are released.
Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices

Module DocHandlers
#Region "Leer Estado Teclado"
    ' API que nos informa del estado de una tecla del teclado
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short
    ''' <summary>
    ''' Shared by all documents, so only one debounce can be pending at a time; Nothing means none
    ''' is pending.
    ''' </summary>
    Private tmr As Timer = Nothing
    Private timerDocument As Object
#End Region

    Public Function getActiveDocMapGetter(ByVal lbUpdating As Label, context As Threading.SynchronizationContext) As MapGettingFunctions
        Return getDocMapGetter(lbUpdating, Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument, context)
    End Function

    ''' <summary>
    ''' Lazily creates the getter under the key AppName &amp; "-MapGetter", but only when a label is
    ''' given; handlers that pass Nothing never add one and get back whatever is stored, possibly
    ''' Nothing.
    ''' </summary>
    Public Function getDocMapGetter(ByVal lbUpdating As Label, ByVal Doc As Document, context As Threading.SynchronizationContext) As MapGettingFunctions
        If Not Doc.UserData.ContainsKey(ConfigLoader.Config.AppName + "-MapGetter") Then
            If Not IsNothing(lbUpdating) Then
                Doc.UserData.Add(ConfigLoader.Config.AppName + "-MapGetter", New MapGettingFunctions(Doc, lbUpdating, context))
            End If
        End If
        Return Doc.UserData(ConfigLoader.Config.AppName + "-MapGetter")
    End Function

    ''' <summary>
    ''' Disposes the getter before dropping it from UserData, so its resources are released before
    ''' the reference is lost; does nothing if the active document has no getter.
    ''' </summary>
    Public Sub RemoveMapGetter()
        If Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.ContainsKey(ConfigLoader.Config.AppName + "-MapGetter") Then
            DirectCast(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData(ConfigLoader.Config.AppName + "-MapGetter"), MapGettingFunctions).Dispose()
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.Remove(ConfigLoader.Config.AppName + "-MapGetter")
        End If
    End Sub

    Public Function HasMaps() As Boolean
        Return Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.ContainsKey(ConfigLoader.Config.AppName + "-MapGetter")
    End Function

    Public Sub ShowMessage(ByVal Message As String)
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Message)
    End Sub

    ''' <summary>
    ''' Requests only when the command that ended is ZOOM or MAPUICMDPICKSET and the sender is the
    ''' active document; any failure in the request is swallowed so the command flow is not
    ''' disturbed.
    ''' </summary>
    Public Sub cmdEnded(ByVal o As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
        If ConfigLoader.Config.AutoRequest Then
            Dim activeGetter As MapGettingFunctions = getActiveDocMapGetter(Nothing, Threading.SynchronizationContext.Current)
            Dim senderGetter As MapGettingFunctions = getDocMapGetter(Nothing, o, Threading.SynchronizationContext.Current)
            If Not IsNothing(activeGetter) AndAlso Not IsNothing(senderGetter) AndAlso activeGetter.Equals(senderGetter) Then
                Try
                    If e.GlobalCommandName = "ZOOM" Or e.GlobalCommandName = "MAPUICMDPICKSET" Then
                        senderGetter.GetBG(True)
                    End If
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every pointer move, so it requests only when the view differs from the last one
    ''' recorded on the getter.
    ''' </summary>
    Public Sub cmdPointed(ByVal o As Object, ByVal e As Autodesk.AutoCAD.EditorInput.PointMonitorEventArgs)
        If ConfigLoader.Config.AutoRequest Then
            Dim activeGetter As MapGettingFunctions = getActiveDocMapGetter(Nothing, Threading.SynchronizationContext.Current)
            Dim senderGetter As MapGettingFunctions = getDocMapGetter(Nothing, DirectCast(o, Autodesk.AutoCAD.EditorInput.Editor).Document, Threading.SynchronizationContext.Current)
            If Not IsNothing(activeGetter) AndAlso Not IsNothing(senderGetter) AndAlso activeGetter.Equals(senderGetter) Then
                Try
                    ' If the layout is the same as last time and CVPORT is 1 (paper space itself
                    ' rather than a viewport), nothing is requested. A layout change just records
                    ' the new name and falls through to the comparison.
                    If activeGetter.oldSpace = Autodesk.AutoCAD.DatabaseServices.LayoutManager.Current.CurrentLayout Then
                        If Not String.Equals(activeGetter.oldSpace, "model", StringComparison.InvariantCultureIgnoreCase) Then
                            If Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("CVPORT") = 1 Then
                                Exit Sub
                            End If
                        End If
                    Else
                        activeGetter.oldSpace = Autodesk.AutoCAD.DatabaseServices.LayoutManager.Current.CurrentLayout
                    End If
                    Dim peticion As New ExtensionPeticion(ConfigLoader.Config.getServiceBox, ConfigLoader.Config.ActSRID)
                    ' Extent and width are compared with the values cached on the getter, with the
                    ' box compared as its "; " string. Example: a pan changes only Box, which
                    ' still triggers a request, and then both caches are updated.
                    If (activeGetter.oldSize <> peticion.ViewSize) Or (activeGetter.oldBox <> peticion.Box.toString("; ")) Then
                        activeGetter.GetBG(True)
                        activeGetter.oldSize = peticion.ViewSize
                        activeGetter.oldBox = peticion.Box.toString("; ")
                    End If
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Public Sub viewChanged(ByVal o As Object, ByVal e As EventArgs)
        If ConfigLoader.Config.AutoRequest Then
            Dim activeGetter As MapGettingFunctions = getActiveDocMapGetter(Nothing, Threading.SynchronizationContext.Current)
            Dim senderGetter As MapGettingFunctions = getDocMapGetter(Nothing, DirectCast(o, Document), Threading.SynchronizationContext.Current)
            If Not IsNothing(activeGetter) AndAlso Not IsNothing(senderGetter) AndAlso activeGetter.Equals(senderGetter) Then
                Try
                    ' Debounces view changes: each change restarts the 500 ms timer, so one
                    ' request follows a burst of changes. timerDocument keeps the document of the
                    ' first change in the burst.
                    If IsNothing(tmr) Then
                        timerDocument = o
                        tmr = New Timer()
                        tmr.Interval = 500
                        AddHandler tmr.Tick, AddressOf tmrTick
                    Else
                        tmr.Stop()
                    End If
                    tmr.Enabled = True
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Private Sub tmrTick()
        ' GetAsyncKeyState is nonzero while a button is down, so during a drag the timer keeps
        ' ticking every 500 ms without requesting; the request happens at the first tick with
        ' every mouse button up.
        If GetAsyncKeyState(System.Windows.Forms.Keys.MButton) = 0 AndAlso GetAsyncKeyState(System.Windows.Forms.Keys.LButton) = 0 AndAlso GetAsyncKeyState(System.Windows.Forms.Keys.RButton) = 0 AndAlso GetAsyncKeyState(System.Windows.Forms.Keys.XButton1) = 0 AndAlso GetAsyncKeyState(System.Windows.Forms.Keys.XButton2) = 0 Then
            tmr.Stop()
            Dim activeGetter As MapGettingFunctions = getActiveDocMapGetter(Nothing, Threading.SynchronizationContext.Current)
            ' Uses the document recorded when the burst began; if another document became active
            ' meanwhile, the getters differ and nothing is requested, but the timer is still torn
            ' down.
            Dim senderGetter As MapGettingFunctions = getDocMapGetter(Nothing, timerDocument, Threading.SynchronizationContext.Current)
            If Not IsNothing(activeGetter) AndAlso Not IsNothing(senderGetter) AndAlso activeGetter.Equals(senderGetter) Then
                senderGetter.GetBG(True)
            End If
            tmr.Dispose()
            tmr = Nothing
            timerDocument = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Brings the main window to the front by its title, then queues an Escape character to the
    ''' active document without echo, which cancels a running command.
    ''' </summary>
    Public Sub CancelCommands()
        AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
        If Not IsNothing(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument) Then
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(Chr(27), False, True, False)
        End If
    End Sub
End Module
