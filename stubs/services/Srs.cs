// Part of the stand-in server for G-Irudia's outside services: approximate conversions between the
// coordinate systems the stand-in services accept (ProjNET; ETRS89 is taken as WGS84, within a metre).
using System;
using System.Collections.Generic;
using ProjNet.CoordinateSystems;
using ProjNet.CoordinateSystems.Transformations;

namespace GIrudiaServices
{
    static class Srs
    {
        const string Ed50Utm30 = "PROJCS[\"ED50 / UTM zone 30N\",GEOGCS[\"ED50\",DATUM[\"European_Datum_1950\",SPHEROID[\"International 1924\",6378388,297],TOWGS84[-87,-98,-121,0,0,0,0]],PRIMEM[\"Greenwich\",0],UNIT[\"degree\",0.0174532925199433]],PROJECTION[\"Transverse_Mercator\"],PARAMETER[\"latitude_of_origin\",0],PARAMETER[\"central_meridian\",-3],PARAMETER[\"scale_factor\",0.9996],PARAMETER[\"false_easting\",500000],PARAMETER[\"false_northing\",0],UNIT[\"metre\",1]]";

        static readonly Dictionary<string, CoordinateSystem> Systems = new Dictionary<string, CoordinateSystem>(StringComparer.OrdinalIgnoreCase)
        {
            { "EPSG:25830", ProjectedCoordinateSystem.WGS84_UTM(30, true) },
            { "EPSG:23030", new CoordinateSystemFactory().CreateFromWkt(Ed50Utm30) },
            { "EPSG:4326", GeographicCoordinateSystem.WGS84 },
            { "CRS:84", GeographicCoordinateSystem.WGS84 },
            { "EPSG:3857", ProjectedCoordinateSystem.WebMercator },
            { "EPSG:900913", ProjectedCoordinateSystem.WebMercator },
        };

        public static bool Known(string srs)
        {
            return Systems.ContainsKey(srs);
        }

        /// <summary>Point converter from one system to another (both names known, x = easting or longitude).</summary>
        public static Func<double, double, double[]> Converter(string from, string to)
        {
            MathTransform mt = new CoordinateTransformationFactory().CreateFromCoordinateSystems(Systems[from], Systems[to]).MathTransform;
            return (x, y) => { var p = mt.Transform(x, y); return new[] { p.x, p.y }; };
        }
    }
}
