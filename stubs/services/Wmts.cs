// Part of the stand-in server for G-Irudia's outside services: WMTS 1.0.0 (KVP GetCapabilities and
// GetTile, REST tiles /wmts/{TileMatrixSet}/{TileMatrix}/{TileRow}/{TileCol}.png) and XYZ tiles
// /tms/{z}/{x}/{y}.png in EPSG:3857; each tile drawn from its own extent.
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace GIrudiaServices
{
    /// <summary>
    /// Answers WMTS 1.0.0 requests for one layer, grid, in one tile matrix set of ten levels, and
    /// also serves XYZ mercator tiles, by turning each tile's level, row and column into a map
    /// extent and passing it to Map.Draw. KVP and REST tile requests both go through Tile, which
    /// checks the set, then the level, then the row and column range, then the format, and replies
    /// with an OWS exception report at the first failure. Res starts at 2048 m per pixel and halves
    /// at each level, and Cols and Rows count the 256-pixel tiles that reach Wms.Spain from the
    /// corner (0, 5000000).
    /// </summary>
    static class Wmts
    {
        const string MatrixSet = "UTM25830";
        const double Left = 0, Top = 5000000;
        const int Levels = 10;
        const double Mercator = 20037508.342789;
        static readonly string[] Formats = { "image/png", "image/jpeg" };

        /// <summary>Metres per pixel of a level: 2048 at level 0, halved at each level.</summary>
        static double Res(int z)
        {
            return 2048 / Math.Pow(2, z);
        }

        /// <summary>Columns and rows of a level: the tiles that reach the layers' box from the top-left corner.</summary>
        static int Cols(int z)
        {
            return (int)Math.Ceiling((Wms.Spain[2] - Left) / (256 * Res(z)));
        }

        static int Rows(int z)
        {
            return (int)Math.Ceiling((Top - Wms.Spain[1]) / (256 * Res(z)));
        }

        static Answer Error(int status, string code, string text)
        {
            XNamespace ows = "http://www.opengis.net/ows/1.1";
            var report = new XElement(ows + "ExceptionReport", new XAttribute(XNamespace.Xmlns + "ows", ows), new XAttribute("version", "1.1.0"),
                new XElement(ows + "Exception", new XAttribute("exceptionCode", code), new XElement(ows + "ExceptionText", text)));
            return new Answer(status, "text/xml", report.ToString());
        }

        public static Answer Kvp(NameValueCollection q, string url)
        {
            switch ((q["REQUEST"] ?? "").ToLowerInvariant()) {
                case "getcapabilities": return Capabilities(url);
                case "gettile":
                    if (q["LAYER"] != "grid") return Error(400, "InvalidParameterValue", "Unknown LAYER: " + q["LAYER"]);
                    // Only LAYER, TILEMATRIXSET, TILEMATRIX, TILEROW, TILECOL and FORMAT are read
                    // here, so a missing or wrong SERVICE, VERSION or STYLE still gets a tile,
                    // whereas WMTS 1.0.0 makes all three mandatory in GetTile.
                    return Tile(q["TILEMATRIXSET"], q["TILEMATRIX"], q["TILEROW"], q["TILECOL"], q["FORMAT"]);
                default: return Error(400, "OperationNotSupported", "Unknown REQUEST: " + q["REQUEST"]);
            }
        }

        /// <summary>/wmts/{TileMatrixSet}/{TileMatrix}/{TileRow}/{TileCol}.png</summary>
        public static Answer Rest(string path)
        {
            string[] p = path.Split('/');
            if (p.Length != 6 || !p[5].EndsWith(".png")) return Error(404, "InvalidParameterValue", "No tile at " + path);
            return Tile(p[2], p[3], p[4], p[5].Substring(0, p[5].Length - 4), "image/png");
        }

        static Answer Tile(string set, string matrix, string row, string col, string format)
        {
            int z, r, c;
            if (set != MatrixSet) return Error(400, "InvalidParameterValue", "Unknown TILEMATRIXSET: " + set);
            if (!int.TryParse(matrix, out z) || z < 0 || z >= Levels) return Error(400, "InvalidParameterValue", "Unknown TILEMATRIX: " + matrix);
            if (!int.TryParse(row, out r) || !int.TryParse(col, out c) || r < 0 || c < 0 || r >= Rows(z) || c >= Cols(z))
                return Error(400, "TileOutOfRange", "No tile at row " + row + ", column " + col);
            if (!Formats.Contains(format)) return Error(400, "InvalidParameterValue", "Unsupported FORMAT: " + format);
            double size = 256 * Res(z), minx = Left + c * size, maxy = Top - r * size;
            return new Answer(200, format, Map.Draw(new[] { minx, maxy - size, minx + size, maxy }, 256, 256, "EPSG:25830", new[] { "grid" }, format, false));
        }

        /// <summary>/tms/{z}/{x}/{y}.png, global-mercator XYZ tiles, y counted from the top.</summary>
        public static Answer Tms(string path)
        {
            string[] p = path.Split('/');
            int z, x, y;
            if (p.Length != 5 || !p[4].EndsWith(".png") || !int.TryParse(p[2], out z) || !int.TryParse(p[3], out x) || !int.TryParse(p[4].Substring(0, p[4].Length - 4), out y)
                || z < 0 || z > 24 || x < 0 || y < 0 || x >= (1 << z) || y >= (1 << z))
                return new Answer(404, "text/plain", "No tile at " + path);
            double size = 2 * Mercator / (1 << z), minx = -Mercator + x * size, maxy = Mercator - y * size;
            return new Answer(200, "image/png", Map.Draw(new[] { minx, maxy - size, minx + size, maxy }, 256, 256, "EPSG:3857", new[] { "grid" }, "image/png", false));
        }

        static Answer Capabilities(string url)
        {
            XNamespace ns = "http://www.opengis.net/wmts/1.0", ows = "http://www.opengis.net/ows/1.1", xlink = "http://www.w3.org/1999/xlink";
            string root = url.Substring(0, url.Length - "/wmts".Length);
            XElement O(string name, params object[] content) => new XElement(ows + name, content);
            XElement W(string name, params object[] content) => new XElement(ns + name, content);
            XElement Op(string name) => O("Operation", new XAttribute("name", name), O("DCP", O("HTTP", O("Get", new XAttribute(xlink + "href", url + "?"),
                O("Constraint", new XAttribute("name", "GetEncoding"), O("AllowedValues", O("Value", "KVP")))))));
            double[] geo = Wms.GeoBox();

            XElement doc = W("Capabilities", new XAttribute("version", "1.0.0"), new XAttribute(XNamespace.Xmlns + "ows", ows), new XAttribute(XNamespace.Xmlns + "xlink", xlink),
                O("ServiceIdentification",
                    O("Title", "G-Irudia stand-in WMTS"),
                    O("Abstract", "Test tile service: a coordinate grid over Spain in EPSG:25830, each tile drawn from its own extent."),
                    O("ServiceType", "OGC WMTS"),
                    O("ServiceTypeVersion", "1.0.0")),
                O("ServiceProvider",
                    O("ProviderName", "G-Irudia test services"),
                    O("ProviderSite", new XAttribute(xlink + "href", root + "/")),
                    O("ServiceContact",
                        O("IndividualName", "Map Service Desk"),
                        O("PositionName", "Service operator"),
                        O("ContactInfo",
                            O("Phone", O("Voice", "+34 945 000 000"), O("Facsimile", "+34 945 000 001")),
                            O("Address", O("DeliveryPoint", "1 Test Street"), O("City", "Vitoria-Gasteiz"), O("AdministrativeArea", "Araba"),
                                O("PostalCode", "01001"), O("Country", "Spain"), O("ElectronicMailAddress", "maps@example.org"))))),
                O("OperationsMetadata", Op("GetCapabilities"), Op("GetTile")),
                W("Contents",
                    W("Layer",
                        O("Title", "Coordinate grid"),
                        O("Abstract", "Lines every round number of metres, labelled with their coordinate."),
                        O("WGS84BoundingBox", O("LowerCorner", Map.Num(geo[0]) + " " + Map.Num(geo[1])), O("UpperCorner", Map.Num(geo[2]) + " " + Map.Num(geo[3]))),
                        O("Identifier", "grid"),
                        W("Style", new XAttribute("isDefault", "true"), O("Identifier", "default")),
                        Formats.Select(f => W("Format", f)),
                        W("TileMatrixSetLink", W("TileMatrixSet", MatrixSet)),
                        W("ResourceURL", new XAttribute("format", "image/png"), new XAttribute("resourceType", "tile"),
                            new XAttribute("template", root + "/wmts/{TileMatrixSet}/{TileMatrix}/{TileRow}/{TileCol}.png"))),
                    W("TileMatrixSet",
                        O("Identifier", MatrixSet),
                        O("SupportedCRS", "urn:ogc:def:crs:EPSG::25830"),
                        Enumerable.Range(0, Levels).Select(z => W("TileMatrix",
                            O("Identifier", z.ToString(CultureInfo.InvariantCulture)),
                            W("ScaleDenominator", Map.Num(Res(z) / 0.00028)),
                            W("TopLeftCorner", Map.Num(Left) + " " + Map.Num(Top)),
                            W("TileWidth", "256"), W("TileHeight", "256"),
                            W("MatrixWidth", Cols(z).ToString(CultureInfo.InvariantCulture)),
                            W("MatrixHeight", Rows(z).ToString(CultureInfo.InvariantCulture)))))));
            return new Answer(200, "text/xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n" + doc);
        }
    }
}
