Imports BruTile
Imports BruTile.Web
Imports ConfigLoader

Namespace OGCMaps
    ''' <summary>A map of a service. A map id is unique within its service.</summary>
    Public Interface IMap
        ReadOnly Property ID As Integer
        ReadOnly Property Name As String
        ''' <summary>The map's CRS ("EPSG:25830", "CRS:84"); for WMTS the tile-matrix set.</summary>
        Property SRS As String
        ''' <summary>Maps shipped in the settings file are locked against editing and removal.</summary>
        ReadOnly Property Locked As Boolean
        ''' <summary>
        ''' The map element the settings file holds; each implementation writes the same attributes
        ''' its constructor reads, so an element written here loads back into the same map.
        ''' </summary>
        Function ToXml() As XElement
    End Interface

    ''' <summary>The maps of one service.</summary>
    Public Class MapCollection
        ''' <summary>
        ''' Ids are looked up with Find, so if two maps shared an id, only the first would be found.
        ''' </summary>
        Friend ReadOnly Items As New List(Of IMap)
        Protected ReadOnly Service As Service

        Friend Sub New(service As Service)
            Me.Service = service
        End Sub

        ''' <summary>The stored map, Nothing when the service has no map with that id.</summary>
        Public Function ItemById(mapId As Integer) As IMap
            ' Config.ActMap reads through this, so an ActMapID with no stored map gives Nothing
            ' there.
            Return Items.Find(Function(m) m.ID = mapId)
        End Function

        ''' <summary>Removes the map and saves the services.</summary>
        Public Sub DeleteById(mapId As Integer)
            ' Removes every map with that id, or none; the services are saved either way.
            Items.RemoveAll(Function(m) m.ID = mapId)
            Save()
        End Sub

        Public Sub Save()
            ' Writes through the shared Config.Services rather than this collection's Service, so
            ' Config.LoadConfig or LoadServices must have run first.
            Config.Services.Save()
        End Sub

        ''' <summary>
        ''' One above the highest id, or 1 when empty: ids 1, 2 and 5 give 6, and after deleting 5
        ''' the next id is 3, so only a freed highest id is reused.
        ''' </summary>
        Protected Function NewId() As Integer
            Return If(Items.Count = 0, 1, Items.Max(Function(m) m.ID) + 1)
        End Function
    End Class

    Public Class WMSMaps
        Inherits MapCollection

        Friend Sub New(service As Service)
            MyBase.New(service)
        End Sub

        ''' <summary>Adds an unlocked map without layers; returns its id.</summary>
        Public Function Add(name As String, serviceId As Integer, transparent As Boolean, imageFormat As String, srs As String, mode As MapMode) As Integer
            Dim id As Integer = NewId()
            ' The new map goes through the same constructor as one loaded from the settings file;
            ' it is only added to Items, and nothing is saved until Save is called.
            Items.Add(New WMS(<map id=<%= id %> name=<%= name %> locked="False" srs=<%= srs %> format=<%= imageFormat %>
                                  transparent=<%= transparent %> mode=<%= mode %>/>, Service))
            Return id
        End Function
    End Class

    Public Class WMTSMaps
        Inherits MapCollection

        Friend Sub New(service As Service)
            MyBase.New(service)
        End Sub

        ''' <summary>Adds an unlocked map of a layer in a format and tile-matrix set; returns its id.</summary>
        Public Function Add(name As String, service As Service, layerName As String, format As String, tileMatrixSet As String) As Integer
            Dim id As Integer = NewId()
            ' The map takes its service id from the service passed in, not from this collection's
            ' Service.
            Items.Add(New WMTS(<map id=<%= id %> name=<%= name %> locked="False" layer=<%= layerName %> format=<%= format %>
                                   tileMatrixSet=<%= tileMatrixSet %>/>, service))
            Return id
        End Function
    End Class

    Public Class WMS
        Implements IMap
        Public ReadOnly Property ID As Integer Implements IMap.ID
        Public ReadOnly Property Name As String Implements IMap.Name
        Public Property SRS As String Implements IMap.SRS
        Public ReadOnly Property Locked As Boolean Implements IMap.Locked
        ''' <summary>MIME type of the GetMap image.</summary>
        Public Property ImageFormat As String
        Public Property Transparent As Boolean
        Public Property MapMode As MapMode
        Public Property Layers As Layers

        Friend Sub New(e As XElement, service As Service)
            ID = CInt(e.@id)
            Name = e.@name
            SRS = e.@srs
            ' The XML literals write booleans as "true"/"false" and Add writes "False"; CBool
            ' accepts either case.
            Locked = CBool(e.@locked)
            ImageFormat = e.@format
            Transparent = CBool(e.@transparent)
            ' Any mode but "Tiled", including a missing one, gives MapMode.Full.
            MapMode = If(e.@mode = "Tiled", MapMode.Tiled, MapMode.Full)
            Layers = New Layers(service)
            ' Layers are added in element order, which Layers keeps as the request order.
            For Each l As XElement In e.<layer>
                Layers.Add(l.@name, l.@title, l.@style, l.@legend, CBool(l.@queryable))
            Next
        End Sub

        Public Function ToXml() As XElement Implements IMap.ToXml
            ' Layers is 1-based, so the range runs from 1 to Count; a map without layers gives a
            ' map element with no children.
            Return <map id=<%= ID %> name=<%= Name %> locked=<%= Locked %> srs=<%= SRS %> format=<%= ImageFormat %>
                       transparent=<%= Transparent %> mode=<%= If(MapMode = MapMode.Tiled, "Tiled", "Full") %>>
                       <%= From i In Enumerable.Range(1, Layers.Count) Let l = Layers.Item(i)
                           Select <layer name=<%= l.Name %> title=<%= l.Title %> style=<%= l.StyleName %> legend=<%= l.LegendUrl %> queryable=<%= l.Queryable %>/> %>
                   </map>
        End Function
    End Class

    ''' <summary>A layer of a WMTS service, in one format and tile-matrix set (SRS).</summary>
    Public Class WMTS
        Implements IMap
        ''' <summary>
        ''' Only the id is kept; tileSource looks the service connection up through Config with it.
        ''' </summary>
        Private ReadOnly serviceId As Integer
        ''' <summary>
        ''' Nothing until tileSource first builds it, then reused for the life of this map.
        ''' </summary>
        Private source As HttpTileSource

        Public ReadOnly Property ID As Integer Implements IMap.ID
        Public ReadOnly Property Name As String Implements IMap.Name
        Public Property SRS As String Implements IMap.SRS
        Public ReadOnly Property Locked As Boolean Implements IMap.Locked
        Public ReadOnly Property LayerName As String
        Public Property ImageFormat As String

        Friend Sub New(e As XElement, service As Service)
            serviceId = service.id
            ID = CInt(e.@id)
            Name = e.@name
            Locked = CBool(e.@locked)
            LayerName = e.@layer
            ImageFormat = e.@format
            SRS = e.@tileMatrixSet
        End Sub

        ''' <summary>The tiles of the map, read from the service's capabilities on first use (one level per tile matrix).</summary>
        Public ReadOnly Property tileSource As HttpTileSource
            Get
                If source Is Nothing Then
                    ' getConnection gives Nothing when the service cannot be reached, and
                    ' GetTileMatrixSet gives Nothing for an unknown set; either way the following
                    ' lines throw, source stays Nothing and the next read tries again.
                    Dim info As OGCConnections.WMTSServiceInfo = Config.getConnection(serviceId, MapType.WMTS)
                    Dim matrixSet As OGCConnections.WMTSTileMatrixSet = info.GetTileMatrixSet(SRS)
                    ' The schema's Srs is the set's SupportedCRS, which Config.ActSRID parses by
                    ' the text after its last colon: "urn:ogc:def:crs:EPSG::25830" gives 25830.
                    Dim schema As New TileSchema With {.Srs = matrixSet.SupportedCRS, .Format = ImageFormat}
                    ' Each level is keyed by its matrix identifier; a ScaleDenominator of 1000
                    ' gives 0.28 metres per pixel.
                    For Each m As OGCConnections.WMTSTileMatrix In matrixSet.Matrices
                        ' A pixel is 0.28 mm at the matrix's scale; the units are metres.
                        schema.Resolutions.Add(m.Identifier, New Resolution(m.Identifier, m.ScaleDenominator * 0.00028, m.TopLeftX, m.TopLeftY,
                                                                            m.TileWidth, m.TileHeight, m.MatrixWidth, m.MatrixHeight))
                    Next
                    Dim template As String = info.GetTileUrlTemplate(LayerName, ImageFormat, SRS)
                    ' The WMTS placeholders become BruTile's {z}, {y} and {x}; the level fills
                    ' {z}, and levels are keyed by matrix identifier above.
                    source = New HttpTileSource(schema, template.Replace("{TileMatrix}", "{z}").Replace("{TileRow}", "{y}").Replace("{TileCol}", "{x}"))
                End If
                Return source
            End Get
        End Property

        Public ReadOnly Property MaxExtent As Extent
            Get
                ' Reading this builds tileSource first, so the first read fetches the
                ' capabilities.
                Return TMS.SchemaExtent(tileSource.Schema)
            End Get
        End Property

        Public Function ToXml() As XElement Implements IMap.ToXml
            ' SRS is written as tileMatrixSet, the attribute the constructor reads it back from.
            Return <map id=<%= ID %> name=<%= Name %> locked=<%= Locked %> layer=<%= LayerName %> format=<%= ImageFormat %> tileMatrixSet=<%= SRS %>/>
        End Function
    End Class

    ''' <summary>XYZ tiles in EPSG:3857 global mercator, 256 pixels, rows counted from the top; the URL is the service's.</summary>
    Public Class TMS
        Implements IMap
        ''' <summary>
        ''' Half the width of the spherical mercator world in metres; the world runs from -Mercator
        ''' to Mercator on both axes.
        ''' </summary>
        Private Const Mercator As Double = 20037508.342789

        Public ReadOnly Property ID As Integer Implements IMap.ID
        Public ReadOnly Property Name As String Implements IMap.Name
        Public Property SRS As String = "EPSG:3857" Implements IMap.SRS
        Public ReadOnly Property Locked As Boolean Implements IMap.Locked
        Public ReadOnly Property tileSource As HttpTileSource

        Friend Sub New(e As XElement, service As Service)
            ID = CInt(e.@id)
            Name = e.@name
            Locked = CBool(e.@locked)
            Dim schema As New TileSchema With {.Srs = "EPSG:3857", .Format = e.@format}
            For z As Integer = 0 To 19
                ' Each level halves the resolution and doubles the tiles per side: level 0 is one
                ' 256-pixel tile at about 156543.03 metres per pixel, level 1 is 2 by 2 tiles at
                ' about 78271.52, all with their top-left corner at (-Mercator, Mercator).
                schema.Resolutions.Add(CStr(z), New Resolution(CStr(z), 2 * Mercator / 256 / 2 ^ z, -Mercator, Mercator, 256, 256, 1 << z, 1 << z))
            Next
            ' The service URL is the tile template as it stands, so its {x}, {y} and {z}
            ' placeholders must already be in it.
            tileSource = New HttpTileSource(schema, service.URL)
        End Sub

        Public ReadOnly Property MaxExtent As Extent
            Get
                Return SchemaExtent(tileSource.Schema)
            End Get
        End Property

        ''' <summary>The area covered by the coarsest level of a schema.</summary>
        Friend Shared Function SchemaExtent(schema As TileSchema) As Extent
            ' The coarsest level has the largest UnitsPerPixel; an empty schema makes First throw.
            Dim r As Resolution = schema.Resolutions.Values.OrderByDescending(Function(x) x.UnitsPerPixel).First()
            ' Width and height are tiles times pixels times units per pixel, measured right and
            ' down from the top-left: for TMS level 0, 1 × 256 × 156543.03 is about 2 × Mercator,
            ' giving the box from (-Mercator, -Mercator) to (Mercator, Mercator).
            Return New Extent(r.Left, r.Top - r.MatrixHeight * r.TileHeight * r.UnitsPerPixel,
                              r.Left + r.MatrixWidth * r.TileWidth * r.UnitsPerPixel, r.Top)
        End Function

        Public Function ToXml() As XElement Implements IMap.ToXml
            ' Only the format is stored; the levels and URL are rebuilt from the service when the
            ' map is loaded.
            Return <map id=<%= ID %> name=<%= Name %> locked=<%= Locked %> format=<%= tileSource.Schema.Format %>/>
        End Function
    End Class
End Namespace
