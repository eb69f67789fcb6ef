/*
 * Prepares breakline and point data for terrain building by checking line vertices and segments
 * against a point set. Each call builds its own index from the caller's lists: a quadtree of line
 * segments or a KD-tree of points. The only state shared between calls is the precision model. One
 * method finds where lines cross, two find vertices with no matching point or points lying just
 * off a line, one gives breakline vertices heights from matching points and fills the gaps, and
 * one hands sampling to an external process.
 */
using NetTopologySuite.Algorithm;
using NetTopologySuite.Geometries;
using NetTopologySuite.Index.KdTree;
using NetTopologySuite.Index.Quadtree;
using System;
using System.Collections.Generic;
using System.Linq;
using ExternalProcessDriver;

namespace FenviVex.PrepareData
{
    public class TerrainPrepare
    {
        /// <summary>
        /// The default precision model is floating, so intersection points are not snapped to a
        /// grid.
        /// </summary>
        PrecisionModel pm = new PrecisionModel();

        public List<Coordinate> GetIntersections(List<LineString> lineStrings)
        {
            var lineIntersector = new RobustLineIntersector();
            lineIntersector.PrecisionModel = pm;

            var segments = GetSegments(lineStrings).ToArray();
            var quadtree = GetQuadtree(segments);
            var intersections = new List<Coordinate>();
            foreach (LineSegment segment in segments)
            {
                var env = new Envelope(segment.P0, segment.P1);

                // The quadtree query can return segments whose envelopes do not overlap this one;
                // ComputeIntersection then finds no intersection for them.
                foreach (LineSegment otherSeg in quadtree.Query(env))
                {
                    lineIntersector.ComputeIntersection(segment.P0, segment.P1, otherSeg.P0, otherSeg.P1);

                    // The interior-only test ignores contacts at segment endpoints, so consecutive
                    // segments of one line, which share a vertex, add no point.
                    if (lineIntersector.HasIntersection && lineIntersector.IsInteriorIntersection())
                    {
                        intersections.Add(lineIntersector.GetIntersection(0));
                    }
                }
                // Removing the processed segment means each pair is tested from one side only, so
                // a crossing of A and B is added once and not twice.
                quadtree.Remove(env, segment);
            }
            return intersections;
        }

        /// <summary>
        /// Returns each line vertex that has no point with the same X and Y; a vertex shared by
        /// several lines is returned once per line. The envelope query narrows the candidates
        /// before the exact 2D comparison.
        /// </summary>
        public List<Coordinate> GetPolyPointWithNoPoints(List<LineString> lineStrings, List<Coordinate> points)
        {
            var kdTree = GetKDTree(points);

            var missingPoints = new List<Coordinate>();
            foreach (var poly in lineStrings)
            {
                var pointsInEnv = kdTree.Query(poly.EnvelopeInternal);

                for (int i = 0; i < poly.NumPoints; i++)
                {
                    if (!pointsInEnv.Any(x => x.Coordinate.Equals2D(poly.Coordinates[i])))
                    {
                        missingPoints.Add(poly.Coordinates[i]);
                    }
                }
            }
            return missingPoints;
        }

        /// <summary>
        /// Flags a point when some segment lies within 0.05 coordinate units of it and neither
        /// endpoint of that segment equals the point in X and Y.
        /// </summary>
        public List<Coordinate> GetPointsCloseToPoly(List<LineString> lineStrings, List<Coordinate> points)
        {
            var segments = GetSegments(lineStrings);
            var pointHasToBeRemoved = new List<Coordinate>();
            if (segments == null) return pointHasToBeRemoved;

            foreach (var point in points)
            {
                // The quadtree of all segments is rebuilt for every point, and the point's
                // zero-size envelope selects the candidate segments.
                var quad = GetQuadtree(segments).Query(new Envelope(point,point));

                if (quad.Any(x => x.Distance(point) < 0.05 && !x.P0.Equals2D(point) && !x.P1.Equals2D(point)))
                {
                    pointHasToBeRemoved.Add(point);
                }
            }
            return pointHasToBeRemoved;
        }

        /// <summary>
        /// Gives each breakline vertex the Z of a point with the same X and Y, fills missing
        /// heights by interpolating along the line and returns the rebuilt lines.
        /// </summary>
        public List<LineString> Get3dLineStrings(List<LineString> brklines, List<Coordinate> points)
        {
            var kdTree = GetKDTree(points);
            // Sentinel for a vertex that has no height yet.
            var nullZ = -999999d;
            List<LineString> lines;
            bool pointAdded = false;
            // Interpolated vertices are inserted into the KD-tree, so a later pass can give
            // heights to vertices of other lines at the same position. Passes repeat until one
            // interpolates nothing, and only the last pass's lines are returned.
            do
            {
                pointAdded = false;
                lines = new List<LineString>();
                foreach (var poly in brklines)
                {
                    var pointsFound2D = kdTree.Query(poly.EnvelopeInternal);
                    var brkpoints = new List<Coordinate>();
                    var corrPoints = new List<Coordinate>();
                    for (int i = 0; i < poly.NumPoints; i++)
                    {
                        var coo = poly.Coordinates[i];
                        var found2DPoint = pointsFound2D.FirstOrDefault(x => x.Coordinate.Equals2D(coo));
                        if (found2DPoint != null)
                        {
                            brkpoints.Add(new CoordinateZ(coo.X, coo.Y , found2DPoint.Coordinate.Z));
                        }
                        else
                        {
                            brkpoints.Add(new CoordinateZ(coo.X, coo.Y, nullZ));
                        }
                    }
                    // firstZ is -1 when no vertex has a height, and the line is then skipped.
                    // lastZ is one past the last known height, so vertices before the first or
                    // after the last known height are dropped.
                    var firstZ = brkpoints.IndexOf(brkpoints.FirstOrDefault(x => x.Z != nullZ));
                    var lastZ = brkpoints.LastIndexOf(brkpoints.LastOrDefault(x => x.Z != nullZ))+1;
                    if (firstZ >= 0)
                    {
                        for (int x = firstZ; x < lastZ; x++)
                        {
                            if (brkpoints[x].Z == nullZ)
                            {
                                // Walks back to the nearest vertex with a known height; dFirst is
                                // the distance along the line from that vertex to this one.
                                var pointIdx = x;
                                do
                                {
                                    pointIdx--;
                                } while (pointIdx >= 0 && brkpoints[pointIdx].Z == nullZ);
                                var dOut = new LineString(brkpoints.Skip(pointIdx).Take(x - pointIdx + 1).ToArray());
                                var dTotal = dOut.Length;
                                var dFirst = dTotal;
                                var idx1 = pointIdx;

                                pointIdx = x;
                                // Walks forward to the next known height and adds that stretch to
                                // make dTotal.
                                do
                                {
                                    pointIdx++;
                                } while (pointIdx < brkpoints.Count && brkpoints[pointIdx].Z == nullZ);
                                dOut = new LineString(brkpoints.Skip(x).Take(pointIdx - x + 1).ToArray());
                                dTotal += dOut.Length;
                                var idx2 = pointIdx;
                                // Because x lies between firstZ and lastZ, both bounds exist.
                                // Example: Z is 10 at idx1, this vertex is 3 units further along
                                // and idx2 has Z 20 another 7 units on; dTotal is 10 and the new Z
                                // is 10 + 0.3 × 10 = 13.
                                if (idx2 < brkpoints.Count && idx1 >= 0)
                                {
                                    var add25dPoints = new CoordinateZ(brkpoints[x].X, brkpoints[x].Y,
                                        brkpoints[idx1].Z + (dFirst / dTotal) * (brkpoints[idx2].Z - brkpoints[idx1].Z));
                                    corrPoints.Add(add25dPoints);
                                    kdTree.Insert(add25dPoints);
                                    pointAdded = true;
                                }

                            }
                            else
                            {
                                corrPoints.Add(brkpoints[x]);
                            }
                       
                        }
                    }
                    // Lines left with fewer than two vertices are left out.
                    if (corrPoints.Count > 1)
                    {
                        lines.Add(new LineString(corrPoints.ToArray()));
                    }
                }
            } while (pointAdded);     
            return lines;
        }

        /// <summary>
        /// Sends the points, lines and exclusions to the located external process under the method
        /// name GetSamplePoints and returns the list it sends back. If the process cannot be
        /// located, it returns an empty list. Null exclusions or lines are sent as empty lists.
        /// </summary>
        public List<Coordinate> SamplePoints(List<Coordinate> points, List<LineString> lineStrings, List<Coordinate> ExcludePoints, string fname)
        {
            var samplePoints = new List<Coordinate>();

            GeoProcessCommunicator gpc = new GeoProcessCommunicator();
            string gdalProcFname;
            if (gpc.TryLocateExternalProcess("GdalExternal", out gdalProcFname))
            {
                var config = new PConfigForSamplePoints()
                {
                    Filename = fname,
                    Points = points,
                    ExcludePoints = ExcludePoints ?? new List<Coordinate>(),
                    LStrings = lineStrings ?? new List<LineString>(),
                    ProcessFile = gdalProcFname,
                    MethodName = "GetSamplePoints"
                };
                             
                samplePoints = gpc.TransmitToProcess<List<Coordinate>>(config);
            }
            return samplePoints;
        }

        /// <summary>
        /// A line with n vertices gives n−1 segments; a line with fewer than two vertices gives
        /// none.
        /// </summary>
        private List<LineSegment> GetSegments(List<LineString> lineStrings)
        {
            var segmList = new List<LineSegment>();
            foreach (LineString polyLine in lineStrings)
            {
                for (int i = 0; i < polyLine.Count - 1; i++)
                {
                    segmList.Add(new LineSegment(polyLine.Coordinates[i], polyLine.Coordinates[i + 1]));
                }
            }
            return segmList;
        }

        /// <summary>
        /// Each point is stored with itself as its data.
        /// </summary>
        private KdTree<Coordinate> GetKDTree(List<Coordinate> points)
        {
            var kdTree = new KdTree<Coordinate>();
            foreach (var point in points)
            {
                kdTree.Insert(point, point);
            }
            return kdTree;
        }

        /// <summary>
        /// Each segment is keyed by its bounding envelope.
        /// </summary>
        private Quadtree<LineSegment> GetQuadtree(IEnumerable<LineSegment> segments)
        {
            Quadtree<LineSegment> segQT = new Quadtree<LineSegment>();
            foreach (var segment in segments)
            {
                segQT.Insert(new Envelope(segment.P0,segment.P1), segment);
            }
            return segQT;
        }

    }
}
