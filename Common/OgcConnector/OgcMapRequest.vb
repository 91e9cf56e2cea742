Namespace OgcConnector
    ''' <summary>A WMS GetMap request; ToUrlEncodedString gives its query, to append to the service URL.</summary>
    Public Class OgcMapRequest
        Public Version As String = "1.1.1"
        Public Layers As New List(Of String)
        Public Styles As New List(Of String)
        Public BoundingBox As BoundingBox
        Public Width, Height As Integer
        Public Format As String
        Public Transparent As Boolean

        ''' <summary>
        ''' The query without a leading "?". STYLES is written in capitals: a failed download is retried with
        ''' that name replaced. From 1.3.0 the SRS goes as CRS, and EPSG:4326 boxes go latitude first.
        ''' </summary>
        Public Function ToUrlEncodedString() As String
            Dim v13 As Boolean = New System.Version(Version) >= New System.Version(1, 3)
            Dim box As BoundingBox = BoundingBox
            If v13 AndAlso String.Equals(box.SRS, "EPSG:4326", StringComparison.OrdinalIgnoreCase) Then
                box = New BoundingBox(box.MinY, box.MinX, box.MaxY, box.MaxX, box.SRS)
            End If
            Return "SERVICE=WMS&VERSION=" & Version & "&REQUEST=GetMap" &
                "&LAYERS=" & String.Join(",", Layers.Select(AddressOf Uri.EscapeDataString)) &
                "&STYLES=" & String.Join(",", Styles.Select(AddressOf Uri.EscapeDataString)) &
                If(v13, "&CRS=", "&SRS=") & Uri.EscapeDataString(box.SRS) &
                "&BBOX=" & box.ToString() & "&WIDTH=" & Width & "&HEIGHT=" & Height &
                "&FORMAT=" & Uri.EscapeDataString(Format) & "&TRANSPARENT=" & If(Transparent, "TRUE", "FALSE")
        End Function
    End Class
End Namespace
