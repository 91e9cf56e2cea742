Namespace OGCConnections
    ''' <summary>
    ''' An axis-aligned box as minimum and maximum corners, in whatever CRS the caller uses.
    ''' </summary>
    Public Class BoundingBox
        Public XMin, YMin, XMax, YMax As Double

        Public Sub New(xMin As Double, yMin As Double, xMax As Double, yMax As Double)
            Me.XMin = xMin : Me.YMin = yMin : Me.XMax = xMax : Me.YMax = yMax
        End Sub
    End Class
End Namespace
