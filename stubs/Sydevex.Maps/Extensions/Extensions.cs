// Stands in for the maker's geometry extension methods.
using System.Collections.Generic;
using NetTopologySuite.Geometries;

namespace Sydevex.Maps.Extensions
{
    public static class Extensions
    {
        /// <summary>
        /// A 3D line as (distance along it, height) lines, one per run of vertices with a height.
        /// </summary>
        public static IEnumerable<LineString> GetProfile(this LineString line)
        {
            var parts = new List<LineString>();
            var part = new List<Coordinate>();
            double distance = 0;
            for (int i = 0; i <= line.NumPoints; i++)
            {
                var c = i < line.NumPoints ? line.GetCoordinateN(i) : null;
                if (i > 0 && c != null)
                    distance += c.Distance(line.GetCoordinateN(i - 1));
                if (c != null && !double.IsNaN(c.Z))
                    part.Add(new Coordinate(distance, c.Z));
                else
                {
                    if (part.Count > 1)
                        parts.Add(new LineString(part.ToArray()));
                    part = new List<Coordinate>();
                }
            }
            return parts;
        }

        public static bool IsEmpty(this Coordinate c)
        {
            return double.IsNaN(c.X) || double.IsNaN(c.Y);
        }
    }
}
