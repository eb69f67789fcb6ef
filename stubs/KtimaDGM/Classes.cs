// Stand-in for KtimaDGM.Classes (the maker's library): a surveyed outline and the naming of its vertices.
using System;
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite.Geometries;

namespace KtimaDGM.Classes
{
    public class Geotem
    {
        public enum GeotemTypeEnum { OikOria }

        public Geometry Poly { get; set; }
        public GeotemTypeEnum GeotemType { get; set; }
        /// <summary>The named vertices, in naming order; filled by GeotemLabeler.</summary>
        public List<Geometries.Point> Points { get; set; } = new List<Geometries.Point>();

        public string GetTableTitle(string name)
        {
            return ("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ " + name).Trim();
        }
    }

    public static class GeotemLabeler
    {
        public enum NameKind { Numbers, Letters }

        public class PointNameType
        {
            public NameKind Type { get; set; }
            public string Prefix { get; set; } = "";
        }

        const string Letters = "ΑΒΓΔΕΖΗΘΙΚΛΜΝΞΟΠΡΣΤΥΦΧΨΩ";

        public static string PointName(PointNameType type, int i)
        {
            if (type.Type == NameKind.Numbers) return type.Prefix + (i + 1);
            return type.Prefix + Letters[i % Letters.Length] + (i >= Letters.Length ? (i / Letters.Length).ToString() : "");
        }

        /// <summary>
        /// Names the vertices of each geotem whose type has a naming rule, starting at its first
        /// vertex and running clockwise or not; a vertex within toler of a point in namedPts takes
        /// that point's name, new points are added to namedPts.
        /// </summary>
        public static List<Geotem> GetGeotemWithNamedPoints(double toler, List<Geotem> geotems, SortedDictionary<Geotem.GeotemTypeEnum, PointNameType> nameTypes,
            bool clockwise, double offset, double textHeight, List<Geometries.Point> namedPts)
        {
            var result = new List<Geotem>();
            foreach (var g in geotems)
            {
                if (!nameTypes.TryGetValue(g.GeotemType, out var type)) continue;
                var poly = g.Poly as Polygon;
                var cs = (poly != null ? poly.ExteriorRing.Coordinates : g.Poly.Coordinates).ToList();
                if (poly != null)
                {
                    cs.RemoveAt(cs.Count - 1);
                    // Signed area > 0: counter-clockwise; keep the first vertex, reverse the rest.
                    if (SignedArea(cs) > 0 == clockwise) cs.Reverse(1, cs.Count - 1);
                }
                int k = namedPts.Count;
                for (int i = 0; i < cs.Count; i++)
                {
                    var c = cs[i];
                    var known = namedPts.FirstOrDefault(p => p.Coordinate.Distance(c) <= toler);
                    if (known == null)
                    {
                        known = new Geometries.Point { Name = PointName(type, k++), Coordinate = c };
                        namedPts.Add(known);
                    }
                    var pt = new Geometries.Point { Name = known.Name, Coordinate = c };
                    pt.LabelCoordinate = LabelAt(g.Poly, cs, i, poly != null, offset);
                    g.Points.Add(pt);
                }
                result.Add(g);
            }
            return result;
        }

        static double SignedArea(List<Coordinate> cs)
        {
            double a = 0;
            for (int i = 0; i < cs.Count; i++)
            {
                var p = cs[i]; var q = cs[(i + 1) % cs.Count];
                a += p.X * q.Y - q.X * p.Y;
            }
            return a / 2;
        }

        // The label sits offset away from the vertex, outside the polygon, along the corner's bisector.
        static Coordinate LabelAt(Geometry geom, List<Coordinate> cs, int i, bool closed, double offset)
        {
            var c = cs[i];
            var prev = i > 0 ? cs[i - 1] : closed ? cs[cs.Count - 1] : null;
            var next = i < cs.Count - 1 ? cs[i + 1] : closed ? cs[0] : null;
            double dx = 0, dy = 0;
            if (prev != null) { var l = c.Distance(prev); if (l > 0) { dx += (c.X - prev.X) / l; dy += (c.Y - prev.Y) / l; } }
            if (next != null) { var l = c.Distance(next); if (l > 0) { dx += (c.X - next.X) / l; dy += (c.Y - next.Y) / l; } }
            double len = Math.Sqrt(dx * dx + dy * dy);
            if (len < 1e-9)
            {
                var o = next ?? prev;
                if (o == null) return new Coordinate(c.X + offset, c.Y);
                double l = c.Distance(o);
                dx = -(o.Y - c.Y) / l; dy = (o.X - c.X) / l; len = 1;
            }
            var lc = new Coordinate(c.X + dx / len * offset, c.Y + dy / len * offset);
            if (closed && geom.Contains(geom.Factory.CreatePoint(lc)))
                lc = new Coordinate(c.X - dx / len * offset, c.Y - dy / len * offset);
            return lc;
        }
    }
}
