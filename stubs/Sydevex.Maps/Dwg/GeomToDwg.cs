// Stands in for the maker's GeomToDwg: NTS geometries made into drawing entities.
using System.Linq;
using NetTopologySuite.Geometries;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;
using Point = NetTopologySuite.Geometries.Point;

namespace Sydevex.Maps.Dwg
{
    public class GeomToDwg
    {
        public GeomToDwg() : this(new GeometryFactory()) { }

        public GeomToDwg(GeometryFactory factory)
        {
        }

        private static double Z(Coordinate c)
        {
            return double.IsNaN(c.Z) ? 0 : c.Z;
        }

        /// <summary>
        /// A polyline at the elevation of the first vertex; a ring becomes a closed polyline.
        /// </summary>
        public Polyline GetPolyline(LineString line)
        {
            var coords = line.Coordinates;
            bool closed = coords.Length > 3 && coords[0].Equals2D(coords[coords.Length - 1]);
            var pline = new Polyline();
            for (int i = 0; i < coords.Length - (closed ? 1 : 0); i++)
                pline.AddVertexAt(i, new Point2d(coords[i].X, coords[i].Y), 0, 0, 0);
            pline.Closed = closed;
            pline.Elevation = Z(coords[0]);
            return pline;
        }

        public Polyline3d GetPolyline3d(LineString line)
        {
            var points = new Point3dCollection(line.Coordinates.Select(c => new Point3d(c.X, c.Y, Z(c))).ToArray());
            return new Polyline3d(Poly3dType.SimplePoly, points, false);
        }

        public DBPoint GetDbPoint(Point point)
        {
            return new DBPoint(new Point3d(point.X, point.Y, Z(point.Coordinate)));
        }
    }
}
