// Stands in for the maker's KtimaDGM.Active: the library's geometry factory, drawing reader and layer helper.
using NetTopologySuite.Geometries;
using Sydevex.Maps.Dwg;
using ZwSoft.ZwCAD.DatabaseServices;

namespace KtimaDGM
{
    public static class Active
    {
        public static GeometryFactory LowGeometryFactory { get; } = new GeometryFactory();

        public static DwgToGeom LowConverter { get; } = new DwgToGeom(LowGeometryFactory);

        public static ObjectId CreateLayer(string name)
        {
            return Sydevex.Maps.Dwg.Active.CreateLayer(name);
        }
    }
}
