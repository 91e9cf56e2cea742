' Runs a map-server feature query and shows the answer in this dialog. XML answers become one data
' grid per layer, and any other format is saved to a temporary file and shown in the browser
' control. The caller builds the form with the query, the layer names and a proxy flag, and then
' calls DoNewIdent. It waits for IdentFinished, checks WasOK and StatusMessage, and only then
' calls ShowIdentResult. The temporary file is deleted after the browser loads it or when the form
' closes, and closing the form raises WindowClosed.
#Region "Imports block"
Imports System.IO
Imports System.Net
Imports System.Xml
Imports OGCMaps
Imports ConfigLoader
#End Region

Public Class featureInfoResponse
    ''' <summary>
    ''' Raised from FormClosed, after any temporary file has been removed.
    ''' </summary>
    Public Event WindowClosed(ByVal sender As featureInfoResponse)
    Public Event IdentFinished(ByVal sender As featureInfoResponse)
    ''' <summary>
    ''' Holds one table per layer that returned at least one feature, in the order the layers were
    ''' queried.
    ''' </summary>
    Private DSInfo As New DataSet
    Private TableTitles() As String
    Private pgFI As getFeatureInfo
    ''' <summary>
    ''' Each name replaces the "~" placeholder in the request string.
    ''' </summary>
    Private pLayers As List(Of String)
    Private pUseProxy As Boolean
    Public StatusMessage As String = ""
    Public WasOK As Boolean = False

    ''' <summary>
    ''' Starts without an extension; it gets one only after a successful non-XML download.
    ''' </summary>
    Private OutputFile As String
    Private Info_Format As String

#Region "Accepta o cancela"
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region
#Region "Nova consulta"
    ''' <summary>
    ''' realiza una consulta getFeatureInfo en el servidor indicado 
    ''' </summary>
    ''' <param name="gFI">Objeto getFeatureInfo</param>
    ''' <param name="Layers">veta de capas incluídas en la consulta </param>
    ''' <param name="UseProxy">indica si se debe o no utilizar proxy</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal gFI As getFeatureInfo, ByVal Layers As List(Of String), ByVal UseProxy As Boolean)
        MyBase.New()
        Me.InitializeComponent()
        Me.Text = Config.Lang.getText4Key("FeatureInfo")
        Config.Lang.setTexts(Me, Nothing)
        pgFI = gFI
        pLayers = Layers
        pUseProxy = UseProxy
    End Sub

    ''' <summary>
    ''' Runs the query, sets WasOK and StatusMessage, and raises IdentFinished on every path that
    ''' returns.
    ''' </summary>
    Public Sub DoNewIdent()
        ' The string carries a "~" placeholder. The XML branch fills it with one layer per
        ' request; the other branch fills it with all the layers joined, so {"roads","rivers"}
        ' becomes "roads,rivers".
        Dim RequestString As String = pgFI.ToUrlEncodedString
        OutputFile = Config.TempPath & "gfi" & Guid.NewGuid.ToString
        Info_Format = pgFI.Info_Format
        If pgFI.Info_Format = "text/xml" Then 'Devuelve información alfanumérica
            Dim i As Integer
            For i = 0 To (pLayers.Count - 1)
                Dim req As WebRequest = WebRequest.Create(RequestString.Replace("~", pLayers(i)))
                ' A proxy is used only when both the global setting and the caller's flag are set.
                If Config.UseProxy And pUseProxy Then
                    ' An empty bypass list takes the two-argument constructor, so no empty bypass
                    ' entry is passed.
                    If Config.Services.getProxyBypassList <> "" Then
                        req.Proxy = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True, Config.Services.getProxyBypassList.Split(";")) 'protegido 
                    Else
                        req.Proxy = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True) 'protegido 
                    End If
                    req.Proxy.Credentials = New NetworkCredential(Config.ProxyUser, Config.ProxyPwd) 'protegido 
                End If
                ' This setting is process-wide, so it also applies to every later connection the
                ' application opens.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 Or System.Net.SecurityProtocolType.Tls11
                Dim resp As HttpWebResponse = DirectCast(req.GetResponse, HttpWebResponse)
                ' Only the media type is compared, so "text/xml; charset=UTF-8" passes. A mismatch
                ' ends the whole query and skips the remaining layers.
                If resp.ContentType.ToLower.Split(";"c)(0).Trim <> "text/xml" Then
                    'Salir, el mensaje informa que el servidor nos envía una imagen
                    resp.Close()
                    StatusMessage = Config.Lang.getText4Key("FeatureInfo.ERROR.QueryError")
                    WasOK = False
                    RaiseEvent IdentFinished(Me)
                    Exit Sub
                End If
                Dim sr As New StreamReader(resp.GetResponseStream)
                Dim xmlDoc As New XmlDocument
                ' With no resolver, external DTDs and entities in the reply are not fetched.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(sr)
                ' Frees the connection for the next request (at most two per host stay open).
                resp.Close()
                ' The document's last top-level node is taken as the root element, because an XML
                ' declaration or comments can come before it.
                If xmlDoc.ChildNodes(xmlDoc.ChildNodes.Count - 1).Name.ToLower = "serviceexceptionreport" Then
                    'Salir, el mensaje informa que el servidor nos envía un error
                    StatusMessage = Config.Lang.getText4Key("FeatureInfo.ERROR.QueryError")
                    WasOK = False
                    RaiseEvent IdentFinished(Me)
                    Exit Sub
                End If
                ' A root element with no children is a layer with no hits, so it adds neither a
                ' table nor a title.
                If xmlDoc.ChildNodes(xmlDoc.ChildNodes.Count - 1).ChildNodes.Count > 0 Then

                    ' TableTitles is grown before the table is added, so TableTitles(k) stays the
                    ' title of DSInfo.Tables(k). It follows the tables, not pLayers.
                    ReDim Preserve TableTitles(DSInfo.Tables.Count)
                    TableTitles(DSInfo.Tables.Count) = If(TypeOf Config.ActMap Is WMS, CType(Config.ActMap, WMS).Layers.GetTitle4LayerName(pLayers(i)), pLayers(i))
                    ' Columns come from the attributes of the first feature only; later rows are
                    ' filled by position against them.
                    Dim layerTable As DataTable = createDataTable(xmlDoc.ChildNodes(xmlDoc.ChildNodes.Count - 1).ChildNodes(0))
                    Dim j As Integer
                    For j = 0 To xmlDoc.ChildNodes(xmlDoc.ChildNodes.Count - 1).ChildNodes.Count - 1
                        addTableRow(xmlDoc.ChildNodes(xmlDoc.ChildNodes.Count - 1).ChildNodes(j), layerTable)
                    Next
                    DSInfo.Tables.Add(layerTable)
                End If
            Next
            ' Layers can all answer correctly and still yield no table, which is reported as no
            ' results rather than as an error.
            If DSInfo.Tables.Count = 0 Then
                StatusMessage = Config.Lang.getText4Key("FeatureInfo.NoResults")
                WasOK = False
            Else
                WasOK = True
            End If
        Else 'devuelve imagen, otro tipo de formato
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 Or System.Net.SecurityProtocolType.Tls11
            Dim webClient As WebClient = New System.Net.WebClient()
            If Config.UseProxy And pUseProxy Then
                ' RemoveEmptyEntries turns an empty bypass list into an empty array.
                webClient.Proxy = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True, Config.Services.getProxyBypassList.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)) 'no protegido
                webClient.Proxy.Credentials = New NetworkCredential(Config.ProxyUser, Config.ProxyPwd)   'no protegido
            End If
            Dim newExtension As String
            ' HttpWebRequest is tried first. WebClient is used only if that attempt left no file
            ' at OutputFile.
            Try
                Dim req As HttpWebRequest
                'intentamos con el HttpWebRequest
                newExtension = String.Empty
                Try
                    req = DirectCast(WebRequest.Create(New Uri(RequestString.Replace("~", String.Join(",", pLayers.ToArray())))), HttpWebRequest)
                    If Config.UseProxy And pUseProxy Then
                        req.Proxy = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True, Config.Services.getProxyBypassList.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)) 'no protegido
                        req.Proxy.Credentials = New NetworkCredential(Config.ProxyUser, Config.ProxyPwd)   'no protegido
                    End If
                    Dim response As WebResponse = req.GetResponse()
                    Dim input As Stream = response.GetResponseStream()
                    Dim output As New FileStream(OutputFile, FileMode.Create)
                    ' The reply is copied in 256-byte chunks until Read returns 0.
                    Dim buffer As Byte() = New Byte(255) {}
                    Dim n As Integer = input.Read(buffer, 0, buffer.Length)
                    While (n > 0)
                        output.Write(buffer, 0, n)
                        n = input.Read(buffer, 0, buffer.Length)
                    End While
                    output.Close()
                    output.Dispose()
                    ' The extension is the media subtype, so "image/png" gives "png" and
                    ' "text/html; charset=utf-8" gives "html".
                    newExtension = response.ContentType.Split(";")(0).Split("/")(1)
                    input.Close()
                    input.Dispose()
                    response.Close()
                Catch
                    'no funciona el HttpWebRequest!!!
                End Try
                If Not IO.File.Exists(OutputFile) Then
                    webClient.DownloadFile(RequestString.Replace("~", String.Join(",", pLayers.ToArray())), OutputFile)
                    newExtension = webClient.ResponseHeaders("content-type").Split(";")(0).Split("/")(1)
                End If
                If IO.File.Exists(OutputFile) Then
                    ' A zero-length file counts as no results. It keeps its extensionless name,
                    ' which FormClosed still deletes.
                    If (New FileInfo(OutputFile)).Length > 0 Then
                        ' Rename is the Visual Basic runtime file rename.
                        Rename(OutputFile, OutputFile & "." & newExtension)
                    Else
                        StatusMessage = Config.Lang.getText4Key("FeatureInfo.NoResults")
                        WasOK = False
                        RaiseEvent IdentFinished(Me)
                        Exit Sub
                    End If
                Else
                    StatusMessage = Config.Lang.getText4Key("FeatureInfo.NoResults")
                    WasOK = False
                    RaiseEvent IdentFinished(Me)
                    Exit Sub
                End If
                ' OutputFile must follow the renamed file so the browser and FormClosed find it.
                OutputFile &= "." & newExtension
                WasOK = True
            Catch ex As Exception
                StatusMessage = ex.Message
                WasOK = False
            End Try
            webClient.Dispose()
        End If
        RaiseEvent IdentFinished(Me)
    End Sub
#End Region
#Region "Muestra de los resultados"
    ''' <summary>
    ''' Expects a successful DoNewIdent. The XML branch reads DSInfo.Tables(0) and TableTitles(0),
    ''' so at least one table must exist.
    ''' </summary>
    Public Sub ShowIdentResult()
        If pgFI.Info_Format = "text/xml" Then 'Devuelve información alfanumérica
            gbInfo.Visible = True
            dgInfo.DataSource = DSInfo
            dgInfo.DataMember = DSInfo.Tables(0).TableName
            ' The two labels act as a 1-based page counter and page total for the table being
            ' shown.
            lbAct.Text = 1
            lbTot.Text = DSInfo.Tables.Count
            tbTableName.Text = TableTitles(CInt(lbAct.Text) - 1)
            ReviewActives()
        Else 'devuelve imagen
            wb.Visible = True
            wb.Navigate(OutputFile)
        End If
    End Sub
    Private Sub wb_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wb.DocumentCompleted
        ' Once the browser has loaded the local file it is deleted, so FormClosed later finds
        ' nothing to remove.
        If IO.File.Exists(wb.Url.LocalPath) Then
            IO.File.Delete(wb.Url.LocalPath)
        End If
    End Sub

    ''' <summary>
    ''' Makes one untyped column for each visible attribute, named by translatefield, in attribute
    ''' order.
    ''' </summary>
    Private Function createDataTable(ByVal node As XmlNode) As DataTable
        Dim dt As New DataTable
        Dim i As Integer
        For i = 0 To node.Attributes.Count - 1
            If Not isHiddenField(node.Attributes(i).Name) Then
                dt.Columns.Add(translatefield(node.Attributes(i).Name))
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Values go in attribute order, skipping hidden fields, so they line up by position with the
    ''' columns made by createDataTable.
    ''' </summary>
    Private Sub addTableRow(ByVal node As XmlNode, ByVal table As DataTable)
        Dim rowValues(table.Columns.Count - 1) As String
        Dim j As Integer = 0
        Dim i As Integer
        For i = 0 To node.Attributes.Count - 1
            If Not isHiddenField(node.Attributes(i).Name) Then
                rowValues(j) = node.Attributes(i).Value
                j += 1
            End If
        Next
        table.Rows.Add(rowValues)
    End Sub

    ''' <summary>
    ''' The name is lowercased before the lookup, so the configured names must be lowercase to
    ''' match. With no hidden-field configuration, every field is shown.
    ''' </summary>
    Private Function isHiddenField(ByVal fieldname As String) As Boolean
        If Not IsNothing(Config.hiddenfields) Then
            If Config.hiddenfields.SelectNodes("./field[@name='" & fieldname.ToLower & "']").Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A label is used only when there is exactly one entry for the field and exactly one name for
    ''' the active language. In every other case the raw attribute name is kept.
    ''' </summary>
    Private Function translatefield(ByVal fieldname As String) As String
        If Not IsNothing(Config.renamedfields) Then
            Dim fieldNodes As XmlNodeList = Config.renamedfields.SelectNodes("./field[@name='" & fieldname.ToLower & "']")
            If fieldNodes.Count = 1 Then
                Dim nameNodes As XmlNodeList = fieldNodes(0).SelectNodes("./name[@lang='" & Config.ActLang & "']")
                If nameNodes.Count = 1 Then Return nameNodes(0).InnerText
            End If
        End If
        Return fieldname
    End Function

    Private Sub btPrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btPrev.Click
        ' The label text is converted to a number and back. ReviewActives disables this button on
        ' page 1, so the page does not fall below 1.
        lbAct.Text -= 1
        dgInfo.DataMember = DSInfo.Tables(CInt(lbAct.Text) - 1).TableName
        tbTableName.Text = TableTitles(CInt(lbAct.Text) - 1)
        ReviewActives()
    End Sub

    Private Sub btNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btNext.Click
        ' ReviewActives disables this button on the last page, so the table index stays within
        ' DSInfo.
        lbAct.Text += 1
        dgInfo.DataMember = DSInfo.Tables(CInt(lbAct.Text) - 1).TableName
        tbTableName.Text = TableTitles(CInt(lbAct.Text) - 1)
        ReviewActives()
    End Sub

    ''' <summary>
    ''' With 3 tables on page 1, only Next is enabled; on page 2 both are; on page 3 only Previous
    ''' is.
    ''' </summary>
    Private Sub ReviewActives()
        btPrev.Enabled = False
        btNext.Enabled = False
        If CInt(lbAct.Text) > 1 Then btPrev.Enabled = True
        If CInt(lbAct.Text) < CInt(lbTot.Text) Then btNext.Enabled = True
    End Sub
#End Region
#Region "Persistencia de los ficheros"
    Private Sub featureInfoResponse_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' After an XML query OutputFile names a file that was never created, so the existence
        ' check skips it.
        If Not String.IsNullOrEmpty(OutputFile) Then
            If IO.File.Exists(OutputFile) Then
                ' A failed delete is ignored so that closing still raises WindowClosed.
                Try
                    IO.File.Delete(OutputFile)
                Catch ex As Exception
                End Try
            End If
        End If
        RaiseEvent WindowClosed(Me)
    End Sub
#End Region

End Class
