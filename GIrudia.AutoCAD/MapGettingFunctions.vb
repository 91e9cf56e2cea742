' Fetches background map imagery for an AutoCAD document and inserts it as rasters, either as
' tiles (WMS tiles through a local TileMatrix, or WMTS/TMS tiles through BruTile schemas) or as
' one full-view WMS image. GetBG rebuilds a fixed pool of download slots (Recuest), each with its
' own GetterClass, and sends the work to a request routine chosen by the active service type. The
' tiled routines queue the missing tiles in ColPeticiones and start the first downloads. From then
' on the chain is self-driving: launchRequest takes the head of the queue into a free slot,
' getTile either draws a cached file or starts a download, and the GetterDownEnd/GetterDownErr
' handlers free the slot and call launchRequest again until the queue is empty. A change of scale
' or tile level erases the drawn rasters, and CancelRequests flags in-flight slots so that their
' late results are not drawn.
Imports System.IO
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports BruTile
Imports OGCMaps
Imports ConfigLoader

Public Class MapGettingFunctions
    ''' <summary>
    ''' Passed to every GetterClass created in GetBG, presumably so download events are raised on
    ''' that context.
    ''' </summary>
    Private context As System.Threading.SynchronizationContext
    ''' <summary>
    ''' Scale of the last WMS tiled request; when ExtensionPeticion.Escala differs, every raster is
    ''' erased before the new tiles are queued.
    ''' </summary>
    Private CurrentScale As Double
    ''' <summary>
    ''' Tile level id of the last WMTS/TMS request, playing the same role as CurrentScale for those
    ''' services.
    ''' </summary>
    Private CurrentLevel As String
    ''' <summary>
    ''' Progress label: shown while tiles are pending and hidden once the queue drains; in debugging
    ''' mode it shows "text: count" of queued tiles.
    ''' </summary>
    Public lbUpdating As System.Windows.Forms.Label
    Private MyDoc As Autodesk.AutoCAD.ApplicationServices.Document
    Public oldCenter As Object
    Public oldSize As Double
    Public oldSpace As String
    Public oldBox As String

    ''' <summary>
    ''' One download slot. Exactly one of Tile (WMS) or TMSTile (WMTS/TMS) is set while Active; URL
    ''' and ArchivoSalida are what the completion handlers match against, and Cancelled tells them
    ''' to free the slot without drawing.
    ''' </summary>
    Private Class Recuest
        Public Tile As Tile
        Public TMSTile As BruTile.TileInfo
        Public Active As Boolean
        Public URL As String
        Public ArchivoSalida As String
        Public Cancelled As Boolean = False
        Public TheGetter As GetterClass
    End Class

    ''' <summary>
    ''' Slot pool; setupRecuestsArray gives it an upper bound of Config.NumConcurrentRequests, so it
    ''' has one more slot than the concurrency limit that launchRequest enforces. The elements are
    ''' only filled in by GetBG.
    ''' </summary>
    Private Recuests() As Recuest
    ''' <summary>
    ''' 1-based VB Collection of pending tiles, holding either Tile or BruTile.TileInfo objects,
    ''' keyed "scale-col-row" or "level-col-row" so that YaPendiente and getTile can look them up
    ''' and remove them by key.
    ''' </summary>
    Private ColPeticiones As New Collection
    Private MapName As String = ""

    ''' <summary>
    ''' Rebuilt by setupProxy on each request round and handed to every GetterClass.DownloadPage
    ''' call; Nothing means no proxy is passed.
    ''' </summary>
    Private proxy As System.Net.IWebProxy

    ''' <summary>
    ''' Counts slots whose Active flag is set; launchRequest compares this against
    ''' Config.NumConcurrentRequests.
    ''' </summary>
    Private Function ActiveRequests() As Byte
        Dim NumRecuests As Integer = Recuests.GetUpperBound(0)

        For rcIdx = 0 To NumRecuests
            If Recuests(rcIdx).Active = True Then
                ActiveRequests += 1
            End If
        Next
    End Function
    Private eh As EventHandler
    ''' <summary>
    ''' The handler delegates are kept in fields so that Dispose can remove the very same instances
    ''' that the constructor added.
    ''' </summary>
    Private ceh As CommandEventHandler
    Private pmeh As PointMonitorEventHandler

    ''' <summary>
    ''' Besides storing its arguments, makes sure the drawing's ACAD_IMAGE_VARS dictionary entry
    ''' exists with ImageFrame set to Config.IMAGEFRAME, then hooks the document's CommandEnded and
    ''' PointMonitor events to DocHandlers.
    ''' </summary>
    Public Sub New(ByVal AcadDoc As Document, ByVal lbUpdating As System.Windows.Forms.Label, ByVal context As System.Threading.SynchronizationContext)
        Me.context = context
        setupRecuestsArray()

        ' The class writes to lbUpdating everywhere without null checks, so a hidden throwaway
        ' label stands in when the caller passes none.
        If IsNothing(lbUpdating) Then lbUpdating = New System.Windows.Forms.Label
        Me.lbUpdating = lbUpdating
        MapName = Guid.NewGuid.ToString

        MyDoc = AcadDoc

        Dim db As Database = MyDoc.Database
        Using tr As Transaction = MyDoc.TransactionManager.StartTransaction
            Dim nod As DBDictionary = tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead)

            ' Place an instance of RasterVariables into the dictionary
            Using MyDoc.LockDocument
                If Not IsNothing(nod) Then
                    Dim rasterVars As RasterVariables
                    ' Reuses the existing RasterVariables object when the named-objects dictionary
                    ' has one; otherwise creates it and upgrades the dictionary to write before
                    ' adding it.
                    If nod.Contains("ACAD_IMAGE_VARS") Then
                        Dim rasterVarsId As ObjectId = nod.GetAt("ACAD_IMAGE_VARS")
                        rasterVars = tr.GetObject(rasterVarsId, OpenMode.ForWrite)
                    Else
                        rasterVars = New RasterVariables
                        nod.UpgradeOpen()
                        nod.SetAt("ACAD_IMAGE_VARS", rasterVars)
                        tr.AddNewlyCreatedDBObject(rasterVars, True)
                    End If

                    ' The commit sits inside this check, so the transaction is committed only when
                    ' the ImageFrame value differs from the configured one.
                    If rasterVars.ImageFrame <> Config.IMAGEFRAME Then
                        rasterVars.ImageFrame = Config.IMAGEFRAME
                        tr.Commit()
                    End If
                End If
            End Using
        End Using

        'manejadores
        ceh = New Autodesk.AutoCAD.ApplicationServices.CommandEventHandler(AddressOf DocHandlers.cmdEnded)
        AddHandler MyDoc.CommandEnded, ceh
        pmeh = New Autodesk.AutoCAD.EditorInput.PointMonitorEventHandler(AddressOf DocHandlers.cmdPointed)
        AddHandler MyDoc.Editor.PointMonitor, pmeh
    End Sub

    ''' <summary>
    ''' Unhooks the same delegate instances the constructor added, erases the drawn rasters and
    ''' empties the queue. It then puts fresh, inactive slots in the pool, so later completions from
    ''' the old getters find no matching slot, and LoadTile returns early because MyDoc is Nothing.
    ''' </summary>
    Public Sub Dispose()
        RemoveHandler MyDoc.CommandEnded, ceh
        RemoveHandler MyDoc.Editor.PointMonitor, pmeh

        RemoveBG()
        ColPeticiones.Clear()
        MyDoc = Nothing
        For rcIdx = 0 To Recuests.GetUpperBound(0)
            Recuests(rcIdx) = New Recuest
        Next
    End Sub
    Private Sub setupRecuestsArray()
        ' ReDim Preserve with upper bound N yields N+1 slots; for example, NumConcurrentRequests =
        ' 4 gives indexes 0..4.
        ReDim Preserve Recuests(Config.NumConcurrentRequests)
    End Sub
    Private Sub setupProxy()
        ' A proxy is built only when the global flag and the active service's own UseProxy flag
        ' are both on; credentials are added only when a proxy user is configured.
        If Config.UseProxy AndAlso Config.Services.ItemById(Config.ActServiceID).UseProxy Then
            proxy = New System.Net.WebProxy(Config.ProxyServer, Convert.ToInt32(Config.ProxyPort))
            If Not String.IsNullOrEmpty(Config.ProxyUser) Then
                proxy.Credentials = New System.Net.NetworkCredential(Config.ProxyUser, Config.ProxyPwd)
            End If
        Else
            proxy = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Entry point for each refresh. Every slot is replaced with a fresh GetterClass wired to
    ''' GetterDownEnd/GetterDownErr. Any download still running from an earlier round then finds no
    ''' matching active slot, so it only goes on to launch pending work.
    ''' </summary>
    Public Sub GetBG(Optional ByVal IsEvent As Boolean = False)

        For rcIdx = 0 To Recuests.GetUpperBound(0)
            Recuests(rcIdx) = New Recuest
            Recuests(rcIdx).TheGetter = New GetterClass(Me.context)
            AddHandler Recuests(rcIdx).TheGetter.FileGot, AddressOf GetterDownEnd
            AddHandler Recuests(rcIdx).TheGetter.FileGotError, AddressOf GetterDownErr
        Next

        setupProxy()

        ' WMS services are dispatched by map mode: Full fetches one image of the whole view, and
        ' any other mode goes through tiles; WMTS has its own path, and any other service type is
        ' treated as TMS.
        If Config.Services.ItemById(Config.ActServiceID).Type = OGCMaps.MapType.WMS Then
            Dim ThProxy As OgcConnector.ProxySettings = Nothing
            ' The OgcConnector proxy settings mirror the Config values but take Enable from the
            ' service's flag and add the configured bypass list; when UseProxy is off they stay
            ' Nothing.
            If Config.UseProxy Then
                ThProxy = New OgcConnector.ProxySettings
                ThProxy.Enable = Config.Services.ItemById(Config.ActServiceID).UseProxy
                ThProxy.Server = Config.ProxyServer
                ThProxy.Port = Config.ProxyPort
                ThProxy.User = Config.ProxyUser
                ThProxy.Pass = Config.ProxyPwd
                ThProxy.BypassList = Config.Services.getProxyBypassList
            End If

            'Si hay conexión
            If IsNothing(Config.WMSConnections.getConnectionByURL(Config.Services.ItemById(Config.ActServiceID).URL, True, ThProxy)) Then Return

            ' The WMS branch only gets here when getConnectionByURL returned a connection;
            ' otherwise GetBG returns before this point, and also before the AppActivate below.
            Select Case DirectCast(Config.ActMap, OGCMaps.WMS).MapMode
                Case OGCMaps.MapMode.Full
                    getMapImage()
                Case Else
                    RequestTiles()
            End Select
        ElseIf Config.Services.ItemById(Config.ActServiceID).Type = OGCMaps.MapType.WMTS Then
            RequestWMTS()
        Else
            RequestTMS()
        End If

        ' Calls made from an event handler pass IsEvent = True and skip bringing the AutoCAD main
        ' window to the front.
        If Not IsEvent Then
            AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
        End If
    End Sub

    Public Sub RemoveBG()
        RasterManager.EraseRaster(MyDoc)
    End Sub

    ''' <summary>
    ''' Requests the WMTS tiles that cover the view at the level nearest to the current resolution,
    ''' erases the drawn rasters when the level changes, and starts the first downloads.
    ''' </summary>
    Private Sub RequestWMTS()

        Dim MapExt As ExtensionPeticion

        Dim ActWMTS As OGCMaps.WMTS = DirectCast(Config.ActMap, OGCMaps.WMTS)
        MapExt = New ExtensionPeticion(New OGCConnections.BoundingBox(ActWMTS.MaxExtent.MinX, ActWMTS.MaxExtent.MinY, ActWMTS.MaxExtent.MaxX, ActWMTS.MaxExtent.MaxY), Config.ActSRID)

        'EL BOX DEL PEDAZO DEL MAPA QUE ESTOY VIENDO EN LA VENTANA DE AUTOCAD (que incluye el margen)
        Dim VisibleMapPortion As New Extent(MapExt.Box.XMin, MapExt.Box.YMin, MapExt.Box.XMax, MapExt.Box.YMax)

        ' Resolution estimate = map units of the request box per unit of Largura, scaled by 1.3;
        ' for example, a box 13000 units wide with Largura 1000 gives 1.3 × 13 = 16.9.
        Dim ResCandidate As Double = 1.3 * (MapExt.Box.XMax - MapExt.Box.XMin) / MapExt.Largura

        ' GetNearestLevel picks the schema level whose resolution is closest to the estimate, so
        ' 16.9 would choose a level with resolution 19.1 over one with resolution 9.55.
        Dim TileLevel As String = BruTile.Utilities.GetNearestLevel(DirectCast(Config.ActMap, OGCMaps.WMTS).tileSource.Schema.Resolutions, ResCandidate)
        Dim LstTileInfos As List(Of TileInfo) = New List(Of TileInfo)(DirectCast(Config.ActMap, OGCMaps.WMTS).tileSource.Schema.GetTileInfos(VisibleMapPortion, TileLevel))

        ' No tiles means the view lies outside the map's extent; the user is told and the running
        ' commands are cancelled, and no requests are queued.
        If LstTileInfos.Count = 0 Then
            lbUpdating.Visible = False
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Config.Lang.getText4Key("maps.ERROR.OutsideMapExtent"))
            DocHandlers.CancelCommands()
        Else

            If CurrentLevel <> TileLevel Then
                RemoveBG()
                CurrentLevel = TileLevel
            End If

            setupProxy()

            ' Clearing the queue and flagging every slot as cancelled happens before re-queuing,
            ' so only tiles of the current view get drawn; downloads already running still finish,
            ' but they are not inserted.
            If (ColPeticiones.Count > 0) Then
                CancelRequests()
            End If

            For Each tile In LstTileInfos
                If Not YaPendiente(tile) Then
                    ' YaPendiente filters out tiles already drawn or queued, which also keeps
                    ' Collection.Add from failing on a duplicate key.
                    ColPeticiones.Add(tile, tile.Index.Level & "-" & tile.Index.Col & "-" & tile.Index.Row)
                End If
                If Config.Debugging Then
                    lbUpdating.Text = "Tiles a cargar: " & ColPeticiones.Count
                    lbUpdating.Refresh()
                End If
            Next

            lbUpdating.Visible = True

            Dim enviados As Integer = 0
            ' Both bounds are checked on each pass, and each launchRequest removes one queued
            ' entry, so ColPeticiones.Count shrinks while the loop runs; tiles left queued are
            ' started one at a time from the completion handlers.
            While enviados < Config.NumConcurrentRequests And enviados < ColPeticiones.Count
                enviados += 1
                launchRequest()
            End While
        End If
    End Sub

    ''' <summary>
    ''' Same flow as RequestWMTS, run against the TMS tile source.
    ''' </summary>
    Private Sub RequestTMS()
        Dim MapExt As ExtensionPeticion

        Dim ActTMS As OGCMaps.TMS = DirectCast(Config.ActMap, OGCMaps.TMS)
        MapExt = New ExtensionPeticion(New OGCConnections.BoundingBox(ActTMS.MaxExtent.MinX, ActTMS.MaxExtent.MinY, ActTMS.MaxExtent.MaxX, ActTMS.MaxExtent.MaxY), Config.ActSRID)

        'EL BOX DEL PEDAZO DEL MAPA QUE ESTOY VIENDO EN LA VENTANA DE AUTOCAD (que incluye el margen)
        Dim VisibleMapPortion As New Extent(MapExt.Box.XMin, MapExt.Box.YMin, MapExt.Box.XMax, MapExt.Box.YMax)

        Dim ResCandidate As Double = 1.3 * (MapExt.Box.XMax - MapExt.Box.XMin) / MapExt.Largura

        Dim TileLevel As String = BruTile.Utilities.GetNearestLevel(DirectCast(Config.ActMap, OGCMaps.TMS).tileSource.Schema.Resolutions, ResCandidate)
        Dim LstTileInfos As List(Of TileInfo) = New List(Of TileInfo)(DirectCast(Config.ActMap, OGCMaps.TMS).tileSource.Schema.GetTileInfos(VisibleMapPortion, TileLevel))

        If LstTileInfos.Count = 0 Then
            lbUpdating.Visible = False
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Config.Lang.getText4Key("maps.ERROR.OutsideMapExtent"))
            DocHandlers.CancelCommands()
        Else
            If CurrentLevel <> TileLevel Then
                RemoveBG()
                CurrentLevel = TileLevel
            End If

            If (ColPeticiones.Count > 0) Then
                CancelRequests()
            End If

            For Each tile In LstTileInfos
                If Not YaPendiente(tile) Then
                    ColPeticiones.Add(tile, tile.Index.Level & "-" & tile.Index.Col & "-" & tile.Index.Row)
                End If
                If Config.Debugging Then
                    lbUpdating.Text = "Tiles a cargar: " & ColPeticiones.Count
                    lbUpdating.Refresh()
                End If
            Next

            lbUpdating.Visible = True

            Dim enviados As Integer = 0
            While enviados < Config.NumConcurrentRequests And enviados < ColPeticiones.Count
                enviados += 1
                launchRequest()
            End While
        End If

    End Sub

    ''' <summary>
    ''' A BruTile tile counts as pending when a raster with its "level-col-row" key already exists
    ''' or that key is already queued.
    ''' </summary>
    Private Function YaPendiente(ByVal TileInfo As BruTile.TileInfo) As Boolean
        Dim Key As String = TileInfo.Index.Level & "-" & TileInfo.Index.Col & "-" & TileInfo.Index.Row
        If RasterManager.RasterExists(Key, Nothing) Then Return True

        Return ColPeticiones.Contains(Key)
    End Function

    ''' <summary>
    ''' WMS tiled mode: tiles are cut from the service box by a local TileMatrix at the current
    ''' scale, and a change of scale erases the drawn rasters.
    ''' </summary>
    Private Sub RequestTiles()

        Dim Conn As OgcConnector.OgcConnection = Config.getConnection(Config.ActServiceID, OGCMaps.MapType.WMS)

        If Not IsNothing(Conn) Then
            Dim ExtPeticion As New ExtensionPeticion(Config.getServiceBox(), Config.ActSRID)

            If CurrentScale <> ExtPeticion.Escala Then
                RemoveBG()
                CurrentScale = ExtPeticion.Escala
            End If

            ' The matrix origin is the top-left corner of the service box (XMin, YMax) and its end
            ' is the bottom-right corner (XMax, YMin), split into Config.TileWidth ×
            ' Config.TileHeight tiles at the current scale.
            Dim TilesMatrix As New TileMatrix With {.EPSG = Config.ActSRID,
                                                    .eScale = ExtPeticion.Escala,
                                                    .BottomRightPointX = Config.getServiceBox.XMax,
                                                    .BottomRightPointY = Config.getServiceBox.YMin,
                                                    .TopLeftPointX = Config.getServiceBox.XMin,
                                                    .TopLeftPointY = Config.getServiceBox.YMax,
                                                    .TileHeight = Config.TileHeight,
                                                    .TileWidth = Config.TileWidth}

            ' Calculate must run before getTilesForMap, which then returns the tiles that
            ' intersect the request box.
            TilesMatrix.Calculate()

            'Las tiles que me interesan:
            Dim TileArray() As Tile = TilesMatrix.getTilesForMap(ExtPeticion.Box.XMin, ExtPeticion.Box.YMin, ExtPeticion.Box.XMax, ExtPeticion.Box.YMax)

            'Cancelo las que ya no piden
            If ColPeticiones.Count > 0 Then
                CancelRequests()
            End If

            For Each tile In TileArray
                If Not YaPendiente(tile) Then
                    ' WMS tiles are keyed "scale-col-row", the same form YaPendiente builds for
                    ' Tile objects.
                    ColPeticiones.Add(tile, tile.TileScale & "-" & tile.TileCol & "-" & tile.TileRow)
                End If
                If Config.Debugging Then
                    lbUpdating.Text = "Tiles a cargar: " & ColPeticiones.Count
                    lbUpdating.Refresh()
                End If
            Next

            lbUpdating.Visible = True
            Dim enviados As Integer = 0
            While enviados < Config.NumConcurrentRequests And enviados < ColPeticiones.Count
                enviados += 1
                launchRequest()
            End While
        End If
    End Sub

    ''' <summary>
    ''' Slots stay Active, so in-flight downloads still complete. Cancelled makes the completion
    ''' handlers release the slot without drawing, and launchRequest clears the flag when the slot
    ''' is reused.
    ''' </summary>
    Private Sub CancelRequests()
        ColPeticiones.Clear()
        For rcIdx = 0 To Recuests.GetUpperBound(0)
            Recuests(rcIdx).Cancelled = True
        Next
    End Sub

    Private Function YaPendiente(ByVal TileInfo As Tile) As Boolean
        Dim Key As String = TileInfo.TileScale & "-" & TileInfo.TileCol & "-" & TileInfo.TileRow
        If RasterManager.RasterExists(Key, Nothing) Then Return True

        Return ColPeticiones.Contains(Key)
    End Function

    Private Sub launchRequest()
        ' Only starts work when something is queued and fewer than NumConcurrentRequests slots are
        ' active; with N+1 slots, this leaves at least two inactive slots whenever the check
        ' passes.
        If Not (ColPeticiones.Count > 0 And ActiveRequests() < Config.NumConcurrentRequests) Then Return

        Dim Re As Recuest = Nothing
        ' Takes the first inactive slot in index order.
        For rcIdx = 0 To Recuests.GetUpperBound(0)
            If Not Recuests(rcIdx).Active Then
                Re = Recuests(rcIdx)
                Exit For
            End If
        Next
        If IsNothing(Re) Then
            launchRequest()
            Return
        End If
        ' A reused slot may still carry Cancelled = True from an earlier CancelRequests, so the
        ' flag is cleared before new work is assigned to it.
        Re.Cancelled = False

        Re.Active = True
        ' The queue holds both tile types, so the head item's runtime type decides which slot
        ' field receives it. An item whose Requested flag is already set is not assigned.
        If ColPeticiones.Item(1).GetType() Is GetType(BruTile.TileInfo) Then
            If Not (DirectCast(ColPeticiones.Item(1), BruTile.TileInfo).Requested) Then
                Re.TMSTile = DirectCast(ColPeticiones.Item(1), BruTile.TileInfo)
                Re.TMSTile.Requested = True
            End If
        ElseIf ColPeticiones.Item(1).GetType() Is GetType(Tile) Then
            If Not (DirectCast(ColPeticiones.Item(1), Tile).Requested) Then
                Re.Tile = DirectCast(ColPeticiones.Item(1), Tile)
                Re.Tile.Requested = True
            End If
        End If

        ' The head item is always removed, even when it was skipped as already requested.
        ColPeticiones.Remove(1)
        ' When nothing was assigned, the slot is freed and this call starts no download and
        ' launches nothing further.
        If IsNothing(Re.Tile) And IsNothing(Re.TMSTile) Then
            Re.Active = False
            Return
        End If
        getTile(Re)
    End Sub

    ''' <summary>
    ''' Replaces characters that Windows forbids in file names, plus '@', with '_', because the key
    ''' becomes part of a file name; for example, "EPSG:3857:5" becomes "EPSG_3857_5".
    ''' </summary>
    Private Function ReviewFileName(ByVal fileName As String) As String
        Return fileName.Replace("\", "_").Replace("/", "_").Replace(":", "_").Replace("*", "_").Replace("?", "_").Replace("""", "_").Replace("<", "_").Replace(">", "_").Replace("|", "_").Replace("@", "_")
    End Function
    ''' <summary>
    ''' Resolves one slot: draws straight from an existing raster or cached file when it can,
    ''' otherwise builds the tile URL and starts the slot's download. In every non-download case it
    ''' frees the slot and keeps the chain going.
    ''' </summary>
    Private Sub getTile(ByVal Re As Recuest)
        Dim keyImg As String = ""
        If Not IsNothing(Re.Tile) Then
            ' WMS keys use the absolute value of the scale.
            keyImg = Math.Abs(Re.Tile.TileScale) & "-" & Re.Tile.TileCol & "-" & Re.Tile.TileRow
        Else
            keyImg = ReviewFileName(Re.TMSTile.Index.Level) & "-" & Re.TMSTile.Index.Col & "-" & Re.TMSTile.Index.Row
        End If
        ' A raster with this key is already in the drawing: drop the key from the queue, free the
        ' slot, and either finish (hide the label, activate AutoCAD) or launch the next tile.
        If RasterManager.RasterExists(keyImg, Nothing) Then
            If ColPeticiones.Contains(keyImg) Then
                ColPeticiones.Remove(keyImg)
            End If
            Re.Active = False
            Re.URL = ""
            Re.Tile = Nothing
            Re.TMSTile = Nothing
            If Config.Debugging Then
                lbUpdating.Text = lbUpdating.Text.Split(":")(0) & ": " & ColPeticiones.Count
                lbUpdating.Refresh()
            End If
            If (ColPeticiones.Count = 0) Then
                lbUpdating.Visible = False
                AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
            Else
                launchRequest()
            End If
            Return
        End If

        Dim ConnServ As OGCMaps.Service = Config.Services.ItemById(Config.ActServiceID)
        Dim ActMapi As OGCMaps.IMap = Config.ActMap

        ' Downloaded tiles are cached per map and service in a folder named
        ' "ActMapID@ActServiceID" under Config.TempPath.
        Dim theTempPath As String = Config.TempPath & Config.ActMapID & "@" & Config.ActServiceID
        If Not Directory.Exists(theTempPath) Then
            Directory.CreateDirectory(theTempPath)
        End If

        Dim format As String = ""
        If Not IsNothing(Re.Tile) Then
            ' WMS extension is the MIME subtype without parameters, so "image/png; mode=8bit"
            ' gives "png"; WMTS takes the text after the last "/" of the schema format, and TMS
            ' uses the schema format unchanged.
            format = DirectCast(ActMapi, OGCMaps.WMS).ImageFormat.Split("/")(1).Split(";")(0)
        ElseIf Not IsNothing(Re.TMSTile) Then
            If ActMapi.GetType Is GetType(OGCMaps.WMTS) Then
                format = DirectCast(ActMapi, OGCMaps.WMTS).tileSource.Schema.Format
                format = format.Substring(format.LastIndexOf("/") + 1)
            Else
                format = DirectCast(ActMapi, OGCMaps.TMS).tileSource.Schema.Format
            End If
        End If

        ' The cache file is "<folder>\<key>.<format>"; if it already exists, the tile is drawn
        ' from it without any download.
        Dim fichSalida As String = theTempPath & "\" & keyImg & "." & format

        If Not File.Exists(fichSalida) Then
            Dim stURL As String = String.Empty

            If Not IsNothing(Re.Tile) Then
                Dim ActMap As OGCMaps.WMS = ActMapi
                'La url va a tener la forma que pidió el WMS:
                'http://x.x.x.x/wms?request=getMap...&layers=capa1,capa2...&bbox=minx,miny,maxx,maxy&width=w&height=h
                'Con la capas que correspondan y en el formato que pidió el WMS

                Dim TheGetMapRequest As New OgcConnector.OgcMapRequest
                ' The GetMap request covers exactly this tile's box and pixel size in the map's
                ' SRS, with every map layer and its style added in the map's layer order
                ' (1-based).
                TheGetMapRequest.Width = Re.Tile.TileWidth
                TheGetMapRequest.Height = Re.Tile.TileHeight
                Dim TheBBox As New OgcConnector.BoundingBox(Re.Tile.XMin, Re.Tile.YMin, Re.Tile.XMax, Re.Tile.YMax, Config.ActMap.SRS)
                TheGetMapRequest.BoundingBox = TheBBox
                With ActMap
                    For Lct = 1 To .Layers.Count
                        TheGetMapRequest.Layers.Add(.Layers.Item(Lct).Name)
                        TheGetMapRequest.Styles.Add(.Layers.Item(Lct).StyleName)
                    Next Lct

                    TheGetMapRequest.Format = .ImageFormat
                    TheGetMapRequest.Transparent = .Transparent
                    TheGetMapRequest.Version = ConnServ.Version
                    Dim ThConex As OgcConnector.OgcConnection = Config.getConnection(Config.ActServiceID, OGCMaps.MapType.WMS)
                    If Not IsNothing(ThConex) Then
                        stURL = ThConex.Url
                        If stURL.IndexOf("?") > 0 Then
                            stURL = stURL & "&" & TheGetMapRequest.ToUrlEncodedString
                        Else
                            stURL = stURL & "?" & TheGetMapRequest.ToUrlEncodedString
                        End If
                    End If
                End With

            ElseIf Not IsNothing(Re.TMSTile) Then
                'Tengo que obtener la URL que debo descargar
                If ActMapi.GetType Is GetType(OGCMaps.WMTS) Then
                    ' For WMTS/TMS, the BruTile tile source builds the tile URL itself.
                    stURL = DirectCast(ActMapi, OGCMaps.WMTS).tileSource.GetUri(Re.TMSTile).AbsoluteUri
                Else
                    stURL = DirectCast(ActMapi, OGCMaps.TMS).tileSource.GetUri(Re.TMSTile).AbsoluteUri
                End If
            End If

            If Not String.IsNullOrEmpty(stURL) Then
                ' URL and ArchivoSalida are recorded on the slot before the download starts,
                ' because GetterDownEnd identifies the finished slot by matching both.
                Re.URL = stURL
                Re.ArchivoSalida = fichSalida

                Re.TheGetter.URL = stURL
                Re.TheGetter.SaveFile = fichSalida
                'Mandar a la cola de descarga la petición
                Re.TheGetter.DownloadPage(proxy)
            End If
        Else
            'Tengo que dibujar la tile como si me hubiera llegado en el evento y ponerme a esperar otra.
            If Not IsNothing(Re.Tile) Then
                ' The cached file is drawn exactly as a downloaded one would be, and then the slot
                ' is released and the chain continues, just as the completion handlers do.
                LoadTile(Re.Tile, fichSalida)
            Else
                LoadTile(Re.TMSTile, fichSalida)
            End If

            If ColPeticiones.Contains(keyImg) Then
                ColPeticiones.Remove(keyImg)
            End If
            Re.Active = False
            Re.URL = ""
            Re.Tile = Nothing
            Re.TMSTile = Nothing
            If ColPeticiones.Count = 0 Then
                lbUpdating.Visible = False
                AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
            Else
                launchRequest()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a finished download by finding the first active slot with the same URL and output
    ''' file. If none is found, it only continues the queue; a cancelled slot is freed without
    ''' drawing; otherwise the tile is inserted, the slot is freed, and the next tile is launched.
    ''' </summary>
    Private Function GetterDownEnd(ByVal Url As String, ByVal ArchivoSalida As String) As Boolean
        'Recorro el array de recuests, activos y tengan la misma tile y el mismo nombre de archivo
        Dim ActRecuest As Recuest = Nothing
        Dim ActTile As Tile = Nothing
        Dim ActTMSTile As BruTile.TileInfo = Nothing
        For rcIdx = 0 To Recuests.GetUpperBound(0)
            If Recuests(rcIdx).Active And Recuests(rcIdx).URL = Url And Recuests(rcIdx).ArchivoSalida = ArchivoSalida Then
                ActRecuest = Recuests(rcIdx)
                ActTile = Recuests(rcIdx).Tile
                ActTMSTile = Recuests(rcIdx).TMSTile
                Exit For
            End If
        Next

        ' With no matching slot, the code jumps past the slot reset, because ActRecuest is Nothing
        ' there.
        If IsNothing(ActRecuest) Then
            GoTo PendingTiles
        ElseIf ActRecuest.Cancelled Then
            GoTo CanelledTile
        End If

        ' No WMS tile means a WMTS/TMS tile; that overload inserts the file without checking that
        ' it exists.
        If IsNothing(ActTile) Then
            If IsNothing(ActTMSTile) Then
                Return False
            End If
            LoadTile(ActTMSTile, ArchivoSalida)
        Else
            'Y no ha dado error la descarga
            If File.Exists(ArchivoSalida) = False Then
                ' A WMS download whose file did not appear is reported, and the running commands
                ' are cancelled.
                DocHandlers.ShowMessage(Config.Lang.getText4Key("main.ERROR.getTile") & vbCrLf)
                DocHandlers.CancelCommands()
            Else
                LoadTile(ActTile, ArchivoSalida)
            End If
        End If

        If Config.Debugging Then
            lbUpdating.Text = lbUpdating.Text.Split(":")(0) & ": " & ColPeticiones.Count
            lbUpdating.Refresh()
        End If
        If (ColPeticiones.Count = 0) Then
            lbUpdating.Visible = False
            AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
        End If
' Both the normal and the cancelled path arrive here to free the slot, so it can be reused by
' launchRequest.
CanelledTile:
        'Lo desactivo para que quede disponible
        ActRecuest.Active = False
        ActRecuest.URL = ""
        ActRecuest.Tile = Nothing
        ActRecuest.TMSTile = Nothing

PendingTiles:
        'Si quedan tiles pendientes
        If (ColPeticiones.Count > 0) Then
            launchRequest()
        Else
            AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Handles a failed download, matching slots on output file only. The loop has no Exit For, so
    ''' the last matching active slot wins. Unless the slot was cancelled, the error code is
    ''' reported and the commands are cancelled; the slot is then freed and the queue continues.
    ''' </summary>
    Private Function GetterDownErr(ByVal ErrorCode As Integer, ByVal ArchivoSalida As String) As Boolean
        'Recorro el array de recuests, activos y tengan el mismo nombre de archivo
        Dim ActRecuest As Recuest = Nothing
        Dim ActTile As Tile = Nothing
        Dim ActTMSTile As BruTile.TileInfo = Nothing
        For rcIdx = 0 To Recuests.GetUpperBound(0)
            If Recuests(rcIdx).Active And Recuests(rcIdx).ArchivoSalida = ArchivoSalida Then
                ActRecuest = Recuests(rcIdx)
                ActTile = Recuests(rcIdx).Tile
                ActTMSTile = Recuests(rcIdx).TMSTile
            End If
        Next

        ' Unlike GetterDownEnd, a failure with no matching slot returns without launching any
        ' further queued tile.
        If IsNothing(ActRecuest) Then
            Return False
        ElseIf ActRecuest.Cancelled Then
            GoTo CanelledTile
        End If

        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Config.Lang.getText4Key("main.ERROR.getTile") & "(" & ErrorCode & ")")
        DocHandlers.CancelCommands()

        If Config.Debugging Then
            lbUpdating.Text = lbUpdating.Text.Split(":")(0) & ": " & ColPeticiones.Count
            lbUpdating.Refresh()
        End If
        If (ColPeticiones.Count = 0) Then
            lbUpdating.Visible = False
            AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
        End If
CanelledTile:
        'Lo desactivo para que quede disponible
        ActRecuest.Active = False
        ActRecuest.URL = ""
        ActRecuest.Tile = Nothing
        ActRecuest.TMSTile = Nothing

        'Y sigo con lo mío
        'Si quedan tiles pendientes
        If (ColPeticiones.Count > 0) Then
            launchRequest()
        Else
            lbUpdating.Visible = False
            AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Inserts a WMS tile, or the full image, only if the file exists and is not empty, and its
    ''' scale matches the current request scale or is -1; tiles from an earlier scale that finish
    ''' late are therefore dropped.
    ''' </summary>
    Private Sub LoadTile(ByVal TileInfo As Tile, ByVal ArchivoSalida As String)
        If IsNothing(TileInfo) Or IsNothing(MyDoc) Then Return

        'Si no hay ArchivoSalida (error de descarga) o el raster que he pedido no es el mismo que ha descargado
        'no lo cargo
        Dim ExtPeticion As New ExtensionPeticion(Config.getServiceBox(), Config.ActSRID)
        Dim tileScale As Long = TileInfo.TileScale
        If File.Exists(ArchivoSalida) AndAlso New FileInfo(ArchivoSalida).Length > 0 AndAlso (tileScale = ExtPeticion.Escala Or tileScale = -1) Then
            ' tileInflate adds 2 to TileHeight, so this check stops the same Tile object from
            ' being inflated twice; the full image is inflated only when its height happens to
            ' equal Config.TileHeight.
            If TileInfo.TileHeight = Config.TileHeight Then
                tileInflate(TileInfo)
            End If
            ' Scale -1 marks the single full-view image built by getMapImage, which replaces
            ' everything drawn before it.
            If tileScale = -1 Then
                RemoveBG()
            End If
            ' The raster is placed from its lower-left corner (XMin, YMin) to its upper-right
            ' corner (XMax, YMax) at Z = 0, with transparency taken from the WMS map.
            RasterManager.InsertRaster(ArchivoSalida, DirectCast(Config.ActMap, OGCMaps.WMS).Transparent, New Point3d(TileInfo.XMin, TileInfo.YMin, 0.0), New Point3d(TileInfo.XMax, TileInfo.YMax, 0.0), MyDoc)
        End If

    End Sub
    ''' <summary>
    ''' WMTS/TMS tiles are inserted from their BruTile extent, always with transparency on and with
    ''' Nothing passed as the document.
    ''' </summary>
    Private Sub LoadTile(ByVal TileInfo As BruTile.TileInfo, ByVal ArchivoSalida As String)
        If IsNothing(TileInfo) Or IsNothing(MyDoc) Then Return
        RasterManager.InsertRaster(ArchivoSalida, True, New Point3d(TileInfo.Extent.MinX, TileInfo.Extent.MinY, 0.0), New Point3d(TileInfo.Extent.MaxX, TileInfo.Extent.MaxY, 0.0), Nothing)
    End Sub

    Private Sub tileInflate(ByRef TileInfo As Tile)
        'Para eliminar bordes que me joropean la pantalla al pegar las tiles, 
        'voy a añadir un pixel por lado en cada tile. 
        Dim extAdd As Double = 0.0
        ' Widens the tile by one pixel's worth of map units on each side while adding two pixels,
        ' so the map units per pixel stay the same. For example, XMin 0, XMax 256 and width 256
        ' give extAdd 1, width 258 and range -1..257.
        extAdd = (TileInfo.XMax - TileInfo.XMin) / TileInfo.TileWidth
        TileInfo.TileWidth += 2
        TileInfo.XMin -= extAdd
        TileInfo.XMax += extAdd

        extAdd = (TileInfo.YMax - TileInfo.YMin) / TileInfo.TileHeight
        TileInfo.TileHeight += 2
        TileInfo.YMin -= extAdd
        TileInfo.YMax += extAdd
    End Sub

    'Esta petición la hago directa. No creo tiles (aunque podría dividir el bbox en cachos)
    'Pero el OgcGet me pide que obtenga la URL así que separo Get de su petición con lo que me pide.
    Private Sub getMapImage()
        'Aquí controlo si tengo la foto o tengo que pedirla..
        lbUpdating.Visible = True
        ' Full mode issues one GetMap of Largura × Altura pixels for the whole request box, and
        ' uses slot 0 directly without going through ColPeticiones.
        Dim ExtPeticion As New ExtensionPeticion(Config.getServiceBox(), Config.ActSRID)
        Dim LAncho As Double
        Dim LAlto As Double
        Dim LXMin As Double
        Dim LYMin As Double
        Dim LXMax As Double
        Dim LYMax As Double
        If Not IsNothing(ExtPeticion.Box) Then
            LAncho = ExtPeticion.Largura
            LAlto = ExtPeticion.Altura
            LYMin = ExtPeticion.Box.YMin
            LYMax = ExtPeticion.Box.YMax
            LXMin = ExtPeticion.Box.XMin
            LXMax = ExtPeticion.Box.XMax

            ' A negative Escala signals a view outside the map's visible zone: slot 0 is reset,
            ' the user is told, and the commands are cancelled.
            If ExtPeticion.Escala < 0 Then
                'Me han cancelado el comando por estar fuera de la zona de visibilidad
                Recuests(0).Active = False
                Recuests(0).URL = ""
                Recuests(0).Tile = Nothing
                lbUpdating.Visible = False
                Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Config.Lang.getText4Key("maps.ERROR.OutsideMapExtent"))
                DocHandlers.CancelCommands()
                AppActivate(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Text)
                Return
            End If


            Dim TheGetMapRequest As New OgcConnector.OgcMapRequest
            TheGetMapRequest.Width = LAncho
            TheGetMapRequest.Height = LAlto

            Dim TheBBox As New OgcConnector.BoundingBox(LXMin, LYMin, LXMax, LYMax, Config.ActMap.SRS)
            TheGetMapRequest.BoundingBox = TheBBox
            Dim ActMap As OGCMaps.WMS = Config.ActMap
            With ActMap
                For Lct = 1 To .Layers.Count
                    TheGetMapRequest.Layers.Add(.Layers.Item(Lct).Name)
                    TheGetMapRequest.Styles.Add(.Layers.Item(Lct).StyleName)
                Next Lct

                TheGetMapRequest.Format = .ImageFormat
                TheGetMapRequest.Transparent = .Transparent
                TheGetMapRequest.Version = Config.Services.ItemById(Config.ActServiceID).Version
                Dim ThConex As OgcConnector.OgcConnection = Config.getConnection(Config.ActServiceID, OGCMaps.MapType.WMS)
                If IsNothing(ThConex) Then Return

                Dim stURL As String = ThConex.Url
                If stURL.IndexOf("?") > 0 Then
                    stURL = stURL & "&" & TheGetMapRequest.ToUrlEncodedString
                Else
                    stURL = stURL & "?" & TheGetMapRequest.ToUrlEncodedString
                End If

                'Guardaré las imágenes con un nombre nuevo cada vez
                'y no machaco la anterior que no sé si voy a borrar..
                MapName = Guid.NewGuid.ToString
                ' Each image gets a new GUID file name directly under Config.TempPath, so the
                ' previous image file is not overwritten.
                Dim nfich As String = Config.TempPath & MapName & "." & .ImageFormat.Split("/")(1).Split(";")(0)

                'Me creo una tile con el vector para reutilizar LoadTile
                Recuests(0).ArchivoSalida = nfich
                ' Slot 0 gets a synthetic Tile that spans the whole box with scale -1, so
                ' GetterDownEnd can match it by URL and file and LoadTile can treat it as the full
                ' image.
                Recuests(0).URL = stURL
                Recuests(0).Active = True
                Recuests(0).Tile = New Tile
                Dim ActTile = Recuests(0).Tile
                ActTile.TileCol = 1
                ActTile.TileRow = 1
                ActTile.TileHeight = LAlto
                ActTile.TileWidth = LAncho
                ActTile.TileScale = -1
                ActTile.XMin = LXMin
                ActTile.YMin = LYMin
                ActTile.XMax = LXMax
                ActTile.YMax = LYMax

                Recuests(0).TheGetter.URL = stURL
                Recuests(0).TheGetter.SaveFile = Recuests(0).ArchivoSalida
                Recuests(0).TheGetter.DownloadPage(proxy)
            End With
        End If

    End Sub
End Class
