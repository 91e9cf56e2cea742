Imports System.Globalization
Imports OgcConnector.Capabilities

Namespace OgcConnector
    ''' <summary>A WMS service: its base URL and its capabilities.</summary>
    Public Class OgcConnection
        ''' <summary>
        ''' The address passed to the constructor, kept without the GetCapabilities query that
        ''' LoadCapabilities appends.
        ''' </summary>
        Public ReadOnly Property Url As String
        Public ReadOnly Property Capabilities As OgcCapabilities

        ''' <summary>Fetches and reads the GetCapabilities of url. Throws when that fails.</summary>
        Public Sub New(url As String, proxy As ProxySettings)
            Me.Url = url
            ' With proxy Nothing or disabled the request goes direct; a download or XML error
            ' propagates, so no connection exists without parsed capabilities.
            Capabilities = New OgcCapabilities(ProxySettings.LoadCapabilities(url, "WMS", proxy))
        End Sub
    End Class

    ''' <summary>A WMS 1.1.1 (no namespace) or 1.3.0 (http://www.opengis.net/wms) capabilities document.</summary>
    Public Class OgcCapabilities
        Public Version As String
        Public Service As New Service
        Public Capability As New Capability

        ''' <summary>
        ''' The root's namespace: empty for 1.1.1, the WMS namespace for 1.3.0. Every lookup uses w
        ''' + name so both versions read alike.
        ''' </summary>
        Private ReadOnly w As XNamespace
        Private ReadOnly v13 As Boolean

        Public Sub New(doc As XDocument)
            w = doc.Root.Name.Namespace
            Version = CStr(doc.Root.Attribute("version"))
            ' Example: "1.1.1" gives False; "1.3.0" gives True, because 1.3.0 ranks above 1.3.
            v13 = New System.Version(Version) >= New System.Version(1, 3)

            Dim s As XElement = doc.Root.Element(w + "Service")
            Service.Name = Txt(s, "Name")
            Service.Title = Txt(s, "Title")
            Service.Abstract = Txt(s, "Abstract")
            Dim c As XElement = s.Element(w + "ContactInformation")
            ' When ContactInformation is absent, c, p and a are Nothing, and Txt turns every
            ' contact field into "", so the contact objects are still built.
            Dim p As XElement = c?.Element(w + "ContactPersonPrimary")
            Dim a As XElement = c?.Element(w + "ContactAddress")
            Service.ContactInformation = New ContactInformation With {
                .ContactPosition = Txt(c, "ContactPosition"), .ContactVoiceTelephone = Txt(c, "ContactVoiceTelephone"),
                .ContactFacsimileTelephone = Txt(c, "ContactFacsimileTelephone"),
                .ContactElectronicMailAddress = Txt(c, "ContactElectronicMailAddress"),
                .ContactPersonPrimary = New ContactPersonPrimary With {.ContactPerson = Txt(p, "ContactPerson"), .ContactOrganization = Txt(p, "ContactOrganization")},
                .ContactAddress = New ContactAddress With {.Address = Txt(a, "Address"), .City = Txt(a, "City"),
                    .StateOrProvince = Txt(a, "StateOrProvince"), .PostCode = Txt(a, "PostCode"), .Country = Txt(a, "Country")}}

            Dim cap As XElement = doc.Root.Element(w + "Capability")
            ' Only children named exactly GetMap or GetFeatureInfo are kept; the name match is
            ' case-sensitive. A repeated name overwrites, so the last one wins.
            For Each op As XElement In cap.Element(w + "Request").Elements()
                Dim name As OperationName
                If [Enum].TryParse(op.Name.LocalName, name) Then
                    Capability.Request.Operations(name) = New Operation With {.Formats = Formats(op)}
                End If
            Next
            Dim ex As XElement = cap.Element(w + "Exception")
            ' Without an Exception element the list stays empty.
            If ex IsNot Nothing Then Capability.ExceptionFormats = Formats(ex)
            Capability.Layer = ReadLayer(cap.Element(w + "Layer"))
        End Sub

        Private Function ReadLayer(e As XElement) As Layer
            Dim q As String = CStr(e.Attribute("queryable"))
            ' Only "1" or "true" count. A missing attribute or "0" gives False.
            Dim l As New Layer With {.Name = Txt(e, "Name"), .Title = Txt(e, "Title"), .Queryable = q = "1" OrElse q = "true"}
            Dim st As XElement = e.Element(w + "Style")
            If st IsNot Nothing Then
                l.Style = New Style With {.Name = Txt(st, "Name")}
                ' Each step may be missing; any gap leaves LegendUrl Nothing. Only the first Style
                ' element is read.
                Dim href = st.Element(w + "LegendURL")?.Element(w + "OnlineResource")?.Attribute(XNamespace.Get("http://www.w3.org/1999/xlink") + "href")
                If href IsNot Nothing Then l.Style.LegendUrl = New LegendUrl With {.OnlineResource = href.Value}
            End If
            For Each code As XElement In e.Elements(w + If(v13, "CRS", "SRS"))
                ' One element may hold several space-separated codes; "EPSG:4326 EPSG:25830" adds
                ' two entries.
                l.SRS.AddRange(code.Value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
            Next
            For Each b As XElement In e.Elements(w + "BoundingBox")
                Dim srs As String = CStr(b.Attribute(If(v13, "CRS", "SRS")))
                ' WMS 1.3.0 writes EPSG:4326 boxes latitude first.
                If v13 AndAlso srs = "EPSG:4326" Then
                    ' 1.3.0 writes latitude in minx, so the attributes are swapped. Example:
                    ' minx=40 miny=-4 become MinX=-4, MinY=40.
                    l.BoundingBoxes.Add(New BoundingBox(Num(b, "miny"), Num(b, "minx"), Num(b, "maxy"), Num(b, "maxx"), srs))
                Else
                    l.BoundingBoxes.Add(New BoundingBox(Num(b, "minx"), Num(b, "miny"), Num(b, "maxx"), Num(b, "maxy"), srs))
                End If
            Next
            Dim g As XElement = e.Element(w + "LatLonBoundingBox")
            ' LatLonBoundingBox holds longitudes in minx/maxx, so no swap is needed.
            If g IsNot Nothing Then l.BoundingBoxes.Add(New BoundingBox(Num(g, "minx"), Num(g, "miny"), Num(g, "maxx"), Num(g, "maxy"), "CRS:84"))
            g = e.Element(w + "EX_GeographicBoundingBox")
            If g IsNot Nothing Then
                ' The 1.3.0 geographic box uses child elements, which Num reads through its Txt
                ' fallback.
                l.BoundingBoxes.Add(New BoundingBox(Num(g, "westBoundLongitude"), Num(g, "southBoundLatitude"),
                                                    Num(g, "eastBoundLongitude"), Num(g, "northBoundLatitude"), "CRS:84"))
            End If
            ' Child layers are read recursively. SRS lists and boxes are not inherited from the
            ' parent.
            l.Layers = e.Elements(w + "Layer").Select(AddressOf ReadLayer).ToList()
            Return l
        End Function

        ''' <summary>The trimmed text of e's child element name, "" when e or the child is missing.</summary>
        Private Function Txt(e As XElement, name As String) As String
            Return If(e?.Element(w + name)?.Value.Trim(), "")
        End Function

        Private Function Formats(e As XElement) As List(Of String)
            ' Formats are trimmed and kept in document order.
            Return e.Elements(w + "Format").Select(Function(f) f.Value.Trim()).ToList()
        End Function

        ''' <summary>A number from an attribute (1.1.1 boxes) or a child element (1.3.0 geographic box).</summary>
        Private Function Num(e As XElement, name As String) As Double
            ' An attribute wins over a child element. When both are absent, Txt gives "" and
            ' Double.Parse throws. The invariant culture reads "40.5" the same under any locale.
            Return Double.Parse(If(CStr(e.Attribute(name)), Txt(e, name)), CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
