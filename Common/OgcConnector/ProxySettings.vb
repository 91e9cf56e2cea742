Imports System.IO
Imports System.Net

Namespace OgcConnector
    ''' <summary>
    ''' Proxy for one service's requests. A connection made with Nothing, or with Enable = False,
    ''' goes direct.
    ''' </summary>
    Public Class ProxySettings
        Public Enable As Boolean
        Public Server As String
        Public Port As String
        Public User As String
        Public Pass As String
        ''' <summary>";"-separated regular expressions of the hosts reached without the proxy.</summary>
        Public BypassList As String = ""

        ''' <summary>
        ''' Downloads url &amp; "SERVICE=&lt;service&gt;&amp;REQUEST=GetCapabilities" as an XML document. A DOCTYPE
        ''' (usual in WMS 1.1.1) is skipped, not fetched. Throws when the service cannot be reached or read.
        ''' </summary>
        Friend Shared Function LoadCapabilities(url As String, service As String, proxy As ProxySettings) As XDocument
            Using client As New WebClient
                client.Proxy = Nothing
                If proxy IsNot Nothing AndAlso proxy.Enable Then
                    Dim address As String = proxy.Server & If(String.IsNullOrEmpty(proxy.Port), "", ":" & proxy.Port)
                    Dim bypass() As String = If(proxy.BypassList, "").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                    client.Proxy = New WebProxy(address, True, bypass)
                    If Not String.IsNullOrEmpty(proxy.User) Then client.Proxy.Credentials = New NetworkCredential(proxy.User, proxy.Pass)
                End If
                Dim data() As Byte = client.DownloadData(AddQuery(url, "SERVICE=" & service & "&REQUEST=GetCapabilities"))
                Using reader = XmlReader.Create(New MemoryStream(data), New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore})
                    Return XDocument.Load(reader)
                End Using
            End Using
        End Function

        ''' <summary>Appends a query to a base URL that may already hold one ("...?" or "...?a=b").</summary>
        Friend Shared Function AddQuery(url As String, query As String) As String
            If url.IndexOf("?") < 0 Then Return url & "?" & query
            If url.EndsWith("?") OrElse url.EndsWith("&") Then Return url & query
            Return url & "&" & query
        End Function
    End Class
End Namespace
