Imports ConfigLoader

Namespace OGCMaps
    ''' <summary>The kind of a service.</summary>
    Public Enum MapType
        WMS = 0
        WMTS = 1
        TMS = 2
    End Enum

    ''' <summary>How a WMS map is requested: by tiles, or as one image of the whole view.</summary>
    Public Enum MapMode
        Tiled = 0
        Full = 1
    End Enum

    ''' <summary>The services of the settings file, in file order; Item is 1-based.</summary>
    Public Class ServiceCollection
        Private ReadOnly list As New List(Of Service)

        Friend Sub New(services As XElement)
            For Each s As XElement In services.<service>
                list.Add(New Service(s))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public ReadOnly Property Item(i As Integer) As Service
            Get
                Return list(i - 1)
            End Get
        End Property

        Public Function ItemById(id As Integer) As Service
            Return list.Find(Function(s) s.id = id)
        End Function

        Public Function ItemByURL(url As String) As Service
            Return list.Find(Function(s) s.URL.ToLower = url.ToLower)
        End Function

        ''' <summary>Adds a service without maps; type is "WMS", "WMTS" or "TMS". Returns its id.</summary>
        Public Function Add(title As String, abstract As String, url As String, type As String, version As String) As Integer
            Dim id As Integer = If(list.Count = 0, 1, list.Max(Function(s) s.id) + 1)
            list.Add(New Service(<service id=<%= id %> type=<%= type %> url=<%= url %> name=<%= title %>
                                     abstract=<%= abstract %> version=<%= version %> useProxy="False"/>))
            Return id
        End Function

        ''' <summary>Writes every service and its maps to the settings file.</summary>
        Public Sub Save()
            Config.SaveElements(<services><%= list.Select(Function(s) s.ToXml()) %></services>)
        End Sub

        ''' <summary>The hosts of the services that do not use the proxy, joined by ";".</summary>
        Public Function getProxyBypassList() As String
            Return String.Join(";", list.Where(Function(s) Not s.UseProxy).Select(Function(s) s.URL.Split("/"c)(2)).Distinct())
        End Function

        ''' <summary>One row per map of every service: "name" and "id" ("mapId@serviceId").</summary>
        Public Function getAllMapsAsDataSet() As DataSet
            Dim t As New DataTable
            t.Columns.Add("name")
            t.Columns.Add("id")
            For Each s As Service In list
                For Each m As IMap In s.Maps.Items
                    t.Rows.Add(m.Name, m.ID & "@" & s.id)
                Next
            Next
            Dim ds As New DataSet
            ds.Tables.Add(t)
            Return ds
        End Function
    End Class

    Public Class Service
        Public ReadOnly Property id As Integer
        Public ReadOnly Property Type As MapType
        ''' <summary>The base URL; for TMS the tile template with {z}, {x} and {y}.</summary>
        Public ReadOnly Property URL As String
        Public Property UseProxy As Boolean
        Public ReadOnly Property Name As String
        Public ReadOnly Property Abstract As String
        Public ReadOnly Property Version As String
        Public ReadOnly Property Maps As MapCollection

        Friend Sub New(e As XElement)
            id = CInt(e.@id)
            Type = CType([Enum].Parse(GetType(MapType), e.@type, True), MapType)
            URL = e.@url
            UseProxy = CBool(e.@useProxy)
            Name = e.@name
            Abstract = e.@abstract
            Version = e.@version
            Select Case Type
                Case MapType.WMS : Maps = New WMSMaps(Me)
                Case MapType.WMTS : Maps = New WMTSMaps(Me)
                Case Else : Maps = New MapCollection(Me)
            End Select
            For Each m As XElement In e.<map>
                Select Case Type
                    Case MapType.WMS : Maps.Items.Add(New WMS(m, Me))
                    Case MapType.WMTS : Maps.Items.Add(New WMTS(m, Me))
                    Case Else : Maps.Items.Add(New TMS(m, Me))
                End Select
            Next
        End Sub

        Friend Function ToXml() As XElement
            Return <service id=<%= id %> type=<%= {"WMS", "WMTS", "TMS"}(Type) %> url=<%= URL %> name=<%= Name %>
                       abstract=<%= Abstract %> version=<%= Version %> useProxy=<%= UseProxy %>>
                       <%= Maps.Items.Select(Function(m) m.ToXml()) %>
                   </service>
        End Function
    End Class
End Namespace
