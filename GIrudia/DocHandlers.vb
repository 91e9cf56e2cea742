''' <summary>
''' Keeps one MapGettingFunctions per drawing in that document's UserData, under a key made from the
''' configured app name, and connects ZwCAD command, pointer and view events to it. When AutoRequest
''' is on, each handler looks up the getter for the active document and for the event's document,
''' and acts only when the two are equal, so events from documents in the background are ignored.
''' Command ends and pointer moves call GetBG(True) directly. View changes go through one shared 500
''' ms Forms timer that waits until no mouse button is held. Handlers pass no label, so they never
''' create a getter themselves.
''' </summary>
Module DocHandlers
    ''' <summary>
    ''' Debounce timer shared by all documents; Nothing means no view change is waiting to be
    ''' handled.
    ''' </summary>
    Private tmr As System.Windows.Forms.Timer = Nothing
    ''' <summary>
    ''' Document whose view change first started the timer; restarts within the same burst do not
    ''' replace it.
    ''' </summary>
    Private timerDocument
    ''' <summary>
    ''' Win32 call whose result is nonzero while the given key or mouse button is down; tmrTick
    ''' polls it to wait out drags.
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short


    Public Function getActiveDocMapGetter(lbUpdating As Windows.Forms.Label, context As Threading.SynchronizationContext) As MapGettingFunctions
        Return getDocMapGetter(lbUpdating,
                           ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument, context)
    End Function

    ''' <summary>
    ''' Creates a getter only when a label is supplied and none is stored yet, so later calls return
    ''' the same stored instance; callers passing Nothing only find getters that were created
    ''' elsewhere.
    ''' </summary>
    Public Function getDocMapGetter(lbUpdating As Windows.Forms.Label, Doc As ZwSoft.ZwCAD.ApplicationServices.Document, context As Threading.SynchronizationContext) As MapGettingFunctions
        If Not Doc.UserData.ContainsKey(ConfigLoader.Config.AppName & "-MapGetter") AndAlso
            Not IsNothing(lbUpdating) Then
            Doc.UserData.Add(ConfigLoader.Config.AppName & "-MapGetter", New MapGettingFunctions(Doc, lbUpdating, context))
        End If
        Return Doc.UserData(ConfigLoader.Config.AppName & "-MapGetter")
    End Function

    ''' <summary>
    ''' The getter is disposed before its key is removed, so its resources are released before the
    ''' document loses track of it; this only affects the active document.
    ''' </summary>
    Public Sub RemoveMapGetter()
        If ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.ContainsKey(ConfigLoader.Config.AppName & "-MapGetter") Then
            CType(ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData(ConfigLoader.Config.AppName & "-MapGetter"), MapGettingFunctions).Dispose()
            ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.Remove(ConfigLoader.Config.AppName & "-MapGetter")
        End If
    End Sub

    Public Function HasMaps() As Boolean
        Return ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.UserData.ContainsKey(ConfigLoader.Config.AppName & "-MapGetter")
    End Function

    Public Sub ShowMessage(Message As String)
        ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Message)
    End Sub

    ''' <summary>
    ''' o is the document whose command finished; only ZOOM and MAPUICMDPICKSET lead to a request,
    ''' and any exception from GetBG is swallowed.
    ''' </summary>
    Public Sub cmdEnded(o As Object, e As ZwSoft.ZwCAD.ApplicationServices.CommandEventArgs)

        If ConfigLoader.Config.AutoRequest Then
            Dim activeGetter As MapGettingFunctions = getActiveDocMapGetter(Nothing, Threading.SynchronizationContext.Current)
            Dim senderGetter As MapGettingFunctions = getDocMapGetter(Nothing, o, Threading.SynchronizationContext.Current)

            If Not IsNothing(activeGetter) Then
                If Not IsNothing(senderGetter) Then
                    If activeGetter.Equals(senderGetter) Then
                        Try
                            If e.GlobalCommandName = "ZOOM" Or e.GlobalCommandName = "MAPUICMDPICKSET" Then
                                senderGetter.GetBG(True)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs on pointer movement, so it avoids repeated requests by comparing the current view size
    ''' and box with the values stored on the getter.
    ''' </summary>
    Public Sub cmdPointed(o As Object, e As ZwSoft.ZwCAD.EditorInput.PointMonitorEventArgs)
        If ConfigLoader.Config.AutoRequest Then
            Dim activeGetter As MapGettingFunctions = getActiveDocMapGetter(Nothing, Threading.SynchronizationContext.Current)
            Dim senderGetter As MapGettingFunctions = getDocMapGetter(Nothing, CType(o, ZwSoft.ZwCAD.EditorInput.Editor).Document, Threading.SynchronizationContext.Current)

            If Not IsNothing(activeGetter) Then
                If Not IsNothing(senderGetter) Then
                    If activeGetter.Equals(senderGetter) Then
                        Try
                            ' With the layout unchanged, a paper layout where CVPORT is 1 (paper
                            ' space itself, no viewport entered) requests nothing; e.g. staying on
                            ' a layout with no viewport active exits here on every move.
                            If activeGetter.oldSpace = ZwSoft.ZwCAD.DatabaseServices.LayoutManager.Current.CurrentLayout Then
                                If Not String.Equals(activeGetter.oldSpace, "model", StringComparison.InvariantCultureIgnoreCase) Then
                                    If ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("CVPORT") = 1 Then
                                        Exit Sub
                                    End If
                                End If
                            Else
                                ' A new layout is recorded, and the view extent is then compared
                                ' as usual.
                                activeGetter.oldSpace = ZwSoft.ZwCAD.DatabaseServices.LayoutManager.Current.CurrentLayout
                            End If

                            ' The request object is built only to read the current view size and
                            ' box for comparison.
                            Dim peticion As New ExtensionPeticion(ConfigLoader.Config.getServiceBox(), ConfigLoader.Config.ActSRID)

                            ' The box is compared as its "; "-joined text, so any change in that
                            ' text triggers GetBG; storing both values afterwards makes further
                            ' moves over the same view do nothing.
                            If activeGetter.oldSize <> peticion.ViewSize Or activeGetter.oldBox <> peticion.Box.toString("; ") Then
                                activeGetter.GetBG(True)
                                activeGetter.oldSize = peticion.ViewSize
                                activeGetter.oldBox = peticion.Box.toString("; ")
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub viewChanged(o As Object, e As System.EventArgs)
        If ConfigLoader.Config.AutoRequest Then
            Dim activeGetter As MapGettingFunctions = getActiveDocMapGetter(Nothing, Threading.SynchronizationContext.Current)

            Dim senderGetter As MapGettingFunctions = getDocMapGetter(Nothing, o, Threading.SynchronizationContext.Current)
            If Not IsNothing(activeGetter) Then
                If Not IsNothing(senderGetter) Then
                    If activeGetter.Equals(senderGetter) Then

                        ' Unlike cmdPointed, there is no check for the model layout name here, so
                        ' the CVPORT test alone decides whether to stop.
                        If activeGetter.oldSpace = ZwSoft.ZwCAD.DatabaseServices.LayoutManager.Current.CurrentLayout Then
                            If ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("CVPORT") = 1 Then
                                Exit Sub
                            End If
                        End If
                        ' The layout is stored even when it is unchanged, then the debounce timer
                        ' is armed.
                        activeGetter.oldSpace = ZwSoft.ZwCAD.DatabaseServices.LayoutManager.Current.CurrentLayout

                        Try
                            'obten mapa en activo
                            If IsNothing(tmr) Then
                                ' The first change in a burst records its document and creates the
                                ' timer; later changes stop it instead, so Enabled = True below
                                ' restarts the 500 ms countdown and only a pause of 500 ms lets a
                                ' tick through.
                                timerDocument = o
                                'New temporizador
                                tmr = New Windows.Forms.Timer With {.Interval = 500}
                                AddHandler tmr.Tick, AddressOf tmrTick
                            Else
                                'reset temporizador
                                tmr.Stop()
                            End If
                            tmr.Enabled = True
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' While any mouse button is held, such as during a middle-button pan, the tick does nothing
    ''' and the timer keeps running, so the check repeats every 500 ms until all buttons are
    ''' released.
    ''' </summary>
    Private Sub tmrTick()
        If GetAsyncKeyState(System.Windows.Forms.Keys.MButton) = 0 Then
            If GetAsyncKeyState(System.Windows.Forms.Keys.LButton) = 0 Then
                If GetAsyncKeyState(System.Windows.Forms.Keys.RButton) = 0 Then
                    If GetAsyncKeyState(System.Windows.Forms.Keys.XButton1) = 0 Then
                        If GetAsyncKeyState(System.Windows.Forms.Keys.XButton2) = 0 Then
                            ' The timer is stopped before GetBG so it does not tick again for this
                            ' burst.
                            tmr.Stop()
                            Dim activeGetter As MapGettingFunctions = getActiveDocMapGetter(Nothing, Threading.SynchronizationContext.Current)
                            Dim senderGetter As MapGettingFunctions = getDocMapGetter(Nothing, timerDocument, Threading.SynchronizationContext.Current)
                            If Not IsNothing(activeGetter) Then
                                If Not IsNothing(senderGetter) Then
                                    If activeGetter.Equals(senderGetter) Then
                                        senderGetter.GetBG(True)
                                    End If
                                End If
                            End If
                            ' Disposing and clearing both fields lets the next view change create
                            ' a fresh timer and record its own document.
                            tmr.Dispose()
                            tmr = Nothing
                            timerDocument = Nothing
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Brings the main window forward by its title, then queues an Escape to the active document
    ''' without echo, so a prompt or command that is running gets cancelled.
    ''' </summary>
    Public Sub CancelCommands()
        AppActivate(ZwSoft.ZwCAD.ApplicationServices.Application.MainWindow.Text)

        If Not IsNothing(ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument) Then
            ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(vbEsc, False, True, False)
        End If

    End Sub

End Module
