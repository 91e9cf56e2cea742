// A stand-in of ZWCAD's ZwSoft.ZwCAD.Geometry for the G-Irudia plug-in: points, vectors, planes and the UCS matrix it uses.
using System;

namespace ZwSoft.ZwCAD.Geometry
{
    public struct Point2d
    {
        public Point2d(double x, double y) { X = x; Y = y; }
        public double X { get; }
        public double Y { get; }
        public static Vector2d operator -(Point2d a, Point2d b) => new Vector2d(a.X - b.X, a.Y - b.Y);
        public static Point2d operator +(Point2d p, Vector2d v) => new Point2d(p.X + v.X, p.Y + v.Y);
    }

    public struct Vector2d
    {
        public Vector2d(double x, double y) { X = x; Y = y; }
        public double X { get; }
        public double Y { get; }
        public static Vector2d operator /(Vector2d v, double d) => new Vector2d(v.X / d, v.Y / d);
    }

    public struct Point3d
    {
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public static Point3d Origin => new Point3d(0, 0, 0);
        public double this[int i] => i == 0 ? X : i == 1 ? Y : Z;

        // Moves the point along dir until it lies in the plane.
        public Point3d Project(Plane plane, Vector3d dir)
        {
            var n = plane.Normal;
            double t = (plane.PointOnPlane - this).DotProduct(n) / dir.DotProduct(n);
            return this + dir * t;
        }

        // The point's coordinates in the plane's own axes.
        public Point2d Convert2d(Plane plane)
        {
            var d = this - plane.PointOnPlane;
            return new Point2d(d.DotProduct(plane.XAxis), d.DotProduct(plane.YAxis));
        }

        public static Vector3d operator -(Point3d a, Point3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Point3d operator +(Point3d p, Vector3d v) => new Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z);
        public static bool operator ==(Point3d a, Point3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Point3d a, Point3d b) => !(a == b);
        public override bool Equals(object o) => o is Point3d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();
    }

    public struct Vector3d
    {
        public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
        public double DotProduct(Vector3d v) => X * v.X + Y * v.Y + Z * v.Z;
        public Vector3d CrossProduct(Vector3d v) => new Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X);
        public Vector3d GetNormal() => this * (1 / Length);
        public bool IsCodirectionalTo(Vector3d v) => CrossProduct(v).Length <= 1e-10 * Length * v.Length && DotProduct(v) > 0;
        public static Vector3d operator *(Vector3d v, double d) => new Vector3d(v.X * d, v.Y * d, v.Z * d);
    }

    public struct CoordinateSystem3d
    {
        public CoordinateSystem3d(Point3d origin, Vector3d xAxis, Vector3d yAxis) { Origin = origin; Xaxis = xAxis; Yaxis = yAxis; }
        public Point3d Origin { get; }
        public Vector3d Xaxis { get; }
        public Vector3d Yaxis { get; }
        public Vector3d Zaxis => Xaxis.CrossProduct(Yaxis).GetNormal();
    }

    // A placement matrix, kept as the coordinate system it maps the world axes to.
    public struct Matrix3d
    {
        readonly Point3d origin;
        readonly Vector3d x, y;
        public Matrix3d(CoordinateSystem3d cs) { origin = cs.Origin; x = cs.Xaxis; y = cs.Yaxis; }
        public static Matrix3d Identity => new Matrix3d(new CoordinateSystem3d(Point3d.Origin, new Vector3d(1, 0, 0), new Vector3d(0, 1, 0)));
        public CoordinateSystem3d CoordinateSystem3d => new CoordinateSystem3d(origin, x, y);
    }

    public class Plane
    {
        public Plane(Point3d origin, Vector3d normal)
        {
            PointOnPlane = origin;
            Normal = normal.GetNormal();
            // The arbitrary axis rule: the plane's X axis for normal (0,0,1) is the world X axis.
            var w = Math.Abs(Normal.X) < 1.0 / 64 && Math.Abs(Normal.Y) < 1.0 / 64 ? new Vector3d(0, 1, 0) : new Vector3d(0, 0, 1);
            XAxis = w.CrossProduct(Normal).GetNormal();
            YAxis = Normal.CrossProduct(XAxis);
        }
        public Point3d PointOnPlane { get; }
        public Vector3d Normal { get; }
        internal Vector3d XAxis { get; }
        internal Vector3d YAxis { get; }
    }
}
