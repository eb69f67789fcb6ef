// Part of the plain stand-in for ZwCAD's .NET API: curves (Line, Arc, Circle, Polyline, Polyline2d, Polyline3d) computed from straight and bulge-arc segments.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.Runtime;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    /// <summary>A straight piece (Bulge 0) or a plan arc from A to B (Bulge = tan(sweep/4)), over the parameters P0..P1.</summary>
    internal sealed class Segment
    {
        public Point3d A, B;
        public double Bulge, P0, P1;
        public Segment(Point3d a, Point3d b, double bulge, double p0, double p1) { A = a; B = b; Bulge = bulge; P0 = p0; P1 = p1; }
        bool IsArc => Math.Abs(Bulge) > 1e-12;
        double Chord => Math.Sqrt((B.X - A.X) * (B.X - A.X) + (B.Y - A.Y) * (B.Y - A.Y));
        double Sweep => 4 * Math.Atan(Bulge);
        double Radius => Chord / (2 * Math.Abs(Math.Sin(Sweep / 2)));
        Point3d Center
        {
            get
            {
                double d = Chord, h = Radius * Math.Cos(Sweep / 2) * Math.Sign(Bulge);
                double mx = (A.X + B.X) / 2, my = (A.Y + B.Y) / 2, nx = -(B.Y - A.Y) / d, ny = (B.X - A.X) / d;
                return new Point3d(mx + nx * h, my + ny * h, A.Z);
            }
        }
        double StartAngle { get { var c = Center; return Math.Atan2(A.Y - c.Y, A.X - c.X); } }
        public double Length => IsArc ? Radius * Math.Abs(Sweep) : A.DistanceTo(B);

        /// <summary>The point at fraction t (0..1) of the piece.</summary>
        public Point3d At(double t)
        {
            double z = A.Z + (B.Z - A.Z) * t;
            if (!IsArc) return new Point3d(A.X + (B.X - A.X) * t, A.Y + (B.Y - A.Y) * t, z);
            var c = Center; double r = Radius, a = StartAngle + Sweep * t;
            return new Point3d(c.X + r * Math.Cos(a), c.Y + r * Math.Sin(a), z);
        }
        /// <summary>The derivative with respect to the curve's parameter at fraction t.</summary>
        public Vector3d Derivative(double t)
        {
            double dp = P1 - P0;
            if (!IsArc) return (B - A) / dp;
            double r = Radius, a = StartAngle + Sweep * t, s = Sweep / dp;
            return new Vector3d(-r * Math.Sin(a) * s, r * Math.Cos(a) * s, (B.Z - A.Z) / dp);
        }
        /// <summary>The fraction of the nearest point; a straight piece may run past its ends when extended.</summary>
        public double Closest(Point3d p, bool extendStart, bool extendEnd)
        {
            double t;
            if (!IsArc)
            {
                var d = B - A; double l2 = d.DotProduct(d);
                t = l2 == 0 ? 0 : (p - A).DotProduct(d) / l2;
            }
            else
            {
                var c = Center;
                double a = Math.Atan2(p.Y - c.Y, p.X - c.X) - StartAngle;
                double u = Sweep > 0 ? Norm(a) : -Norm(-a);
                t = u / Sweep;
                if (t > 1 || t < 0) t = At(0).DistanceTo(p) <= At(1).DistanceTo(p) ? 0 : 1;
                return t;
            }
            if (t < 0 && !extendStart) t = 0;
            if (t > 1 && !extendEnd) t = 1;
            return t;
        }
        static double Norm(double a) { a %= 2 * Math.PI; return a < 0 ? a + 2 * Math.PI : a; }
        public double Param(double t) => P0 + (P1 - P0) * t;
        public IEnumerable<Point3d> ExtentPoints()
        {
            yield return A; yield return B;
            if (!IsArc) yield break;
            var c = Center; double r = Radius, a0 = StartAngle;
            for (int k = 0; k < 4; k++)
            {
                double u = Sweep > 0 ? Norm(k * Math.PI / 2 - a0) : -Norm(a0 - k * Math.PI / 2);
                if (Math.Abs(u) <= Math.Abs(Sweep)) yield return At(u / Sweep);
            }
        }

        /// <summary>Where two pieces cross in plan; Z is taken from the first piece.</summary>
        public static IEnumerable<Point3d> Intersections(Segment s, bool extS, Segment o, bool extO)
        {
            if (!s.IsArc && !o.IsArc)
            {
                double dx1 = s.B.X - s.A.X, dy1 = s.B.Y - s.A.Y, dx2 = o.B.X - o.A.X, dy2 = o.B.Y - o.A.Y;
                double den = dx1 * dy2 - dy1 * dx2;
                if (Math.Abs(den) < 1e-15) yield break;
                double t = ((o.A.X - s.A.X) * dy2 - (o.A.Y - s.A.Y) * dx2) / den, u = ((o.A.X - s.A.X) * dy1 - (o.A.Y - s.A.Y) * dx1) / den;
                const double e = 1e-10;
                if ((extS || (t >= -e && t <= 1 + e)) && (extO || (u >= -e && u <= 1 + e))) yield return s.At(t);
                yield break;
            }
            var cands = new List<Point3d>();
            if (s.IsArc && o.IsArc) cands.AddRange(CircleCircle(s.Center, s.Radius, o.Center, o.Radius));
            else
            {
                var line = s.IsArc ? o : s; var arc = s.IsArc ? s : o;
                cands.AddRange(LineCircle(line.A, line.B, arc.Center, arc.Radius));
            }
            foreach (var p in cands)
                if (s.Contains(p, extS) && o.Contains(p, extO)) yield return new Point3d(p.X, p.Y, s.At(s.Closest(p, extS, extS)).Z);
        }
        bool Contains(Point3d p, bool extend)
        {
            var q = At(Closest(p, extend, extend));
            return Math.Abs(q.X - p.X) < 1e-8 && Math.Abs(q.Y - p.Y) < 1e-8;
        }
        static IEnumerable<Point3d> LineCircle(Point3d a, Point3d b, Point3d c, double r)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y, fx = a.X - c.X, fy = a.Y - c.Y;
            double qa = dx * dx + dy * dy, qb = 2 * (fx * dx + fy * dy), qc = fx * fx + fy * fy - r * r, disc = qb * qb - 4 * qa * qc;
            if (disc < 0 || qa == 0) yield break;
            foreach (var sg in disc == 0 ? new[] { 1.0 } : new[] { 1.0, -1.0 })
            {
                double t = (-qb + sg * Math.Sqrt(disc)) / (2 * qa);
                yield return new Point3d(a.X + dx * t, a.Y + dy * t, 0);
            }
        }
        static IEnumerable<Point3d> CircleCircle(Point3d c1, double r1, Point3d c2, double r2)
        {
            double d = Math.Sqrt((c2.X - c1.X) * (c2.X - c1.X) + (c2.Y - c1.Y) * (c2.Y - c1.Y));
            if (d == 0 || d > r1 + r2 || d < Math.Abs(r1 - r2)) yield break;
            double a = (r1 * r1 - r2 * r2 + d * d) / (2 * d), h = Math.Sqrt(Math.Max(0, r1 * r1 - a * a));
            double mx = c1.X + a * (c2.X - c1.X) / d, my = c1.Y + a * (c2.Y - c1.Y) / d;
            yield return new Point3d(mx + h * (c2.Y - c1.Y) / d, my - h * (c2.X - c1.X) / d, 0);
            if (h > 0) yield return new Point3d(mx - h * (c2.Y - c1.Y) / d, my + h * (c2.X - c1.X) / d, 0);
        }
    }

    /// <summary>Lengths, parameters, nearest points and derivatives, all computed over the curve's segments.</summary>
    public abstract class Curve : Entity
    {
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        List<Segment> Segs => Segments().ToList();
        public virtual double StartParam => Segs.Count == 0 ? 0 : Segs[0].P0;
        public virtual double EndParam => Segs.Count == 0 ? 0 : Segs[Segs.Count - 1].P1;
        public virtual Point3d StartPoint => Segs.Count == 0 ? Point3d.Origin : Segs[0].A;
        public virtual Point3d EndPoint => Segs.Count == 0 ? Point3d.Origin : Segs[Segs.Count - 1].B;
        public bool Closed => IsClosedCurve;
        internal virtual bool IsClosedCurve => false;
        public double Length => Segs.Sum(s => s.Length);
        internal override IEnumerable<Point3d> ExtentPoints() => Segs.SelectMany(s => s.ExtentPoints());

        (Segment seg, double t) Nearest(Point3d p, bool extend)
        {
            var segs = Segs;
            if (segs.Count == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            return segs.Select((s, i) => { var t = s.Closest(p, extend && i == 0 && !IsClosedCurve, extend && i == segs.Count - 1 && !IsClosedCurve); return (s, t); })
                .OrderBy(x => x.s.At(x.t).DistanceTo(p)).First();
        }
        (Segment seg, double t) AtParam(double param)
        {
            var segs = Segs;
            if (segs.Count == 0 || param < StartParam - 1e-9 || param > EndParam + 1e-9) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            var s = segs.FirstOrDefault(x => param < x.P1 - 1e-12) ?? segs[segs.Count - 1];
            return (s, (param - s.P0) / (s.P1 - s.P0));
        }

        public Point3d GetClosestPointTo(Point3d givenPoint, bool extend) { var (s, t) = Nearest(givenPoint, extend); return s.At(t); }
        /// <summary>
        /// Any point gets the parameter of the nearest point on the curve, whereas ZwCAD throws
        /// eInvalidInput when the point does not lie on the curve.
        /// </summary>
        public double GetParameterAtPoint(Point3d point) { var (s, t) = Nearest(point, false); return s.Param(t); }
        public Point3d GetPointAtParameter(double value) { var (s, t) = AtParam(value); return s.At(t); }
        public double GetParameterAtDistance(double dist)
        {
            if (dist < -1e-9 || dist > Length + 1e-9) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            double run = 0;
            var segs = Segs;
            foreach (var s in segs)
            {
                if (dist <= run + s.Length || s == segs[segs.Count - 1]) return s.Param(s.Length == 0 ? 0 : Math.Min(1, (dist - run) / s.Length));
                run += s.Length;
            }
            return StartParam;
        }
        public Point3d GetPointAtDist(double value) => GetPointAtParameter(GetParameterAtDistance(value));
        public Vector3d GetFirstDerivative(double parameter) { var (s, t) = AtParam(parameter); return s.Derivative(t); }
        public Vector3d GetFirstDerivative(Point3d point) => GetFirstDerivative(GetParameterAtPoint(point));
    }

    public class Line : Curve
    {
        public Line() { }
        public Line(Point3d pointer1, Point3d pointer2) { StartPoint = pointer1; EndPoint = pointer2; }
        [JsonProperty] public new Point3d StartPoint { get; set; }
        [JsonProperty] public new Point3d EndPoint { get; set; }
        internal override IEnumerable<Segment> Segments() { yield return new Segment(StartPoint, EndPoint, 0, 0, Math.Max(StartPoint.DistanceTo(EndPoint), 1e-300)); }
        public override void TransformBy(Matrix3d m) { StartPoint = m * StartPoint; EndPoint = m * EndPoint; }
    }

    public class Circle : Curve
    {
        public Circle() { }
        public Circle(Point3d center, Vector3d normal, double radius) { Center = center; Normal = normal; Radius = radius; }
        [JsonProperty] public Point3d Center { get; set; }
        [JsonProperty] public double Radius { get; set; }
        internal override bool IsClosedCurve => true;
        internal override IEnumerable<Segment> Segments()
        {
            Point3d p0 = Center + new Vector3d(Radius, 0, 0), p1 = Center - new Vector3d(Radius, 0, 0);
            yield return new Segment(p0, p1, 1, 0, Math.PI);
            yield return new Segment(p1, p0, 1, Math.PI, 2 * Math.PI);
        }
        /// <summary>
        /// Only the radius and centre change here, and Normal stays as it was; ZwCAD also turns the
        /// circle's normal with the matrix.
        /// </summary>
        public override void TransformBy(Matrix3d m) { Radius *= m.ScaleFactor; Center = m * Center; }
    }

    public class Arc : Curve
    {
        [JsonProperty] public Point3d Center { get; set; }
        [JsonProperty] public double Radius { get; set; }
        [JsonProperty] public double StartAngle { get; set; }
        [JsonProperty] public double EndAngle { get; set; }
        double Sweep { get { var s = (EndAngle - StartAngle) % (2 * Math.PI); return s <= 0 ? s + 2 * Math.PI : s; } }
        Point3d On(double a) => Center + new Vector3d(Radius * Math.Cos(a), Radius * Math.Sin(a), 0);
        internal override IEnumerable<Segment> Segments() { yield return new Segment(On(StartAngle), On(StartAngle + Sweep), Math.Tan(Sweep / 4), StartAngle, StartAngle + Sweep); }
        public override void TransformBy(Matrix3d m)
        {
            double rot = m.RotationAngle;
            // Normal is left unchanged here, whereas ZwCAD also transforms the arc's normal with
            // the matrix.
            Radius *= m.ScaleFactor; Center = m * Center; StartAngle += rot; EndAngle += rot;
        }
    }

    /// <summary>A lightweight polyline: plan vertices with bulges at one elevation; parameter i is vertex i.</summary>
    public class Polyline : Curve
    {
        internal sealed class Vertex
        {
            [JsonProperty] public Point2d Point;
            [JsonProperty] public double Bulge, StartWidth, EndWidth;
        }
        [JsonProperty("Vertices")] readonly List<Vertex> vertices = new List<Vertex>();
        public Polyline() { }
        public Polyline(int vertices) { }
        [JsonProperty] public double Elevation { get; set; }
        [JsonProperty("Closed")] public new bool Closed { get; set; }
        public int NumberOfVertices => vertices.Count;
        internal override bool IsClosedCurve => Closed;
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth) =>
            vertices.Insert(index, new Vertex { Point = pt, Bulge = bulge, StartWidth = startWidth, EndWidth = endWidth });
        public Point2d GetPoint2dAt(int index) => vertices[index].Point;
        public Point3d GetPoint3dAt(int index) => new Point3d(vertices[index].Point.X, vertices[index].Point.Y, Elevation);
        internal override IEnumerable<Segment> Segments()
        {
            int n = vertices.Count, count = Closed ? n : n - 1;
            for (int i = 0; i < count; i++)
                yield return new Segment(GetPoint3dAt(i), GetPoint3dAt((i + 1) % n), vertices[i].Bulge, i, i + 1);
        }
        internal override IEnumerable<Point3d> ExtentPoints() => vertices.Count == 1 ? new[] { GetPoint3dAt(0) } : base.ExtentPoints();
        public override Point3d StartPoint => vertices.Count == 0 ? Point3d.Origin : GetPoint3dAt(0);
        public override Point3d EndPoint => vertices.Count == 0 ? Point3d.Origin : Closed ? GetPoint3dAt(0) : GetPoint3dAt(vertices.Count - 1);
        public override void TransformBy(Matrix3d m)
        {
            bool mirror = m.GetDeterminant() < 0;
            if (vertices.Count > 0) Elevation = (m * GetPoint3dAt(0)).Z;
            foreach (var v in vertices)
            {
                var p = m * new Point3d(v.Point.X, v.Point.Y, 0);
                v.Point = new Point2d(p.X, p.Y);
                if (mirror) v.Bulge = -v.Bulge;
            }
        }
    }

    /// <summary>An old-style 2D polyline; only its elevation is asked for.</summary>
    public class Polyline2d : Curve
    {
        [JsonProperty] public double Elevation { get; set; }
    }

    /// <summary>A 3D polyline: its vertices are objects it owns (enumerating it gives their ids).</summary>
    public class Polyline3d : Curve, IEnumerable<ObjectId>
    {
        [JsonProperty("Vertices")] readonly List<PolylineVertex3d> vertices = new List<PolylineVertex3d>();
        public Polyline3d() { }
        public Polyline3d(Poly3dType type, Point3dCollection vertices, bool closed)
        {
            PolyType = type; Closed = closed;
            foreach (Point3d p in vertices) this.vertices.Add(new PolylineVertex3d(p));
        }
        [JsonProperty] public Poly3dType PolyType { get; set; }
        [JsonProperty("Closed")] public new bool Closed { get; set; }
        internal override bool IsClosedCurve => Closed;
        List<PolylineVertex3d> Live => vertices.Where(v => !v.IsErased).ToList();
        internal override IEnumerable<Segment> Segments()
        {
            var v = Live; int n = v.Count, count = Closed ? n : n - 1;
            for (int i = 0; i < count; i++) yield return new Segment(v[i].Position, v[(i + 1) % n].Position, 0, i, i + 1);
        }
        internal override IEnumerable<Point3d> ExtentPoints() => Live.Select(v => v.Position);
        public override Point3d StartPoint => Live.Count == 0 ? Point3d.Origin : Live[0].Position;
        public override Point3d EndPoint => Live.Count == 0 ? Point3d.Origin : Closed ? Live[0].Position : Live[Live.Count - 1].Position;
        public IEnumerator<ObjectId> GetEnumerator() => Live.Select(v => v.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override IEnumerable<DBObject> OwnedObjects() => vertices;
        public override void TransformBy(Matrix3d m) { foreach (var v in vertices) v.Position = m * v.Position; }
    }

    public class PolylineVertex3d : Entity
    {
        public PolylineVertex3d() { }
        public PolylineVertex3d(Point3d position) { Position = position; }
        [JsonProperty] public Point3d Position { get; set; }
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public override void TransformBy(Matrix3d m) => Position = m * Position;
    }
}
