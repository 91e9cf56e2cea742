Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace CSTransform

    ''' <summary>
    ''' A point in the coordinate system srs, given as "EPSG:n", "CRS:84" or a bare code.
    ''' Geographic points (4326, CRS:84) are X = longitude, Y = latitude.
    ''' </summary>
    Public Class CSPoint

        ' ED50 / UTM zone 30N with the 7-parameter ED50 to WGS 84 shift for mainland Spain (EPSG:1633,
        ' position vector), so the datum change to ETRS89/WGS 84 is applied.
        Private Const WKT23030 As String = "PROJCS[""ED50 / UTM zone 30N"",GEOGCS[""ED50"",DATUM[""European_Datum_1950"",SPHEROID[""International 1924"",6378388,297],TOWGS84[-131,-100.3,-163.4,-1.244,-0.02,-1.144,9.39]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian"",-3],PARAMETER[""scale_factor"",0.9996],PARAMETER[""false_easting"",500000],PARAMETER[""false_northing"",0],UNIT[""metre"",1]]"

        Private ReadOnly pX, pY As Double
        Private ReadOnly pSRID As Integer

        Public Sub New(x As Double, y As Double, srs As String)
            pX = x
            pY = y
            pSRID = CInt(srs.Substring(srs.LastIndexOf(":") + 1))
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return pX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return pY
            End Get
        End Property

        ''' <summary>The bare code, e.g. 25830; 84 for CRS:84.</summary>
        Public ReadOnly Property SRID As Integer
            Get
                Return pSRID
            End Get
        End Property

        ''' <summary>This point in target ("EPSG:n", "CRS:84" or a bare code), as a new point.</summary>
        Public Function TransformToCS(target As String) As CSPoint
            Dim t As New CSPoint(0, 0, target)
            Dim ct = New CoordinateTransformationFactory().CreateFromCoordinateSystems(CS(pSRID), CS(t.SRID))
            Dim p As Double() = ct.MathTransform.Transform(New Double() {pX, pY})
            Return New CSPoint(p(0), p(1), target)
        End Function

        Private Shared Function CS(srid As Integer) As CoordinateSystem
            Select Case srid
                Case 4326, 84
                    Return GeographicCoordinateSystem.WGS84
                Case 25830
                    ' ETRS89 and WGS 84 agree to well under a metre.
                    Return ProjectedCoordinateSystem.WGS84_UTM(30, True)
                Case 23030
                    Return New CoordinateSystemFactory().CreateFromWkt(WKT23030)
                Case 3857, 900913
                    Return ProjectedCoordinateSystem.WebMercator
            End Select
            Throw New ArgumentException("Unsupported coordinate system: " & srid)
        End Function

    End Class

End Namespace
