// Stand-in of the outside web services G-Irudia uses: one small HTTP server on 127.0.0.1 answering
// WMS (/wms), WMTS (/wmts), TMS tiles (/tms/{z}/{x}/{y}.png), the LIDAR height service (/lidar), the
// terrain-profile service (/profile) and icons (/icon/{name}.png). Every answer is computed from the request.
// Port: first command-line argument, else environment variable GIRUDIA_PORT, else 8765.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.Net;
using System.Text;
using System.Threading;

namespace GIrudiaServices
{
    /// <summary>Status, content type and body of one answer.</summary>
    class Answer
    {
        public int Status;
        public string Type;
        public byte[] Body;

        public Answer(int status, string type, byte[] body)
        {
            Status = status; Type = type; Body = body;
        }

        public Answer(int status, string type, string text) : this(status, type, Encoding.UTF8.GetBytes(text)) { }
    }

    public static class Server
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        static void Main(string[] args)
        {
            int port = int.Parse(args.Length > 0 ? args[0] : Environment.GetEnvironmentVariable("GIRUDIA_PORT") ?? "8765");
            Start(port);
            Console.WriteLine("G-Irudia stand-in services on http://127.0.0.1:" + port + "/");
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>Starts listening on 127.0.0.1:port; each request is answered on a pool thread.</summary>
        public static void Start(int port)
        {
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(() =>
            {
                try {
                    while (true) {
                        HttpListenerContext ctx = listener.GetContext();
                        ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
                    }
                }
                catch (HttpListenerException) { }
                catch (ObjectDisposedException) { }
            }) { IsBackground = true }.Start();
        }

        static void Handle(HttpListenerContext ctx)
        {
            string raw = ctx.Request.RawUrl;
            int qm = raw.IndexOf('?');
            string path = (qm < 0 ? raw : raw.Substring(0, qm)).TrimEnd('/');
            NameValueCollection q = Query(qm < 0 ? "" : raw.Substring(qm + 1));
            string self = "http://" + ctx.Request.UserHostName + path;
            Answer a;
            try {
                if (path == "/wms") a = Wms.Answer(q, self);
                else if (path == "/wmts") a = Wmts.Kvp(q, self);
                else if (path.StartsWith("/wmts/")) a = Wmts.Rest(path);
                else if (path.StartsWith("/tms/")) a = Wmts.Tms(path);
                else if (path.StartsWith("/icon/") && path.EndsWith(".png")) a = new Answer(200, "image/png", Map.Icon(path.Substring(6, path.Length - 10)));
                else if (path == "/lidar") a = new Answer(200, "text/plain", Lidar(q));
                else if (path == "/profile") a = new Answer(200, "application/json", ProfileEndpoint.Answer(q));
                else a = new Answer(404, "text/plain", "No service at " + path);
            }
            catch (Exception ex) {
                a = new Answer(500, "text/plain", ex.ToString());
            }
            try {
                ctx.Response.StatusCode = a.Status;
                ctx.Response.ContentType = a.Type;
                ctx.Response.ContentLength64 = a.Body.Length;
                ctx.Response.OutputStream.Write(a.Body, 0, a.Body.Length);
                ctx.Response.Close();
            }
            catch (Exception) {
                // The client went away.
            }
        }

        /// <summary>The query string as a collection whose keys ignore case (STYLES, styles...).</summary>
        static NameValueCollection Query(string query)
        {
            var q = new NameValueCollection(StringComparer.OrdinalIgnoreCase);
            foreach (string part in query.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries)) {
                int i = part.IndexOf('=');
                q[Unescape(i < 0 ? part : part.Substring(0, i))] = i < 0 ? "" : Unescape(part.Substring(i + 1));
            }
            return q;
        }

        static string Unescape(string s)
        {
            return Uri.UnescapeDataString(s.Replace('+', ' '));
        }

        /// <summary>Height offset of each datum the LIDAR service knows: the ellipsoidal height is the
        /// orthometric one plus the geoid undulation, about 50 m over Spain.</summary>
        static readonly Dictionary<string, double> Datums = new Dictionary<string, double> { { "orthometric", 0 }, { "ellipsoidal", 50 } };

        /// <summary>LIDAR height service: x, y in srs, datum z, model l (s ground, v surface), flight year a.
        /// Answers the height as plain text, or a line of error text.</summary>
        static string Lidar(NameValueCollection q)
        {
            double x, y, offset;
            int year;
            string srs = q["srs"] ?? "";
            if (!double.TryParse(q["x"], NumberStyles.Float, Inv, out x) || !double.TryParse(q["y"], NumberStyles.Float, Inv, out y))
                return "Error: x and y must be numbers";
            if (!Srs.Known(srs))
                return "Error: unknown srs " + srs;
            if (!Datums.TryGetValue(q["z"] ?? "", out offset))
                return "Error: unknown height datum " + q["z"];
            if (!int.TryParse(q["a"], out year) || year < 2008 || year > DateTime.Now.Year)
                return "Error: no LIDAR flight in year " + q["a"];
            double[] p = Srs.Converter(srs, "EPSG:25830")(x, y);
            if (!Wms.InSpain(p[0], p[1]))
                return "Error: no LIDAR data at this point";
            double h;
            if (q["l"] == "s") h = Terrain.Ground(p[0], p[1]);
            else if (q["l"] == "v") h = Terrain.Surface(p[0], p[1]);
            else return "Error: unknown LIDAR model " + q["l"];
            return (h + offset).ToString("0.00", Inv);
        }
    }
}
