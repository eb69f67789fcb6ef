// Stands in for the maker's KtimaDGMLib geometry helpers.
using System.Collections.Generic;
using NetTopologySuite.Geometries;
using NetTopologySuite.Operation.Union;

namespace KtimaDGMLib
{
    public static class GeometryExtensions
    {
        /// <summary>
        /// The geometries merged into one.
        /// </summary>
        public static Geometry Union(this IEnumerable<Geometry> geometries)
        {
            return UnaryUnionOp.Union(geometries);
        }
    }
}
