Imports System.Globalization

Namespace OGCConnections
    Public Class BoundingBox
        Public XMin, YMin, XMax, YMax As Double

        Public Sub New(xMin As Double, yMin As Double, xMax As Double, yMax As Double)
            Me.XMin = xMin : Me.YMin = yMin : Me.XMax = xMax : Me.YMax = yMax
        End Sub

        ''' <summary>XMin, YMin, XMax and YMax, with a decimal point, joined by separator.</summary>
        Public Overloads Function ToString(separator As String) As String
            Return String.Join(separator, {XMin, YMin, XMax, YMax}.Select(Function(v) v.ToString(CultureInfo.InvariantCulture)))
        End Function
    End Class
End Namespace
