' Works out the map request for the current view: the visible extent clipped to a maximum bounding
' box, the pixel size of an image covering it, and a map scale snapped to the configured scale
' list. GetActualViewExtent reads the view centre, height and screen size, from model space or
' from the current viewport of a layout. The constructor clips that extent, rescales the pixel
' size to the clipped part, and then derives the scale. The results are exposed through read-only
' properties; when the view lies outside the maximum box, Box is a small placeholder and Escala is
' -1.
Imports OGCConnections

Public Class ExtensionPeticion

    Private p_Box As BoundingBox

    ''' <summary>
    ''' The out_ fields hold the results; out_viewsize ends up as the view width in drawing units,
    ''' not its height.
    ''' </summary>
    Private out_Box As BoundingBox
    Private out_Escala As Double
    Private out_largura As Double
    Private out_altura As Double
    Private out_viewsize As Double

    Public ReadOnly Property Box() As BoundingBox
        Get
            Return out_Box
        End Get
    End Property

    Public ReadOnly Property Escala() As Double
        Get
            Return out_Escala
        End Get
    End Property

    Public ReadOnly Property Largura() As Integer
        Get
            Return Math.Round(out_largura)
        End Get
    End Property

    Public ReadOnly Property Altura() As Integer
        Get
            Return Math.Round(out_altura)
        End Get
    End Property

    Public ReadOnly Property ViewSize As Double
        Get
            Return out_viewsize
        End Get
    End Property

    'Funcio que aconsegueix informacio necessaria de la vista actual del document obert
    Private Sub GetActualViewExtent(ByRef XMin As Double, ByRef YMin As Double, ByRef XMax As Double, ByRef YMax As Double, ByRef largura As Integer, ByRef altura As Integer, ByRef viewsize As Double)
        ' Returns the view extent in drawing units and the screen size in pixels. In a layout it
        ' reads the centre and height of the current viewport, switching into it first when CVPORT
        ' is 1; in model space it reads VIEWCTR and VIEWSIZE.
        Dim viewctr As ZwSoft.ZwCAD.Geometry.Point3d 'Centre actual de la vista
        Dim screenSize As ZwSoft.ZwCAD.Geometry.Point2d = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("SCREENSIZE") ' Screen size in pixels

        If Not String.Equals(ZwSoft.ZwCAD.DatabaseServices.LayoutManager.Current.CurrentLayout, "model", StringComparison.InvariantCultureIgnoreCase) Then
            Using tr As ZwSoft.ZwCAD.DatabaseServices.Transaction = ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction() 'Iniciar un nou entorn de trasnferencia de dades  
                If ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("CVPORT") = 1 Then
                    ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SwitchToModelSpace()
                End If
                Dim vpid As ZwSoft.ZwCAD.DatabaseServices.ObjectId = ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.PaperSpaceVportId
                Dim vp As ZwSoft.ZwCAD.DatabaseServices.Viewport = TryCast(tr.GetObject(ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.CurrentViewportObjectId, ZwSoft.ZwCAD.DatabaseServices.OpenMode.ForRead), ZwSoft.ZwCAD.DatabaseServices.Viewport)
                viewctr = New ZwSoft.ZwCAD.Geometry.Point3d(vp.ViewCenter.X, vp.ViewCenter.Y, 0)
                screenSize = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("SCREENSIZE")
                viewsize = vp.ViewHeight
            End Using
        Else
            viewsize = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("VIEWSIZE") 'Alçada de la finestra en metres
            viewctr = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("VIEWCTR") 'Centre actual de la vista
            screenSize = ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("SCREENSIZE") ' Screen size in pixels

        End If

        'Calcular la amplada de la finestra en metres
        YMin = viewctr(1) - viewsize / 2
        YMax = viewctr(1) + viewsize / 2
        ' Width follows the screen aspect ratio. Example: VIEWSIZE 100 on a 1600 by 800 screen
        ' gives w 200; with centre (500, 300) the extent is X 400 to 600 and Y 250 to 350, and
        ' viewsize comes back as 200.
        Dim w = viewsize * screenSize.X / screenSize.Y
        XMin = viewctr(0) - w / 2
        XMax = viewctr(0) + w / 2

        largura = screenSize.X
        altura = screenSize.Y
        viewsize = w

    End Sub

    Public Sub New(ByVal MaxBBox As OGCConnections.BoundingBox, ByVal SRID As Integer)


        Dim XMin As Double
        Dim YMin As Double
        Dim XMax As Double
        Dim YMax As Double
        p_Box = MaxBBox

        Try

            GetActualViewExtent(XMin, YMin, XMax, YMax, out_largura, out_altura, out_viewsize)

            Dim Igual As Boolean = False
            Dim Modificat As Boolean = False
            ' Each side of MaxBBox that falls inside the view pulls that view edge in, while a
            ' side lying beyond the opposite view edge means there is no overlap and sets Igual.
            ' Example: a view of X 400 to 600 with MaxBBox XMin 450 gives XMin 450, while MaxBBox
            ' XMin 700 sets Igual.
            If p_Box.XMin > XMin Then
                If p_Box.XMin < XMax Then
                    XMin = p_Box.XMin
                    Modificat = True
                Else
                    Igual = True
                End If
            End If

            If p_Box.YMin > YMin Then
                If p_Box.YMin < YMax Then
                    YMin = p_Box.YMin
                    Modificat = True
                Else
                    Igual = True
                End If
            End If

            ' XMax is tested against the XMin already clipped above, and YMax likewise against the
            ' clipped YMin.
            If p_Box.XMax < XMax Then
                If p_Box.XMax > XMin Then
                    XMax = p_Box.XMax
                    Modificat = True
                Else
                    Igual = True
                End If

            End If
            If p_Box.YMax < YMax Then
                If p_Box.YMax > YMin Then
                    YMax = p_Box.YMax
                    Modificat = True
                Else
                    Igual = True
                End If

            End If

            If Igual Then
                ' Placeholder result for a view with no overlap; Escala -1 is the value callers
                ' can test, and the rest of the constructor is skipped.
                out_Box = New BoundingBox(1, 1, 1.1, 1.1)
                out_Escala = -1
                Exit Sub
            End If

            If Modificat Then
                ' p is drawing units per pixel, used to keep the same resolution on the clipped
                ' extent. Example: a width of 200 over 1600 pixels gives p 0.125, so a clipped
                ' width of 150 becomes 1200 pixels.
                Dim p As Double = out_viewsize / out_largura
                out_largura = (XMax - XMin) / p
                out_altura = (YMax - YMin) / p

            End If
            out_Box = New BoundingBox(XMin, YMin, XMax, YMax)

            'Obtenir escala segons el SRID
            Select Case SRID
                ' Geographic coordinates are first projected to EPSG:23030. The scale uses half
                ' the extent along X when the image is narrower than it is tall, otherwise along
                ' Y, times 7086.61 divided by the pixel count on that side.
                Case 4326, 84
                    Dim p1 As CSTransform.CSPoint = New CSTransform.CSPoint(out_Box.XMin, out_Box.YMin, "EPSG:4326").TransformToCS("EPSG:23030")
                    Dim p2 As CSTransform.CSPoint = New CSTransform.CSPoint(out_Box.XMax, out_Box.YMax, "EPSG:4326").TransformToCS("EPSG:23030")
                    If out_largura < out_altura Then
                        out_Escala = ((p2.X + p1.X) / 2 - p1.X) * 7086.61 / out_largura
                    Else
                        out_Escala = ((p2.Y + p1.Y) / 2 - p1.Y) * 7086.61 / out_altura
                    End If
                Case 23030, 25830
                    If out_largura < out_altura Then
                        out_Escala = ((out_Box.XMax + (out_Box.XMin)) / 2 - out_Box.XMin) * 7086.61 / out_largura
                    Else
                        out_Escala = ((out_Box.YMax + (out_Box.YMin)) / 2 - out_Box.YMin) * 7086.61 / out_altura
                    End If
                ' Any other SRID gives -1 before snapping.
                Case Else
                    out_Escala = -1
            End Select
            out_Escala = CalcularEscala(CLng(out_Escala))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Treats Scales as ascending and returns the entry nearest to Escala, taking the lower one on
    ''' a tie. Example with Scales 500, 1000, 2000, 5000: 1300 stops at 2000, and since 700 is not
    ''' less than 300 the result is 1000; 1700 gives 2000, 8000 gives 5000, and 200 gives 500.
    ''' </summary>
    Private Function CalcularEscala(ByVal Escala As Long) As Long
        Dim EscalaOriginal As Long
        Dim indexBajo As Integer
        Dim EscalaOriginalBaia As Long
        For indexBajo = 0 To ConfigLoader.Config.Scales.GetUpperBound(0)
            EscalaOriginalBaia = ConfigLoader.Config.Scales(indexBajo)
            If ConfigLoader.Config.Scales(indexBajo) >= Escala Then
                Exit For
            End If
        Next
        EscalaOriginal = EscalaOriginalBaia
        If EscalaOriginal <> Escala Then
            ' The first entry has no lower neighbour, so it is kept as it is.
            If EscalaOriginal <> ConfigLoader.Config.Scales(0) Then
                ' Skipped when no scale reaches the input, because the loop then ends past the
                ' upper bound, and Scales(indexBajo) would be out of range.
                If indexBajo <= ConfigLoader.Config.Scales.GetUpperBound(0) Then
                    If ConfigLoader.Config.Scales(indexBajo) - Escala >= Escala - ConfigLoader.Config.Scales(indexBajo - 1) Then
                        EscalaOriginal = ConfigLoader.Config.Scales(indexBajo - 1)
                    End If
                End If
            End If
        End If

        Return EscalaOriginal
    End Function


End Class
