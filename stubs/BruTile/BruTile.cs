// Stand-in of BruTile for net48 (BruTile 6.0.0 does not load there): only the members G-Irudia
// calls. A schema is a set of levels, each a grid of tiles counted from its top-left corner.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace BruTile
{
    public class Extent
    {
        public double MinX { get; }
        public double MinY { get; }
        public double MaxX { get; }
        public double MaxY { get; }

        public Extent(double minX, double minY, double maxX, double maxY)
        {
            MinX = minX; MinY = minY; MaxX = maxX; MaxY = maxY;
        }
    }

    public class TileIndex
    {
        public int Col { get; }
        public int Row { get; }
        public string Level { get; }

        public TileIndex(int col, int row, string level)
        {
            Col = col; Row = row; Level = level;
        }
    }

    public class TileInfo
    {
        public TileIndex Index { get; set; }
        public Extent Extent { get; set; }
        /// <summary>Set by the caller once the tile's download has been started.</summary>
        public bool Requested { get; set; }
    }

    /// <summary>One level: its id, units per pixel, top-left corner and grid size.</summary>
    public class Resolution
    {
        public string Id { get; }
        public double UnitsPerPixel { get; }
        public double Left { get; }
        public double Top { get; }
        public int TileWidth { get; }
        public int TileHeight { get; }
        public int MatrixWidth { get; }
        public int MatrixHeight { get; }

        public Resolution(string id, double unitsPerPixel, double left, double top, int tileWidth, int tileHeight, int matrixWidth, int matrixHeight)
        {
            Id = id; UnitsPerPixel = unitsPerPixel; Left = left; Top = top;
            TileWidth = tileWidth; TileHeight = tileHeight; MatrixWidth = matrixWidth; MatrixHeight = matrixHeight;
        }
    }

    public class TileSchema
    {
        public string Srs { get; set; }
        /// <summary>A MIME type for WMTS ("image/png"), an extension for TMS ("png").</summary>
        public string Format { get; set; }
        public IDictionary<string, Resolution> Resolutions { get; } = new Dictionary<string, Resolution>();

        /// <summary>The tiles of a level that overlap the extent, row by row from the top.</summary>
        public IEnumerable<TileInfo> GetTileInfos(Extent extent, string level)
        {
            var r = Resolutions[level];
            double w = r.TileWidth * r.UnitsPerPixel, h = r.TileHeight * r.UnitsPerPixel;
            int col0 = Math.Max(0, (int)Math.Floor((extent.MinX - r.Left) / w));
            int col1 = Math.Min(r.MatrixWidth - 1, (int)Math.Ceiling((extent.MaxX - r.Left) / w) - 1);
            int row0 = Math.Max(0, (int)Math.Floor((r.Top - extent.MaxY) / h));
            int row1 = Math.Min(r.MatrixHeight - 1, (int)Math.Ceiling((r.Top - extent.MinY) / h) - 1);
            for (int row = row0; row <= row1; row++)
                for (int col = col0; col <= col1; col++)
                    yield return new TileInfo
                    {
                        Index = new TileIndex(col, row, level),
                        Extent = new Extent(r.Left + col * w, r.Top - (row + 1) * h, r.Left + (col + 1) * w, r.Top - row * h)
                    };
        }
    }

    public static class Utilities
    {
        /// <summary>The level whose units per pixel is nearest (by ratio) to the given one.</summary>
        public static string GetNearestLevel(IDictionary<string, Resolution> resolutions, double unitsPerPixel)
        {
            return resolutions.Values.OrderBy(r => Math.Abs(Math.Log(r.UnitsPerPixel / unitsPerPixel))).First().Id;
        }
    }
}

namespace BruTile.Web
{
    /// <summary>Tiles fetched over HTTP; the URL template takes {x} (column), {y} (row) and {z} (level id).</summary>
    public class HttpTileSource
    {
        private readonly string urlFormatter;
        public TileSchema Schema { get; }

        public HttpTileSource(TileSchema schema, string urlFormatter)
        {
            Schema = schema;
            this.urlFormatter = urlFormatter;
        }

        public Uri GetUri(TileInfo info)
        {
            return new Uri(urlFormatter
                .Replace("{x}", info.Index.Col.ToString(CultureInfo.InvariantCulture))
                .Replace("{y}", info.Index.Row.ToString(CultureInfo.InvariantCulture))
                .Replace("{z}", Uri.EscapeDataString(info.Index.Level)));
        }
    }
}
