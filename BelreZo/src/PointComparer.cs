using System.Collections.Generic;

namespace BelreZo
{
    /// <summary>
    /// Two points are the same when they have the same name and the same plan position.
    /// </summary>
    public class PointComparer : IEqualityComparer<Point>
    {
        public bool Equals(Point a, Point b)
        {
            return a.Name == b.Name && a.X == b.X && a.Y == b.Y;
        }

        public int GetHashCode(Point p)
        {
            return (p.Name ?? "").GetHashCode() ^ p.X.GetHashCode() ^ p.Y.GetHashCode();
        }
    }
}
