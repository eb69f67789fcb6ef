// Stands in for the maker's constrained Delaunay triangulator: hands on to NTS's conforming Delaunay
// triangulation and traces contours and sections over its triangles.
using System;
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite.Geometries;
using NetTopologySuite.Index.Strtree;
using NetTopologySuite.LinearReferencing;
using NetTopologySuite.Operation.Linemerge;
using NetTopologySuite.Triangulate;
using NetTopologySuite.Triangulate.QuadEdge;
using NtsSegment = NetTopologySuite.Triangulate.Segment;
using NtsVertex = NetTopologySuite.Triangulate.QuadEdge.Vertex;
using NtsConstraintVertex = NetTopologySuite.Triangulate.ConstraintVertex;
using Triangle = NetTopologySuite.Geometries.Triangle;

namespace Sydevex.Maps.Triangulate
{
    public class ConstrainedDelaunayTriangulator
    {
        public class ContourSmoothOptions
        {
            public int Iterations { get; set; } = 2;
        }

        readonly List<NtsVertex> vertices;
        readonly double tolerance;
        readonly List<NtsSegment> segments = new List<NtsSegment>();
        readonly List<Polygon> boundaries = new List<Polygon>();
        readonly GeometryFactory factory = new GeometryFactory();
        ConformingDelaunayTriangulator cdt;
        bool enforced = true;

        public ConstrainedDelaunayTriangulator(IEnumerable<QuadEdge.Vertex> vertices, double tolerance)
        {
            this.vertices = vertices.Select(v => (NtsVertex)new NtsConstraintVertex(v.Coordinate)).ToList();
            this.tolerance = tolerance;
        }

        public double MaxEdgeLength { get; set; } = double.MaxValue;

        public QuadEdgeSubdivision Subdivision
        {
            get
            {
                // Constraint segments are enforced once, when the triangles are first asked for:
                // the breaklines (ends on the model) first, then with the rest added, so a boundary
                // drawn in 2D takes its heights from the model with the breaklines in.
                if (!enforced)
                {
                    var set = segments.Where(s => InModel(s.Start) && InModel(s.End)).ToList();
                    var rest = segments.Except(set).ToList();
                    Enforce(set);
                    set.AddRange(rest);
                    Enforce(set);
                    enforced = true;
                }
                return cdt.Subdivision;
            }
        }

        /// <summary>
        /// A constraint end that is not a vertex of the model (a boundary drawn in 2D) takes its
        /// height from the model, or from the nearest vertex outside it.
        /// </summary>
        private Coordinate OnModel(Coordinate c)
        {
            if (InModel(c))
                return c;
            var e = cdt.Subdivision.Locate(c);
            var t = new[] { e.Orig, e.Dest, e.LNext.Dest };
            double z = t.Any(v => cdt.Subdivision.IsFrameVertex(v))
                ? vertices.OrderBy(v => v.Coordinate.Distance(c)).First().Z
                : Triangle.InterpolateZ(c, t[0].Coordinate, t[1].Coordinate, t[2].Coordinate);
            return new CoordinateZ(c.X, c.Y, z);
        }

        private bool InModel(Coordinate c)
        {
            var env = new Envelope(c);
            env.ExpandBy(tolerance);
            return cdt.KDT.Query(env).Count > 0;
        }

        /// <summary>
        /// Enforcing splits a segment only at a vertex strictly inside its circle; an edge between
        /// vertices on that circle can still cross it. Each edge that crosses a constraint segment
        /// is then swapped, where its two triangles make a convex quadrilateral, until none crosses.
        /// </summary>
        private void Enforce(List<NtsSegment> set)
        {
            var ends = set.SelectMany(s => new[] { s.Start, s.End }).Select(c => (NtsVertex)new NtsConstraintVertex(OnModel(c))).ToList();
            cdt.SetConstraints(set, ends);
            cdt.EnforceConstraints();
            var lines = new STRtree<LineSegment>();
            foreach (var s in cdt.ConstraintSegments)
                lines.Insert(new Envelope(s.Start, s.End), s.LineSegment);
            for (bool swapped = true; swapped;)
            {
                swapped = false;
                foreach (var e in cdt.Subdivision.GetPrimaryEdges(false))
                {
                    var edge = new LineSegment(e.Orig.Coordinate, e.Dest.Coordinate);
                    var other = new LineSegment(e.OPrev.Dest.Coordinate, e.Sym.OPrev.Dest.Coordinate);
                    if (lines.Query(new Envelope(edge.P0, edge.P1)).Any(l => Crosses(l, edge)) && Crosses(other, edge))
                    {
                        NetTopologySuite.Triangulate.QuadEdge.QuadEdge.Swap(e);
                        swapped = true;
                    }
                }
            }
        }

        private bool Crosses(LineSegment a, LineSegment b)
        {
            return a.Distance(b) == 0 && new[] { a.Distance(b.P0), a.Distance(b.P1), b.Distance(a.P0), b.Distance(a.P1) }.Min() > tolerance;
        }

        public void FormInitialDelaunay()
        {
            var heights = new HeightOnSegment();
            cdt = new ConformingDelaunayTriangulator(vertices, tolerance) { VertexFactory = heights };
            heights.Cdt = cdt;
            cdt.SetConstraints(new List<NtsSegment>(), new List<NtsVertex>());
            cdt.FormInitialDelaunay();
        }

        public bool AddSegment(Segment segment)
        {
            if (segment.Start.Equals2D(segment.End, tolerance))
                return false;
            segments.Add(segment);
            enforced = false;
            return true;
        }

        public void AddBoundaries(IEnumerable<Polygon> polygons)
        {
            boundaries.AddRange(polygons);
        }

        public List<Polygon> GetBoundaries()
        {
            return boundaries;
        }

        /// <summary>
        /// The triangles of the model: none with an edge longer than MaxEdgeLength, and with
        /// boundaries, only those inside one.
        /// </summary>
        private List<Coordinate[]> Triangles()
        {
            return Subdivision.GetTriangleCoordinates(false).Where(t =>
                t[0].Distance(t[1]) <= MaxEdgeLength && t[1].Distance(t[2]) <= MaxEdgeLength && t[2].Distance(t[0]) <= MaxEdgeLength
                && (boundaries.Count == 0 || boundaries.Any(b => b.Contains(factory.CreatePoint(Triangle.Centroid(t[0], t[1], t[2])))))).ToList();
        }

        /// <summary>
        /// The contours at every multiple of the interval, one list per level, each line with
        /// its level as Z.
        /// </summary>
        public List<List<LineString>> GetContours(double interval, ContourSmoothOptions smoothOptions)
        {
            var levels = new SortedDictionary<long, Dictionary<(double, double, double, double), LineString>>();
            foreach (var t in Triangles())
            {
                double zmin = Math.Min(t[0].Z, Math.Min(t[1].Z, t[2].Z)), zmax = Math.Max(t[0].Z, Math.Max(t[1].Z, t[2].Z));
                for (long k = (long)Math.Ceiling(zmin / interval); k * interval <= zmax; k++)
                {
                    double level = k * interval;
                    var pts = new List<Coordinate>();
                    for (int i = 0; i < 3; i++)
                        if ((t[i].Z >= level) != (t[i + 1].Z >= level))
                            pts.Add(Cross(t[i], t[i + 1], level));
                    if (pts.Count != 2 || pts[0].Equals2D(pts[1]))
                        continue;
                    pts.Sort();
                    if (!levels.ContainsKey(k))
                        levels[k] = new Dictionary<(double, double, double, double), LineString>();
                    // A contour running along an edge comes from both its triangles; it is kept once.
                    levels[k][(pts[0].X, pts[0].Y, pts[1].X, pts[1].Y)] = factory.CreateLineString(pts.ToArray());
                }
            }
            var result = new List<List<LineString>>();
            foreach (var level in levels)
            {
                var merger = new LineMerger();
                merger.Add(level.Value.Values);
                result.Add(merger.GetMergedLineStrings().Select(g =>
                {
                    var c = g.Coordinates;
                    for (int i = 0; smoothOptions != null && i < smoothOptions.Iterations; i++)
                        c = Smooth(c);
                    return factory.CreateLineString(c.Select(x => (Coordinate)new CoordinateZ(x.X, x.Y, level.Key * interval)).ToArray());
                }).ToList());
            }
            return result;
        }

        private static Coordinate Cross(Coordinate a, Coordinate b, double level)
        {
            // Both triangles of an edge compute its crossing from the same end, so they meet exactly.
            if (a.CompareTo(b) > 0)
            {
                var s = a; a = b; b = s;
            }
            double f = (level - a.Z) / (b.Z - a.Z);
            return new Coordinate(a.X + f * (b.X - a.X), a.Y + f * (b.Y - a.Y));
        }

        /// <summary>
        /// One pass of corner cutting; the ends of an open line stay, a ring stays closed.
        /// </summary>
        private static Coordinate[] Smooth(Coordinate[] c)
        {
            bool closed = c.Length > 3 && c[0].Equals2D(c[c.Length - 1]);
            var r = new List<Coordinate>();
            if (!closed)
                r.Add(c[0]);
            for (int i = 0; i < c.Length - 1; i++)
            {
                r.Add(new Coordinate(0.75 * c[i].X + 0.25 * c[i + 1].X, 0.75 * c[i].Y + 0.25 * c[i + 1].Y));
                r.Add(new Coordinate(0.25 * c[i].X + 0.75 * c[i + 1].X, 0.25 * c[i].Y + 0.75 * c[i + 1].Y));
            }
            r.Add(closed ? r[0] : c[c.Length - 1]);
            return r.ToArray();
        }

        /// <summary>
        /// The line with the model's height (Z) at its vertices and where it crosses a triangle
        /// edge; NaN where it leaves the model.
        /// </summary>
        public LineString GetSection(LineString line)
        {
            var index = new STRtree<Polygon>();
            foreach (var t in Triangles())
            {
                var p = factory.CreatePolygon(t);
                index.Insert(p.EnvelopeInternal, p);
            }
            var lil = new LengthIndexedLine(line);
            var distances = new List<double> { 0 };
            for (int i = 1; i < line.NumPoints; i++)
                distances.Add(distances[i - 1] + line.GetCoordinateN(i).Distance(line.GetCoordinateN(i - 1)));
            foreach (var tri in index.Query(line.EnvelopeInternal))
                distances.AddRange(tri.Boundary.Intersection(line).Coordinates.Select(c => lil.Project(c)));
            var coords = distances.Distinct().OrderBy(d => d).Select(d =>
            {
                var c = lil.ExtractPoint(d);
                var env = new Envelope(c);
                env.ExpandBy(1e-6);
                var tri = index.Query(env).FirstOrDefault(p => p.Distance(factory.CreatePoint(c)) <= 1e-6);
                double z = tri == null ? double.NaN : Triangle.InterpolateZ(c, tri.Coordinates[0], tri.Coordinates[1], tri.Coordinates[2]);
                return (Coordinate)new CoordinateZ(c.X, c.Y, z);
            });
            return factory.CreateLineString(coords.ToArray());
        }

        /// <summary>
        /// A vertex splitting a constraint segment takes its height from along the segment,
        /// between the heights of the vertices at its ends.
        /// </summary>
        private class HeightOnSegment : ConstraintVertexFactory
        {
            public ConformingDelaunayTriangulator Cdt;

            private double Z(Coordinate c)
            {
                var env = new Envelope(c);
                env.ExpandBy(Cdt.Tolerance);
                var node = Cdt.KDT.Query(env).FirstOrDefault();
                return node == null ? c.Z : node.Data.Z;
            }

            public NtsConstraintVertex CreateVertex(Coordinate p, NtsSegment seg)
            {
                double len = seg.Start.Distance(seg.End), z0 = Z(seg.Start), z1 = Z(seg.End);
                double z = len == 0 ? z0 : z0 + (z1 - z0) * seg.Start.Distance(p) / len;
                return new NtsConstraintVertex(new CoordinateZ(p.X, p.Y, z));
            }
        }
    }
}
