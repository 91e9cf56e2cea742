// Stand-in terrain for the stand-in server: heights in metres of a point given in EPSG:25830 metres,
// shared by the LIDAR height service (/lidar) and the terrain-profile service (/profile).
using System;

namespace GIrudiaServices
{
    public static class Terrain
    {
        /// <summary>Bare ground (digital terrain model): rolling hills between about 0 and 1500 m.</summary>
        public static double Ground(double x, double y)
        {
            return 700 + 450 * Math.Sin(x / 23000) * Math.Cos(y / 31000) + 250 * Math.Sin((x + y) / 9000) + 60 * Math.Cos(x / 1700 - y / 2300);
        }

        /// <summary>Ground plus what stands on it (trees, buildings): 1 to 15 m above the ground.</summary>
        public static double Surface(double x, double y)
        {
            return Ground(x, y) + 8 + 7 * Math.Sin(x / 45) * Math.Cos(y / 60);
        }
    }
}
