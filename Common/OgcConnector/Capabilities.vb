Namespace OgcConnector.Capabilities
    Public Enum OperationName
        GetMap
        GetFeatureInfo
    End Enum

    Public Class Service
        Public Name, Title, Abstract As String
        Public ContactInformation As ContactInformation
    End Class

    Public Class ContactInformation
        Public ContactPersonPrimary As ContactPersonPrimary
        Public ContactAddress As ContactAddress
        Public ContactPosition, ContactVoiceTelephone, ContactFacsimileTelephone, ContactElectronicMailAddress As String
    End Class

    Public Class ContactPersonPrimary
        Public ContactPerson, ContactOrganization As String
    End Class

    Public Class ContactAddress
        Public Address, City, StateOrProvince, PostCode, Country As String
    End Class

    Public Class Capability
        Public Request As New Request
        Public ExceptionFormats As New List(Of String)
        ''' <summary>The root layer; the service's layers are its Layers.</summary>
        Public Layer As Layer
    End Class

    Public Class Request
        ''' <summary>The operations this program uses, when the service offers them.</summary>
        Public Operations As New Dictionary(Of OperationName, Operation)
    End Class

    Public Class Operation
        Public Formats As New List(Of String)
    End Class

    Public Class Layer
        Public Name, Title As String
        Public Queryable As Boolean
        ''' <summary>The layer's first style, Nothing when it lists none.</summary>
        Public Style As Style
        Public Layers As New List(Of Layer)
        ''' <summary>The layer's own SRS (1.1.1) or CRS (1.3.0) codes, e.g. "EPSG:25830".</summary>
        Public SRS As New List(Of String)
        ''' <summary>
        ''' The layer's own boxes, x first; its geographic box (LatLonBoundingBox or
        ''' EX_GeographicBoundingBox) is among them with SRS "CRS:84".
        ''' </summary>
        Public BoundingBoxes As New List(Of BoundingBox)
    End Class

    Public Class Style
        Public Name As String
        Public LegendUrl As LegendUrl
    End Class

    Public Class LegendUrl
        Public OnlineResource As String
    End Class
End Namespace
