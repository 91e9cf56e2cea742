' Loads identification definitions from an XML configuration, builds a grid of toggle buttons for
' them, and runs a WMS GetFeatureInfo query at a point the user picks in the drawing. Checking a
' button goes through IdentChange to StartIdentification, which prompts for a point, chooses a
' connection (the active service, or the button's own URL) and hands it to DoIdent. DoIdent builds
' the request and runs the query on a worker thread. Its completion is brought back through the
' captured SynchronizationContext to FinishIdent, which shows the result window and starts a timer
' that prompts again. The gettingPoint and identifying flags are shared with CancelIdentification,
' so a cancelled query is not shown and an open point prompt is ended.
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.Geometry

Public Class ctlIdentificationsManager
    ''' <summary>
    ''' Evento Stop.
    ''' </summary>
    Public Event IdentificationFinished()
    ''' <summary>
    ''' Raised at the end of StartIdentification whenever a button is still selected, carrying that
    ''' button's IdentifyInfo.
    ''' </summary>
    Friend Event IdentificationStart(ByVal identInfo As IdentifyInfo)
    ''' <summary>
    ''' Raised as the last step of CancelIdentification.
    ''' </summary>
    Friend Event IdentificationCancelled()
    ''' <summary>
    ''' Filled by loadIdentification in XML order; the button grid and the ribbon entries are both
    ''' built from it, so it must be loaded first.
    ''' </summary>
    Private lstIdentifications As New List(Of IdentifyInfo)
    ''' <summary>
    ''' The checked button whose Tag drives the next query; Nothing while no identification is
    ''' active.
    ''' </summary>
    Private currentIdentButton As RadioButton
    ''' <summary>
    ''' Result windows still open; IdentWindowClosed removes entries and CloseAllInfoWindows closes
    ''' them all.
    ''' </summary>
    Private lstInfoWindows As New List(Of featureInfoResponse)
    ''' <summary>
    ''' True only while GetPoint.getPoint waits for a click, so a second StartIdentification does
    ''' not open another prompt and CancelIdentification knows to send Escape.
    ''' </summary>
    Private gettingPoint As Boolean = False
    ''' <summary>
    ''' Set when a query thread starts; cleared by FinishIdent or CancelIdentification.
    ''' </summary>
    Private identifying As Boolean = False
    ''' <summary>
    ''' Captured when the control is built on the UI thread, so IdentEnded can run FinishIdent on
    ''' that thread.
    ''' </summary>
    Private context As System.Threading.SynchronizationContext = System.Threading.SynchronizationContext.Current

    Public Sub New()
        ' Llamada exigida por el diseñador
        InitializeComponent()
        'Cargamos la configuracion
        LoadConfigFromURL()
        'Cargamos los botones de identificaciones
        loadIdentificationButtons()

        ' Ribbon entries are added only at run time, not when the control is opened in the
        ' designer.
        If ComponentModel.LicenseManager.UsageMode <> ComponentModel.LicenseUsageMode.Designtime Then
            ToolbarAndRibbonManager.AddIdentificationsToRibbon(lstIdentifications, Me)
        End If
    End Sub


#Region "Configuración"
    ''' <summary>
    ''' Any failure stops loading without a message: an unreadable document leaves the list empty,
    ''' and a definition missing a child node throws in loadIdentification, keeping only the
    ''' definitions read before it.
    ''' </summary>
    Private Sub LoadConfigFromURL()
        Try
            If Not String.IsNullOrEmpty(ConfigLoader.Config.IdentificationsConfigURL) Then
                Dim configDocument As New System.Xml.XPath.XPathDocument(ConfigLoader.Config.IdentificationsConfigURL)
                Dim nav As System.Xml.XPath.XPathNavigator = configDocument.CreateNavigator
                nav.MoveToRoot()
                ' Each identification element under the root becomes one IdentifyInfo and later
                ' one button.
                Dim iterator As System.Xml.XPath.XPathNodeIterator = nav.Select("/identificationsconfiguration/identification")
                Do While iterator.MoveNext
                    loadIdentification(iterator.Current)
                Loop
            End If
        Catch ex As Exception
        End Try
    End Sub


    ' Carga una identificacion desde un nodo xml
    Private Sub loadIdentification(ByVal nav As System.Xml.XPath.XPathNavigator)
        Dim identInfo As New IdentifyInfo
        ' The id, icon, url and layers children are all read; an empty url means the query uses
        ' the active map's service instead.
        identInfo.ID = nav.SelectSingleNode("id").Value
        identInfo.IconURL = nav.SelectSingleNode("icon").Value
        identInfo.URL = nav.SelectSingleNode("url").Value
        identInfo.Layers = nav.SelectSingleNode("layers").Value
        ' Preparamos los nombres de la identificacion
        Dim titleIterator As System.Xml.XPath.XPathNodeIterator = nav.Select("title/node()")
        ' Each child of title gives one name: its element name is the language key and its text,
        ' prefixed with a space, is the label. For example a child named es with text Parcelas
        ' stores " Parcelas" under "es".
        Do While titleIterator.MoveNext
            identInfo.IdentNames.Add(titleIterator.Current.Name, " " & titleIterator.Current.Value)
        Loop
        lstIdentifications.Add(identInfo)
    End Sub
#End Region

#Region "Lanzamiento y Realización de Identificaciones"
    'Cargamos los botones de identificaciones desde la configuracion
    Private Sub loadIdentificationButtons()
        ' One WebClient downloads all icons, one after another, while the constructor runs.
        Dim iconClient As New Net.WebClient
        Dim curCol As Integer = 0
        Dim curRow As Integer = 0
        Dim newIdentificationButton As RadioButton
        Dim newX, newY As Integer
        ' Medidas para los botones de identificaciones
        Dim BtIdentSize As New Size(90, 23)
        ' Process-wide setting: a server certificate is accepted only when certificate validation
        ' reported no policy errors.
        Net.ServicePointManager.ServerCertificateValidationCallback = Function(se As Object, cert As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslerror As Net.Security.SslPolicyErrors) sslerror = Net.Security.SslPolicyErrors.None
        ' Also process-wide: HTTPS connections made afterwards negotiate TLS 1.1 or 1.2 only.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
        ' Cargamos las identificaciones definidas en el XML
        For Each identInfo In lstIdentifications
            ' Buttons sit in a grid three columns wide; the position comes from the column and row
            ' counters before they advance.
            newIdentificationButton = New RadioButton
            newIdentificationButton.Appearance = Appearance.Button
            newIdentificationButton.ImageList = ilIcons
            newIdentificationButton.ImageAlign = ContentAlignment.MiddleLeft
            newIdentificationButton.TextImageRelation = TextImageRelation.ImageBeforeText
            newIdentificationButton.AutoSize = False
            newIdentificationButton.Size = BtIdentSize
            newIdentificationButton.FlatStyle = FlatStyle.Flat
            newIdentificationButton.BackColor = Color.WhiteSmoke
            newIdentificationButton.FlatAppearance.BorderColor = Color.LightGray
            newIdentificationButton.FlatAppearance.CheckedBackColor = pnlAvailableIdentifications.BackColor
            newIdentificationButton.Tag = identInfo
            Try
                ' Any download or image-decoding failure falls back to the "noicon" key instead of
                ' stopping the loop.
                Dim iconImage As Bitmap = Bitmap.FromStream(New IO.MemoryStream(iconClient.DownloadData(identInfo.IconURL)))
                ilIcons.Images.Add(identInfo.ID, iconImage)
                newIdentificationButton.ImageKey = identInfo.ID
            Catch ex As Exception
                newIdentificationButton.ImageKey = "noicon"
            End Try
            ' The same image by index: Mono's WinForms draws a button's list image by index only.
            newIdentificationButton.ImageIndex = ilIcons.Images.IndexOfKey(newIdentificationButton.ImageKey)
            ' The label uses the active language; when that key is missing, the lookup throws and
            ' the ID is shown instead.
            Try
                newIdentificationButton.Text = identInfo.IdentNames(ConfigLoader.Config.ActLang)
            Catch ex As Exception
                newIdentificationButton.Text = identInfo.ID
            End Try
            ' Tag del boton para tener la info
            newIdentificationButton.Tag = identInfo
            ' Calculo de la posicion del boton
            newX = newIdentificationButton.Margin.Left + (curCol * (newIdentificationButton.Width + newIdentificationButton.Margin.Left))
            ' With a margin of 3, the first three buttons start at x 3, 96 and 189, and the fourth
            ' wraps to x 3, y 29.
            newY = newIdentificationButton.Margin.Top + (curRow * (newIdentificationButton.Height + newIdentificationButton.Margin.Top))
            ' Asignacion de posicion
            newIdentificationButton.Location = New Point(newX, newY)
            ' Incrementamos la fila y la columna
            If curCol < 2 Then
                curCol += 1
            Else
                curCol = 0
                curRow += 1
            End If
            ' CheckedChanged fires both for the button being checked and for the one being
            ' unchecked in the same panel, so IdentChange handles both.
            AddHandler newIdentificationButton.CheckedChanged, AddressOf IdentChange
            pnlAvailableIdentifications.Controls.Add(newIdentificationButton)
        Next
    End Sub

    ''' <summary>
    ''' On check, the button is highlighted and a query starts. A button without its own URL needs
    ''' the active service to be WMS with at least one queryable layer; otherwise the user is warned
    ''' and the button unchecked.
    ''' </summary>
    Private Sub IdentChange(ByVal sender As Object, ByVal e As EventArgs)
        Dim senderButton As RadioButton = TryCast(sender, RadioButton)
        If senderButton.Checked Then
            senderButton.FlatAppearance.BorderColor = Color.Black
            senderButton.Font = New Font(senderButton.Font, FontStyle.Bold)
            currentIdentButton = senderButton
            'StartIdentification comprueba si se debe crear una url temporal o no y crea la cadena con las capas de la configuración para realizar la identificación.
            If String.IsNullOrEmpty(TryCast(currentIdentButton.Tag, IdentifyInfo).URL) Then
                If ConfigLoader.Config.Services.ItemById(ConfigLoader.Config.ActServiceID).Type = OGCMaps.MapType.WMS Then
                    If CType(ConfigLoader.Config.ActMap, OGCMaps.WMS).Layers.GetNamesAsListForFeatureInfo.Count = 0 Then
                        MsgBox(ConfigLoader.Config.Lang.getText4Key("FeatureInfo.ERROR.MapNotQueryable"), MsgBoxStyle.Exclamation, ConfigLoader.Config.AppName)
                        ' Unchecking here re-enters IdentChange through its else branch, which
                        ' restores the normal look.
                        senderButton.Checked = False
                        Exit Sub
                    End If
                    StartIdentification()
                Else
                    MsgBox(ConfigLoader.Config.Lang.getText4Key("FeatureInfo.ERROR.MapNotQueryable"), MsgBoxStyle.Exclamation, ConfigLoader.Config.AppName)
                    senderButton.Checked = False
                    ' currentIdentButton is already set to this button, so the cancel also clears
                    ' it and closes open result windows.
                    CancelIdentification()
                    Exit Sub
                End If
            Else
                StartIdentification()
            End If
        Else
            senderButton.Font = New Font(senderButton.Font, FontStyle.Regular)
            senderButton.FlatAppearance.BorderColor = Color.LightGray
        End If
    End Sub

    ''' <summary>
    ''' Runs once per click: from IdentChange on a new check and from timRepeat after each shown
    ''' result, so the user can keep querying with the same button.
    ''' </summary>
    Private Sub StartIdentification()
        Dim gCreationPoint As CSTransform.CSPoint
        ' Brings the CAD main window to the front so the point prompt receives the user's click.
        AppActivate(ZwSoft.ZwCAD.ApplicationServices.Application.MainWindow.Text)
        If Not gettingPoint Then
            gettingPoint = True
            gCreationPoint = GetPoint.getPoint(ConfigLoader.Config.Lang.getText4Key("FeatureInfo.SelectPoint"))
            gettingPoint = False
            ' A point at (0, 0) is taken as a cancelled prompt; a click exactly at the origin is
            ' handled the same way.
            If gCreationPoint.X <> 0 Or gCreationPoint.Y <> 0 Then
                ' Unless the user asked for a new window, results from earlier queries are closed
                ' before the next one.
                If Not chkNewWindow.Checked Then
                    CloseAllInfoWindows()
                End If
                Dim ident As IdentifyInfo = TryCast(currentIdentButton.Tag, IdentifyInfo)
                If Not IsNothing(ident) Then
                    'Permite identificaciones directas en un servicio y no utilizando solo la informacion de la configuracion.
                    If String.IsNullOrEmpty(ident.URL) Then
                        ' DoEvents lets the label paint before the connection call, which blocks
                        ' the UI thread.
                        lbConectingService.Visible = True
                        System.Windows.Forms.Application.DoEvents()
                        Dim wmsCon = CType(ConfigLoader.Config.getConnection(ConfigLoader.Config.ActServiceID, OGCMaps.MapType.WMS), OgcConnector.OgcConnection)
                        lbConectingService.Visible = False
                        System.Windows.Forms.Application.DoEvents()
                        ' The active map's queryable layers are sent as one comma-separated list.
                        DoIdent(wmsCon, String.Join(",", CType(ConfigLoader.Config.ActMap, OGCMaps.WMS).Layers.GetNamesAsListForFeatureInfo.ToArray()), gCreationPoint.X, gCreationPoint.Y)
                    Else
                        lbConectingService.Visible = True
                        System.Windows.Forms.Application.DoEvents()
                        Dim wmsCon As OgcConnector.OgcConnection = GetConnectionByURL(ident.URL)
                        lbConectingService.Visible = False
                        System.Windows.Forms.Application.DoEvents()
                        DoIdent(wmsCon, ident.Layers, gCreationPoint.X, gCreationPoint.Y)
                    End If
                End If
            Else
                ' Cancelling the prompt unchecks the button, which also ends the repeat cycle
                ' driven by timRepeat.
                If Not IsNothing(currentIdentButton) Then
                    currentIdentButton.Checked = False
                    currentIdentButton = Nothing
                End If
            End If
        End If
        ' After a cancelled prompt currentIdentButton is Nothing, so no start event is raised.
        If Not IsNothing(currentIdentButton) Then
            RaiseEvent IdentificationStart(TryCast(currentIdentButton.Tag, IdentifyInfo))
        End If
    End Sub

    ''' <summary>
    ''' Builds proxy settings from the configuration only when a proxy is enabled; otherwise Nothing
    ''' is passed and the connection uses no proxy settings.
    ''' </summary>
    Private Function GetConnectionByURL(URL As String) As OgcConnector.OgcConnection
        Dim proxyConfig As OgcConnector.ProxySettings = Nothing
        If ConfigLoader.Config.UseProxy Then
            proxyConfig = New OgcConnector.ProxySettings
            proxyConfig.Enable = True
            proxyConfig.Server = ConfigLoader.Config.ProxyServer
            proxyConfig.Port = ConfigLoader.Config.ProxyPort
            proxyConfig.User = ConfigLoader.Config.ProxyUser
            proxyConfig.Pass = ConfigLoader.Config.ProxyPwd
            proxyConfig.BypassList = ConfigLoader.Config.Services.getProxyBypassList
        End If
        Return ConfigLoader.Config.WMSConnections.getConnectionByURL(URL, True, proxyConfig)
    End Function

    ''' <summary>
    ''' Devuelve el tipo de fichero a utilizar en la consulta en función del tipo para el que está configurado el botón
    ''' </summary>
    Private Function getInfoFormat(ByVal OGCCon As OgcConnector.OgcConnection, ByVal UseGML As Boolean) As String
        ' Prefers text/xml, then text/html, then text/plain, and otherwise takes the first format
        ' the server advertises; an empty list throws, which DoIdent reports as a query error.
        If OGCCon.Capabilities.Capability.Request.Operations(OgcConnector.Capabilities.OperationName.GetFeatureInfo).Formats.Contains("text/xml") Then
            Return "text/xml"
        ElseIf OGCCon.Capabilities.Capability.Request.Operations(OgcConnector.Capabilities.OperationName.GetFeatureInfo).Formats.Contains("text/html") Then
            Return "text/html"
        ElseIf OGCCon.Capabilities.Capability.Request.Operations(OgcConnector.Capabilities.OperationName.GetFeatureInfo).Formats.Contains("text/plain") Then
            Return "text/plain"
        Else
            Return OGCCon.Capabilities.Capability.Request.Operations(OgcConnector.Capabilities.OperationName.GetFeatureInfo).Formats(0)
        End If

    End Function

    ''' <summary>
    ''' Same choice for error reporting: the three OGC exception formats in order, else the first
    ''' one advertised.
    ''' </summary>
    Private Function getExceptionFormat(ByVal OGCCon As OgcConnector.OgcConnection) As String
        If OGCCon.Capabilities.Capability.ExceptionFormats.Contains("application/vnd.ogc.se_xml") Then
            Return "application/vnd.ogc.se_xml"
        ElseIf OGCCon.Capabilities.Capability.ExceptionFormats.Contains("application/vnd.ogc.se_inimage") Then
            Return "application/vnd.ogc.se_inimage"
        ElseIf OGCCon.Capabilities.Capability.ExceptionFormats.Contains("application/vnd.ogc.se_blank") Then
            Return "application/vnd.ogc.se_blank"
        Else
            Return OGCCon.Capabilities.Capability.ExceptionFormats(0)
        End If
    End Function


    ''' <summary>
    ''' Función que realiza la identificación de información una vez ha recogido el punto
    ''' </summary>
    Private Sub DoIdent(ByVal Connection As OgcConnector.OgcConnection, ByVal IdentLayers As String, ByVal LocationX As Double, ByVal LocationY As Double)
        Try
            If IsNothing(Connection) Then Exit Sub
            If String.IsNullOrEmpty(IdentLayers) Then Exit Sub
            Dim gfiRequest As New getFeatureInfo(Connection)
            gfiRequest.Info_Format = getInfoFormat(Connection, True)
            gfiRequest.Exceptions_Format = getExceptionFormat(Connection)
            ' Query_Layers gets only the "~" entry; the real layer names travel separately to
            ' featureInfoResponse.
            gfiRequest.Query_Layers.Add("~")
            ' The map extent is looked up by the connection URL in lower case, in the active SRID.
            Dim peticion As New ExtensionPeticion(ConfigLoader.Config.WMSConnections.getBoundingBoxByURL(Connection.Url.ToLower, ConfigLoader.Config.ActSRID, Nothing), ConfigLoader.Config.ActSRID)
            ' SCREENSIZE gives the viewport size in pixels; it becomes the request's image width
            ' and height.
            Dim MapSize = CType(ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable("SCREENSIZE"), Point2d)
            gfiRequest.Height = MapSize.Y
            gfiRequest.Width = MapSize.X
            ' MASTER 7752
            gfiRequest.Feature_Count = 1
            ' FIN MASTER 7752
            gfiRequest.BBox.MinX = peticion.Box.XMin
            gfiRequest.BBox.MinY = peticion.Box.YMin
            gfiRequest.BBox.MaxX = peticion.Box.XMax
            gfiRequest.BBox.MaxY = peticion.Box.YMax
            ' For WMTS maps the tile schema's SRS is reduced to its last segment, e.g.
            ' "urn:ogc:def:crs:EPSG::25830" becomes "EPSG:25830".
            If ConfigLoader.Config.ActMap.GetType Is GetType(OGCMaps.WMTS) Then
                gfiRequest.BBox.SRS = TryCast(ConfigLoader.Config.ActMap, OGCMaps.WMTS).tileSource.Schema.Srs
                gfiRequest.BBox.SRS = "EPSG:" & gfiRequest.BBox.SRS.Substring(gfiRequest.BBox.SRS.LastIndexOf(":") + 1)
            Else
                gfiRequest.BBox.SRS = ConfigLoader.Config.ActMap.SRS
            End If
            ' Map to pixel: with X from 0 to 1000 and a width of 800, a click at X 250 gives (250
            ' - 0) * 0.8 = 200. Y counts down from the top: YMax 500, height 400, click Y 100
            ' gives (500 - 100) * 0.8 = 320.
            gfiRequest.X_Pix = CInt((LocationX - peticion.Box.XMin) * (MapSize.X / (peticion.Box.XMax - peticion.Box.XMin)))
            gfiRequest.Y_Pix = CInt((peticion.Box.YMax - LocationY) * (MapSize.Y / (peticion.Box.YMax - peticion.Box.YMin)))

            ' Lanzamos la identificación
            Dim identificaciones = IdentLayers.Split(","c)
            Dim lstCapas As New List(Of String)
            For f = 0 To identificaciones.Length - 1
                lstCapas.Add(identificaciones(f))
            Next
            Dim infoIdent As New featureInfoResponse(gfiRequest, lstCapas, True)
            ' MASTER 7752
            AddHandler infoIdent.WindowClosed, AddressOf IdentWindowClosed
            AddHandler infoIdent.IdentFinished, AddressOf IdentEnded
            ' FIN MASTER 7752
            lbIdentifying.Visible = True
            chkNewWindow.Enabled = False
            ' The panel and checkbox stay disabled until FinishIdent or CancelIdentification, so
            ' only one query runs at a time.
            pnlAvailableIdentifications.Enabled = False
            identifying = True
            ' MASTER 7752
            Dim thrConsultaIdent As New Threading.Thread(AddressOf infoIdent.DoNewIdent)
            thrConsultaIdent.Start()
            ' FIN MASTER 7752
        Catch ex As Exception
            ' Any failure while building the request, such as missing capabilities data, shows a
            ' generic query error.
            MsgBox(ConfigLoader.Config.Lang.getText4Key("FeatureInfo.ERROR.QueryError"), MsgBoxStyle.Exclamation, ConfigLoader.Config.AppName)
        End Try
    End Sub

#End Region

    Private Sub IdentEnded(ByVal gfIDialog As featureInfoResponse)
        ' Send blocks the calling thread until FinishIdent has run on the UI thread.
        context.Send(AddressOf FinishIdent, gfIDialog)
    End Sub

    Private Sub FinishIdent(ByVal gfIDialog As featureInfoResponse)
        ' CancelIdentification clears this flag, so a result that arrives after a cancel is
        ' not shown, and its window is disposed.
        If identifying Then
            identifying = False
            ' Comprobamos si las identificaciones se han realizado correctamente.
            If gfIDialog.WasOK Then
                ' A successful result is shown as a modeless window, recorded for later closing,
                ' and the timer is started to prompt for the next point.
                gfIDialog.ShowIdentResult()
                ZwSoft.ZwCAD.ApplicationServices.Application.ShowModelessDialog(gfIDialog)
                lstInfoWindows.Add(gfIDialog)
                timRepeat.Enabled = True
            Else
                ' Si ha habido algun error en la peticion
                MsgBox(gfIDialog.StatusMessage, vbOKOnly + vbExclamation, ConfigLoader.Config.AppName)
                gfIDialog.Dispose()
            End If
            lbIdentifying.Visible = False
            pnlAvailableIdentifications.Enabled = True
            chkNewWindow.Enabled = True
        Else
            gfIDialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Repite la identificacion actual
    ''' </summary>
    Private Sub timRepeat_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timRepeat.Tick
        ' Disabled first so each shown result leads to exactly one new prompt.
        timRepeat.Enabled = False
        StartIdentification()
    End Sub

    Private Sub IdentWindowClosed(ByVal sender As featureInfoResponse)
        If lstInfoWindows.Contains(sender) Then
            lstInfoWindows.Remove(sender)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing argument ends identification as the Finish button does. Otherwise the matching
    ''' button is checked after mnuIdentify_Click, and the check starts a query through IdentChange.
    ''' A button that is already checked raises no change and starts nothing.
    ''' </summary>
    Friend Sub ActivateInfo(ByVal identInfo As IdentifyInfo)
        If IsNothing(identInfo) Then
            btFinish_Click(Nothing, Nothing)
        Else
            For Each ctl As Control In pnlAvailableIdentifications.Controls
                If ctl.GetType Is GetType(RadioButton) Then
                    Dim identButton As RadioButton = TryCast(ctl, RadioButton)
                    If identButton.Tag.Equals(identInfo) Then
                        Global.G_Irudia.G_Irudia.MyCommands.myMain.mnuIdentify_Click(Nothing, Nothing)
                        identButton.Checked = True
                    End If

                End If
            Next
        End If
    End Sub

    Private Sub CloseAllInfoWindows()
        ' Walks from the end so entries removed during the loop, as IdentWindowClosed does, do not
        ' shift those still to visit.
        For c As Integer = lstInfoWindows.Count - 1 To 0 Step -1
            Dim window = lstInfoWindows(c)
            window.Close()
        Next
    End Sub

    Private Sub btFinish_Click(sender As Object, e As EventArgs) Handles btFinish.Click
        ' Cancels first so the state is reset and windows are closed before listeners learn the
        ' identification is finished.
        CancelIdentification()
        RaiseEvent IdentificationFinished()
    End Sub

    ''' <summary>
    ''' Resets every piece of state; with nothing active it still closes windows and raises
    ''' IdentificationCancelled.
    ''' </summary>
    Public Sub CancelIdentification()
        If Not IsNothing(currentIdentButton) Then
            currentIdentButton.Checked = False
            currentIdentButton = Nothing
        End If
        identifying = False
        lbConectingService.Visible = False
        lbIdentifying.Visible = False
        chkNewWindow.Enabled = True
        pnlAvailableIdentifications.Enabled = True
        ' Only sent while a prompt is open; otherwise the Escape would reach whatever command the
        ' document is running.
        If gettingPoint Then
            ' Escape ends the pending point prompt in the active document.
            ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(vbEsc, False, True, False)
        End If
        CloseAllInfoWindows()
        RaiseEvent IdentificationCancelled()
    End Sub

    ''' <summary>
    ''' Relabels each button from its IdentifyInfo in the active language, falling back to the ID; a
    ''' button without a Tag gets the "Identifications.onmap" text.
    ''' </summary>
    Private Sub btFinish_TextChanged(sender As Object, e As EventArgs) Handles btFinish.TextChanged
        For Each rb As RadioButton In pnlAvailableIdentifications.Controls
            If Not IsNothing(rb.Tag) Then
                Try
                    rb.Text = TryCast(rb.Tag, IdentifyInfo).IdentNames(ConfigLoader.Config.ActLang)
                Catch ex As Exception
                    rb.Text = TryCast(rb.Tag, IdentifyInfo).ID
                End Try
            Else
                rb.Text = ConfigLoader.Config.Lang.getText4Key("Identifications.onmap")
            End If
        Next
    End Sub
End Class
