' Lets the user draw a polyline in the active ZwCAD drawing with an interactive jig, up to a
' configured vertex limit, and sends its vertices to a terrain-profile web service. InitProfile
' resets the counter and starts the drag loop. Finishing with Enter, or reaching the limit, calls
' LaunchProfile. CancelProfile and the Finish button end the drag by sending Escape to the command
' line. The service client is shared by all instances, and its ProfileFinished event is marshalled
' to the captured synchronization context so the returned profile form is shown as a modeless
' dialog. Tile holds one map tile's grid position and bounds, with text forms of the coordinates
' that use dots as decimal marks.
Imports ConfigLoader
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.GraphicsInterface
Imports System.Threading

Public Class ctlTerrainProfile

    ''' <summary>
    ''' Shared by every instance and created at most once per process; if creation fails it stays
    ''' Nothing, so the next constructed control tries again.
    ''' </summary>
    Private Shared terrProfiler As PerfilesTerreno.Perfiles = Nothing
    Public Event ProfileCancelled()
    Dim pjig As BulgePolyJig
    ''' <summary>
    ''' Captured when the control is constructed, so service callbacks can be sent back to this
    ''' thread.
    ''' </summary>
    Dim context As SynchronizationContext = SynchronizationContext.Current
    ''' <summary>
    ''' Set by CancelProfile so that the ending drag loop does not raise ProfileCancelled;
    ''' InitProfile clears it.
    ''' </summary>
    Dim canceling As Boolean = False

    Public Sub New()

        ' Esta llamada al Diseñador es obligatoria.
        InitializeComponent()
        If Not IsNothing(Config.Lang) Then
            'Si ejemplar único de proceso
            If IsNothing(terrProfiler) Then
                Try
                    terrProfiler = New PerfilesTerreno.Perfiles(Config.TerrainProfileServiceURL)
                    ' The handler is bound to the instance that created the client, so only that
                    ' control's ProfileEnded receives finished profiles.
                    AddHandler terrProfiler.ProfileFinished, AddressOf ProfileEnded
                Catch ex As Exception
                    MsgBox(Config.Lang.getText4Key("TerrainProfile.ERROR.InvalidURL"), MsgBoxStyle.Exclamation, "Loading Error")
                    ' A disabled Restart button also stops RunBulgePolyJig from starting any drag.
                    btRestart.Enabled = False
                End Try
            End If
        End If
    End Sub

    Public Sub InitProfile()
        ' The text key stored in Tag gives a template where {0} is the current vertex count and
        ' {1} is the maximum.
        lbCounter.Text = String.Format(Config.Lang.getText4Key(lbCounter.Tag.ToString), "0", Config.TerrainProfileMaxVertex)
        canceling = False
        RunBulgePolyJig()
    End Sub


    Private Sub RunBulgePolyJig()
        If btRestart.Enabled Then
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = doc.Editor

            Dim cSys As ZwSoft.ZwCAD.EditorInput.CoordinateSystem = ed.CurrentUserCoordinateSystem
            Dim jigger As New BulgePolyJig(cSys)
            pjig = jigger
            ' Drag returns when the user picks a point, types a keyword, presses Enter or cancels;
            ' the loop repeats it while the status is Keyword or OK.
            Dim res As PromptResult = ed.Drag(jigger)
            Do While res.Status = PromptStatus.Keyword Or _
                    res.Status = PromptStatus.OK
                Select Case res.Status
                    Case PromptStatus.Keyword 'deshacer el último vértice
                        If jigger.IsUndoing Then
                            ' The counter is written before RemoveLastVertex runs, so it shows
                            ' NumPoints minus two, e.g. 3 when NumPoints is 5.
                            lbCounter.Text = String.Format(Config.Lang.getText4Key(lbCounter.Tag.ToString), jigger.NumPoints - 2, Config.TerrainProfileMaxVertex)
                            jigger.RemoveLastVertex()
                        End If
                        res = ed.Drag(jigger)
                    Case PromptStatus.OK 'nuevo punto
                        ' Below the limit, a dummy vertex is added for the next pick and dragging
                        ' goes on; once NumPoints reaches the limit, the Else branch ends the
                        ' line.
                        If jigger.NumPoints < Config.TerrainProfileMaxVertex Then
                            lbCounter.Text = String.Format(Config.Lang.getText4Key(lbCounter.Tag.ToString), jigger.NumPoints, Config.TerrainProfileMaxVertex)
                            jigger.AddDummyVertex()
                            res = ed.Drag(jigger)
                        Else
                            ' Reaching the maximum finishes the line: the point just given is the last vertex.
                            lbCounter.Text = String.Format(Config.Lang.getText4Key(lbCounter.Tag.ToString), jigger.NumPoints, Config.TerrainProfileMaxVertex)
                            LaunchProfile(jigger.Points)
                            jigger.ClearJig()
                            ' Whichever way drawing ends, the jig is cleared first, and
                            ' ProfileCancelled is raised unless CancelProfile is in progress.
                            If canceling Then
                                Exit Sub
                            Else
                                RaiseEvent ProfileCancelled()
                                Return
                            End If
                        End If
                End Select
            Loop
            ' None means the user pressed Enter; the last vertex, added for a pick that never
            ' came, is dropped before launching.
            If res.Status = PromptStatus.None Then 'polilínea finalizada
                jigger.RemoveLastVertex()
                lbCounter.Text = String.Format(Config.Lang.getText4Key(lbCounter.Tag.ToString), jigger.NumPoints, Config.TerrainProfileMaxVertex)
                LaunchProfile(jigger.Points)
                jigger.ClearJig()
                If canceling Then
                    Exit Sub
                Else
                    RaiseEvent ProfileCancelled()
                    Return
                End If
            Else 'polilínea cancelada
                jigger.ClearJig()
                lbCounter.Text = String.Format(Config.Lang.getText4Key(lbCounter.Tag.ToString), "0", Config.TerrainProfileMaxVertex)
                If Not canceling Then RaiseEvent ProfileCancelled()
            End If
        End If
    End Sub

    Public Sub CancelProfile()
        If Not IsNothing(pjig) Then
            ' The flag is set before Escape is queued so that the drag loop sees it when it ends.
            canceling = True
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(vbEsc, False, True, True)
        End If
    End Sub


    Private Sub lbDraw_TextChanged(sender As Object, e As System.EventArgs) Handles lbDraw.TextChanged
        ' Only text that still holds a placeholder is formatted; the new text has none, so the
        ' change event it triggers does nothing.
        If lbDraw.Text.IndexOf("{") >= 0 Then
            lbDraw.Text = String.Format(lbDraw.Text, Config.TerrainProfileMaxVertex)
        End If
    End Sub
    Private Sub lbCounter_TextChanged(sender As Object, e As System.EventArgs) Handles lbCounter.TextChanged
        If lbCounter.Text.IndexOf("{") >= 0 Then
            lbCounter.Text = String.Format(lbCounter.Text, "0", Config.TerrainProfileMaxVertex)
        End If
    End Sub

    Private Sub btFinish_Click(sender As Object, e As System.EventArgs) Handles btFinish.Click
        ' Escape ends the pending drag, and RunBulgePolyJig then takes its cancel branch without
        ' calling the service.
        Application.DocumentManager.MdiActiveDocument.SendStringToExecute(vbEsc, False, True, True)
        If Not canceling Then RaiseEvent ProfileCancelled()
    End Sub

    Private Sub btRestart_Click(sender As Object, e As System.EventArgs) Handles btRestart.Click
        If Not IsNothing(pjig) Then
            ' Restarting resets the points of the running jig and leaves the drag loop going.
            pjig.RestartJig()
            lbCounter.Text = String.Format(Config.Lang.getText4Key(lbCounter.Tag.ToString), "0", Config.TerrainProfileMaxVertex)
            AppActivate(Application.MainWindow.Text) 'el foco a zwcad para que puedan seguir manejándolo con el ratón/teclado
        End If
    End Sub

    Private Sub LaunchProfile(points As List(Of CSTransform.CSPoint))
        Dim jigPoints As List(Of CSTransform.CSPoint) = pjig.Points
        Dim in_SRS As String

        If Not IsNothing(jigPoints) Then
            If jigPoints.Count > 1 Then
                'cojo la proyección en curso
                If TypeOf Config.ActMap Is OGCMaps.WMTS Then
                    Dim wmtsMap As OGCMaps.WMTS = CType(Config.ActMap, OGCMaps.WMTS)
                    in_SRS = wmtsMap.tileSource.Schema.Srs
                    ' Only the part after the last colon is kept, e.g. urn:ogc:def:crs:EPSG::25830
                    ' becomes EPSG:25830.
                    in_SRS = "EPSG:" & in_SRS.Substring(in_SRS.LastIndexOf(":") + 1)
                Else
                    in_SRS = Config.ActMap.SRS
                End If
                'si la capa que estamos mostrando no está en ninguno de los SRS por defecto,
                'la transformo a 25830
                If in_SRS <> "EPSG:25830" And in_SRS <> "EPSG:23030" And in_SRS <> "EPSG:4326" Then
                    ' Points are converted one by one into a new list, and the parameter is
                    ' pointed at that list.
                    Dim transformedPoints As New List(Of CSTransform.CSPoint)
                    For Each csp In points
                        transformedPoints.Add(csp.TransformToCS("EPSG:25830"))
                    Next
                    points = transformedPoints
                End If

                'llamada al servicio
                Try
                    ' Exceptions from the request are shown to the user; the profile form arrives
                    ' later through ProfileFinished, not from this call.
                    terrProfiler.GetPerfil(Config.Lang, points, "")
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, Config.AppName)
                End Try
            Else
                MsgBox(Config.Lang.getText4Key("TerrainProfile.ERROR.NotEnoughPoints"), MsgBoxStyle.Information, Config.AppName)
                Exit Sub
            End If
        Else
            MsgBox(Config.Lang.getText4Key("TerrainProfile.ERROR.NoPolyline"), MsgBoxStyle.Information, Config.AppName)
        End If
    End Sub

    Private Sub ProfileEnded(frmPerfil As PerfilesTerreno.frmPerfil)
        ' Send blocks the raising thread until FinishProfile has run on the captured context, so
        ' the form is shown on the control's thread.
        context.Send(AddressOf FinishProfile, frmPerfil)
    End Sub

    Private Sub FinishProfile(frmPerfil As PerfilesTerreno.frmPerfil)
        Application.ShowModelessDialog(frmPerfil)
    End Sub
End Class

''' <summary>
''' Grid position, pixel size and coordinate bounds of one map tile.
''' </summary>
Public Class Tile
    Public TileHeight As Integer
    Public TileWidth As Integer
    Public TileScale As Long
    Public TileCol As Long
    Public TileRow As Long
    Public XMin As Double
    Public XMax As Double
    Public YMin As Double
    Public YMax As Double
    Public Requested As Boolean = False 'indica que la descarga ha sido solicitada

    Public ReadOnly Property XMinT() As String
        Get
            ' The Double is turned into text using the current culture, then a decimal comma is
            ' swapped for a dot, e.g. 412345,75 becomes 412345.75.
            Return Replace(XMin, ",", ".")
        End Get
    End Property
    Public ReadOnly Property YMinT() As String
        Get
            Return Replace(YMin, ",", ".")
        End Get
    End Property
    Public ReadOnly Property XMaxT() As String
        Get
            Return Replace(XMax, ",", ".")
        End Get
    End Property
    Public ReadOnly Property YMaxT() As String
        Get
            Return Replace(YMax, ",", ".")
        End Get
    End Property

End Class
