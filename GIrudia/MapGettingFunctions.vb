' Fetches map imagery for the active service and places it in the drawing as rasters, either as
' one full-view WMS image or as WMS, WMTS or TMS tiles. GetBG is the entry point: it gives idle
' slots new getters, sets the proxy and picks a path by service type. The tile paths queue each
' tile not yet drawn or queued in ColPeticiones. launchRequest then moves queued items into free
' slots, and getTile either inserts a drawn or cached file or starts a download. The download
' events, GetterDownEnd and GetterDownErr, release the slot and launch the next item, so the tile
' queue drains with at most NumConcurrentRequests launched through launchRequest at once. The
' constructor must run first because it sizes the slot array; Dispose unhooks the view handler,
' erases the rasters and resets every slot.
Imports System.Threading
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Geometry

Imports System.Net
Imports System.IO
Imports BruTile
Imports BruTile.Web
Imports ConfigLoader


Public Class MapGettingFunctions

    ''' <summary>
    ''' Passed to every GetterClass that GetBG creates.
    ''' </summary>
    Private context As SynchronizationContext
    ''' <summary>
    ''' Escala of the last tiled WMS request; RequestTiles erases the drawn rasters when it changes.
    ''' </summary>
    Private CurrentScale As Double
    ''' <summary>
    ''' Level id of the last WMTS or TMS request; a change erases the drawn rasters before new tiles
    ''' are queued.
    ''' </summary>
    Private CurrentLevel As String

    ''' <summary>
    ''' Status label shown while tiles are queued; the constructor substitutes a new, unattached
    ''' Label when none is given, so it is never Nothing afterwards.
    ''' </summary>
    Public lbUpdating As System.Windows.Forms.Label
    ''' <summary>
    ''' Cleared by Dispose; both LoadTile overloads then return without inserting anything.
    ''' </summary>
    Private MyDoc As Document
    Public oldCenter As Object
    Public oldSize As Double
    Public oldSpace As String
    Public oldBox As String

    ''' <summary>
    ''' One download slot. Active stays True from launch until the tile is placed or fails.
    ''' Cancelled is set by CancelRequests so that a late completion is dropped without placing
    ''' its file.
    ''' </summary>
    Private Class Recuest

        Public Tile As Tile
        Public TMSTile As BruTile.TileInfo
        Public Active As Boolean
        ''' <summary>
        ''' URL and ArchivoSalida identify the slot when GetterDownEnd reports a finished download;
        ''' GetterDownErr matches on ArchivoSalida alone.
        ''' </summary>
        Public URL As String
        Public ArchivoSalida As String
        Public Cancelled As Boolean = False
        Public TheGetter As GetterClass
    End Class

    ''' <summary>
    ''' Slot array with indices 0 to Config.NumConcurrentRequests; index 0 also carries the single
    ''' full-view WMS image from getMapImage.
    ''' </summary>
    Private Recuests As Recuest()
    ''' <summary>
    ''' Queue of Tile or TileInfo objects waiting for a slot, keyed "level-col-row" or
    ''' "scale-col-row". As a VB Collection it is 1-based and rejects a duplicate key, which is why
    ''' every Add below is guarded by YaPendiente.
    ''' </summary>
    Private ColPeticiones As New Collection

    ''' <summary>
    ''' Renewed for every full-view image so each download gets its own file name.
    ''' </summary>
    Private MapName As String = ""
    ''' <summary>
    ''' Built by setupProxy and handed to every download; Nothing means no proxy is set here.
    ''' </summary>
    Private proxy As IWebProxy

    ''' <summary>
    ''' Counts slots whose Active flag is set; launchRequest compares it with the limit. Every slot
    ''' must already be non-Nothing, which GetBG ensures.
    ''' </summary>
    Private Function ActiveRequests() As Byte
        Dim suma As Byte
        For i = 0 To Recuests.GetUpperBound(0)
            If Recuests(i).Active Then suma += 1
        Next i
        Return suma
    End Function

    Public Sub New(ByVal AcadDoc As Document, ByVal lbUpdating As System.Windows.Forms.Label, ByVal context As SynchronizationContext)
        Me.context = context
        setupRecuestsArray()
        ' A missing label is replaced so the many lbUpdating calls below need no null checks.
        If IsNothing(lbUpdating) Then lbUpdating = New System.Windows.Forms.Label

        Me.lbUpdating = lbUpdating

        MapName = Guid.NewGuid.ToString
        MyDoc = AcadDoc

        Dim database As Database = MyDoc.Database

        Using tr As Transaction = MyDoc.TransactionManager.StartTransaction()
            ' The named objects dictionary holds the ACAD_IMAGE_VARS entry that carries the
            ' drawing's raster frame setting.
            Dim dictImageDefs As DBDictionary = CType(tr.GetObject(database.NamedObjectsDictionaryId, OpenMode.ForRead), DBDictionary)
            Using MyDoc.LockDocument

                If Not IsNothing(dictImageDefs) Then

                    Dim rasterVars As RasterVariables
                    ' The existing raster variables are reused, or new ones are created and
                    ' registered; the dictionary is upgraded to write before SetAt.
                    If dictImageDefs.Contains("ACAD_IMAGE_VARS") = True Then
                        ' Obtain a handle to the RasterVariables object
                        ' dictionary.
                        Dim id As ObjectId
                        id = dictImageDefs.GetAt("ACAD_IMAGE_VARS")
                        rasterVars = CType(tr.GetObject(id, OpenMode.ForWrite), RasterVariables)
                    Else
                        rasterVars = New RasterVariables
                        dictImageDefs.UpgradeOpen()
                        dictImageDefs.SetAt("ACAD_IMAGE_VARS", rasterVars)
                        tr.AddNewlyCreatedDBObject(rasterVars, True)

                    End If

                    ' Commit runs only when the frame setting differs from the configured one;
                    ' otherwise the transaction is disposed uncommitted.
                    If CInt(rasterVars.ImageFrame) <> Config.IMAGEFRAME Then
                        rasterVars.ImageFrame = CType(Config.IMAGEFRAME, FrameSetting)
                        tr.Commit()
                    End If


                End If
            End Using
        End Using

        ' ViewChanged of this document is routed to DocHandlers.viewChanged; the delegate is kept
        ' in a field so Dispose can remove the same instance.
        viewChangedHandler = AddressOf DocHandlers.viewChanged
        AddHandler MyDoc.ViewChanged, viewChangedHandler

    End Sub

    ''' <summary>
    ''' Unhooking the view handler first means it no longer fires while the rasters are erased and
    ''' the queue emptied.
    ''' </summary>
    Public Sub Dispose()
        RemoveHandler MyDoc.ViewChanged, viewChangedHandler
        RemoveBG()
        ColPeticiones.Clear()
        MyDoc = Nothing
        ' Each slot becomes a fresh, inactive Recuest, so a download finishing later finds no
        ' active slot with its URL and is not placed; the queue is already empty, so nothing more
        ' is launched.
        For i = 0 To Recuests.GetUpperBound(0)
            Recuests(i) = New Recuest
        Next i

    End Sub

    Private Sub setupRecuestsArray()
        ' An upper bound of N gives N+1 slots; with a limit of 4 there are five, indices 0 to 4.
        ' New elements start as Nothing until GetBG fills them, and Preserve keeps any existing
        ' slots.
        ReDim Preserve Recuests(Config.NumConcurrentRequests)

    End Sub

    Private Sub setupProxy()
        ' A proxy is used only when enabled both globally and for the active service; credentials
        ' are attached only when a user name is configured.
        If Config.UseProxy AndAlso Config.Services.ItemById(Config.ActServiceID).UseProxy Then

            proxy = New WebProxy(Config.ProxyServer, Convert.ToInt32(Config.ProxyPort))

            If Not String.IsNullOrEmpty(Config.ProxyUser) Then
                proxy.Credentials = New NetworkCredential(Config.ProxyUser, Config.ProxyPwd)
            End If
        Else
            proxy = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Every call replaces the getters of the idle slots with new ones and attaches the
    ''' completion handlers; a slot still downloading keeps its getter and its place in the limit.
    ''' When IsEvent is False, focus goes back to the main window afterwards.
    ''' </summary>
    Public Sub GetBG(ByVal Optional IsEvent As Boolean = False)
        For i = 0 To Recuests.GetUpperBound(0)
            If IsNothing(Recuests(i)) OrElse Not Recuests(i).Active Then
                Recuests(i) = New Recuest

                Recuests(i).TheGetter = New GetterClass(context)
                AddHandler Recuests(i).TheGetter.FileGot, AddressOf GetterDownEnd
                AddHandler Recuests(i).TheGetter.FileGotError, AddressOf GetterDownErr
            End If
        Next i
        ' Refreshed before any dispatch so the downloads launched below use the current proxy
        ' settings.
        setupProxy()

        If Config.Services.ItemById(Config.ActServiceID).Type = OGCMaps.MapType.WMS Then

            ' The WMS connector gets its own settings object, built whenever the global proxy is
            ' on, with Enable carrying the service's own flag.
            Dim proxySettings As OgcConnector.ProxySettings = Nothing

            If Config.UseProxy Then
                proxySettings = New OgcConnector.ProxySettings
                proxySettings.Enable = Config.Services.ItemById(Config.ActServiceID).UseProxy
                proxySettings.Server = Config.ProxyServer
                proxySettings.Port = Config.ProxyPort
                proxySettings.User = Config.ProxyUser
                proxySettings.Pass = Config.ProxyPwd

                proxySettings.BypassList = Config.Services.getProxyBypassList

            End If

            Dim Connection As OgcConnector.OgcConnection = Config.WMSConnections.getConnectionByURL(Config.Services.ItemById(Config.ActServiceID).URL, True, proxySettings)

            ' No connection for the service URL ends the call here, before the focus change at the
            ' end.
            If IsNothing(Connection) Then Return

            ' Full mode fetches the whole view as one image in slot 0; any other mode splits it
            ' into tiles.
            If CType(Config.ActMap, OGCMaps.WMS).MapMode = OGCMaps.MapMode.Full Then
                getMapImage()
            Else
                RequestTiles()
            End If

        ElseIf Config.Services.ItemById(Config.ActServiceID).Type = OGCMaps.MapType.WMTS Then
            RequestWMTS()
        Else
            RequestTMS()
        End If
        If Not IsEvent Then AppActivate(Application.MainWindow.Text)


    End Sub

    Public Sub RemoveBG()
        RasterManager.EraseRaster(Me.MyDoc)
    End Sub

    Private Sub RequestWMTS()
        Dim map As OGCMaps.WMTS = CType(Config.ActMap, OGCMaps.WMTS)
        ' The request box is derived from the map's maximum extent in the active SRID and
        ' converted into the BruTile extent the schema expects.
        Dim peticion = New ExtensionPeticion(New OGCConnections.BoundingBox(map.MaxExtent.MinX, map.MaxExtent.MinY, map.MaxExtent.MaxX, map.MaxExtent.MaxY), Config.ActSRID)
        Dim extent = New BruTile.Extent(peticion.Box.XMin, peticion.Box.YMin, peticion.Box.XMax, peticion.Box.YMax)

        ' For example, a box 2000 units wide with Largura 1000 gives 1.3 × 2000 / 1000 = 2.6;
        ' GetNearestLevel maps that onto one of the schema's resolutions and returns its level id.
        Dim resolution As Double = 1.3 * (peticion.Box.XMax - peticion.Box.XMin) / peticion.Largura

        Dim resultCurrent As String = Utilities.GetNearestLevel(map.tileSource.Schema.Resolutions, resolution)
        Dim tiles As New List(Of TileInfo)(map.tileSource.Schema.GetTileInfos(extent, resultCurrent))

        ' No tiles means the box lies outside the tile schema, so the label is hidden, the message
        ' shown and running commands cancelled.
        If tiles.Count = 0 Then
            lbUpdating.Visible = False
            Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Config.Lang.getText4Key("maps.ERROR.OutsideMapExtent"))
            DocHandlers.CancelCommands()
            Return
        End If

        ' Rasters from the previous level are erased before tiles of the new level are queued.
        If CurrentLevel <> resultCurrent Then
            RemoveBG()
            CurrentLevel = resultCurrent
        End If


        setupProxy()


        ' Clearing the queue and flagging every slot as cancelled makes downloads of the previous
        ' view free their slots on completion without placing their files.
        If ColPeticiones.Count > 0 Then
            CancelRequests()
        End If
        For i = 0 To tiles.Count - 1
            ' Tiles already drawn or already queued are skipped; the key uses the same
            ' "level-col-row" form that YaPendiente checks.
            If Not YaPendiente(tiles(i)) Then ColPeticiones.Add(tiles(i), tiles(i).Index.Level & "-" & tiles(i).Index.Col & "-" & tiles(i).Index.Row)
            If Config.Debugging Then
                lbUpdating.Text = "Tiles a cargar: " & CStr(ColPeticiones.Count)
                lbUpdating.Refresh()

            End If

        Next i

        ' The label stays hidden when every tile of the view is already drawn.
        lbUpdating.Visible = ColPeticiones.Count > 0

        Dim launched As Integer = 0

        ' launchRequest dequeues one tile per call, so Count falls as launched rises. With 3 tiles
        ' queued and a limit of 4, two start here and the third waits for a completion
        ' handler.
        Do While launched < Config.NumConcurrentRequests And launched < ColPeticiones.Count
            launched += 1
            launchRequest()
        Loop


    End Sub

    Private Sub RequestTMS()

        ' Same flow as RequestWMTS with the TMS tile source; the proxy is the one GetBG set up.
        Dim map As OGCMaps.TMS = CType(Config.ActMap, OGCMaps.TMS)
        Dim peticion = New ExtensionPeticion(New OGCConnections.BoundingBox(map.MaxExtent.MinX, map.MaxExtent.MinY, map.MaxExtent.MaxX, map.MaxExtent.MaxY), Config.ActSRID)
        Dim extent = New BruTile.Extent(peticion.Box.XMin, peticion.Box.YMin, peticion.Box.XMax, peticion.Box.YMax)

        Dim resolution As Double = 1.3 * (peticion.Box.XMax - peticion.Box.XMin) / peticion.Largura

        Dim resultCurrent As String = Utilities.GetNearestLevel(map.tileSource.Schema.Resolutions, resolution)
        Dim tiles As New List(Of TileInfo)(map.tileSource.Schema.GetTileInfos(extent, resultCurrent))

        If tiles.Count = 0 Then
            lbUpdating.Visible = False
            Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Config.Lang.getText4Key("maps.ERROR.OutsideMapExtent"))
            DocHandlers.CancelCommands()

            Return
        End If

        If CurrentLevel <> resultCurrent Then
            RemoveBG()
            CurrentLevel = resultCurrent
        End If

        If ColPeticiones.Count > 0 Then
            CancelRequests()
        End If
        For i = 0 To tiles.Count - 1
            If Not YaPendiente(tiles(i)) Then ColPeticiones.Add(tiles(i), tiles(i).Index.Level & "-" & tiles(i).Index.Col & "-" & tiles(i).Index.Row)
            If Config.Debugging Then
                lbUpdating.Text = "Tiles a cargar: " & CStr(ColPeticiones.Count)
                lbUpdating.Refresh()

            End If

        Next i

        lbUpdating.Visible = ColPeticiones.Count > 0
        Dim launched As Integer = 0

        Do While launched < Config.NumConcurrentRequests And launched < ColPeticiones.Count
            launched += 1
            launchRequest()
        Loop


    End Sub

    ''' <summary>
    ''' True when the tile is drawn as a raster of that name or is waiting in the queue, so neither
    ''' case is requested again.
    ''' </summary>
    Private Function YaPendiente(ByVal TileInfo As BruTile.TileInfo) As Boolean
        Dim TileName As String = TileInfo.Index.Level & "-" & TileInfo.Index.Col & "-" & TileInfo.Index.Row
        If RasterManager.RasterExists(TileName, Nothing) Then Return True
        Return ColPeticiones.Contains(TileName)

    End Function

    ''' <summary>
    ''' Tiled WMS path: a TileMatrix built over the service box cuts the current request box into
    ''' Tile objects, which are queued and launched like WMTS and TMS tiles.
    ''' </summary>
    Private Sub RequestTiles()
        If IsNothing(CType(Config.getConnection(Config.ActServiceID, OGCMaps.MapType.WMS), OgcConnector.OgcConnection)) Then Return
        Dim peticion As New ExtensionPeticion(Config.getServiceBox, Config.ActSRID)

        ' A change of Escala erases all drawn rasters so tiles of two scales are not mixed.
        If CurrentScale <> peticion.Escala Then
            RemoveBG()
            CurrentScale = peticion.Escala
        End If
        Dim Servicio = Config.Services.ItemById(Config.ActServiceID)
        ' The matrix gets the SRID, Escala, service box corners and tile size; Calculate runs
        ' after all of them are set and before getTilesForMap is asked for the tiles.
        Dim matrix As New TileMatrix

        matrix.EPSG = Config.ActSRID
        matrix.eScale = peticion.Escala
        matrix.BottomRightPointX = Config.getServiceBox.XMax
        matrix.BottomRightPointY = Config.getServiceBox.YMin
        matrix.TopLeftPointX = Config.getServiceBox.XMin
        matrix.TopLeftPointY = Config.getServiceBox.YMax
        matrix.TileHeight = Config.TileHeight
        matrix.TileWidth = Config.TileWidth
        matrix.Calculate()
        'Cargamos en el array de tiles que tenemos que cargar en esta imagen
        Dim MyTiles() As Tile = matrix.getTilesForMap(peticion.Box.XMin, peticion.Box.YMin, peticion.Box.XMax, peticion.Box.YMax)
        If ColPeticiones.Count > 0 Then
            CancelRequests()
        End If
        For i As Integer = 0 To MyTiles.GetUpperBound(0)
            ' WMS tiles are keyed "scale-col-row", the form the Tile overload of YaPendiente
            ' checks.
            If Not YaPendiente(MyTiles(i)) Then ColPeticiones.Add(MyTiles(i), MyTiles(i).TileScale & "-" & MyTiles(i).TileCol & "-" & MyTiles(i).TileRow)

            If Config.Debugging Then
                lbUpdating.Text = "Tiles a cargar: " & CStr(ColPeticiones.Count)
                lbUpdating.Refresh()

            End If

        Next
        lbUpdating.Visible = ColPeticiones.Count > 0
        Dim launched As Integer = 0

        Do While launched < Config.NumConcurrentRequests And launched < ColPeticiones.Count
            launched += 1
            launchRequest()
        Loop

    End Sub

    ''' <summary>
    ''' In-flight downloads are not stopped; the flag only tells the completion handlers to skip
    ''' placing. launchRequest clears it when a slot is reused.
    ''' </summary>
    Private Sub CancelRequests()
        ColPeticiones.Clear()
        For i = 0 To Recuests.GetUpperBound(0)
            Recuests(i).Cancelled = True
        Next
    End Sub
    ''' <summary>
    ''' Tile counterpart of the TileInfo overload, using the "scale-col-row" key.
    ''' </summary>
    Private Function YaPendiente(ByVal wmsTile As Tile) As Boolean
        Dim TileName As String = wmsTile.TileScale & "-" & wmsTile.TileCol & "-" & wmsTile.TileRow
        If RasterManager.RasterExists(TileName, Nothing) Then Return True
        Return ColPeticiones.Contains(TileName)
    End Function

    ''' <summary>
    ''' Moves the oldest queued item into the first inactive slot and starts it through getTile; it
    ''' does nothing when the queue is empty or the limit of active slots is reached.
    ''' </summary>
    Private Sub launchRequest()

        If ColPeticiones.Count > 0 And ActiveRequests() < Config.NumConcurrentRequests Then
            Dim Re As Recuest = Nothing
            For i = 0 To Recuests.GetUpperBound(0)
                If Not Recuests(i).Active Then
                    Re = Recuests(i)
                    Exit For
                End If
            Next
            If IsNothing(Re) Then
                launchRequest()
                Exit Sub
            End If
            ' Reset so a slot flagged by CancelRequests treats its new tile as current.
            Re.Cancelled = False

            Re.Active = True


            ' Item(1) is the oldest entry; its runtime type decides whether the slot carries a
            ' WMTS/TMS TileInfo or a WMS Tile. An item already flagged Requested is not assigned.
            If ColPeticiones.Item(1).GetType Is GetType(TileInfo) Then
                If Not CType(ColPeticiones.Item(1), TileInfo).Requested Then
                    Re.TMSTile = CType(ColPeticiones.Item(1), TileInfo)
                    Re.TMSTile.Requested = True
                End If
            ElseIf ColPeticiones.Item(1).GetType Is GetType(Tile) AndAlso Not CType(ColPeticiones.Item(1), Tile).Requested Then
                Re.Tile = CType(ColPeticiones.Item(1), Tile)
                Re.Tile.Requested = True

            End If
            ' The item leaves the queue whether or not it was assigned.
            ColPeticiones.Remove(1)
            ' With no tile assigned the slot is released and no download starts; the callers' loop
            ' or the next completion launches the following item.
            If IsNothing(Re.Tile) And IsNothing(Re.TMSTile) Then
                Re.Active = False
                Exit Sub
            End If

            getTile(Re)

        End If
    End Sub

    ''' <summary>
    ''' Replaces the characters Windows forbids in file names, and '@', with '_'; for example a
    ''' level id "EPSG:3857:5" becomes "EPSG_3857_5". '@' also appears as the separator in the cache
    ''' folder name built in getTile.
    ''' </summary>
    Private Function ReviewFileName(ByVal fileName As String) As String
        Return fileName.Replace("\", "_").Replace("/", "_").Replace(":", "_").Replace("*", "_").Replace("?", "_").Replace(Chr(34), "_").Replace("<", "_").Replace(">", "_").Replace("|", "_").Replace("@", "_")

    End Function

    ''' <summary>
    ''' Resolves one slot's tile: an already drawn tile just releases the slot, a cached file is
    ''' inserted at once, and otherwise a download starts and finishing is left to the getter's
    ''' events.
    ''' </summary>
    Private Sub getTile(ByVal Re As Recuest)

        'Cargamos variables locales
        Dim tileName As String = ""
        If Not IsNothing(Re.Tile) Then
            ' Math.Abs keeps a minus sign out of the WMS file name.
            tileName = Math.Abs(Re.Tile.TileScale) & "-" & Re.Tile.TileCol & "-" & Re.Tile.TileRow
        Else
            tileName = ReviewFileName(Re.TMSTile.Index.Level) & "-" & CStr(Re.TMSTile.Index.Col) & "-" & CStr(Re.TMSTile.Index.Row)
        End If
        ' Already drawn: the slot is released and the next queued item started, with no download.
        If RasterManager.RasterExists(tileName, Nothing) Then
            'todo esto es para corregir un bug que no se ha localizado al redimensionar zwcad
            If ColPeticiones.Contains(tileName) Then ColPeticiones.Remove(tileName)
            Re.Active = False
            Re.URL = ""
            Re.Tile = Nothing
            Re.TMSTile = Nothing
            If Config.Debugging Then
                lbUpdating.Text = lbUpdating.Text.Split(":"c)(0) & ": " & CStr(ColPeticiones.Count)
                lbUpdating.Refresh()
            End If

            If ColPeticiones.Count = 0 Then
                lbUpdating.Visible = False
                AppActivate(Application.MainWindow.Text)
            Else
                'todo esto es para corregir un bug que no se ha localizado al redimensionar zwcad
                launchRequest()
            End If

            Exit Sub
        End If

        Dim Servicio = Config.Services.ItemById(Config.ActServiceID)
        Dim map As OGCMaps.IMap = Config.ActMap
        Dim request As OgcConnector.OgcMapRequest
        ' Downloaded files are cached per map and service under TempPath, in a folder named map
        ' id, '@', service id; a tile found there later is inserted without downloading.
        Dim ruta = Config.TempPath & Config.ActMapID & "@" & Config.ActServiceID
        If Not Directory.Exists(ruta) Then Directory.CreateDirectory(ruta)
        Dim format As String = ""
        If Not IsNothing(Re.Tile) Then
            ' The extension comes from the MIME type: "image/png;mode=8bit" splits to
            ' "png;mode=8bit" and then to "png".
            format = CType(map, OGCMaps.WMS).ImageFormat.Split("/"c)(1).Split(";"c)(0)
        ElseIf Not IsNothing(Re.TMSTile) Then
            If TypeOf map Is OGCMaps.WMTS Then

                format = CType(map, OGCMaps.WMTS).tileSource.Schema.Format
                ' Keeps the part after the last '/': "image/jpeg" gives "jpeg"; with no slash
                ' LastIndexOf returns -1 and the whole string is kept.
                format = format.Substring(format.LastIndexOf("/") + 1)

            Else

                ' The TMS schema format is used unchanged as the extension.
                format = CType(map, OGCMaps.TMS).tileSource.Schema.Format
            End If
        End If
        Dim RasterFile As String = Path.Combine(ruta, tileName & "." & format)
        'SI el archivo no existe vamos a bajarlo
        If Not File.Exists(RasterFile) Then
            Dim myUrl As String = String.Empty
            If Not IsNothing(Re.Tile) Then
                Dim mapWMS As OGCMaps.WMS = CType(map, OGCMaps.WMS)

                request = New OgcConnector.OgcMapRequest With {.Width = Re.Tile.TileWidth, .Height = Re.Tile.TileHeight}
                request.BoundingBox = New OgcConnector.BoundingBox(Re.Tile.XMin, Re.Tile.YMin, Re.Tile.XMax, Re.Tile.YMax, Config.ActMap.SRS)

                ' Layers is 1-based; each layer adds its name and its style at the same position,
                ' so the two lists stay paired.
                For i = 1 To mapWMS.Layers.Count
                    request.Layers.Add(mapWMS.Layers.Item(i).Name)
                    request.Styles.Add(mapWMS.Layers.Item(i).StyleName)
                Next i

                request.Format = mapWMS.ImageFormat
                request.Transparent = mapWMS.Transparent
                request.Version = Servicio.Version

                Dim Conector As OgcConnector.OgcConnection = CType(Config.getConnection(Config.ActServiceID, OGCMaps.MapType.WMS), OgcConnector.OgcConnection)
                If IsNothing(Conector) Then Return

                myUrl = Conector.Url
                ' A base URL that already holds a query string gets the parameters after '&',
                ' otherwise after '?'; a '?' at index 0 takes the second branch.
                If myUrl.IndexOf("?") > 0 Then
                    myUrl = myUrl & "&" & request.ToUrlEncodedString
                Else
                    myUrl = myUrl & "?" & request.ToUrlEncodedString
                End If

            ElseIf Not IsNothing(Re.TMSTile) Then
                If TypeOf map Is OGCMaps.WMTS Then
                    myUrl = CType(map, OGCMaps.WMTS).tileSource.GetUri(Re.TMSTile).AbsoluteUri
                Else
                    myUrl = CType(map, OGCMaps.TMS).tileSource.GetUri(Re.TMSTile).AbsoluteUri
                End If
            End If
            If Not String.IsNullOrEmpty(myUrl) Then


                ' The slot stores the same URL and path the getter is given, which is how
                ' GetterDownEnd finds this slot when the event comes back.
                Re.URL = myUrl
                Re.ArchivoSalida = RasterFile
                Re.TheGetter.URL = myUrl
                Re.TheGetter.SaveFile = RasterFile

                Re.TheGetter.DownloadPage(proxy)
            End If

        Else
            'Si el archico ya existe, lo cargamos
            If Not IsNothing(Re.Tile) Then
                ' Cached file: inserted at once, then the slot is released as in the already-drawn
                ' case.
                LoadTile(Re.Tile, RasterFile)
            Else
                LoadTile(Re.TMSTile, RasterFile)
            End If


            If ColPeticiones.Contains(tileName) Then ColPeticiones.Remove(tileName)
            Re.Active = False
            Re.URL = ""
            Re.Tile = Nothing
            Re.TMSTile = Nothing

            If ColPeticiones.Count = 0 Then
                lbUpdating.Visible = False
                AppActivate(Application.MainWindow.Text)
            Else
                'todo esto es para corregir un bug que no se ha localizado al redimensionar zwcad
                launchRequest()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Completion handler: finds the active slot by URL and output file, places the file unless the
    ''' slot was cancelled, releases the slot and launches the next queued item.
    ''' </summary>
    Private Function GetterDownEnd(ByVal Url As String, ByVal ArchivoSalida As String) As Boolean

        Dim Re As Recuest = Nothing
        Dim Tile As Tile = Nothing
        Dim tmsTile As TileInfo = Nothing

        For i = 0 To Recuests.GetUpperBound(0)
            ' Only active slots match, so after Dispose or a reset no slot is found and the file
            ' is not placed.
            If Recuests(i).Active And Recuests(i).URL = Url And Recuests(i).ArchivoSalida = ArchivoSalida Then
                Re = Recuests(i)
                Tile = Recuests(i).Tile
                tmsTile = Recuests(i).TMSTile
                Exit For
            End If
        Next


        If Not IsNothing(Re) Then
            If Not Re.Cancelled Then

                If Not IsNothing(Tile) Then

                    If Not File.Exists(ArchivoSalida) Then
                        DocHandlers.ShowMessage(Config.Lang.getText4Key("main.ERROR.getTile") & vbNewLine)
                        DocHandlers.CancelCommands()
                    Else
                        LoadTile(Tile, ArchivoSalida)
                    End If

                ElseIf Not IsNothing(tmsTile) Then
                    LoadTile(tmsTile, ArchivoSalida)
                Else
                    ' A slot with no tile returns False here, before the slot is released or
                    ' another item launched.
                    Return False
                End If

                If Config.Debugging Then
                    lbUpdating.Text = lbUpdating.Text.Split(":"c)(0) & ": " & CStr(ColPeticiones.Count)
                    lbUpdating.Refresh()

                End If
                If ColPeticiones.Count = 0 Then
                    lbUpdating.Visible = False
                    AppActivate(Application.MainWindow.Text)
                End If
            End If
            ' Cancelled or not, the slot is released so stale downloads do not hold a place in the
            ' concurrency limit.
            Re.Active = False
            Re.URL = ""
            Re.Tile = Nothing
            Re.TMSTile = Nothing
        End If

        ' Each completion starts at most one new request, keeping the number in flight at the
        ' limit while the queue drains.
        If ColPeticiones.Count > 0 Then
            launchRequest()
        Else
            AppActivate(Application.MainWindow.Text)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Error handler matching by output file only; without Exit For the last matching active slot
    ''' wins. The error code is shown unless the slot was cancelled.
    ''' </summary>
    Private Function GetterDownErr(ByVal ErrorCode As Integer, ByVal ArchivoSalida As String) As Boolean

        Dim Re As Recuest = Nothing
        Dim Tile As Tile = Nothing
        Dim tmsTile As TileInfo = Nothing
        For i = 0 To Recuests.GetUpperBound(0)
            If Recuests(i).Active And Recuests(i).ArchivoSalida = ArchivoSalida Then
                Re = Recuests(i)
                Tile = Recuests(i).Tile
                tmsTile = Recuests(i).TMSTile
            End If
        Next


        If IsNothing(Re) Then Return False
        If Not Re.Cancelled Then
            ' A failed tile also cancels running commands; the slot is still released and the
            ' queue keeps draining below.
            Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Config.Lang.getText4Key("main.ERROR.getTile") & "(" & CStr(ErrorCode) & ")")
            DocHandlers.CancelCommands()
            If Config.Debugging Then
                lbUpdating.Text = lbUpdating.Text.Split(":"c)(0) & ": " & CStr(ColPeticiones.Count)
                lbUpdating.Refresh()
            End If
            If ColPeticiones.Count = 0 Then
                lbUpdating.Visible = False
                AppActivate(Application.MainWindow.Text)
            End If
        End If
        Re.Active = False
        Re.URL = ""
        Re.Tile = Nothing
        Re.TMSTile = Nothing
        If ColPeticiones.Count > 0 Then
            launchRequest()
        Else
            lbUpdating.Visible = False
            AppActivate(Application.MainWindow.Text)
        End If


        Return True

    End Function

    ''' <summary>
    ''' Places a WMS tile or the full-view image. Missing or empty files are skipped, as are tiles
    ''' whose scale differs from the current Escala, so late tiles of an older view are not drawn;
    ''' -1 marks the full image, which is always accepted.
    ''' </summary>
    Private Sub LoadTile(ByVal TileInfo As Tile, ArchivoSalida As String)

        If IsNothing(TileInfo) Or IsNothing(MyDoc) Then Exit Sub
        Dim peticion As New ExtensionPeticion(Config.getServiceBox, Config.ActSRID)
        Dim tileScale As Long

        tileScale = TileInfo.TileScale
        If File.Exists(ArchivoSalida) Then

            If New FileInfo(ArchivoSalida).Length > 0 Then
                If (tileScale = peticion.Escala) Or (tileScale = -1) Then

                    ' Only a tile still at the configured height is inflated, so one already
                    ' inflated (height + 2) is not enlarged twice.
                    If TileInfo.TileHeight = Config.TileHeight Then tileInflate(TileInfo)

                    ' The full image replaces everything drawn before it.
                    If tileScale = -1 Then
                        RemoveBG()
                    End If
                    RasterManager.InsertRaster(ArchivoSalida, CType(Config.ActMap, OGCMaps.WMS).Transparent, New Point3d(TileInfo.XMin, TileInfo.YMin, 0), New Point3d(TileInfo.XMax, TileInfo.YMax, 0), MyDoc)

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' WMTS and TMS tiles are inserted with transparency on and Nothing for the document argument,
    ''' at the corners of the tile's extent.
    ''' </summary>
    Private Sub LoadTile(ByVal TileInfo As BruTile.TileInfo, ByVal ArchivoSalida As String)
        If IsNothing(TileInfo) Or IsNothing(MyDoc) Then Exit Sub

        RasterManager.InsertRaster(ArchivoSalida, True, New Point3d(TileInfo.Extent.MinX, TileInfo.Extent.MinY, 0), New Point3d(TileInfo.Extent.MaxX, TileInfo.Extent.MaxY, 0), Nothing)

    End Sub

    ''' <summary>
    ''' Widens the placement box by one TileWidth step per side and adds 2 to the size. For example,
    ''' XMin 0, XMax 512, TileWidth 256 gives step 2: width 258, X from -2 to 514, still 2 per unit.
    ''' It runs from LoadTile after the file is saved, so only the inserted raster grows, not the
    ''' request.
    ''' </summary>
    Private Sub tileInflate(ByRef wmsTile As Tile)

        Dim dist As Double = 0

        dist = (wmsTile.XMax - wmsTile.XMin) / wmsTile.TileWidth
        wmsTile.TileWidth += 2
        wmsTile.XMin -= dist
        wmsTile.XMax += dist

        dist = (wmsTile.YMax - wmsTile.YMin) / wmsTile.TileHeight
        wmsTile.TileHeight += 2
        wmsTile.YMin -= dist
        wmsTile.YMax += dist

    End Sub

    ''' <summary>
    ''' Full-view WMS: requests one image covering the service box through slot 0, bypassing the
    ''' queue and launchRequest; GetBG has given slot 0 its getter beforehand.
    ''' </summary>
    Private Sub getMapImage()
        lbUpdating.Visible = True
        Dim peticion As New ExtensionPeticion(Config.getServiceBox, Config.ActSRID)
        If IsNothing(peticion.Box) Then Return
        Dim Ancho = peticion.Largura
        Dim Largo = peticion.Altura
        Dim YMin = peticion.Box.YMin
        Dim YMax = peticion.Box.YMax
        Dim XMin = peticion.Box.XMin
        Dim XMax = peticion.Box.XMax
        ' A negative Escala is reported with the outside-extent message after slot 0 is reset and
        ' its label hidden.
        If peticion.Escala < 0 Then
            Recuests(0).Active = False
            Recuests(0).URL = ""
            Recuests(0).Tile = Nothing
            lbUpdating.Visible = False
            Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Config.Lang.getText4Key("maps.ERROR.OutsideMapExtent"))
            DocHandlers.CancelCommands()
            AppActivate(Application.MainWindow.Text)
            Exit Sub
        End If
        Dim sourceWMS As OGCMaps.WMS = CType(Config.ActMap, OGCMaps.WMS)
        Dim request As OgcConnector.OgcMapRequest
        request = New OgcConnector.OgcMapRequest
        ' CInt rounds to the nearest integer, with halves going to the even one.
        request.Width = CInt(Ancho)
        request.Height = CInt(Largo)
        request.BoundingBox = New OgcConnector.BoundingBox(XMin, YMin, XMax, YMax, Config.ActMap.SRS)
        For i = 1 To sourceWMS.Layers.Count
            request.Layers.Add(sourceWMS.Layers.Item(i).Name)
            request.Styles.Add(sourceWMS.Layers.Item(i).StyleName)
        Next i

        request.Format = sourceWMS.ImageFormat
        request.Transparent = sourceWMS.Transparent
        request.Version = Config.Services.ItemById(Config.ActServiceID).Version

        Dim Conector As OgcConnector.OgcConnection = CType(Config.getConnection(Config.ActServiceID, OGCMaps.MapType.WMS), OgcConnector.OgcConnection)
        If IsNothing(Conector) Then Return
        Dim myUrl As String = Conector.Url
        If myUrl.IndexOf("?") > 0 Then
            myUrl = myUrl & "&" & request.ToUrlEncodedString
        Else
            myUrl = myUrl & "?" & request.ToUrlEncodedString
        End If
        ' A new GUID per call gives each full image its own file directly under TempPath, outside
        ' the per-map cache folder, and no existing file is checked here.
        MapName = Guid.NewGuid.ToString
        Recuests(0).ArchivoSalida = Config.TempPath & MapName & "." & sourceWMS.ImageFormat.Split("/"c)(1).Split(";"c)(0)
        Recuests(0).URL = myUrl
        Recuests(0).Active = True
        ' TileScale -1 marks this as the full image: LoadTile then accepts it at any scale and
        ' erases the previous rasters first.
        Recuests(0).Tile = New Tile

        With Recuests(0).Tile
            .TileCol = 1
            .TileRow = 1
            .TileHeight = CInt(Largo)
            .TileWidth = CInt(Ancho)
            .TileScale = -1
            .XMin = XMin
            .YMin = YMin
            .XMax = XMax
            .YMax = YMax
        End With
        Recuests(0).TheGetter.URL = myUrl
        Recuests(0).TheGetter.SaveFile = Recuests(0).ArchivoSalida

        Recuests(0).TheGetter.DownloadPage(proxy)

    End Sub

    Private ceh As CommandEventHandler
    Private pmeh As PointMonitorEventHandler
    Private viewChangedHandler As EventHandler


End Class
