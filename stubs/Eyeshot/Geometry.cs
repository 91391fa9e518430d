// Stand-in for the devDept Eyeshot CAD library, which cannot be had here: the geometry of
// devDept.Geometry (points, vectors, planes, transformations) that RallaVik computes with.
// Only the members that RallaVik's files call; the arithmetic is done for real.
using System;

#pragma warning disable CS0660, CS0661 // == is defined without Equals/GetHashCode, as the callers only compare

namespace devDept.Geometry
{
    public class Point2D
    {
        public Point2D(double x, double y) { X = x; Y = y; }

        public double X { get; set; }
        public double Y { get; set; }

        public object Clone() => new Point2D(X, Y);
    }

    public class Point3D
    {
        public Point3D() { }
        public Point3D(double x, double y) { X = x; Y = y; }
        public Point3D(double x, double y, double z) { X = x; Y = y; Z = z; }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public static Point3D Origin => new Point3D();

        internal Point3D Copy() => new Point3D(X, Y, Z);

        // Callers compare with Nothing, so null is handled: two nulls are equal, one null is not.
        public static bool operator ==(Point3D a, Point3D b)
        {
            if (a is null || b is null) return a is null && b is null;
            return a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        }

        public static bool operator !=(Point3D a, Point3D b) => !(a == b);
    }

    public class Vector3D
    {
        public Vector3D() { }
        public Vector3D(double x, double y, double z) { X = x; Y = y; Z = z; }

        /// <summary>The vector from one point to another.</summary>
        public Vector3D(Point3D from, Point3D to) : this(to.X - from.X, to.Y - from.Y, to.Z - from.Z) { }

        /// <summary>The unit normal of the plane through three points.</summary>
        public Vector3D(Point3D p1, Point3D p2, Point3D p3)
        {
            var n = Cross(new Vector3D(p1, p2), new Vector3D(p1, p3));
            double len = n.Length;
            if (len > 0) { X = n.X / len; Y = n.Y / len; Z = n.Z / len; }
        }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);

        public static Vector3D AxisX => new Vector3D(1, 0, 0);
        public static Vector3D AxisY => new Vector3D(0, 1, 0);
        public static Vector3D AxisZ => new Vector3D(0, 0, 1);

        public static Vector3D Cross(Vector3D a, Vector3D b) =>
            new Vector3D(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);

        /// <summary>The vector a - b between two points.</summary>
        public static Vector3D Subtract(Point3D a, Point3D b) => new Vector3D(b, a);

        public static Vector3D operator +(Vector3D a, Vector3D b) => new Vector3D(a.X + b.X, a.Y + b.Y, a.Z + b.Z);

        // Declared here rather than in Point3D: Mono's late binder (RallaVik adds through Object)
        // fails when both operand types declare an operator +.
        public static Point3D operator +(Point3D p, Vector3D v) => new Point3D(p.X + v.X, p.Y + v.Y, p.Z + v.Z);

        internal Vector3D Copy() => new Vector3D(X, Y, Z);
    }

    /// <summary>A plane: an origin and two in-plane axes, AxisZ being the normal.</summary>
    public class Plane
    {
        internal Plane(Point3D origin, Vector3D axisX, Vector3D axisY, Vector3D axisZ)
        {
            Origin = origin; AxisX = axisX; AxisY = axisY; AxisZ = axisZ;
        }

        public Point3D Origin { get; private set; }
        public Vector3D AxisX { get; private set; }
        public Vector3D AxisY { get; private set; }
        public Vector3D AxisZ { get; private set; }

        // Each call gives a new plane, so rotating one never changes another.
        public static Plane XY => new Plane(Point3D.Origin, Vector3D.AxisX, Vector3D.AxisY, Vector3D.AxisZ);
        public static Plane XZ => new Plane(Point3D.Origin, Vector3D.AxisX, Vector3D.AxisZ, new Vector3D(0, -1, 0));
        public static Plane YZ => new Plane(Point3D.Origin, Vector3D.AxisY, Vector3D.AxisZ, Vector3D.AxisX);
        public static Plane ZX => new Plane(Point3D.Origin, Vector3D.AxisZ, Vector3D.AxisX, Vector3D.AxisY);

        /// <summary>Turns the plane's axes by angle (radians) about an axis through its origin.</summary>
        public void Rotate(double angle, Vector3D axis)
        {
            var r = Transformation.Rotation(angle, axis, Origin);
            AxisX = r.Apply(AxisX); AxisY = r.Apply(AxisY); AxisZ = r.Apply(AxisZ);
        }

        /// <summary>The point at plane coordinates (x, y).</summary>
        internal Point3D PointAt(double x, double y) =>
            new Point3D(Origin.X + x * AxisX.X + y * AxisY.X, Origin.Y + x * AxisX.Y + y * AxisY.Y, Origin.Z + x * AxisX.Z + y * AxisY.Z);

        internal Plane Copy() => new Plane(Origin.Copy(), AxisX.Copy(), AxisY.Copy(), AxisZ.Copy());

        public static bool operator ==(Plane a, Plane b)
        {
            if (a is null || b is null) return a is null && b is null;
            return Near(a.Origin.X, b.Origin.X) && Near(a.Origin.Y, b.Origin.Y) && Near(a.Origin.Z, b.Origin.Z)
                && Same(a.AxisX, b.AxisX) && Same(a.AxisY, b.AxisY);
        }

        public static bool operator !=(Plane a, Plane b) => !(a == b);

        private static bool Same(Vector3D a, Vector3D b) => Near(a.X, b.X) && Near(a.Y, b.Y) && Near(a.Z, b.Z);
        private static bool Near(double a, double b) => Math.Abs(a - b) < 1e-9;
    }

    /// <summary>An affine transformation: a 3x3 linear part and a translation, p' = M p + t.</summary>
    public class Transformation
    {
        internal readonly double[,] m = { { 1, 0, 0, 0 }, { 0, 1, 0, 0 }, { 0, 0, 1, 0 } };

        public Transformation() { }

        /// <summary>Change of basis: local x, y, z become the given axes, the local origin becomes origin.</summary>
        public Transformation(Point3D origin, Vector3D xAxis, Vector3D yAxis, Vector3D zAxis)
        {
            double[][] cols = { new[] { xAxis.X, xAxis.Y, xAxis.Z }, new[] { yAxis.X, yAxis.Y, yAxis.Z },
                                new[] { zAxis.X, zAxis.Y, zAxis.Z }, new[] { origin.X, origin.Y, origin.Z } };
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 4; j++) m[i, j] = cols[j][i];
        }

        /// <summary>Makes this a pure translation by v.</summary>
        public void Translation(Vector3D v)
        {
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 4; j++) m[i, j] = i == j ? 1 : 0;
            m[0, 3] = v.X; m[1, 3] = v.Y; m[2, 3] = v.Z;
        }

        /// <summary>Composition: (a * b) applies b first, then a.</summary>
        public static Transformation operator *(Transformation a, Transformation b)
        {
            var r = new Transformation();
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 4; j++)
                {
                    double s = j == 3 ? a.m[i, 3] : 0;
                    for (int k = 0; k < 3; k++) s += a.m[i, k] * b.m[k, j];
                    r.m[i, j] = s;
                }
            return r;
        }

        /// <summary>Rotation by angle (radians, right hand) about an axis through center.</summary>
        internal static Transformation Rotation(double angle, Vector3D axis, Point3D center)
        {
            double len = axis.Length, x = axis.X / len, y = axis.Y / len, z = axis.Z / len;
            double c = Math.Cos(angle), s = Math.Sin(angle), k = 1 - c;
            var r = new Transformation();
            double[,] l = { { c + x * x * k, x * y * k - z * s, x * z * k + y * s },
                            { y * x * k + z * s, c + y * y * k, y * z * k - x * s },
                            { z * x * k - y * s, z * y * k + x * s, c + z * z * k } };
            r.SetLinear(l, center);
            return r;
        }

        /// <summary>Sets the linear part and the translation that keeps fixedPoint in place.</summary>
        internal void SetLinear(double[,] l, Point3D fixedPoint)
        {
            double[] f = { fixedPoint.X, fixedPoint.Y, fixedPoint.Z };
            for (int i = 0; i < 3; i++)
            {
                m[i, 3] = f[i];
                for (int j = 0; j < 3; j++) { m[i, j] = l[i, j]; m[i, 3] -= l[i, j] * f[j]; }
            }
        }

        internal Point3D Move(Point3D p) => new Point3D(
            m[0, 0] * p.X + m[0, 1] * p.Y + m[0, 2] * p.Z + m[0, 3],
            m[1, 0] * p.X + m[1, 1] * p.Y + m[1, 2] * p.Z + m[1, 3],
            m[2, 0] * p.X + m[2, 1] * p.Y + m[2, 2] * p.Z + m[2, 3]);

        /// <summary>Maps a point of an entity's geometry (the viewport's picking also hooks in here).</summary>
        internal virtual Point3D Apply(Point3D p) => p is null ? null : Move(p);

        internal Vector3D Apply(Vector3D v) => v is null ? null : new Vector3D(
            m[0, 0] * v.X + m[0, 1] * v.Y + m[0, 2] * v.Z,
            m[1, 0] * v.X + m[1, 1] * v.Y + m[1, 2] * v.Z,
            m[2, 0] * v.X + m[2, 1] * v.Y + m[2, 2] * v.Z);

        internal Plane Apply(Plane p) => p is null ? null : new Plane(Move(p.Origin), Apply(p.AxisX), Apply(p.AxisY), Apply(p.AxisZ));
    }

    /// <summary>Reflection in a plane.</summary>
    public class Mirror : Transformation
    {
        public Mirror(Plane plane)
        {
            var n = plane.AxisZ;
            double len = n.Length;
            double[] u = { n.X / len, n.Y / len, n.Z / len };
            var l = new double[3, 3];
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 3; j++) l[i, j] = (i == j ? 1 : 0) - 2 * u[i] * u[j];
            SetLinear(l, plane.Origin);
        }
    }

    /// <summary>An edge given by the indices of its two vertices.</summary>
    public class IndexLine
    {
        public IndexLine(int v1, int v2) { V1 = v1; V2 = v2; }
        public IndexLine(IndexLine another) : this(another.V1, another.V2) { }
        public int V1 { get; }
        public int V2 { get; }
    }

    /// <summary>A triangle given by the indices of its three vertices.</summary>
    public class IndexTriangle
    {
        public IndexTriangle(int v1, int v2, int v3) { V1 = v1; V2 = v2; V3 = v3; }
        public int V1 { get; }
        public int V2 { get; }
        public int V3 { get; }
    }
}
