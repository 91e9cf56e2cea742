Imports System.Globalization

Namespace OgcConnector
    ''' <summary>A box in SRS, always x (east) first, whatever axis order a WMS version writes.</summary>
    Public Class BoundingBox
        Public MinX, MinY, MaxX, MaxY As Double
        Public SRS As String

        Public Sub New()
        End Sub

        Public Sub New(minX As Double, minY As Double, maxX As Double, maxY As Double, srs As String)
            Me.MinX = minX : Me.MinY = minY : Me.MaxX = maxX : Me.MaxY = maxY : Me.SRS = srs
        End Sub

        ''' <summary>"minx,miny,maxx,maxy" with a decimal point, the value of a BBOX parameter.</summary>
        Public Overrides Function ToString() As String
            Return String.Join(",", {MinX, MinY, MaxX, MaxY}.Select(Function(v) v.ToString(CultureInfo.InvariantCulture)))
        End Function
    End Class
End Namespace
