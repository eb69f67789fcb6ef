/*
 * Holds a point's position, elevation, drawing entity id, layer and label colors, and hands its
 * position to NetTopologySuite as a 3D or plan coordinate.
 */
using ZwSoft.ZwCAD.DatabaseServices;
using NetTopologySuite.Geometries;
using ZwSoft.ZwCAD.Colors;

namespace BelreZo
{
    public class Point
    {
        public string Name { get; set; }
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// Kept separate from Z: Projector uses it as the height to draw, and on projected points
        /// it is overwritten with the signed offset stored in Z.
        /// </summary>
        public double BlockElevation { get; set; }
        public ObjectId ObjectId { set; get; }
        public string poLayer { set; get; }
        public Color poNameColor {set; get; }
        public Color poDescriptionColor { set; get; }
        public Color poElevationColor {set; get; }
        /// <summary>
        /// Keeps Z as the third ordinate; GetCoordinate2D drops it for planar projection.
        /// </summary>
        public Coordinate GetCoordinate3D()
        {
            return new CoordinateZ(X, Y, Z);
        }

        public Coordinate GetCoordinate2D()
        {
            return new Coordinate(X, Y);
        }
    }
}
