' Builds a WMS GetFeatureInfo request URL from an OgcConnection and from public fields that the
' caller fills in first. The server's capabilities version decides between the 1.1-style srs, x
' and y parameters and the 1.3-style crs, i and j. Under 1.3 it also swaps the bounding box axes
' for some geographic codes.
Imports System.Globalization

Public Class getFeatureInfo
    Private pConn As OgcConnector.OgcConnection
    Private operation As String = "GetFeatureInfo"
    Public BBox As OgcConnector.BoundingBox = New OgcConnector.BoundingBox
    Public Query_Layers As New List(Of String)
    Public Width, Height, X_Pix, Y_Pix As Integer
    Public Info_Format, Exceptions_Format As String
    Public Feature_Count As Integer

    Sub New(Connection As OgcConnector.OgcConnection)
        pConn = Connection
    End Sub
    'el bbox debe estar en grados y formato bbox=xmin, ymin, xmax, ymax
    Public Function ToUrlEncodedString() As String

        Dim sSalida As String
        sSalida = pConn.Url
        ' A base URL that already holds a ? gets the request appended with &, otherwise with ?.
        If sSalida.IndexOf("?") > 0 Then
            sSalida = sSalida & "&request=" & operation
        Else
            sSalida = sSalida & "?request=" & operation
        End If
        sSalida = sSalida & "&version=" & pConn.Capabilities.Version
        Dim iMajor, iMinor, iRelease As Integer
        iMajor = 0 : iMinor = 0 : iRelease = 0
        ' The version needs three numeric dot-separated parts. "1.3.0" gives 1, 3 and 0, and fewer
        ' parts throw here.
        Dim sVersion() As String = pConn.Capabilities.Version.Split(New Char() {"."c})
        iMajor = CInt(sVersion(0))
        iMinor = CInt(sVersion(1))
        iRelease = CInt(sVersion(2))

        ' For "1.1.1" the minor number 1 is below 3, so srs is used, while "1.3.0" takes the crs
        ' branch.
        If iMajor <= 1 And iMinor < 3 Then
            sSalida = sSalida & "&srs=" & BBox.SRS
            sSalida = sSalida & "&bbox=" & BBox.ToString
        Else
            'en versiones superiores a la 1.1.1 hay que revisar el orden
            sSalida = sSalida & "&crs=" & BBox.SRS

            ' Under WMS 1.3 these geographic codes list latitude first. With MinX -3, MinY 40,
            ' MaxX -2 and MaxY 41, the box is sent as 40,-3,41,-2, and the invariant culture keeps
            ' dots as the decimal separators.
            If String.Equals(BBox.SRS, "EPSG:4326", StringComparison.InvariantCultureIgnoreCase) Or _
                        String.Equals(BBox.SRS, "EPSG:4269", StringComparison.InvariantCultureIgnoreCase) Or _
                        String.Equals(BBox.SRS, "EPSG:4267", StringComparison.InvariantCultureIgnoreCase) Then
                sSalida = sSalida & "&bbox=" & BBox.MinY.ToString(CultureInfo.InvariantCulture) & "," & BBox.MinX.ToString(CultureInfo.InvariantCulture) & "," & BBox.MaxY.ToString(CultureInfo.InvariantCulture) & "," & BBox.MaxX.ToString(CultureInfo.InvariantCulture)
            Else
                sSalida = sSalida & "&bbox=" & BBox.ToString
            End If
        End If

        sSalida = sSalida & "&width=" & Width
        sSalida = sSalida & "&height=" & Height
        ' The same layer list is sent as both layers and query_layers.
        sSalida = sSalida & "&layers=" & String.Join(",", Query_Layers.ToArray)
        sSalida = sSalida & "&query_layers=" & String.Join(",", Query_Layers.ToArray)
        ' WMS 1.3 names the pixel i and j; earlier versions name it x and y.
        sSalida = sSalida & If(iMajor <= 1 And iMinor < 3, "&x=", "&i=") & X_Pix
        sSalida = sSalida & If(iMajor <= 1 And iMinor < 3, "&y=", "&j=") & Y_Pix
        sSalida = sSalida & "&info_format=" & Info_Format
        sSalida = sSalida & "&feature_count=" & Feature_Count
        sSalida = sSalida & "&exceptions=" & Exceptions_Format


        sSalida = sSalida & "&servicename=" & pConn.Capabilities.Service.Name.Trim
        Return sSalida

    End Function
End Class
