// Stand-in for the devDept Eyeshot CAD library, which cannot be had here: the entities of
// devDept.Eyeshot.Entities. Each keeps in public properties the geometry that RallaVik or its tests
// read back and applies Translate, Rotate and TransformBy to it; nothing is tessellated or drawn.
using System;
using System.Collections.Generic;
using System.Globalization;
using devDept.Geometry;
using devDept.Graphics;

namespace devDept.Eyeshot.Entities
{
    public interface ICurve { }

    public interface IFace { }

    public abstract class Entity
    {
        public int LayerIndex { get; set; }
        public bool Visible { get; set; } = true;

        public void Translate(double dx, double dy, double dz)
        {
            var t = new Transformation();
            t.Translation(new Vector3D(dx, dy, dz));
            Map(t);
        }

        /// <summary>Turns by angle (radians) about an axis through the origin.</summary>
        public void Rotate(double angle, Vector3D axis) => Rotate(angle, axis, Point3D.Origin);

        public void Rotate(double angle, Vector3D axis, Point3D center) => Map(Transformation.Rotation(angle, axis, center));

        public void TransformBy(Transformation transformation) => Map(transformation);

        /// <summary>A deep copy: no point, plane or curve is shared with the original.</summary>
        public object Clone() => Transformed(new Transformation());

        protected virtual void Draw(DrawParams data) { }
        protected virtual void Render(RenderParams data) { }

        /// <summary>
        /// Replaces each piece of geometry the entity holds by its image under t. Points, planes and
        /// curves are replaced, never changed, so geometry shared with other objects stays as it was.
        /// </summary>
        internal virtual void Map(Transformation t) { }

        internal Entity Transformed(Transformation t)
        {
            var e = (Entity)MemberwiseClone();
            e.Map(t);
            return e;
        }

        internal static ICurve Transformed(ICurve curve, Transformation t) => (ICurve)((Entity)curve).Transformed(t);
    }

    public class Line : Entity, ICurve
    {
        public Line(Point3D start, Point3D end) { StartPoint = start.Copy(); EndPoint = end.Copy(); }
        public Line(double x1, double y1, double x2, double y2) : this(new Point3D(x1, y1), new Point3D(x2, y2)) { }
        public Line(Plane plane, Point2D start, Point2D end) : this(plane.PointAt(start.X, start.Y), plane.PointAt(end.X, end.Y)) { }

        public Point3D StartPoint { get; private set; }
        public Point3D EndPoint { get; private set; }

        internal override void Map(Transformation t) { StartPoint = t.Apply(StartPoint); EndPoint = t.Apply(EndPoint); }
    }

    /// <summary>Nobody reads an arc's geometry back, so the stand-in keeps none.</summary>
    public class Arc : Entity, ICurve
    {
        public Arc(Point3D center, Point3D start, Point3D end) { }

        public Arc(Point3D center, double radius, double startAngle, double endAngle) { }
    }

    public class Circle : Entity, ICurve
    {
        public Circle(Point3D center, double radius) : this(Plane.XY, center, radius) { }

        /// <summary>A circle in a plane parallel to the given one, through center.</summary>
        public Circle(Plane plane, Point3D center, double radius)
        {
            Plane = new Plane(center.Copy(), plane.AxisX.Copy(), plane.AxisY.Copy(), plane.AxisZ.Copy());
            Radius = radius;
        }

        public Plane Plane { get; private set; }
        public double Radius { get; private set; }

        internal override void Map(Transformation t) => Plane = t.Apply(Plane);
    }

    public class CompositeCurve : Entity, ICurve
    {
        /// <summary>Keeps the curves themselves, so a curve changed afterwards changes the composite too.</summary>
        public CompositeCurve(IEnumerable<ICurve> curves) { CurveList = new List<ICurve>(curves); }
        public CompositeCurve(params ICurve[] curves) : this((IEnumerable<ICurve>)curves) { }

        public List<ICurve> CurveList { get; private set; }

        internal override void Map(Transformation t) => CurveList = CurveList.ConvertAll(c => Transformed(c, t));
    }

    public class LinearPath : Entity, ICurve
    {
        public LinearPath(Point3D[] vertices) { Vertices = Array.ConvertAll(vertices, p => p.Copy()); }

        public Point3D[] Vertices { get; private set; }

        internal override void Map(Transformation t) => Vertices = Array.ConvertAll(Vertices, t.Apply);
    }

    /// <summary>A planar region bounded by one closed curve.</summary>
    public class Region : Entity
    {
        public Region(ICurve contour) { Contour = contour; }

        public ICurve Contour { get; private set; }

        internal override void Map(Transformation t) => Contour = Transformed(Contour, t);

        public Surface[] RevolveAsSurface(double startAngle, double endAngle, Vector3D axis, Point3D center) =>
            new[] { Revolved(new Surface(this), axis) };

        /// <summary>Revolves this region; contour is the outline it was made from and adds nothing to it.</summary>
        public Solid RevolveAsSolid(ICurve contour, double tolerance, double startAngle, double endAngle,
                                    Vector3D axis, Point3D center, int slices) =>
            Revolved(new Solid(this), axis);

        public Solid ExtrudeAsSolid(Vector3D direction, double tolerance) => new Solid(this);

        private static T Revolved<T>(T e, Vector3D axis) where T : SweptEntity
        {
            e.Axis = axis.Copy();
            return e;
        }
    }

    public class RectangularRegion : Region
    {
        /// <summary>
        /// A dx by dy rectangle in the plane, turned by angle (radians) about (x, y), which is its
        /// centre when centered is True (as RallaVik passes it) and its lower-left corner otherwise.
        /// </summary>
        public RectangularRegion(Plane plane, double x, double y, double dx, double dy, double angle, bool centered)
            : base(Outline(plane, x, y, dx, dy, angle, centered)) { }

        private static LinearPath Outline(Plane plane, double x, double y, double dx, double dy, double angle, bool centered)
        {
            double x0 = centered ? -dx / 2 : 0, y0 = centered ? -dy / 2 : 0, c = Math.Cos(angle), s = Math.Sin(angle);
            double[] u = { x0, x0 + dx, x0 + dx, x0, x0 }, v = { y0, y0, y0 + dy, y0 + dy, y0 };
            var pts = new Point3D[5];
            for (int i = 0; i < 5; i++) pts[i] = plane.PointAt(x + u[i] * c - v[i] * s, y + u[i] * s + v[i] * c);
            return new LinearPath(pts);
        }
    }

    /// <summary>
    /// The stand-in's common base of Surface and Solid: a copy of the region they were made from
    /// and the Axis it was revolved about or the Rail it was swept along.
    /// </summary>
    public abstract class SweptEntity : Entity
    {
        internal SweptEntity(Region section) { Section = (Region)section.Clone(); }

        public Region Section { get; private set; }
        public ICurve Rail { get; internal set; }
        public Vector3D Axis { get; internal set; }

        internal override void Map(Transformation t)
        {
            Section = (Region)Section.Transformed(t);
            if (Rail != null) Rail = Transformed(Rail, t);
            Axis = t.Apply(Axis);
        }
    }

    public class Surface : SweptEntity
    {
        internal Surface(Region section) : base(section) { }
    }

    public class Solid : SweptEntity
    {
        internal Solid(Region section) : base(section) { }

        public static Solid Sweep(ICurve rail, Region section, double tolerance, sweepMethodType method) =>
            new Solid(section) { Rail = Transformed(rail, new Transformation()) };

        /// <summary>Nobody reads the cut back, so the stand-in keeps none.</summary>
        public void ExtrudeRemove(Region region, Vector3D direction, double tolerance, bool flag) { }
    }

    public class Text : Entity
    {
        public Text(Plane plane, Point3D insertionPoint, string textString, double height)
        {
            Plane = plane.Copy(); InsertionPoint = insertionPoint.Copy(); TextString = textString; Height = height;
        }

        public Text(Text another) : this(another.Plane, another.InsertionPoint, another.TextString, another.Height)
        {
            LayerIndex = another.LayerIndex; Visible = another.Visible;
        }

        public Plane Plane { get; private set; }
        public Point3D InsertionPoint { get; set; }
        public virtual string TextString { get; set; }
        public double Height { get; private set; }

        internal override void Map(Transformation t) { Plane = t.Apply(Plane); InsertionPoint = t.Apply(InsertionPoint); }
    }

    public abstract class Dimension : Text
    {
        internal Dimension(Plane plane, Point3D dimLinePosition, double textHeight) : base(plane, dimLinePosition, null, textHeight)
        {
            DimLinePosition = dimLinePosition.Copy();
        }

        public Point3D DimLinePosition { get; set; }
        public string TextOverride { get; set; }
        public double ArrowheadSize { get; set; }

        /// <summary>The text shown: TextOverride when one is set, else the measured value.</summary>
        public override string TextString
        {
            get => string.IsNullOrEmpty(TextOverride) ? Measure().ToString(CultureInfo.InvariantCulture) : TextOverride;
        }

        internal abstract double Measure();

        internal override void Map(Transformation t) { base.Map(t); DimLinePosition = t.Apply(DimLinePosition); }
    }

    public class LinearDim : Dimension
    {
        public LinearDim(Plane plane, Point3D extPt1, Point3D extPt2, Point3D dimLinePosition, double textHeight)
            : base(plane, dimLinePosition, textHeight)
        {
            ExtPt1 = extPt1.Copy(); ExtPt2 = extPt2.Copy();
        }

        public Point3D ExtPt1 { get; private set; }
        public Point3D ExtPt2 { get; private set; }

        /// <summary>The distance between the extension points along the plane's X axis.</summary>
        internal override double Measure()
        {
            var d = new Vector3D(ExtPt1, ExtPt2);
            var a = Plane.AxisX;
            return Math.Abs(d.X * a.X + d.Y * a.Y + d.Z * a.Z) / a.Length;
        }

        internal override void Map(Transformation t) { base.Map(t); ExtPt1 = t.Apply(ExtPt1); ExtPt2 = t.Apply(ExtPt2); }
    }

    public class DiametricDim : Dimension
    {
        public DiametricDim(Circle circle, Point3D dimLinePosition, double textHeight)
            : base(circle.Plane, dimLinePosition, textHeight) { Circle = (Circle)circle.Clone(); }

        public Circle Circle { get; private set; }

        internal override double Measure() => 2 * Circle.Radius;

        internal override void Map(Transformation t) { base.Map(t); Circle = (Circle)Circle.Transformed(t); }
    }

    public class RadialDim : Dimension
    {
        public RadialDim(Circle circle, Point3D dimLinePosition, double textHeight)
            : base(circle.Plane, dimLinePosition, textHeight) { Circle = (Circle)circle.Clone(); }

        public Circle Circle { get; private set; }

        internal override double Measure() => Circle.Radius;

        internal override void Map(Transformation t) { base.Map(t); Circle = (Circle)Circle.Transformed(t); }
    }

    /// <summary>A triangle mesh: vertices and the triangles that index them.</summary>
    public class Mesh : Entity, IFace
    {
        public Mesh(Point3D[] vertices, IndexTriangle[] triangles) { Vertices = vertices; Triangles = triangles; }

        public Point3D[] Vertices { get; private set; }
        public IndexTriangle[] Triangles { get; }

        internal override void Map(Transformation t) => Vertices = Array.ConvertAll(Vertices, t.Apply);

        /// <summary>
        /// The segments in which the plane cuts the triangles, one Line a crossed triangle; a
        /// vertex within tol of the plane counts as on it.
        /// </summary>
        public ICurve[] Section(Plane plane, double tol)
        {
            var n = plane.AxisZ;
            double Dist(Point3D p) => (p.X - plane.Origin.X) * n.X + (p.Y - plane.Origin.Y) * n.Y + (p.Z - plane.Origin.Z) * n.Z;
            var curves = new List<ICurve>();
            foreach (var tri in Triangles)
            {
                var v = new[] { Vertices[tri.V1], Vertices[tri.V2], Vertices[tri.V3] };
                var cut = new List<Point3D>();
                for (int i = 0; i < 3; i++)
                {
                    Point3D a = v[i], b = v[(i + 1) % 3];
                    double da = Dist(a), db = Dist(b);
                    if (Math.Abs(da) <= tol) cut.Add(a);
                    else if (Math.Abs(db) > tol && da * db < 0)
                    {
                        double f = da / (da - db);
                        cut.Add(new Point3D(a.X + f * (b.X - a.X), a.Y + f * (b.Y - a.Y), a.Z + f * (b.Z - a.Z)));
                    }
                }
                if (cut.Count == 2) curves.Add(new Line(cut[0], cut[1]));
            }
            return curves.ToArray();
        }
    }
}
