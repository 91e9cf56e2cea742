Imports System.IO
Imports OgcConnector

Namespace ConfigLoader
    ''' <summary>
    ''' The plug-in's settings, read from G-Irudia.config beside Common.dll. Save writes the user's
    ''' choices back; the services write their own section (ServiceCollection.Save).
    ''' </summary>
    Public NotInheritable Class Config
        Private Shared ReadOnly SettingsFile As String = getMyPath() & "G-Irudia.config"

        Public Shared Property IsConfigLoaded As Boolean
        Public Shared Property AppName As String
        Public Shared Property HelpURL As String
        Public Shared Property AboutURL As String
        Public Shared Property IdentificationsConfigURL As String
        Public Shared Property Debugging As Boolean

        Public Shared Property Lang As Internationalization.Language
        Public Shared Property ActServiceID As Integer
        Public Shared Property ActMapID As Integer
        ''' <summary>0 no frame, 1 frame shown and plotted, 2 shown but not plotted.</summary>
        Public Shared Property IMAGEFRAME As Integer
        Public Shared Property AutoRequest As Boolean
        Public Shared Property MostrarToolbar As Boolean

        Public Shared Property UseProxy As Boolean
        Public Shared Property ProxyServer As String
        Public Shared Property ProxyPort As String
        Public Shared Property ProxyUser As String
        Public Shared Property ProxyPwd As String

        Public Shared Property TileWidth As Integer
        Public Shared Property TileHeight As Integer
        Public Shared Property NumConcurrentRequests As Integer
        ''' <summary>Scale denominators tiled WMS requests snap to, ascending.</summary>
        Public Shared Property Scales As Long()
        Public Shared Property TerrainProfileServiceURL As String
        Public Shared Property TerrainProfileMaxVertex As Integer
        ''' <summary>Field names hidden in feature-info results: &lt;field name="..."/&gt;.</summary>
        Public Shared Property hiddenfields As XmlNode
        ''' <summary>Column headers per language: &lt;field name="..."&gt;&lt;name lang="..."&gt;...&lt;/name&gt;&lt;/field&gt;.</summary>
        Public Shared Property renamedfields As XmlNode

        Public Shared Property Services As OGCMaps.ServiceCollection
        ''' <summary>Searches by id, 1 to Count.</summary>
        Public Shared Property Searches As Dictionary(Of Integer, DynamicSearches.Search)
        Public Shared ReadOnly Property WMSConnections As New WMSConnectionList
        Public Shared ReadOnly Property WMTSConnections As New ConnectionList(Of OGCConnections.WMTSServiceInfo)(
            Function(url, proxy) New OGCConnections.WMTSServiceInfo(url, proxy), Function(c) c.URL)

        ''' <summary>The code of the active language, Lang's.</summary>
        Public Shared ReadOnly Property ActLang As String
            Get
                Return Lang?.LanguageCode
            End Get
        End Property

        ''' <summary>The folder Common.dll was loaded from (even when shadow-copied), ending with a separator.</summary>
        Public Shared Function getMyPath() As String
            Return Path.GetDirectoryName(New Uri(GetType(Config).Assembly.CodeBase).LocalPath) & Path.DirectorySeparatorChar
        End Function

        ''' <summary>The download folder (one subfolder per map), created when missing.</summary>
        Public Shared ReadOnly Property TempPath As String
            Get
                Dim p As String = Path.Combine(Path.GetTempPath(), AppName) & Path.DirectorySeparatorChar
                Directory.CreateDirectory(p)
                Return p
            End Get
        End Property

        Public Shared Sub LoadConfig()
            Dim root As XElement = XDocument.Load(SettingsFile).Root
            AppName = root.<application>.@name
            HelpURL = root.<application>.@helpUrl
            AboutURL = root.<application>.@aboutUrl
            Dim ident As String = root.<application>.@identificationsConfigUrl
            ' A relative path is taken from the plug-in folder.
            IdentificationsConfigURL = If(ident = "" OrElse ident.Contains("://") OrElse Path.IsPathRooted(ident), ident, getMyPath() & ident)
            Debugging = CBool(root.<application>.@debugging)

            Lang = New Internationalization.Language(root.<user>.@language)
            ActServiceID = CInt(root.<user>.@activeService)
            ActMapID = CInt(root.<user>.@activeMap)
            IMAGEFRAME = CInt(root.<user>.@imageFrame)
            AutoRequest = CBool(root.<user>.@autoRequest)
            MostrarToolbar = CBool(root.<user>.@showToolbar)

            UseProxy = CBool(root.<proxy>.@use)
            ProxyServer = root.<proxy>.@server
            ProxyPort = root.<proxy>.@port
            ProxyUser = root.<proxy>.@user
            ProxyPwd = root.<proxy>.@password

            TileWidth = CInt(root.<tiles>.@width)
            TileHeight = CInt(root.<tiles>.@height)
            NumConcurrentRequests = CInt(root.<tiles>.@concurrentRequests)
            Scales = root.<tiles>.@scales.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) CLng(s)).ToArray()
            TerrainProfileServiceURL = root.<terrainProfile>.@serviceUrl
            TerrainProfileMaxVertex = CInt(root.<terrainProfile>.@maxVertex)
            hiddenfields = ToXmlNode(root.<hiddenfields>.FirstOrDefault())
            renamedfields = ToXmlNode(root.<renamedfields>.FirstOrDefault())

            Services = New OGCMaps.ServiceCollection(root.<services>.First())
            Searches = root.<searches>.<search>.Select(Function(s) New DynamicSearches.Search(s)).ToDictionary(Function(s) s.ID)
            IsConfigLoaded = True
        End Sub

        ''' <summary>Reloads the services and their maps from the settings file.</summary>
        Public Shared Sub LoadServices()
            Services = New OGCMaps.ServiceCollection(XDocument.Load(SettingsFile).Root.<services>.First())
        End Sub

        ''' <summary>Writes the language, active map, image frame, auto request, toolbar and proxy settings.</summary>
        Public Shared Sub Save()
            SaveElements(<user language=<%= ActLang %> activeService=<%= ActServiceID %> activeMap=<%= ActMapID %>
                             imageFrame=<%= IMAGEFRAME %> autoRequest=<%= AutoRequest %> showToolbar=<%= MostrarToolbar %>/>,
                         <proxy use=<%= UseProxy %> server=<%= ProxyServer %> port=<%= ProxyPort %> user=<%= ProxyUser %> password=<%= ProxyPwd %>/>)
        End Sub

        ''' <summary>Replaces the settings file's elements of the same names.</summary>
        Friend Shared Sub SaveElements(ParamArray elements() As XElement)
            Dim doc As XDocument = XDocument.Load(SettingsFile)
            For Each e As XElement In elements
                doc.Root.Element(e.Name).ReplaceWith(e)
            Next
            doc.Save(SettingsFile)
        End Sub

        Private Shared Function ToXmlNode(e As XElement) As XmlNode
            If e Is Nothing Then Return Nothing
            Dim doc As New XmlDocument
            doc.LoadXml(e.ToString())
            Return doc.DocumentElement
        End Function

        ''' <summary>The active map of the active service.</summary>
        Public Shared ReadOnly Property ActMap As OGCMaps.IMap
            Get
                Return Services.ItemById(ActServiceID).Maps.ItemById(ActMapID)
            End Get
        End Property

        ''' <summary>The EPSG code of the active map's CRS (84 for CRS:84); for WMTS that of its tile-matrix set.</summary>
        Public Shared ReadOnly Property ActSRID As Integer
            Get
                Dim srs As String = If(TypeOf ActMap Is OGCMaps.WMTS, CType(ActMap, OGCMaps.WMTS).tileSource.Schema.Srs, ActMap.SRS)
                Return CInt(srs.Substring(srs.LastIndexOf(":") + 1))
            End Get
        End Property

        ''' <summary>The extent of the active map in ActSRID: the WMS capabilities box, or the tile grid's.</summary>
        Public Shared Function getServiceBox() As OGCConnections.BoundingBox
            Dim map As OGCMaps.IMap = ActMap
            If TypeOf map Is OGCMaps.WMS Then
                Dim s As OGCMaps.Service = Services.ItemById(ActServiceID)
                Return WMSConnections.getBoundingBoxByURL(s.URL, ActSRID, ServiceProxy(s))
            End If
            Dim e As BruTile.Extent = If(TypeOf map Is OGCMaps.WMTS, CType(map, OGCMaps.WMTS).MaxExtent, CType(map, OGCMaps.TMS).MaxExtent)
            Return New OGCConnections.BoundingBox(e.MinX, e.MinY, e.MaxX, e.MaxY)
        End Function

        ''' <summary>The service's OgcConnector.OgcConnection (WMS) or OGCConnections.WMTSServiceInfo (WMTS); Nothing when it cannot be reached.</summary>
        Public Shared Function getConnection(ServiceID As Integer, Type As OGCMaps.MapType) As Object
            Dim s As OGCMaps.Service = Services.ItemById(ServiceID)
            If Type = OGCMaps.MapType.WMS Then Return WMSConnections.getConnectionByURL(s.URL, True, ServiceProxy(s))
            Return WMTSConnections.getConnectionByURL(s.URL, True, ServiceProxy(s))
        End Function

        ''' <summary>Nothing when the proxy is off; otherwise enabled as the service says.</summary>
        Private Shared Function ServiceProxy(s As OGCMaps.Service) As ProxySettings
            If Not UseProxy Then Return Nothing
            Return New ProxySettings With {.Enable = s.UseProxy, .Server = ProxyServer, .Port = ProxyPort, .User = ProxyUser,
                                           .Pass = ProxyPwd, .BypassList = Services.getProxyBypassList()}
        End Function

        ''' <summary>Deletes every downloaded file.</summary>
        Public Shared Sub clearCache()
            Directory.Delete(TempPath, True)
        End Sub

        ''' <summary>Deletes the downloaded tiles of the active map.</summary>
        Public Shared Sub clearCurrentMapCache()
            Dim folder As String = TempPath & ActMapID & "@" & ActServiceID
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Sub
    End Class
End Namespace
