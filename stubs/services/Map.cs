// Part of the stand-in server for G-Irudia's outside services: draws the map of a box (WMS GetMap,
// WMTS and TMS tiles): a grid of map-unit lines labelled with their coordinates, and the places; and icons.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;

namespace GIrudiaServices
{
    static class Map
    {
        /// <summary>Grid spacing for a box: 1, 2 or 5 times a power of ten, 2 to 5 lines across its larger side.</summary>
        public static double Step(double[] box)
        {
            double raw = Math.Max(box[2] - box[0], box[3] - box[1]) / 2, p = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            return raw / p >= 5 ? 5 * p : raw / p >= 2 ? 2 * p : p;
        }

        public static string Num(double d)
        {
            return d.ToString("0.######", CultureInfo.InvariantCulture);
        }

        /// <summary>The places: one every 50 km over the layers' box in EPSG:25830, named after their km coordinates.</summary>
        public static IEnumerable<double[]> Places()
        {
            for (double x = Wms.Spain[0]; x <= Wms.Spain[2]; x += 50000)
                for (double y = Wms.Spain[1]; y <= Wms.Spain[3]; y += 50000)
                    yield return new[] { x, y };
        }

        public static string PlaceName(double[] p)
        {
            return "P" + Num(p[0] / 1000) + "-" + Num(p[1] / 1000);
        }

        static readonly object Gate = new object();

        /// <summary>A 16 x 16 icon for a name (/icon/{name}.png): a disc in a colour computed from the name, with its first letter.</summary>
        public static byte[] Icon(string name)
        {
            int hash = name.Aggregate(17, (h, c) => h * 31 + c);
            lock (Gate)
            using (var bmp = new Bitmap(16, 16, PixelFormat.Format32bppArgb))
            using (Graphics g = Graphics.FromImage(bmp))
            using (var font = new Font(FontFamily.GenericSansSerif, 7, FontStyle.Bold))
            using (var brush = new SolidBrush(Color.FromArgb(40 + (hash & 0x7F), 40 + (hash >> 8 & 0x7F), 40 + (hash >> 16 & 0x7F))))
            using (var ms = new MemoryStream()) {
                g.Clear(Color.Transparent);
                g.FillEllipse(brush, 0, 0, 15, 15);
                g.DrawString(name.Substring(0, 1).ToUpperInvariant(), font, Brushes.White, 3, 2);
                bmp.Save(ms, ImageFormat.Png);
                return ms.ToArray();
            }
        }

        /// <summary>Draws box (minx, miny, maxx, maxy in srs) at w x h pixels and encodes it in format.
        /// One drawing at a time: Mono's GDI+ text drawing is not safe across threads.</summary>
        public static byte[] Draw(double[] box, int w, int h, string srs, string[] layers, string format, bool transparent)
        {
            lock (Gate)
            using (var bmp = new Bitmap(w, h, PixelFormat.Format32bppArgb))
            using (Graphics g = Graphics.FromImage(bmp))
            using (var font = new Font(FontFamily.GenericSansSerif, 8)) {
                g.Clear(transparent && format == "image/png" ? Color.Transparent : Color.White);
                double sx = w / (box[2] - box[0]), sy = h / (box[3] - box[1]);
                Func<double, float> px = x => (float)((x - box[0]) * sx), py = y => (float)((box[3] - y) * sy);
                if (layers.Contains("grid")) {
                    double step = Step(box);
                    for (double k = Math.Ceiling(box[0] / step); k * step <= box[2]; k++) {
                        g.DrawLine(Pens.SteelBlue, px(k * step), 0, px(k * step), h);
                        g.DrawString(Num(k * step), font, Brushes.SteelBlue, px(k * step) + 2, 2);
                    }
                    for (double k = Math.Ceiling(box[1] / step); k * step <= box[3]; k++) {
                        g.DrawLine(Pens.SteelBlue, 0, py(k * step), w, py(k * step));
                        g.DrawString(Num(k * step), font, Brushes.SteelBlue, 2, py(k * step) + 2);
                    }
                }
                if (layers.Contains("places")) {
                    var toSrs = Srs.Converter("EPSG:25830", srs);
                    foreach (double[] p in Places()) {
                        double[] m = toSrs(p[0], p[1]);
                        g.FillEllipse(Brushes.DarkRed, px(m[0]) - 3, py(m[1]) - 3, 6, 6);
                        g.DrawString(PlaceName(p), font, Brushes.DarkRed, px(m[0]) + 4, py(m[1]) - 6);
                    }
                }
                using (var ms = new MemoryStream()) {
                    bmp.Save(ms, format == "image/jpeg" ? ImageFormat.Jpeg : ImageFormat.Png);
                    return ms.ToArray();
                }
            }
        }
    }
}
