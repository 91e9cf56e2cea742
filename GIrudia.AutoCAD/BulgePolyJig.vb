' Builds a polyline interactively in the plane of a given coordinate system, with a trailing
' placeholder vertex that tracks the cursor while the jig samples points. The constructor puts the
' polyline in that plane, resolves the spatial reference code from the active map, installs the
' right-click filter and adds the placeholder. Sampler stores the cursor point or raises the undo
' flag, and Update writes the stored point into the last vertex. The calling code adds, removes or
' resets vertices through the Friend members. It calls Append to commit the shape, and ClearJig to
' dispose it and drop the filter. NumPoints and Points read the polyline through the
' synchronization context captured when the jig was created.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Threading
Imports CSTransform
Imports OGCMaps
Imports System.Collections.Generic

''' <summary>
''' Jig for a polyline whose last vertex is a dummy that follows the cursor. From construction until
''' ClearJig, a message filter swallows right clicks.
''' </summary>
Friend Class BulgePolyJig
    Inherits EntityJig

    ''' <summary>
    ''' Last point accepted by Sampler; Update copies it into the placeholder vertex.
    ''' </summary>
    Private _tempPoint As Point3d
    ''' <summary>
    ''' Plane through the world origin with the coordinate system's Z axis as normal, used to
    ''' flatten sampled points to 2D.
    ''' </summary>
    Private _plane As Plane
    Private _isUndoing As Boolean = False
    Private _ucs As Matrix3d
    ''' <summary>
    ''' Kept so that ClearJig can remove the same filter instance it registered.
    ''' </summary>
    Private _filter As JigFilter

    ' set a message filter to detect right clicks

    Private Class JigFilter
        Implements IMessageFilter

        Private WM_RBUTTONDOWN As Integer

        Public Sub New()

            ' Windows message code for a right mouse button press.
            WM_RBUTTONDOWN = &H204
        End Sub

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If m.Msg = WM_RBUTTONDOWN Then

                 ' ensure the command line does not prompt and wait for right clicks
                Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbCrLf)
                ' Returning True stops the message from being dispatched any further, so the click
                ' never reaches the drawing window.
                Return True
            Else
                Return False
            End If
        End Function
    End Class

    Public Sub New(ByVal ucs As Matrix3d)
        MyBase.New(New Polyline())

        ' ucs might need to be calculated within the jig in 2009
        _filter = New JigFilter()
        System.Windows.Forms.Application.AddMessageFilter(_filter)
        _ucs = ucs

        ' determine plane
        Dim coordSystem As CoordinateSystem3d = ucs.CoordinateSystem3d
        Dim normal As Vector3d = coordSystem.Zaxis
        _plane = New Plane(Point3d.Origin, normal)

        ' config the polyline's properties
        Dim pline As Polyline = TryCast(Me.Entity, Polyline)
        pline.SetDatabaseDefaults()
        pline.Normal = normal
        ' Elevation is the signed distance from the plane to the coordinate system origin along
        ' the normal, e.g. normal (0,0,1) and origin (0,0,5) give vec (0,0,-5), which is not
        ' codirectional, so elevation 5; origin (0,0,-3) gives vec (0,0,3), so elevation -3.
        Dim vec As Vector3d = coordSystem.Origin.Project(_plane, normal) - coordSystem.Origin
        pline.Elevation = If(vec.IsCodirectionalTo(normal), -vec.Length, vec.Length)

        If ConfigLoader.Config.ActMap.GetType() Is GetType(WMTS) Then
            ' Keeps only the text after the last colon of the tile schema's SRS and prefixes
            ' "EPSG:"; with no colon, LastIndexOf gives -1, so the whole string is kept.
            ActSRS = (TryCast(ConfigLoader.Config.ActMap, WMTS)).tileSource.Schema.Srs
            ActSRS = "EPSG:" + ActSRS.Substring(ActSRS.LastIndexOf(":") + 1)
        Else
            ActSRS = ConfigLoader.Config.ActMap.SRS
        End If

        ' Add a dummy pline vertex, representing the position under the cursor 
        AddDummyVertex()
    End Sub

    ''' <summary>
    ''' Captured while the field initializers run during construction, so NumPoints and Points run
    ''' their reads on the thread that created the jig.
    ''' </summary>
    Private context As SynchronizationContext = SynchronizationContext.Current
    Private ActSRS As String
#Region "Sampler and Update"

    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim opts As New JigPromptPointOptions()
        opts.UserInputControls = Autodesk.AutoCAD.EditorInput.UserInputControls.Accept3dCoordinates Or _
          Autodesk.AutoCAD.EditorInput.UserInputControls.AnyBlankTerminatesInput Or _
          UserInputControls.NoNegativeResponseAccepted Or _
          UserInputControls.NullResponseAccepted Or _
          UserInputControls.GovernedByOrthoMode

        ' Reset on every sample so the flag only reflects the most recent input.
        _isUndoing = False
        Dim pline As Polyline = TryCast(Me.Entity, Polyline)
        ' One vertex means only the placeholder exists, so the start prompt is shown; zero
        ' vertices cancels the jig.
        If pline.NumberOfVertices = 1 Then
            opts.Message = (vbLf + ConfigLoader.Config.Lang.getText4Key("TerrainProfile.LineStart"))
        ElseIf pline.NumberOfVertices > 1 Then
            Dim msg As String = vbLf + ConfigLoader.Config.Lang.getText4Key("TerrainProfile.LineNextOrUndo")
            Dim keyword As String = ConfigLoader.Config.Lang.getText4Key("TerrainProfile.Keyword")
            opts.SetMessageAndKeywords(msg, keyword)

        Else
            Return SamplerStatus.Cancel
        End If

        Dim res As PromptPointResult = prompts.AcquirePoint(opts)

        If res.Status = PromptStatus.Keyword Then
            ' The keyword is compared case-insensitively; a keyword still returns OK, so the
            ' caller checks IsUndoing to act on it.
            If res.StringResult.ToUpper = ConfigLoader.Config.Lang.getText4Key("TerrainProfile.Keyword").ToUpper Then
                _isUndoing = True
            End If
            Return SamplerStatus.OK

        ElseIf res.Status = PromptStatus.OK Then
            ' An unchanged point returns NoChange, so AutoCAD skips Update and the redraw.
            If _tempPoint = res.Value Then
                Return SamplerStatus.NoChange
            Else
                _tempPoint = res.Value
                Return SamplerStatus.OK
            End If
        End If
        ' Any other status, such as the empty response allowed by NullResponseAccepted, ends the
        ' jig as Cancel.
        Return SamplerStatus.Cancel
    End Function

    Protected Overrides Function Update() As Boolean
        Dim pline As Polyline = TryCast(Me.Entity, Polyline)
        If pline.NumberOfVertices > 1 Then
            ' Keep the previous segment straight.
            pline.SetBulgeAt(pline.NumberOfVertices - 2, 0.0)

        End If
        ' The last vertex is always the placeholder, so it is the one moved to the cursor,
        ' converted into the plane's 2D coordinates.
        pline.SetPointAt(pline.NumberOfVertices - 1, _tempPoint.Convert2d(_plane))
        Return True
    End Function
#End Region

    Friend ReadOnly Property IsUndoing() As Boolean
        Get
            Return _isUndoing
        End Get
    End Property
#Region "Pline actions"

    Friend Sub AddDummyVertex()
        ' Add a dummy vertex
        Dim pline As Polyline = TryCast(Me.Entity, Polyline)
        ' The placeholder starts at (0,0) with no bulge or width; the next Update moves it to the
        ' cursor.
        pline.AddVertexAt(pline.NumberOfVertices, New Point2d(0, 0), 0.0, 0.0, 0.0)
    End Sub

    Friend Sub RemoveLastVertex()
        Dim pline As Polyline = TryCast(Me.Entity, Polyline)
        ' remove the dummy vertex (if necessary)
        If pline.NumberOfVertices > 1 Then
            pline.RemoveVertexAt(pline.NumberOfVertices - 1)
        End If
    End Sub

    Friend Sub Append()
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim tr As Transaction = db.TransactionManager.StartTransaction()
        ' Commit hands the entity to model space; without it the transaction is aborted on
        ' disposal.
        Using tr
            ' Open the Block table for read
            Dim bt As BlockTable = TryCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)

            ' Open the Block table record Model space for write
            Dim btr As BlockTableRecord = TryCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

            ' Add the new object to the block table record and the transaction
            btr.AppendEntity(Me.Entity)
            tr.AddNewlyCreatedDBObject(Me.Entity, True)

            ' Commit the transaction
            tr.Commit()
        End Using
    End Sub

    Friend Sub ClearJig()
        Me.Entity.Dispose()
        System.Windows.Forms.Application.RemoveMessageFilter(_filter)
    End Sub

    Friend Sub RestartJig()
        ' Strips vertices until only the first remains, which leaves the state a new jig starts
        ' in.
        Do While Me.NumPoints > 1
            RemoveLastVertex()
        Loop
    End Sub

    Friend Function GetEntity() As Entity
        Return Me.Entity
    End Function
#End Region

    Private numPts As Integer
    Private Sub GetNumPoints()
        Try
            numPts = (TryCast(Me.Entity, Polyline)).NumberOfVertices
        Catch ex As System.Exception
            ' NumPoints reports 0 on failure.
            numPts = 0
        End Try
    End Sub
    Friend ReadOnly Property NumPoints() As Integer
        Get
            ' Send blocks until GetNumPoints has run on the captured context, so numPts is current
            ' when it is returned.
            context.Send(Sub() GetNumPoints(), Me)
            Return numPts
        End Get
    End Property

    ''' <summary>
    ''' Filled by GetPoints; it includes the placeholder vertex and is Nothing after a failed read.
    ''' </summary>
    Private pts As List(Of CSPoint)

    Private Sub GetPoints()

        Try
            pts = New List(Of CSPoint)
            Dim pl As Polyline = TryCast(Me.Entity, Polyline)
            For i As Integer = 0 To pl.NumberOfVertices - 1
                Dim vertex As Point2d = pl.GetPoint2dAt(i)
                ' The 2D vertex coordinates are tagged with the SRS chosen in the constructor.
                pts.Add(New CSPoint(vertex.X, vertex.Y, ActSRS))
            Next
        Catch ex As System.Exception
            pts = Nothing
        End Try
    End Sub
    Friend ReadOnly Property Points() As List(Of CSPoint)
        Get
            context.Send(Sub() GetPoints(), Me)
            Return pts
        End Get
    End Property

End Class
