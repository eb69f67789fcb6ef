// Stand-in for KtimaDGM.Geometries (the maker's library): a named vertex with its label position.
using NetTopologySuite.Geometries;

namespace KtimaDGM.Geometries
{
    public class Point
    {
        public string Name { get; set; }
        public Coordinate Coordinate { get; set; }
        public Coordinate LabelCoordinate { get; set; }
    }
}
