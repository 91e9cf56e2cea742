// Stand-in of the terrain-profile service for the terrain-profile client (Perfiles):
// answers ?srs=EPSG:25830&points=x1,y1;x2,y2;... with the heights of Terrain.Ground sampled along the line.
using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Text;

namespace GIrudiaServices
{
    public static class ProfileEndpoint
    {
        const int Samples = 200;   // samples over the whole line, plus every vertex

        public static string Answer(NameValueCollection query)
        {
            var watch = Stopwatch.StartNew();
            var ci = CultureInfo.InvariantCulture;
            var pts = (query["points"] ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(s => s.Split(',').Select(v => double.Parse(v, ci)).ToArray()).ToList();
            if (pts.Count < 2 || (query["srs"] ?? "EPSG:25830") != "EPSG:25830")
                return "{\"info\":{\"statuscode\":400,\"messages\":{\"warning\":\"points needs two or more x,y pairs in EPSG:25830\"}}}";

            double total = 0;
            for (int i = 1; i < pts.Count; i++) total += Dist(pts[i - 1], pts[i]);
            double step = Math.Max(total / Samples, 1);

            var sb = new StringBuilder();
            double along = 0;
            for (int i = 1; i < pts.Count; i++)
            {
                double len = Dist(pts[i - 1], pts[i]);
                int n = Math.Max(1, (int)Math.Ceiling(len / step));
                for (int k = 0; k < n; k++)
                    Sample(sb, along + len * k / n, pts[i - 1][0] + (pts[i][0] - pts[i - 1][0]) * k / n, pts[i - 1][1] + (pts[i][1] - pts[i - 1][1]) * k / n);
                along += len;
            }
            Sample(sb, along, pts[pts.Count - 1][0], pts[pts.Count - 1][1]);

            return string.Format(ci, "{{\"info\":{{\"license\":{{\"provider\":\"Stand-in terrain\",\"urlLicense\":\"\",\"urlBase\":\"\",\"imageUrl\":\"\"}}," +
                "\"metadata\":{{\"altimetryData\":\"Terrain.Ground\",\"altimetryDataUrl\":\"\",\"altimetryUnits\":\"m\",\"distanceUnits\":\"m\"}}," +
                "\"responseTime\":{{\"value\":{0},\"units\":\"ms\"}},\"statuscode\":200," +
                "\"messages\":{{\"method\":{{\"name\":\"linear sampling\",\"step\":{1}}}}}}},\"elevationProfile\":[{2}]}}",
                watch.ElapsedMilliseconds, step, sb);
        }

        static double Dist(double[] a, double[] b) => Math.Sqrt((b[0] - a[0]) * (b[0] - a[0]) + (b[1] - a[1]) * (b[1] - a[1]));

        static void Sample(StringBuilder sb, double distance, double x, double y)
        {
            if (sb.Length > 0) sb.Append(',');
            sb.AppendFormat(CultureInfo.InvariantCulture, "{{\"distance\":{0},\"height\":{1}}}", distance, Terrain.Ground(x, y));
        }
    }
}
