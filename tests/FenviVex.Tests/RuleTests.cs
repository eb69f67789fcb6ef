/*
 * Unit tests of the terrain checks and option parsing, run on NetTopologySuite geometries without
 * a drawing; L builds a line string from x, y pairs and C a coordinate that is 3D only when a
 * height is given.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using FenviVex;
using FenviVex.PrepareData;
using NetTopologySuite.Geometries;
using Xunit;

public class RuleTests
{
    public RuleTests() => CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;

    static LineString L(params double[] xy) => new LineString(Enumerable.Range(0, xy.Length / 2).Select(i => new Coordinate(xy[2 * i], xy[2 * i + 1])).ToArray());
    static Coordinate C(double x, double y, double z = double.NaN) => double.IsNaN(z) ? new Coordinate(x, y) : new CoordinateZ(x, y, z);

    [Fact]
    public void IntersectionsAreCrossingsOnlyEachOnce()
    {
        // Two lines crossing once; a third meets the first at its vertex only.
        var found = new TerrainPrepare().GetIntersections(new List<LineString> { L(0, 0, 10, 10, 20, 0), L(0, 10, 10, 0), L(20, 0, 30, 5) });
        // The crossing at 5,5 is reported once; the touch at 20,0 and the first line's own bend at
        // 10,10 are not.
        Assert.Equal(new[] { "(5, 5)" }, found.Select(c => c.ToString()));
    }

    [Fact]
    public void PolyVerticesAndPointsChecks()
    {
        var prepare = new TerrainPrepare();
        var lines = new List<LineString> { L(0, 0, 10, 0, 10, 10) };
        var missing = prepare.GetPolyPointWithNoPoints(lines, new List<Coordinate> { C(0, 0), C(10, 10.001) });
        // Both 10,0 and 10,10 are reported: a point 0.001 off still leaves its vertex without one.
        Assert.Equal(new[] { 10.0, 10.0 }, missing.Select(c => c.X));
        // A vertex itself is never flagged, a point 0.05 away or more neither.
        var close = prepare.GetPointsCloseToPoly(lines, new List<Coordinate> { C(5, 0.04), C(5, 0.05), C(10, 0), C(10.01, 5) });
        // 10.01,5 is 0.01 from the second segment, so it is flagged.
        Assert.Equal(new[] { "(5, 0.04)", "(10.01, 5)" }, close.Select(c => c.ToString()));
    }

    [Fact]
    public void BreaklineVerticesOutsideTheKnownHeightsAreDropped()
    {
        // Heights known at the 2nd and 3rd vertices: the 1st and 4th go; a line with one known height goes whole.
        var lines = new TerrainPrepare().Get3dLineStrings(new List<LineString> { L(-5, 0, 0, 0, 4, 0, 9, 0), L(0, 0, 1, 1) },
            new List<Coordinate> { C(0, 0, 10), C(4, 0, 20) });
        Assert.Equal(new[] { 0.0, 4 }, lines.Single().Coordinates.Select(c => c.X));
    }

    [Fact]
    public void OptionsParseOrRefuse()
    {
        var label = ContourLabelOptions.TryCreate("1:500", "0.5", "0.002", "2", true);
        // 1:500 scales the distance 0.5 to 250 and the height 0.002 to 1; the last argument true
        // places labels over.
        Assert.Equal((500.0, 250.0, 1.0, 2u, ContourLabelOptions.LabelPositionEnum.Over),
            (label.Scale, label.ScaledLabelDist, label.ScaledLabelHeight, label.IsoNumDigits, label.LabelPosition));
        // A scale without a denominator, like negative digits below, gives null.
        Assert.Null(ContourLabelOptions.TryCreate("1:", "0.5", "0.002", "2", false));
        Assert.Null(ContourLabelOptions.TryCreate("1:500", "0.5", "0.002", "-1", false));
        var options = ContourOptions.TryCreate("0.5", "2.5", true, false, false);
        // Without label options the default label scale is 200.
        Assert.Equal((0.5, 2.5, 200.0), (options.Isodiastasi, options.IsoMajor, options.ContourLabelOptions.Scale));
        // Label options that are passed in are kept as the same instance.
        Assert.Same(label, ContourOptions.TryCreate("1", "5", false, true, true, label).ContourLabelOptions);
        // An unparsable major interval gives null.
        Assert.Null(ContourOptions.TryCreate("1", "x", false, false, false));
    }
}
