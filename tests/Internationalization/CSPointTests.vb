Imports CSTransform

''' <summary>
''' Each test starts a CSPoint in one reference system and checks TransformToCS against the values
''' below; the target can be given as "EPSG:n", a bare number string, an Integer or "CRS:84", and
''' SRID holds the numeric code of the result.
''' </summary>
Public Class CSPointTests

    ' Reference values from PROJ (cs2cs) for lon -3.7, lat 40.4 (Madrid); for ED50 PROJ picks
    ' EPSG:1633 (ED50 to WGS 84 (28), mainland Spain).
    Const MadX25830 = 440598.079, MadY25830 = 4472390.031
    Const MadX23030 = 440707.182, MadY23030 = 4472597.435

    <Fact>
    Public Sub CentralMeridianOnTheEquatorIsTheFalseOrigin()
        ' EPSG:25830 is UTM zone 30 north, whose central meridian is 3° west, so this point must
        ' land on the false easting 500000 and northing 0.
        Dim p = New CSPoint(-3, 0, "EPSG:4326").TransformToCS("EPSG:25830")
        Assert.Equal(500000, p.X, 3)
        Assert.Equal(0, p.Y, 3)
        Assert.Equal(25830, p.SRID)
    End Sub

    <Fact>
    Public Sub GeographicIsLongitudeFirstAndRoundTrips()
        Dim geo = New CSPoint(MadX25830, MadY25830, "25830").TransformToCS(4326)
        Assert.Equal(-3.7, geo.X, 6)
        Assert.Equal(40.4, geo.Y, 6)
        Dim back = New CSPoint(geo.X, geo.Y, "CRS:84").TransformToCS("EPSG:25830")
        Assert.Equal(MadX25830, back.X, 2)
        Assert.Equal(MadY25830, back.Y, 2)
    End Sub

    <Fact>
    Public Sub ED50AppliesTheDatumShift()
        Dim ed50 = New CSPoint(-3.7, 40.4, "EPSG:4326").TransformToCS("EPSG:23030")
        Assert.Equal(MadX23030, ed50.X, 1)
        Assert.Equal(MadY23030, ed50.Y, 1)
        ' The same place is about 109 m east and 207 m north in ED50 coordinates.
        Dim shifted = New CSPoint(MadX25830, MadY25830, "EPSG:25830").TransformToCS("23030")
        Assert.InRange(shifted.X - MadX25830, 108.6, 109.6)
        Assert.InRange(shifted.Y - MadY25830, 206.9, 207.9)
        Dim back = shifted.TransformToCS("EPSG:25830")
        Assert.Equal(MadX25830, back.X, 2)
    End Sub

    <Fact>
    Public Sub GoogleMercator()
        ' 900913 and 3857 name the same spherical Mercator projection, so the round trip through
        ' 3857 must give back latitude 40.4; SRID still reports the code that was asked for.
        Dim p = New CSPoint(-3.7, 40.4, "EPSG:4326").TransformToCS("EPSG:900913")
        Assert.Equal(-411882.116, p.X, 2)
        Assert.Equal(4924240.587, p.Y, 2)
        Assert.Equal(900913, p.SRID)
        Assert.Equal(40.4, p.TransformToCS("EPSG:3857").TransformToCS("4326").Y, 6)
    End Sub

End Class
