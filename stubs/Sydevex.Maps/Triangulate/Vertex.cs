// Stands in for the maker's triangulation vertices and constraint segments, on NTS's own.
using NetTopologySuite.Geometries;

namespace Sydevex.Maps.Triangulate.QuadEdge
{
    public class Vertex : NetTopologySuite.Triangulate.QuadEdge.Vertex
    {
        public Vertex(Coordinate c) : base(c) { }
    }
}

namespace Sydevex.Maps.Triangulate
{
    public class ConstraintVertex : QuadEdge.Vertex
    {
        public ConstraintVertex(Coordinate c) : base(c) { }
    }

    public class Segment : NetTopologySuite.Triangulate.Segment
    {
        public Segment(Coordinate start, Coordinate end) : base(start, end) { }
    }
}
