// Part of the stand-in server for G-Irudia's outside services: WMS 1.1.1 and 1.3.0
// (GetCapabilities, GetMap, GetFeatureInfo in text/xml, service exception reports).
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace GIrudiaServices
{
    static class Wms
    {
        /// <summary>Box the layers cover, EPSG:25830 (minx, miny, maxx, maxy).</summary>
        public static readonly double[] Spain = { 100000, 3900000, 1100000, 4900000 };
        static readonly string[] Crs = { "EPSG:25830", "EPSG:23030", "EPSG:4326", "CRS:84" };
        static readonly string[] Layers = { "grid", "places" };
        static readonly string[] InfoFormats = { "text/xml" };
        static readonly XNamespace XLink = "http://www.w3.org/1999/xlink";

        public static bool InSpain(double x, double y)
        {
            return x >= Spain[0] && x <= Spain[2] && y >= Spain[1] && y <= Spain[3];
        }

        /// <summary>The layers' box in longitude/latitude (west, south, east, north), from its corners.</summary>
        public static double[] GeoBox()
        {
            var toGeo = Srs.Converter("EPSG:25830", "CRS:84");
            double[][] c = { toGeo(Spain[0], Spain[1]), toGeo(Spain[0], Spain[3]), toGeo(Spain[2], Spain[1]), toGeo(Spain[2], Spain[3]) };
            return new[] { c.Min(p => p[0]), c.Min(p => p[1]), c.Max(p => p[0]), c.Max(p => p[1]) };
        }

        public static Answer Answer(NameValueCollection q, string url)
        {
            // Version negotiation: none or 1.3 and above get 1.3.0, lower ones 1.1.1.
            string v = q["VERSION"] ?? q["WMTVER"];
            string version = v == null || string.CompareOrdinal(v, "1.3") >= 0 ? "1.3.0" : "1.1.1";
            switch ((q["REQUEST"] ?? "").ToLowerInvariant()) {
                case "getcapabilities": return Capabilities(version, url);
                case "getmap": return GetMap(q, version);
                case "getfeatureinfo": return FeatureInfo(q, version);
                default: return Error(version, "OperationNotSupported", "Unknown REQUEST: " + q["REQUEST"]);
            }
        }

        static Answer Error(string version, string code, string text)
        {
            XNamespace ns = version == "1.3.0" ? "http://www.opengis.net/ogc" : "";
            var report = new XElement(ns + "ServiceExceptionReport", new XAttribute("version", version),
                new XElement(ns + "ServiceException", new XAttribute("code", code), text));
            return new Answer(200, version == "1.3.0" ? "text/xml" : "application/vnd.ogc.se_xml", report.ToString());
        }

        /// <summary>Reads CRS/SRS, BBOX, WIDTH, HEIGHT and the layers named by layerKey; an error answer if any is wrong.</summary>
        static Answer Check(NameValueCollection q, string version, string layerKey, out string srs, out double[] box, out int w, out int h, out string[] layers)
        {
            srs = (q["CRS"] ?? q["SRS"] ?? "").ToUpperInvariant();
            string[] parts = (q["BBOX"] ?? "").Split(',');
            box = new double[4];
            w = h = 0;
            layers = (q[layerKey] ?? "").Split(',');
            if (!Crs.Contains(srs))
                return Error(version, version == "1.3.0" ? "InvalidCRS" : "InvalidSRS", "Unsupported CRS: " + srs);
            bool ok = parts.Length == 4;
            for (int i = 0; ok && i < 4; i++)
                ok = double.TryParse(parts[i], NumberStyles.Float, CultureInfo.InvariantCulture, out box[i]);
            if (!ok || box[0] >= box[2] || box[1] >= box[3])
                return Error(version, "InvalidParameterValue", "Missing or invalid BBOX: " + q["BBOX"]);
            // WMS 1.3.0 gives EPSG:4326 boxes latitude first.
            if (version == "1.3.0" && srs == "EPSG:4326")
                box = new[] { box[1], box[0], box[3], box[2] };
            if (!int.TryParse(q["WIDTH"], out w) || !int.TryParse(q["HEIGHT"], out h) || w < 1 || h < 1 || w > 4096 || h > 4096)
                return Error(version, "InvalidParameterValue", "Missing or invalid WIDTH/HEIGHT");
            string bad = layers.FirstOrDefault(l => !Layers.Contains(l));
            return bad == null ? null : Error(version, "LayerNotDefined", "Unknown layer: " + bad);
        }

        static Answer GetMap(NameValueCollection q, string version)
        {
            string srs, format = q["FORMAT"];
            double[] box;
            int w, h;
            string[] layers;
            // GetMap does not read EXCEPTIONS or BGCOLOR. Every error comes back as an XML
            // exception report, and the background is white, or transparent for PNG. WMS also lets
            // a client ask for errors drawn in the image or as a blank image, and for another
            // background colour.
            Answer err = Check(q, version, "LAYERS", out srs, out box, out w, out h, out layers);
            if (err != null) return err;
            // A missing STYLES is taken here as all default styles. The number of styles is not
            // matched against LAYERS, although WMS requires the parameter in GetMap and requires
            // one entry per layer when it is not empty.
            string style = (q["STYLES"] ?? "").Split(',').FirstOrDefault(s => s != "" && s != "default");
            if (style != null) return Error(version, "StyleNotDefined", "Unknown style: " + style);
            if (format != "image/png" && format != "image/jpeg") return Error(version, "InvalidFormat", "Unsupported FORMAT: " + format);
            bool transparent = string.Equals(q["TRANSPARENT"], "TRUE", StringComparison.OrdinalIgnoreCase);
            return new Answer(200, format, Map.Draw(box, w, h, srs, layers, format, transparent));
        }

        /// <summary>The feature of each queried layer under pixel I/J (1.3.0) or X/Y (1.1.1): the grid cell drawn there,
        /// the nearest place shown in the box. text/xml with its charset: one element per feature, fields as attributes.</summary>
        static Answer FeatureInfo(NameValueCollection q, string version)
        {
            // A missing INFO_FORMAT gives text/xml here, although WMS 1.3.0 makes the parameter
            // mandatory. FEATURE_COUNT is not read, so each queried layer gives at most one
            // feature.
            string srs, format = q["INFO_FORMAT"] ?? "text/xml";
            double[] box;
            int w, h, i, j;
            string[] layers;
            // Only QUERY_LAYERS is checked, against this service's own layers. WMS also requires
            // each queried layer to be among the request's LAYERS, and this stub never reads
            // LAYERS, STYLES or FORMAT in a GetFeatureInfo request.
            Answer err = Check(q, version, "QUERY_LAYERS", out srs, out box, out w, out h, out layers);
            if (err != null) return err;
            bool v13 = version == "1.3.0";
            if (!int.TryParse(q[v13 ? "I" : "X"], out i) || !int.TryParse(q[v13 ? "J" : "Y"], out j) || i < 0 || j < 0 || i >= w || j >= h)
                return Error(version, "InvalidPoint", "Missing or invalid I/J");
            if (!InfoFormats.Contains(format)) return Error(version, "InvalidFormat", "Unsupported INFO_FORMAT: " + format);
            double x = box[0] + (i + 0.5) * (box[2] - box[0]) / w, y = box[3] - (j + 0.5) * (box[3] - box[1]) / h;
            var root = new XElement("FeatureInfoResponse");
            foreach (string layer in layers)
                root.Add(layer == "grid" ? GridCell(box, x, y) : Place(box, srs, x, y));
            return new Answer(200, format + "; charset=UTF-8", root.ToString());
        }

        static XElement GridCell(double[] box, double x, double y)
        {
            double step = Map.Step(box), col = Math.Floor(x / step), row = Math.Floor(y / step);
            return new XElement("grid", new XAttribute("id", Map.Num(col) + "_" + Map.Num(row)),
                new XAttribute("minx", Map.Num(col * step)), new XAttribute("miny", Map.Num(row * step)),
                new XAttribute("maxx", Map.Num((col + 1) * step)), new XAttribute("maxy", Map.Num((row + 1) * step)));
        }

        static XElement Place(double[] box, string srs, double x, double y)
        {
            var toSrs = Srs.Converter("EPSG:25830", srs);
            var shown = Map.Places().Select(p => new { p, m = toSrs(p[0], p[1]) })
                .Where(t => t.m[0] >= box[0] && t.m[0] <= box[2] && t.m[1] >= box[1] && t.m[1] <= box[3])
                .OrderBy(t => Math.Pow(t.m[0] - x, 2) + Math.Pow(t.m[1] - y, 2)).FirstOrDefault();
            if (shown == null) return null;
            return new XElement("places", new XAttribute("name", Map.PlaceName(shown.p)),
                new XAttribute("x", Map.Num(shown.p[0])), new XAttribute("y", Map.Num(shown.p[1])),
                new XAttribute("height", Terrain.Ground(shown.p[0], shown.p[1]).ToString("0.0", CultureInfo.InvariantCulture)));
        }

        static Answer Capabilities(string version, string url)
        {
            bool v13 = version == "1.3.0";
            XNamespace ns = v13 ? "http://www.opengis.net/wms" : "";
            XElement E(string name, params object[] content) => new XElement(ns + name, content);
            XElement Link() => E("OnlineResource", new XAttribute(XLink + "type", "simple"), new XAttribute(XLink + "href", url + "?"));
            XElement Op(string name, string[] formats) => E(name, formats.Select(f => E("Format", f)), E("DCPType", E("HTTP", E("Get", Link()))));
            XElement Layer(string name, string title, string text) => E("Layer", new XAttribute("queryable", "1"), E("Name", name), E("Title", title),
                E("Abstract", text), E("Style", E("Name", "default"), E("Title", "Default")));
            double[] geo = GeoBox();
            string west = Map.Num(geo[0]), south = Map.Num(geo[1]), east = Map.Num(geo[2]), north = Map.Num(geo[3]);
            XElement geoBox = v13
                ? E("EX_GeographicBoundingBox", E("westBoundLongitude", west), E("eastBoundLongitude", east), E("southBoundLatitude", south), E("northBoundLatitude", north))
                : E("LatLonBoundingBox", new XAttribute("minx", west), new XAttribute("miny", south), new XAttribute("maxx", east), new XAttribute("maxy", north));

            XElement doc = E(v13 ? "WMS_Capabilities" : "WMT_MS_Capabilities", new XAttribute("version", version), new XAttribute(XNamespace.Xmlns + "xlink", XLink),
                E("Service",
                    E("Name", v13 ? "WMS" : "OGC:WMS"),
                    E("Title", "G-Irudia stand-in WMS"),
                    E("Abstract", "Test map service: a coordinate grid and places over Spain, drawn for each request."),
                    Link(),
                    E("ContactInformation",
                        E("ContactPersonPrimary", E("ContactPerson", "Map Service Desk"), E("ContactOrganization", "G-Irudia test services")),
                        E("ContactPosition", "Service operator"),
                        E("ContactAddress", E("AddressType", "postal"), E("Address", "1 Test Street"), E("City", "Vitoria-Gasteiz"),
                            E("StateOrProvince", "Araba"), E("PostCode", "01001"), E("Country", "Spain")),
                        E("ContactVoiceTelephone", "+34 945 000 000"),
                        E("ContactFacsimileTelephone", "+34 945 000 001"),
                        E("ContactElectronicMailAddress", "maps@example.org"))),
                E("Capability",
                    E("Request",
                        Op("GetCapabilities", new[] { v13 ? "text/xml" : "application/vnd.ogc.wms_xml" }),
                        Op("GetMap", new[] { "image/png", "image/jpeg" }),
                        Op("GetFeatureInfo", InfoFormats)),
                    E("Exception", E("Format", v13 ? "XML" : "application/vnd.ogc.se_xml")),
                    E("Layer",
                        E("Title", "G-Irudia test layers"),
                        E("Abstract", "Layers of the stand-in map service."),
                        Crs.Select(c => E(v13 ? "CRS" : "SRS", c)),
                        geoBox,
                        E("BoundingBox", new XAttribute(v13 ? "CRS" : "SRS", "EPSG:25830"), new XAttribute("minx", Map.Num(Spain[0])),
                            new XAttribute("miny", Map.Num(Spain[1])), new XAttribute("maxx", Map.Num(Spain[2])), new XAttribute("maxy", Map.Num(Spain[3]))),
                        Layer("grid", "Coordinate grid", "Lines every round number of map units, labelled with their coordinate; its features are the grid cells."),
                        Layer("places", "Places", "A place every 50 km, named after its kilometre coordinates in EPSG:25830."))));
            return new Answer(200, v13 ? "text/xml" : "application/vnd.ogc.wms_xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n" + doc);
        }
    }
}
