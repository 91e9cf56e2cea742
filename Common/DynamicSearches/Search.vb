Namespace DynamicSearches
    ''' <summary>
    ''' A place search of several levels (e.g. province, then town): each level's list holds the
    ''' Relateds of the place chosen at the level above.
    ''' </summary>
    Public Class Search
        Public ReadOnly ID As Integer
        ''' <summary>The title by language code; key "0" holds the code of the default language.</summary>
        Public ReadOnly Traductions As Dictionary(Of String, String)
        ''' <summary>The label of each level (1 to NumLevels), by language as Traductions.</summary>
        Public ReadOnly Levels As Dictionary(Of Integer, Dictionary(Of String, String))
        ''' <summary>The places of the first level by id.</summary>
        Public ReadOnly Relations As Dictionary(Of String, Relation)

        Friend Sub New(e As XElement)
            ID = CInt(e.@id)
            Traductions = Texts(e.<title>)
            Levels = New Dictionary(Of Integer, Dictionary(Of String, String))
            For Each l As XElement In e.<level>
                Levels.Add(Levels.Count + 1, Texts(l.<title>))
            Next
            Relations = Relation.Read(e)
        End Sub

        Public ReadOnly Property NumLevels As Integer
            Get
                Return Levels.Count
            End Get
        End Property

        ''' <summary>The texts of the elements by their lang attribute; the first language is the default.</summary>
        Friend Shared Function Texts(elements As IEnumerable(Of XElement)) As Dictionary(Of String, String)
            Dim d As Dictionary(Of String, String) = elements.ToDictionary(Function(t) t.@lang, Function(t) t.Value)
            d("0") = elements.First().@lang
            Return d
        End Function
    End Class

    ''' <summary>A place: its names, box (in EPSG, a bare code such as "25830") and the places under it.</summary>
    Public Class Relation
        Public ReadOnly ID As String
        Public ReadOnly Names As Dictionary(Of String, String)
        Public ReadOnly EPSG As String
        Public ReadOnly BoundingBox As OGCConnections.BoundingBox
        Public ReadOnly Relateds As Dictionary(Of String, Relation)

        Private Sub New(e As XElement)
            ID = e.@id
            Names = Search.Texts(e.<name>)
            EPSG = e.@epsg
            BoundingBox = New OGCConnections.BoundingBox(Val(e.@xmin), Val(e.@ymin), Val(e.@xmax), Val(e.@ymax))
            Relateds = Read(e)
        End Sub

        ''' <summary>The relation children of an element by id.</summary>
        Friend Shared Function Read(parent As XElement) As Dictionary(Of String, Relation)
            Return parent.<relation>.Select(Function(r) New Relation(r)).ToDictionary(Function(r) r.ID)
        End Function
    End Class
End Namespace
