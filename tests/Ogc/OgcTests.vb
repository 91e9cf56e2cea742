Imports System.Net
Imports System.Xml.Linq
Imports OgcConnector
Imports OgcConnector.Capabilities
Imports OGCConnections

Public Class OgcTests
    ''' <summary>
    ''' A WMS 1.1.1 capabilities document with a DOCTYPE, so the reader must cope with a DTD
    ''' declaration; the root layer carries the SRS list, and of its two children one is queryable
    ''' with a styled legend while the other has neither.
    ''' </summary>
    Private Const Wms111 As String = "<?xml version=""1.0""?>
<!DOCTYPE WMT_MS_Capabilities SYSTEM ""http://schemas.opengis.net/wms/1.1.1/WMS_MS_Capabilities.dtd"">
<WMT_MS_Capabilities version=""1.1.1"" xmlns:xlink=""http://www.w3.org/1999/xlink"">
 <Service><Name>OGC:WMS</Name><Title>Base</Title>
  <ContactInformation><ContactPersonPrimary><ContactOrganization>Org</ContactOrganization></ContactPersonPrimary></ContactInformation></Service>
 <Capability>
  <Request><GetCapabilities><Format>application/vnd.ogc.wms_xml</Format></GetCapabilities>
   <GetMap><Format>image/png</Format><Format>image/jpeg</Format></GetMap><GetFeatureInfo><Format>text/xml</Format></GetFeatureInfo></Request>
  <Exception><Format>application/vnd.ogc.se_xml</Format></Exception>
  <Layer><Title>Root</Title><SRS>EPSG:25830 EPSG:4326</SRS>
   <Layer queryable=""1""><Name>roads</Name><Title>Roads</Title>
    <Style><Name>red</Name><LegendURL><OnlineResource xlink:href=""http://h/legend.png""/></LegendURL></Style></Layer>
   <Layer><Name>ortho</Name><Title>Ortho</Title></Layer>
  </Layer>
 </Capability>
</WMT_MS_Capabilities>"

    ' The GetCapabilities of a 1.1.1 service, with its DOCTYPE, fetched over HTTP.
    <Fact>
    Public Sub ConnectsToWms111()
        Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        ' Port 0 lets the OS pick a free port, which is read back and released so the HttpListener
        ' can bind to it.
        free.Start() : Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port : free.Stop()
        Using listener As New HttpListener
            listener.Prefixes.Add($"http://127.0.0.1:{port}/")
            listener.Start()
            Dim query As String = Nothing
            ' Serves exactly one request on a worker thread, keeping its query string for the
            ' assertion below.
            Dim serve = Threading.Tasks.Task.Run(
                Sub()
                    Dim ctx = listener.GetContext()
                    query = ctx.Request.Url.Query
                    Dim body = Text.Encoding.UTF8.GetBytes(Wms111)
                    ctx.Response.OutputStream.Write(body, 0, body.Length)
                    ctx.Response.Close()
                End Sub)
            ' The service URL already has a query, so the connection must append its own
            ' parameters with & rather than ?; reading Capabilities must have made the request, or
            ' serve.Wait would block.
            Dim caps = New OgcConnection($"http://127.0.0.1:{port}/wms?map=x", Nothing).Capabilities
            ' Waiting also ensures the query written by the worker is in place before it is
            ' asserted.
            serve.Wait()
            Assert.Equal("?map=x&SERVICE=WMS&REQUEST=GetCapabilities", query)
            Assert.Equal("1.1.1", caps.Version)
            Assert.Equal("OGC:WMS", caps.Service.Name)
            Assert.Equal("Org", caps.Service.ContactInformation.ContactPersonPrimary.ContactOrganization)
            ' The single space-separated SRS element is split into a list.
            Assert.Equal({"EPSG:25830", "EPSG:4326"}, caps.Capability.Layer.SRS)
            ' Operations is indexed by OperationName, each entry holding the formats listed under
            ' that request.
            Assert.Equal({"image/png", "image/jpeg"}, caps.Capability.Request.Operations(OperationName.GetMap).Formats)
            Assert.Equal("text/xml", caps.Capability.Request.Operations(OperationName.GetFeatureInfo).Formats(0))
            Assert.Equal("application/vnd.ogc.se_xml", caps.Capability.ExceptionFormats(0))
            Dim roads = caps.Capability.Layer.Layers(0), ortho = caps.Capability.Layer.Layers(1)
            Assert.True(roads.Queryable)
            Assert.Equal("http://h/legend.png", roads.Style.LegendUrl.OnlineResource)
            ' A layer without a queryable attribute reads as not queryable, and one without a
            ' Style element leaves Style as Nothing.
            Assert.False(ortho.Queryable)
            Assert.Null(ortho.Style)
        End Using
    End Sub

    ' 1.3.0: the wms namespace, CRS, and EPSG:4326 boxes written latitude first.
    <Fact>
    Public Sub ReadsWms130()
        ' Built from an XML literal in the wms default namespace, so no HTTP is involved;
        ' OgcCapabilities takes the XDocument directly.
        Dim caps As New OgcCapabilities(New XDocument(
            <WMS_Capabilities xmlns="http://www.opengis.net/wms" version="1.3.0">
                <Service><Name>WMS</Name><Title>Base</Title></Service>
                <Capability><Request><GetMap><Format>image/png</Format></GetMap></Request>
                    <Layer><Title>Root</Title><CRS>EPSG:25830</CRS><CRS>EPSG:4326</CRS>
                        <EX_GeographicBoundingBox><westBoundLongitude>-10</westBoundLongitude><eastBoundLongitude>4</eastBoundLongitude>
                            <southBoundLatitude>35</southBoundLatitude><northBoundLatitude>44</northBoundLatitude></EX_GeographicBoundingBox>
                        <BoundingBox CRS="EPSG:4326" minx="35" miny="-10" maxx="44" maxy="4"/>
                    </Layer></Capability>
            </WMS_Capabilities>))
        Assert.Equal("Base", caps.Service.Title)
        ' In 1.3.0 each CRS is its own element, yet they end up in the same SRS list that 1.1.1's
        ' single SRS element fills.
        Assert.Equal({"EPSG:25830", "EPSG:4326"}, caps.Capability.Layer.SRS)
        ' The 1.3.0 EPSG:4326 box is written latitude first (minx=35, miny=-10) and must come out
        ' longitude first as -10,35,4,44; the EX_GeographicBoundingBox adds a second box labelled
        ' CRS:84 with the same numbers.
        Assert.Equal({"-10,35,4,44 EPSG:4326", "-10,35,4,44 CRS:84"}, caps.Capability.Layer.BoundingBoxes.Select(Function(b) b.ToString() & " " & b.SRS))
        ' A layer with no child layers gives an empty collection, not Nothing.
        Assert.Empty(caps.Capability.Layer.Layers)
    End Sub

    <Fact>
    Public Sub BuildsGetMapQuery()
        Dim request As New OgcMapRequest With {.Width = 256, .Height = 128, .Format = "image/png", .Transparent = True,
            .BoundingBox = New OgcConnector.BoundingBox(-3.5, 43.25, -3, 43.5, "EPSG:4326")}
        request.Layers.AddRange({"roads", "ortho"})
        request.Styles.AddRange({"red", "default"})
        ' Version defaults to 1.1.1; layers and styles are comma-joined in order, values with
        ' reserved characters are percent-encoded (: as %3A, / as %2F) and Transparent is written
        ' as TRUE.
        Assert.Equal("SERVICE=WMS&VERSION=1.1.1&REQUEST=GetMap&LAYERS=roads,ortho&STYLES=red,default&SRS=EPSG%3A4326" &
                     "&BBOX=-3.5,43.25,-3,43.5&WIDTH=256&HEIGHT=128&FORMAT=image%2Fpng&TRANSPARENT=TRUE", request.ToUrlEncodedString())
        request.Version = "1.3.0"
        ' With 1.3.0 the parameter becomes CRS and the EPSG:4326 box is sent latitude first, so
        ' -3.5,43.25,-3,43.5 becomes 43.25,-3.5,43.5,-3.
        Assert.Contains("&CRS=EPSG%3A4326&BBOX=43.25,-3.5,43.5,-3&", request.ToUrlEncodedString())
    End Sub

    <Fact>
    Public Sub ReadsWmts()
        ' The second argument is the service URL on which the KVP template of the last assertion
        ' is built.
        Dim info As New WMTSServiceInfo(New XDocument(
            <Capabilities xmlns="http://www.opengis.net/wmts/1.0" xmlns:ows="http://www.opengis.net/ows/1.1" version="1.0.0">
                <ows:ServiceIdentification><ows:Title>Ortho</ows:Title></ows:ServiceIdentification>
                <ows:ServiceProvider><ows:ProviderName>Org</ows:ProviderName>
                    <ows:ServiceContact><ows:IndividualName>Ana</ows:IndividualName></ows:ServiceContact></ows:ServiceProvider>
                <Contents>
                    <Layer><ows:Identifier>ortho</ows:Identifier><Style isDefault="true"><ows:Identifier>default</ows:Identifier></Style>
                        <Format>image/png</Format><TileMatrixSetLink><TileMatrixSet>UTM30</TileMatrixSet></TileMatrixSetLink>
                        <ResourceURL format="image/png" resourceType="tile" template="http://h/wmts/{Style}/{TileMatrixSet}/{TileMatrix}/{TileRow}/{TileCol}.png"/>
                    </Layer>
                    <TileMatrixSet><ows:Identifier>UTM30</ows:Identifier><ows:SupportedCRS>urn:ogc:def:crs:EPSG::25830</ows:SupportedCRS>
                        <TileMatrix><ows:Identifier>0</ows:Identifier><ScaleDenominator>1000000.5</ScaleDenominator>
                            <TopLeftCorner>100000 4900000</TopLeftCorner><TileWidth>256</TileWidth><TileHeight>256</TileHeight>
                            <MatrixWidth>4</MatrixWidth><MatrixHeight>3</MatrixHeight></TileMatrix></TileMatrixSet>
                </Contents>
            </Capabilities>), "http://h/wmts")
        ' Version comes from the root attribute, the title from ServiceIdentification, and the
        ' organisation and person from ServiceProvider.
        Assert.Equal({"1.0.0", "Ortho", "Org", "Ana"}, {info.Version, info.Title, info.ContactOrganization, info.ContactPerson})
        Assert.Equal({"ortho"}, info.GetLayers())
        Assert.Equal({"image/png"}, info.GetLayerFormats("ortho"))
        Assert.Equal({"UTM30"}, info.GetLayerTileMatrixes("ortho"))
        Dim m = info.GetTileMatrixSet("UTM30").Matrices.Single()
        ' TopLeftCorner "100000 4900000" is split into X and Y, and the scale denominator keeps
        ' its fraction.
        Assert.Equal({1000000.5, 100000, 4900000, 256, 4, 3}, {m.ScaleDenominator, m.TopLeftX, m.TopLeftY, m.TileWidth, m.MatrixWidth, m.MatrixHeight})
        ' For a format that has a ResourceURL, its template is returned with {Style} set to the
        ' default style's identifier and {TileMatrixSet} set to the set; the three tile
        ' placeholders remain for the caller.
        Assert.Equal("http://h/wmts/default/UTM30/{TileMatrix}/{TileRow}/{TileCol}.png", info.GetTileUrlTemplate("ortho", "image/png", "UTM30"))
        ' image/jpeg has no ResourceURL, so a KVP GetTile URL is built on the service URL instead,
        ' with the format encoded and the same tile placeholders left in place.
        Assert.Equal("http://h/wmts?SERVICE=WMTS&REQUEST=GetTile&VERSION=1.0.0&LAYER=ortho&STYLE=default&FORMAT=image%2Fjpeg" &
                     "&TILEMATRIXSET=UTM30&TILEMATRIX={TileMatrix}&TILEROW={TileRow}&TILECOL={TileCol}",
                     info.GetTileUrlTemplate("ortho", "image/jpeg", "UTM30"))
    End Sub
End Class
