Namespace OGCMaps
    ''' <summary>The layers of a WMS map in request order; Item is 1-based.</summary>
    Public Class Layers
        Private ReadOnly list As New List(Of MapLayer)

        Public Sub New(service As Service)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public ReadOnly Property Item(i As Integer) As MapLayer
            Get
                Return list(i - 1)
            End Get
        End Property

        Public Sub Add(name As String, title As String, styleName As String, legendUrl As String, queryable As Boolean)
            list.Add(New MapLayer With {.Name = name, .Title = title, .StyleName = styleName, .LegendUrl = legendUrl, .Queryable = queryable})
        End Sub

        Public Function GetNamesAsList() As List(Of String)
            Return list.Select(Function(l) l.Name).ToList()
        End Function

        ''' <summary>The names of the queryable layers.</summary>
        Public Function GetNamesAsListForFeatureInfo() As List(Of String)
            Return list.Where(Function(l) l.Queryable).Select(Function(l) l.Name).ToList()
        End Function

        ''' <summary>The title of the named layer, or the name when the map has no such layer.</summary>
        Public Function GetTitle4LayerName(name As String) As String
            Dim l As MapLayer = list.Find(Function(x) x.Name = name)
            Return If(l Is Nothing, name, l.Title)
        End Function
    End Class

    Public Class MapLayer
        Public Name, Title, StyleName, LegendUrl As String
        Public Queryable As Boolean
    End Class
End Namespace
