' Lets the user draw a polyline point by point in the current UCS, with the last vertex following
' the cursor, and returns the vertices as points tagged with the active map's spatial reference.
' The constructor sets the polyline's normal and elevation from the UCS, blocks right-clicks with
' a message filter and adds one placeholder vertex. Sampler reads each pick or the undo keyword,
' and Update moves the last vertex to that pick, so the polyline always ends in the vertex being
' dragged. NumPoints and Points read the entity through the synchronization context captured when
' the jig was created.
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.Geometry
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports System.Windows.Forms
Imports CSTransform
Imports System.Threading

Class BulgePolyJig
    Inherits EntityJig
    Dim _tempPoint As Point3d
    Private _plane As Plane
    ''' <summary>
    ''' Reset at the start of every Sampler call, so IsUndoing reflects only the latest prompt.
    ''' </summary>
    Dim _isUndoing As Boolean = False
    Dim _ucs As Matrix3d
    Dim _filter As JigFilter
    ''' <summary>
    ''' Captured when the instance is created, before the constructor body runs; NumPoints and
    ''' Points use it to run their reads on that thread.
    ''' </summary>
    Dim context As SynchronizationContext = SynchronizationContext.Current
    Dim ActSRS As String

    ''' <summary>
    ''' While installed, swallows WM_RBUTTONDOWN for the whole application message loop, so a
    ''' right-click cannot end or cancel input; returning True drops the message, and only a blank
    ''' line is written to the editor.
    ''' </summary>
    Private Class JigFilter
        Implements IMessageFilter

        Dim WM_RBUTTONDOWN As Integer = &H204

        Function PreFilterMessage(ByRef m As Message) As Boolean _
        Implements IMessageFilter.PreFilterMessage
            If m.Msg = WM_RBUTTONDOWN Then
                'cancel right-click by pre-filtering message
                ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbCrLf)
                Return True
            End If
            'send along all other messages
            Return False
        End Function
    End Class

    Public Sub New(ByVal ucs As Matrix3d)
        MyBase.New(New Polyline)
        _filter = New JigFilter()
        System.Windows.Forms.Application.AddMessageFilter(_filter)
        _ucs = ucs
        Dim coordSystem As CoordinateSystem3d = ucs.CoordinateSystem3d
        Dim normal As Vector3d = coordSystem.Zaxis
        ' The plane passes through the WCS origin, not the UCS origin, so the offset between the
        ' two goes into Elevation below.
        _plane = New Plane(Point3d.Origin, normal)
        Dim line As Polyline = MyBase.Entity
        line.SetDatabaseDefaults()
        line.Normal = normal
        ' vec runs from the UCS origin to its projection on the plane. With normal (0,0,1) and UCS
        ' origin (0,0,5), vec is (0,0,-5), which points against the normal, so Elevation becomes
        ' 5.
        Dim vec As Vector3d = coordSystem.Origin.Project(_plane, normal) - coordSystem.Origin
        line.Elevation = If(vec.IsCodirectionalTo(normal), -vec.Length, vec.Length)
        If ConfigLoader.Config.ActMap.GetType() Is GetType(OGCMaps.WMTS) Then
            ActSRS = CType(ConfigLoader.Config.ActMap, OGCMaps.WMTS).tileSource.Schema.Srs
            ' Keeps only the text after the last colon, so "AUTH::1234" becomes "EPSG:1234".
            ActSRS = "EPSG:" & ActSRS.Substring(ActSRS.LastIndexOf(":") + 1)
        Else
            ActSRS = ConfigLoader.Config.ActMap.SRS
        End If
        ' Gives Sampler its one-vertex starting state; Update overwrites this (0,0) vertex with
        ' the cursor position.
        AddDummyVertex()
    End Sub

    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim jigOpts As JigPromptPointOptions = New JigPromptPointOptions()
        jigOpts.UserInputControls = _
            UserInputControls.Accept3dCoordinates Or _
            UserInputControls.NoNegativeResponseAccepted Or _
            UserInputControls.NullResponseAccepted Or _
            UserInputControls.GovernedByOrthoMode Or _
            UserInputControls.AnyBlankTerminatesInput
        _isUndoing = False

        Dim line As Polyline = MyBase.Entity

        ' The vertex count chooses the prompt: one vertex asks for the start point, more asks for
        ' the next point or undo, and zero cancels.
        If line.NumberOfVertices = 1 Then
            jigOpts.Message = vbLf & ConfigLoader.Config.Lang.getText4Key("TerrainProfile.LineStart")
        ElseIf line.NumberOfVertices > 1 Then
            Dim msg As String = vbLf & ConfigLoader.Config.Lang.getText4Key("TerrainProfile.LineNextOrUndo")
            Dim keyword As String = ConfigLoader.Config.Lang.getText4Key("TerrainProfile.Keyword")
            jigOpts.SetMessageAndKeywords(msg, keyword)
        Else : Return SamplerStatus.Cancel
        End If

        Dim pointResult As PromptPointResult = prompts.AcquirePoint(jigOpts)

        ' Any keyword returns OK, but only the localized undo keyword, compared without regard to
        ' case, sets _isUndoing.
        If pointResult.Status = PromptStatus.Keyword Then
            If pointResult.StringResult.ToUpper = ConfigLoader.Config.Lang.getText4Key("TerrainProfile.Keyword").ToUpper Then
                _isUndoing = True
            End If
            Return SamplerStatus.OK
        ElseIf pointResult.Status = PromptStatus.OK Then
            ' NoChange when the cursor has not moved, so the jig skips Update and the redraw.
            If _tempPoint = pointResult.Value Then
                Return SamplerStatus.NoChange
            Else
                _tempPoint = pointResult.Value
                Return SamplerStatus.OK
            End If
        Else : Return SamplerStatus.Cancel
        End If
    End Function

    Protected Overrides Function Update() As Boolean
        Dim line As Polyline = MyBase.Entity
        ' With a single vertex there is no previous segment to straighten.
        If line.NumberOfVertices > 1 Then
            ' the previous vertex is always set with a bulge of 0: i.e.: SetZeroBulge( iVertex = Number of vertex -2 )
            line.SetBulgeAt(line.NumberOfVertices - 2, 0.0)
        End If
        ' Converting into _plane coordinates matches the Normal and Elevation set in the
        ' constructor.
        line.SetPointAt(line.NumberOfVertices - 1, _tempPoint.Convert2d(_plane))
        Return True
    End Function

    ReadOnly Property IsUndoing As Boolean
        Get
            Return _isUndoing
        End Get
    End Property

    Sub AddDummyVertex()
        Dim line As Polyline = MyBase.Entity
        line.AddVertexAt(line.NumberOfVertices, New Point2d(0, 0), 0, 0, 0)
    End Sub

    Sub RemoveLastVertex()
        Dim line As Polyline = MyBase.Entity
        ' Never removes the last remaining vertex, so Sampler does not reach its zero-vertex
        ' cancel through this method.
        If line.NumberOfVertices > 1 Then line.RemoveVertexAt(line.NumberOfVertices - 1)
    End Sub

    ''' <summary>
    ''' After Commit, the entity belongs to the model space of the working database.
    ''' </summary>
    Sub Append()
        Dim db As Database = HostApplicationServices.WorkingDatabase

        Using transaction As Transaction = db.TransactionManager.StartTransaction()
            'Get Model Space   
            Dim blockTable As BlockTable = TryCast(transaction.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim modelSpace As BlockTableRecord = TryCast(transaction.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            ' Add the entity
            modelSpace.AppendEntity(MyBase.Entity)
            transaction.AddNewlyCreatedDBObject(MyBase.Entity, True)
            transaction.Commit()

        End Using
    End Sub

    Sub ClearJig()
        ' Removing the filter here is what gives right-clicks back to the application.
        MyBase.Entity.Dispose()
        System.Windows.Forms.Application.RemoveMessageFilter(_filter)
    End Sub

    Sub RestartJig()
        ' NumPoints is read again on each pass through the context, until one vertex remains.
        While NumPoints > 1
            Me.RemoveLastVertex()
        End While
    End Sub

    Function GetEntity() As Entity
        Return MyBase.Entity
    End Function

    Dim numPts As Integer
    ''' <summary>
    ''' Any exception while reading the entity, for example after it is disposed, is reported as 0
    ''' vertices.
    ''' </summary>
    Private Sub GetNumPoints()
        Try
            numPts = TryCast(MyBase.Entity, Polyline).NumberOfVertices
        Catch ex As System.Exception
            numPts = 0
        End Try
    End Sub

    ReadOnly Property NumPoints As Integer
        Get
            ' Send runs synchronously, so numPts holds the fresh count when it is returned.
            context.Send(Sub() Me.GetNumPoints(), Me)
            Return numPts
        End Get
    End Property

    Dim pts As List(Of CSPoint)
    ''' <summary>
    ''' Includes the last, dragged vertex; any exception leaves pts as Nothing.
    ''' </summary>
    Private Sub GetPoints()
        Try
            pts = New List(Of CSPoint)
            Dim line As Polyline = MyBase.Entity
            For i = 0 To line.NumberOfVertices - 1
                Dim p As Point2d = line.GetPoint2dAt(i)
                pts.Add(New CSPoint(p.X, p.Y, ActSRS))
            Next
        Catch ex As System.Exception
            pts = Nothing
        End Try
    End Sub

    ReadOnly Property Points As List(Of CSPoint)
        Get
            context.Send(Sub() Me.GetPoints(), Me)
            Return pts
        End Get
    End Property

End Class
