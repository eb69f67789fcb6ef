// Stands in for the maker's DwgToGeom: drawing entities read as NTS geometries.
using System;
using System.Collections.Generic;
using NetTopologySuite.Geometries;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;
using Point = NetTopologySuite.Geometries.Point;

namespace Sydevex.Maps.Dwg
{
    public class DwgToGeom
    {
        public DwgToGeom() : this(new GeometryFactory()) { }

        public DwgToGeom(GeometryFactory factory)
        {
            GeometryFactory = factory;
        }

        public GeometryFactory GeometryFactory { get; }

        /// <summary>
        /// X and Y are made precise to the factory's precision model; Z is kept.
        /// </summary>
        public Coordinate GetCoordinate(Point3d p)
        {
            var pm = GeometryFactory.PrecisionModel;
            return new CoordinateZ(pm.MakePrecise(p.X), pm.MakePrecise(p.Y), p.Z);
        }

        public Point GetPoint(DBPoint point)
        {
            return GeometryFactory.CreatePoint(GetCoordinate(point.Position));
        }

        public Point GetPoint(BlockReference block)
        {
            return GeometryFactory.CreatePoint(GetCoordinate(block.Position));
        }

        /// <summary>
        /// A line, a polyline (its vertices at its elevation; arcs taken as chords) or a 3D
        /// polyline; a closed one ends on its first vertex.
        /// </summary>
        public LineString GetLineString(Curve curve)
        {
            var points = new List<Point3d>();
            switch (curve)
            {
                case Line line:
                    points.Add(line.StartPoint);
                    points.Add(line.EndPoint);
                    break;
                case Polyline pline:
                    for (int i = 0; i < pline.NumberOfVertices; i++)
                        points.Add(pline.GetPoint3dAt(i));
                    break;
                case Polyline3d pline3d:
                    for (int i = 0; i <= (int)pline3d.EndParam; i++)
                        points.Add(pline3d.GetPointAtParameter(i));
                    break;
                default:
                    throw new NotSupportedException(curve.GetType().Name);
            }
            if (curve.Closed && !points[0].IsEqualTo(points[points.Count - 1]))
                points.Add(points[0]);
            return GeometryFactory.CreateLineString(points.ConvertAll(GetCoordinate).ToArray());
        }

        public Geometry GetGeometry(Entity entity)
        {
            switch (entity)
            {
                case DBPoint point:
                    return GetPoint(point);
                case BlockReference block:
                    return GetPoint(block);
                default:
                    return GetLineString((Curve)entity);
            }
        }
    }
}
