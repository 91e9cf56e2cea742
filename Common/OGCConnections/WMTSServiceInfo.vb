Imports System.Globalization
Imports OgcConnector

Namespace OGCConnections
    ''' <summary>A WMTS 1.0.0 service read from its GetCapabilities (wmts/1.0 and ows/1.1 namespaces).</summary>
    Public Class WMTSServiceInfo
        Public URL, Version, Title, Abstract As String
        Public ContactOrganization, ContactPerson, ContactPosition, ContactElectronicMailAddress,
            ContactVoiceTelephone, ContactFacsimileTelephone As String
        ''' <summary>"DeliveryPoint PostalCode", "City(AdministrativeArea)" and Country on three lines; "" without a delivery point.</summary>
        Public Address As String

        Private Shared ReadOnly wmts As XNamespace = "http://www.opengis.net/wmts/1.0"
        Private Shared ReadOnly ows As XNamespace = "http://www.opengis.net/ows/1.1"
        Private ReadOnly root As XElement

        ''' <summary>Fetches and reads the GetCapabilities of url. Throws when that fails.</summary>
        Public Sub New(url As String, proxy As ProxySettings)
            Me.New(ProxySettings.LoadCapabilities(url, "WMTS", proxy), url)
        End Sub

        Public Sub New(doc As XDocument, url As String)
            Me.URL = url
            root = doc.Root
            Version = CStr(root.Attribute("version"))
            Dim identification As XElement = root.Element(ows + "ServiceIdentification")
            Title = Txt(identification, ows + "Title")
            Abstract = Txt(identification, ows + "Abstract")
            Dim provider As XElement = root.Element(ows + "ServiceProvider")
            ContactOrganization = Txt(provider, ows + "ProviderName")
            Dim contact As XElement = provider?.Element(ows + "ServiceContact")
            ContactPerson = Txt(contact, ows + "IndividualName")
            ContactPosition = Txt(contact, ows + "PositionName")
            Dim info As XElement = contact?.Element(ows + "ContactInfo")
            Dim phone As XElement = info?.Element(ows + "Phone")
            ContactVoiceTelephone = Txt(phone, ows + "Voice")
            ContactFacsimileTelephone = Txt(phone, ows + "Facsimile")
            Dim a As XElement = info?.Element(ows + "Address")
            ContactElectronicMailAddress = Txt(a, ows + "ElectronicMailAddress")
            Address = ""
            If Txt(a, ows + "DeliveryPoint") <> "" Then
                Address = Txt(a, ows + "DeliveryPoint") & " " & Txt(a, ows + "PostalCode") & vbCrLf &
                    Txt(a, ows + "City") & "(" & Txt(a, ows + "AdministrativeArea") & ")" & vbCrLf & Txt(a, ows + "Country")
            End If
        End Sub

        ''' <summary>The identifiers of the layers.</summary>
        Public Function GetLayers() As List(Of String)
            Return root.Element(wmts + "Contents").Elements(wmts + "Layer").Select(Function(l) Txt(l, ows + "Identifier")).ToList()
        End Function

        ''' <summary>The image formats (MIME) a layer is served in.</summary>
        Public Function GetLayerFormats(layer As String) As List(Of String)
            Return LayerElement(layer).Elements(wmts + "Format").Select(Function(f) f.Value.Trim()).ToList()
        End Function

        ''' <summary>The identifiers of the tile-matrix sets a layer is served in.</summary>
        Public Function GetLayerTileMatrixes(layer As String) As List(Of String)
            Return LayerElement(layer).Elements(wmts + "TileMatrixSetLink").Select(Function(t) Txt(t, wmts + "TileMatrixSet")).ToList()
        End Function

        ''' <summary>A tile-matrix set with its matrices, Nothing when the service has none of that identifier.</summary>
        Public Function GetTileMatrixSet(identifier As String) As WMTSTileMatrixSet
            Dim e As XElement = root.Element(wmts + "Contents").Elements(wmts + "TileMatrixSet").FirstOrDefault(Function(t) Txt(t, ows + "Identifier") = identifier)
            If e Is Nothing Then Return Nothing
            Dim matrixSet As New WMTSTileMatrixSet With {.Identifier = identifier, .SupportedCRS = Txt(e, ows + "SupportedCRS")}
            For Each m As XElement In e.Elements(wmts + "TileMatrix")
                Dim corner() As String = Txt(m, wmts + "TopLeftCorner").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' EPSG:4326 sets give the corner latitude first.
                If matrixSet.SupportedCRS.EndsWith(":4326") Then corner = {corner(1), corner(0)}
                matrixSet.Matrices.Add(New WMTSTileMatrix With {
                    .Identifier = Txt(m, ows + "Identifier"),
                    .ScaleDenominator = Double.Parse(Txt(m, wmts + "ScaleDenominator"), CultureInfo.InvariantCulture),
                    .TopLeftX = Double.Parse(corner(0), CultureInfo.InvariantCulture),
                    .TopLeftY = Double.Parse(corner(1), CultureInfo.InvariantCulture),
                    .TileWidth = CInt(Txt(m, wmts + "TileWidth")), .TileHeight = CInt(Txt(m, wmts + "TileHeight")),
                    .MatrixWidth = CInt(Txt(m, wmts + "MatrixWidth")), .MatrixHeight = CInt(Txt(m, wmts + "MatrixHeight"))})
            Next
            Return matrixSet
        End Function

        ''' <summary>
        ''' The URL of a tile of layer in format and tileMatrixSet, still holding {TileMatrix}, {TileRow} and
        ''' {TileCol}: the layer's REST template (ResourceURL) for that format, else a KVP GetTile request on
        ''' the GetTile address the service gives (or URL). {Style} is the layer's default style.
        ''' </summary>
        Public Function GetTileUrlTemplate(layer As String, format As String, tileMatrixSet As String) As String
            Dim l As XElement = LayerElement(layer)
            Dim styles = l.Elements(wmts + "Style")
            Dim style As String = Txt(If(styles.FirstOrDefault(Function(s) CStr(s.Attribute("isDefault")) = "true"), styles.FirstOrDefault()), ows + "Identifier")
            Dim template As String = CStr(l.Elements(wmts + "ResourceURL").FirstOrDefault(
                Function(r) CStr(r.Attribute("resourceType")) = "tile" AndAlso CStr(r.Attribute("format")) = format)?.Attribute("template"))
            If template Is Nothing Then
                Dim getTile As XElement = root.Element(ows + "OperationsMetadata")?.Elements(ows + "Operation").FirstOrDefault(
                    Function(o) CStr(o.Attribute("name")) = "GetTile")
                Dim href As String = CStr(getTile?.Descendants(ows + "Get").FirstOrDefault()?.Attribute(XNamespace.Get("http://www.w3.org/1999/xlink") + "href"))
                template = ProxySettings.AddQuery(If(href, URL), "SERVICE=WMTS&REQUEST=GetTile&VERSION=1.0.0&LAYER=" & Uri.EscapeDataString(layer) &
                    "&STYLE={Style}&FORMAT=" & Uri.EscapeDataString(format) &
                    "&TILEMATRIXSET={TileMatrixSet}&TILEMATRIX={TileMatrix}&TILEROW={TileRow}&TILECOL={TileCol}")
            End If
            Return template.Replace("{Style}", style).Replace("{TileMatrixSet}", tileMatrixSet)
        End Function

        Private Function LayerElement(layer As String) As XElement
            Return root.Element(wmts + "Contents").Elements(wmts + "Layer").FirstOrDefault(Function(l) Txt(l, ows + "Identifier") = layer)
        End Function

        ''' <summary>The trimmed text of e's child element name, "" when e or the child is missing.</summary>
        Private Shared Function Txt(e As XElement, name As XName) As String
            Return If(e?.Element(name)?.Value.Trim(), "")
        End Function
    End Class

    Public Class WMTSTileMatrixSet
        Public Identifier As String
        ''' <summary>The CRS of the set, e.g. "urn:ogc:def:crs:EPSG::25830".</summary>
        Public SupportedCRS As String
        ''' <summary>The matrices in the service's order (usually coarsest first).</summary>
        Public Matrices As New List(Of WMTSTileMatrix)
    End Class

    Public Class WMTSTileMatrix
        Public Identifier As String
        Public ScaleDenominator As Double
        ''' <summary>The top-left corner of the matrix in the set's CRS, x (east) first.</summary>
        Public TopLeftX, TopLeftY As Double
        Public TileWidth, TileHeight, MatrixWidth, MatrixHeight As Integer
    End Class
End Namespace
