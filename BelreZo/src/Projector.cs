using System;
using System.Collections.Generic;
using NetTopologySuite.Geometries;

namespace BelreZo
{
    public static class Projector
    {
        /// <summary>
        /// Returns one projected point per input point, in the same order; an empty list yields an
        /// empty result.
        /// </summary>
        public static List<Point> Project(LineSegment line, List<Point> points, Coordinate insertionPoint, double projectionbase)
        {
            List<Point> projectedPoints = new List<Point>();

            foreach (Point currentPoint in points)
            {
                //σημερινό σύστημα αναφοράς του σημείου
                Coordinate currentCoordinate = currentPoint.GetCoordinate2D();

                //προβολή του σημείου 
                Coordinate projectedCoordinate = line.Project(currentCoordinate);

                //σημείο όπως θα πρέπει να εμφανίζεται
                Point projectedPoint = new Point();

                // X is the signed distance along the section from P0 to the foot of the
                // perpendicular, so a point projecting 12.5 units from P0 is drawn at
                // insertionPoint.X + 12.5, and one whose foot lies 5 units before P0 at -5.
                projectedPoint.X = (insertionPoint.X + line.ProjectionFactor(currentCoordinate) * line.Length);
                // Elevations are drawn relative to projectionbase: with base 100 and elevation
                // 103.2 the point sits 3.2 units above insertionPoint.Y.
                projectedPoint.Y = insertionPoint.Y - projectionbase + currentPoint.BlockElevation;
                // Z holds the signed offset from the section line, rounded to 3 decimals;
                // OrientationIndex gives the side (+1 left, -1 right, 0 on the line).
                projectedPoint.Z = Math.Round(line.OrientationIndex(currentCoordinate) * projectedCoordinate.Distance(currentCoordinate), 3);

                projectedPoint.BlockElevation = projectedPoint.Z;
                projectedPoint.Description = currentPoint.Description;
                projectedPoint.Name = currentPoint.Name;

                projectedPoint.poLayer = currentPoint.poLayer;
                projectedPoint.poDescriptionColor = currentPoint.poDescriptionColor;
                projectedPoint.poElevationColor = currentPoint.poElevationColor;
                projectedPoint.poNameColor = currentPoint.poNameColor;



                projectedPoints.Add(projectedPoint);
                            }
            return projectedPoints;
        }
    }
}
