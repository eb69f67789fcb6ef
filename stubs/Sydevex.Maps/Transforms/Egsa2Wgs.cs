// Stand-in for the maker's predefined transform: Greek Grid (EPSG:2100, GGRS87) to WGS84 longitude/latitude, computed by ProjNET.
using NetTopologySuite.Geometries;
using ProjNet.CoordinateSystems;
using ProjNet.CoordinateSystems.Transformations;

namespace Sydevex.Maps.Transforms.Predefined
{
    public class Egsa2Wgs
    {
        const string GreekGrid = "PROJCS[\"GGRS87 / Greek Grid\",GEOGCS[\"GGRS87\",DATUM[\"Greek_Geodetic_Reference_System_1987\"," +
            "SPHEROID[\"GRS 1980\",6378137,298.257222101],TOWGS84[-199.87,74.79,246.62,0,0,0,0]],PRIMEM[\"Greenwich\",0]," +
            "UNIT[\"degree\",0.0174532925199433]],PROJECTION[\"Transverse_Mercator\"],PARAMETER[\"latitude_of_origin\",0]," +
            "PARAMETER[\"central_meridian\",24],PARAMETER[\"scale_factor\",0.9996],PARAMETER[\"false_easting\",500000]," +
            "PARAMETER[\"false_northing\",0],UNIT[\"metre\",1],AUTHORITY[\"EPSG\",\"2100\"]]";

        public static Egsa2Wgs MathTransform { get; } = new Egsa2Wgs();

        readonly MathTransform transform = new CoordinateTransformationFactory().CreateFromCoordinateSystems(
            new CoordinateSystemFactory().CreateFromWkt(GreekGrid), GeographicCoordinateSystem.WGS84).MathTransform;

        public Coordinate Transform(Coordinate c)
        {
            var (x, y) = transform.Transform(c.X, c.Y);
            return new Coordinate(x, y);
        }
    }
}
