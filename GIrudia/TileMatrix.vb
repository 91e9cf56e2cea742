' Works out a tile grid for a map extent and finds the tiles that cover a requested box. Callers
' set the public extent, scale and tile size fields, then call Calculate, which stores the tile
' spans in ground units and sizes the matrix. getTilesForMap then reads those spans and sizes, and
' uses getTileCoordinates to turn each column and row into bounds.
Imports System.Math

Public Class TileMatrix
    ''' <summary>
    ''' Pixel size in metres, used to turn the eScale denominator into ground units per pixel.
    ''' </summary>
    Private Const TamanioPixel As Double = 0.00028
    Private tileSpanX As Double
    Private tileSpanY As Double

    Public eScale As Long = 0
    Public TopLeftPointX As Double = 0
    Public TopLeftPointY As Double = 0
    Public BottomRightPointX As Double = 0
    Public BottomRightPointY As Double = 0
    Public TileWidth As Integer = 256
    Public TileHeight As Integer = 256
    Public MatrixWidth As Integer = -1
    Public MatrixHeight As Integer = -1

    Private pEPSG As Integer = 23030


    Private Function metersPerUnit(UnitName As String)
        Select Case UnitName.ToLower
            Case "metre", "meter"
                Return 1
            Case "foot"
                Return 0.3048
            Case "ussurveyfoot"
                Return 0.304800609601219
            Case "nauticalmile"
                Return 1852
            Case "clarkesfoot"
                Return 0.3047972654
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' The code is stored as an Integer and compared as text by the EndsWith checks.
    ''' </summary>
    Property EPSG As String
        Get
            Return pEPSG
        End Get
        Set(value As String)
            pEPSG = value
        End Set
    End Property

    Private Function metersPerUnitX() As Double
        Return metersPerUnitY()
    End Function

    ''' <summary>
    ''' Projected codes 23030 and 25830 count as metres. Other codes take the distance in metres
    ''' down the left edge and divide it by the Y span. A 44 to 36 latitude span gives 890416 m over
    ''' 8 units, which is 111302 metres per unit. Equal top and bottom Y divide by zero.
    ''' </summary>
    Private Function metersPerUnitY() As Double
        'Tamaño en metros de un pixel en el eje Y

        If EPSG.EndsWith("23030") Or EPSG.EndsWith("25830") Then
            Return metersPerUnit("meter")

        Else
            Dim dist As Double
            dist = distancia(TopLeftPointX, TopLeftPointY, TopLeftPointX, BottomRightPointY)
            'grados grados /piexeles -->grados/pixel
            'pixeles/grados==pixeles*metros/grados
            Return dist / Math.Abs((BottomRightPointY - TopLeftPointY))
        End If
    End Function

    ''' <summary>
    ''' Spherical law of cosines: the central angle in degrees times 111302 metres per degree.
    ''' </summary>
    Private Function distancia(ByVal lon1 As Double, ByVal lat1 As Double, ByVal lon2 As Double, ByVal lat2 As Double) As Double
        Dim degToRad As Double = 0.01745329
        Dim radToDeg As Double = 57.29577951
        Dim dlon As Double = (lon1 - lon2)
        Dim distance As Double = Math.Acos(Math.Sin(lat1 * degToRad) * Math.Sin(lat2 * degToRad) + Math.Cos(lat1 * degToRad) * Math.Cos(lat2 * degToRad) * Math.Cos(dlon * degToRad)) * radToDeg * 111.302 * 1000
        Return distance
    End Function

    ''' <summary>
    ''' Example: eScale 1000 with 256-pixel tiles in metres gives 256*1000*0.00028 = 71.68 units per
    ''' tile.
    ''' </summary>
    Sub Calculate()
        tileSpanX = TileWidth * (eScale * TamanioPixel / metersPerUnitX())
        tileSpanY = TileHeight * (eScale * TamanioPixel / metersPerUnitY())

        Dim matrixW As Double = (BottomRightPointX - TopLeftPointX) / tileSpanX
        Dim matrixH As Double = (TopLeftPointY - BottomRightPointY) / tileSpanY

        ' For a positive ratio, Fix equals Round when the fraction is below one half or exactly
        ' 2.5-style, so the count becomes Fix+1. Otherwise Round already gives Fix+1. Both 10.0
        ' and 10.7 give 11.
        If Fix(matrixW) = Round(matrixW) Then matrixW = Fix(matrixW) + 1
        If Fix(matrixH) = Round(matrixH) Then matrixH = Fix(matrixH) + 1

        MatrixWidth = Round(matrixW)
        MatrixHeight = Round(matrixH)
    End Sub

    Function getTilesForMap(XMin As Double, YMin As Double, _
                            XMax As Double, YMax As Double) As Tile()
        Dim tiles As Collection
        tiles = New Collection()

        ' Fix truncates each offset to a tile index, so both ends of each range are inclusive.
        ' With TopLeftPointX 0 and span 71.68, XMin 100 and XMax 300 give columns 1 through 4.
        Dim initCol As Double = (XMin - TopLeftPointX) / tileSpanX
        Dim finCol As Double = (XMax - TopLeftPointX) / tileSpanX
        initCol = Fix(initCol)
        finCol = Fix(finCol)

        ' Rows are counted down from the top edge, so YMax gives the first row.
        Dim initRow As Double = (TopLeftPointY - YMax) / tileSpanY
        Dim finRow As Double = (TopLeftPointY - YMin) / tileSpanY
        initRow = Fix(initRow)
        finRow = Fix(finRow)


        Dim i As Long, j As Long, XMin2 As Double, YMin2 As Double
        Dim XMax2 As Double, YMax2 As Double
        Dim tile As Tile

        For i = initCol To finCol
            For j = initRow To finRow
                tile = New Tile()
                With tile
                    .TileCol = i
                    .TileRow = j
                    .TileHeight = TileHeight
                    .TileWidth = TileWidth
                    .TileScale = eScale
                    ' A tile outside the matrix has no bounds and is left out.
                    If getTileCoordinates(.TileCol, .TileRow, XMin2, YMin2, XMax2, YMax2) <> "" Then Continue For
                    .XMin = XMin2
                    .XMax = XMax2
                    .YMin = YMin2
                    .YMax = YMax2
                End With

                tiles.Add(tile)
            Next
        Next

        ' Collection indexes start at 1, hence i + 1. An empty collection gives an empty array.
        Dim tilesResp(0 To tiles.Count - 1) As Tile
        For i = 0 To tiles.Count - 1
            tilesResp(i) = tiles(i + 1)
        Next

        tiles = Nothing
        tile = Nothing

        Return tilesResp
    End Function

    ''' <summary>
    ''' Returns an empty string with the bounds filled in, or "E1" when the index is outside the
    ''' matrix. Row 0 is the top row.
    ''' </summary>
    Private Function getTileCoordinates(TileCol As Integer, TileRow As Integer, _
                                               ByRef XMin As Double, ByRef YMin As Double, _
                                               ByRef XMax As Double, ByRef YMax As Double) As String
        If ((TileCol >= 0 And TileCol < Me.MatrixWidth) And
            (TileRow >= 0 And TileRow < Me.MatrixHeight)) Then
            XMin = Me.TopLeftPointX + (TileCol * Me.tileSpanX)
            YMax = Me.TopLeftPointY - (TileRow * Me.tileSpanY)
            XMax = XMin + Me.tileSpanX
            YMin = YMax - Me.tileSpanY

            Return ""
        Else
            Return "E1"
        End If
    End Function

End Class
