Imports OgcConnector

Namespace ConfigLoader
    ''' <summary>Service connections by URL (case ignored), each made once.</summary>
    Public Class ConnectionList(Of T As Class)
        Private ReadOnly items As New Dictionary(Of String, T)
        Private ReadOnly connect As Func(Of String, ProxySettings, T)
        Private ReadOnly urlOf As Func(Of T, String)

        Public Sub New(connect As Func(Of String, ProxySettings, T), urlOf As Func(Of T, String))
            Me.connect = connect
            Me.urlOf = urlOf
        End Sub

        ''' <summary>The known connection for url; otherwise, when connectNew, a new one (Nothing when the service cannot be read).</summary>
        Public Function getConnectionByURL(url As String, connectNew As Boolean, proxy As ProxySettings) As T
            Dim c As T = Nothing
            If Not items.TryGetValue(url.ToLower, c) AndAlso connectNew Then
                Try
                    c = connect(url, proxy)
                    items(url.ToLower) = c
                Catch ex As Exception
                    Return Nothing
                End Try
            End If
            Return c
        End Function

        Public Sub Add(connection As T)
            items(urlOf(connection).ToLower) = connection
        End Sub
    End Class

    Public Class WMSConnectionList
        Inherits ConnectionList(Of OgcConnection)

        Public Sub New()
            MyBase.New(Function(url, proxy) New OgcConnection(url, proxy), Function(c) c.Url)
        End Sub

        ''' <summary>
        ''' The box of the service's top layer in EPSG:srid (CRS:84 for 84): the one the capabilities
        ''' give, else their geographic box transformed.
        ''' </summary>
        Public Function getBoundingBoxByURL(url As String, srid As Integer, proxy As ProxySettings) As OGCConnections.BoundingBox
            Dim boxes As List(Of BoundingBox) = getConnectionByURL(url, True, proxy).Capabilities.Capability.Layer.BoundingBoxes
            Dim b As BoundingBox = boxes.Find(Function(x) x.SRS.EndsWith(":" & srid))
            If b IsNot Nothing Then Return New OGCConnections.BoundingBox(b.MinX, b.MinY, b.MaxX, b.MaxY)
            Dim g As BoundingBox = boxes.Find(Function(x) x.SRS = "CRS:84")
            Dim p1 As CSTransform.CSPoint = New CSTransform.CSPoint(g.MinX, g.MinY, "EPSG:4326").TransformToCS("EPSG:" & srid)
            Dim p2 As CSTransform.CSPoint = New CSTransform.CSPoint(g.MaxX, g.MaxY, "EPSG:4326").TransformToCS("EPSG:" & srid)
            Return New OGCConnections.BoundingBox(p1.X, p1.Y, p2.X, p2.Y)
        End Function
    End Class
End Namespace
