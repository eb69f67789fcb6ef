/*
 * Runs the terrain commands end to end on small drawings: points and lines are drawn on named
 * layers, dialogs are answered in the order they open through Answer, editor prompts through
 * Input, and results are read from the layers the commands write to and from the captured console
 * output. Every test starts a new drawing under the invariant culture, so numbers parse and print
 * with a dot, and Dispose puts the original console writer back. Several tests sample dem.asc from
 * the data folder beside the test assembly.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using FenviVex;
using Sydevex.Maps.Dwg;
using Xunit;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;
using static Cad;

public class JobTests : IDisposable
{
    readonly Commands commands = new Commands();
    readonly StringWriter output = new StringWriter();
    readonly TextWriter stdout = Console.Out;
    static readonly string Dem = Path.Combine(Path.GetDirectoryName(typeof(JobTests).Assembly.Location), "data", "dem.asc");

    public JobTests()
    {
        NewDrawing();
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
        // PointLimit is static and StopsWithTheirMessages lowers it, so each test sets it back.
        Commands.PointLimit = 1000;
        Console.SetOut(output);
    }

    public void Dispose() => Console.SetOut(stdout);

    static DBPoint Point(double x, double y, double z, string layer) => Add(new DBPoint(new Point3d(x, y, z)), layer);

    static Line Line(string layer, double x1, double y1, double x2, double y2) => Add(new Line(new Point3d(x1, y1, 0), new Point3d(x2, y2, 0)), layer);

    /// <summary>5 x 5 points, 10 apart, on the plane z = 100 + x / 2 + y / 4.</summary>
    static void Grid(string layer)
    {
        // For example 0,0 is at 100 and 40,40 at 100 + 20 + 10 = 130.
        for (int x = 0; x <= 40; x += 10)
            for (int y = 0; y <= 40; y += 10) Point(x, y, 100 + x / 2.0 + y / 4.0, layer);
    }

    /// <summary>
    /// Checks exactly the named items of the layer list; with no names every item is left
    /// unchecked.
    /// </summary>
    static Action<Form> Layers(params string[] names) => Ok("clbLayers", names);

    /// <summary>A terrain on the point and boundary layers, contours at 1 with majors at 5.</summary>
    static Action<Form> Terrain(string points, string boundary = "", bool labels = false, bool triangles = false, string breaklines = "") =>
        Ok("cmbName", "T", "clbPoints", new[] { points }, "clbBreaklines", new[] { breaklines }, "clbBoundary", new[] { boundary },
           "chkFilterHeight", true, "txtMinHeight", "0", "txtMaxHeight", "3000", "txtIsodiastasi", "1", "txtIsoMajor", "5",
           "chkLabelContours", labels, "chkLabelMinor", false, "chkLabelsOver", false, "txtScale", "1:200", "txtLabelDist", "0.25",
           "txtLabelHeight", "0.003", "txtIsoNumDigits", "0", "chkDrawTriangles", triangles);

    /// <summary>
    /// The points at parameters 0 to n - 1, as x,y,z with up to two decimals; for a polyline these
    /// are its first n vertices.
    /// </summary>
    static string[] Xy(Curve c, int n) => Enumerable.Range(0, n).Select(i => { var p = c.GetPointAtParameter(i); return $"{p.X:0.##},{p.Y:0.##},{p.Z:0.##}"; }).ToArray();

    [Fact]
    public void Dtms()
    {
        Grid("PTS");
        Point(25, 25, 5000, "PTS");
        Pline("BND", true, 0, 0, 40, 0, 40, 40, 0, 40);
        Add(new Polyline3d(Poly3dType.SimplePoly, new Point3dCollection(new[] { new Point3d(5, 5, 103.75), new Point3d(35, 25, 123.75) }), false), "BRK");
        Answer(Terrain("PTS", "BND", labels: true, triangles: true, breaklines: "BRK"));
        commands.DTMS();
        // The plane spans 100..130 (the 5000 point is filtered out, the breakline lies on it): one contour per level 101..129.
        Assert.Equal(new[] { 105.0, 110, 115, 120, 125 }, All<Polyline>("CONTOUR_MAJOR_T").Select(p => p.Elevation).OrderBy(z => z));
        // 29 levels less the 5 majors leave 24 minors.
        Assert.Equal(24, All<Polyline>("CONTOUR_MINOR_T").Count);
        // Only majors are labelled, since the minor label option is off.
        Assert.Equal(new[] { "105", "110", "115", "120", "125" }, All<DBText>("CONTOUR_MAJOR_ELEVATIONS_T").Select(t => t.TextString).OrderBy(t => t));
        Assert.NotEmpty(All<Polyline3d>("TRIANGLES_T"));
    }

    [Fact]
    public void DtmsKeepsBreaklineEdges()
    {
        // A ridge along x = y: height 20 on the diagonal, falling 0.2 per unit of |x - y|, e.g. 15
        // at 0,25.
        for (int x = 0; x <= 100; x += 25)
            for (int y = 0; y <= 100; y += 25) Point(x, y, 20 - 0.2 * Math.Abs(x - y), "PTS");
        Pline("BND", true, 5, 5, 95, 5, 95, 95, 5, 95);
        Add(new Polyline3d(Poly3dType.SimplePoly, new Point3dCollection(new[] { new Point3d(0, 0, 20), new Point3d(100, 100, 20) }), false), "BRK");
        Answer(Terrain("PTS", "BND", triangles: true, breaklines: "BRK"));
        commands.DTMS();
        // On the ridge z = 20 - |x - y| / 5: no edge crosses the breakline, and the boundary's corners take their heights beside it.
        Assert.All(All<Polyline3d>("TRIANGLES_T"), e => Assert.Equal(20 - Math.Abs(e.StartPoint.X + e.EndPoint.X - e.StartPoint.Y - e.EndPoint.Y) / 10, (e.StartPoint.Z + e.EndPoint.Z) / 2, 6));
        // The breakline at 20 yields a major contour, 20 being a multiple of 5.
        Assert.Contains(20.0, All<Polyline>("CONTOUR_MAJOR_T").Select(p => p.Elevation));
    }

    [Fact]
    public void LabelContoursOfPickedLines()
    {
        var line = Pline("C", false, 0, 0, 100, 0);
        line.ForWrite().Elevation = 12.5;
        // At 1:200 labels are 0.003 * 200 = 0.6 high and 0.25 * 200 = 50 apart, with one decimal.
        var options = Ok("cmbTerrain", 0, "chkLabelsOver", true, "txtScale", "1:200", "txtLabelDist", "0.25", "txtLabelHeight", "0.003", "txtIsoNumDigits", "1");
        Answer(options, Layers());
        Input(line.H());
        commands.LabelContours();
        var labels = All<DBText>("C");
        // Two labels 50 apart on the 100-long line, at 25 and 75.
        Assert.Equal(new[] { "12.5@25,0h0.6", "12.5@75,0h0.6" }, labels.Select(t => $"{t.TextString}@{t.AlignmentPoint.X},{t.AlignmentPoint.Y}h{t.Height:0.##}").OrderBy(t => t));
        // Each label placed over the line gets a wipeout, and the group dictionary ends with two
        // entries.
        Assert.Equal(2, All<Wipeout>("C").Count);
        using (var tr = Active.Database.TransactionManager.StartTransaction())
            Assert.Equal(2, ((DBDictionary)tr.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead)).Count);
        // A cancelled selection labels nothing.
        Answer(options, Layers());
        Input("ESC");
        commands.LabelContours();
        Assert.Equal(2, All<DBText>("C").Count);
    }

    [Fact]
    public void LabelContoursOfTerrain()
    {
        Grid("PTS");
        Answer(Terrain("PTS", labels: true));
        commands.DTMS();
        // Index 1 labels the contours of the terrain just built, minor ones included and not over
        // the lines.
        Answer(Ok("cmbTerrain", 1, "chkLabelMinor", true, "chkLabelsOver", false));
        commands.LabelContours();
        // The earlier labels are replaced: one label per contour, each shorter than the spacing.
        Assert.Equal(5, All<DBText>("CONTOUR_MAJOR_ELEVATIONS_T").Count);
        // 24 minor labels match the 24 minor contours between 100 and 130.
        Assert.Equal(24, All<DBText>("CONTOUR_MINOR_ELEVATIONS_T").Count);
    }

    [Fact]
    public void DtmSection()
    {
        Grid("PTS");
        // A bent section 60 long: 30 east, then 30 north.
        var sec = Pline("SEC", false, 5, 5, 35, 5, 35, 35);
        var vis = Line("VIS", 30, 20, 40, 20);
        var pt = Point(10, 5, 50, "VP");
        Answer(Terrain("PTS"));
        commands.DTMS();
        Answer(Layers(), Layers(), Layers());
        Input(sec.H(), vis.H(), pt.H(), "100,0", "90");
        commands.DtmSection();
        var profile = All<Polyline>("0").Single();
        // Heights at 5,5 and 35,35 are 103.75 and 126.25; drawn at 100 + distance and height - 90
        // they give 100,13.75 and 160,36.25.
        Assert.Equal(new[] { "100,13.75,0", "160,36.25,0" }, Xy(profile, profile.NumberOfVertices).Where((p, i) => i == 0 || i == profile.NumberOfVertices - 1));
        // The tick of the crossing at 35,20 stands at its distance along the bent section.
        Assert.Equal("145,0,0", Xy(All<Line>("VIS").Single(l => l.Length == 100), 1)[0]);
        // The point at 10,5 is 5 along and 50 high: 100 + 5 = 105 and 50 - 90 = -40.
        Assert.Contains(All<DBPoint>("0"), p => p.Position.X == 105 && p.Position.Y == -40);
        Assert.Equal(2, All<DBText>("0").Count(t => t.TextString == "1"));
    }

    [Fact]
    public void ExportSection()
    {
        var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
        Directory.CreateDirectory(folder);
        var sec = Pline("S", false, 110, 620, 120, 630.5);
        var bas = Line("B", 100, 20, 200, 20);
        var name = Add(new DBText { TextString = "Π1", Position = new Point3d(100, 0, 0), Height = 2 }, "B");
        // Sets the temporary folder on the folder browser the dialog wraps, through a private
        // field, then clicks OK.
        Answer(f =>
        {
            ((FolderBrowserDialog)f.GetType().GetField("owner", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).SelectedPath = folder;
            f.Controls.OfType<Button>().First(b => b.Text == "OK").PerformClick();
        });
        Input(sec.H(), bas.H(), name.H());
        commands.ExportSection();
        // The file is named after the picked text; each row starts with the offset from the base
        // line's start at x 100, so 10 and 20 for the section's ends.
        Assert.Equal(new[] { "10;1200", "20;1210.5" }, File.ReadAllLines(Path.Combine(folder, "Π1.txt")));
    }

    [Fact]
    public void StopsWithTheirMessages()
    {
        Grid("PTS");
        // 25 grid points exceed a limit of 24.
        Commands.PointLimit = 24;
        Answer(Terrain("PTS"));
        commands.DTMS();
        Assert.Contains("Point limit reached", output.ToString());
        Commands.PointLimit = 25;
        // An open boundary is refused with a message and no contours are drawn.
        Pline("BND", false, 0, 0, 40, 0, 40, 40);
        Answer(Terrain("PTS", "BND"));
        commands.DTMS();
        Assert.Contains("Οι γραμμές του ορίου δεν είναι κλειστές", Cad.Message);
        Assert.Empty(All<Polyline>("CONTOUR_MINOR_T"));
        Input(Pline("A", false, 1, 1, 29, 1, 29, 19).H());
        commands.GridSamplePoints();
        Assert.Contains("δεν είναι κλειστή", output.ToString());
    }

    [Fact]
    public void CheckIntersections()
    {
        Line("L", 0, 0, 10, 10);
        Line("L", 0, 10, 10, 0);
        Answer(Layers("L"));
        Input("ALL");
        // The two diagonals cross at 5,5, marked by one point and a count of 1.
        commands.CheckIntersections();
        var p = All<DBPoint>().Single().Position;
        Assert.Equal((5.0, 5.0), (p.X, p.Y));
        Assert.Contains("Σημειώθηκαν 1 σημεία", output.ToString());
    }

    [Fact]
    public void CheckPolyWithNoPoints()
    {
        LineAndPoints();
        commands.GetPolyPointWithNoPoints();
        // Only vertex 10,0 has no point on it; the one at 5,0.03 sits on no vertex.
        Assert.Equal(new[] { 10.0, 0 }, All<DBPoint>("0").Select(p => new[] { p.Position.X, p.Position.Y }).Single());
    }

    /// <summary>
    /// Draws a two-segment polyline and three points, and queues the answers to two layer dialogs
    /// and two ALL selections used by the next tests.
    /// </summary>
    void LineAndPoints()
    {
        Pline("L", false, 0, 0, 10, 0, 10, 10);
        Point(0, 0, 1, "P");
        Point(10, 10, 2, "P");
        Point(5, 0.03, 3, "P");
        Answer(Layers("L"), Layers("P"));
        Input("ALL", "ALL");
    }

    [Fact]
    public void CheckPointsCloseToPoly()
    {
        LineAndPoints();
        commands.GetPointsCloseToPoly();
        // 5,0.03 lies 0.03 from the first segment and is flagged, while the points on vertices are
        // not.
        Assert.Equal(new[] { 5, 0.03 }, All<DBPoint>("0").Select(p => new[] { p.Position.X, p.Position.Y }).Single());
        Assert.Contains("Σημειώθηκαν 1 σημεία", output.ToString());
    }

    [Fact]
    public void SamplePoints()
    {
        Point(12, 33, 0, "P2");
        Point(45, 5, 0, "P2");
        Active.CreateLayer("Z3");
        Answer(Layers("P2"), Layers(), Layers(), Layers("Z3"));
        Input("ALL", "", "", Dem);
        commands.SamplePoints();
        // Each picked point is drawn on Z3 at the same X and Y with the height sampled there.
        Assert.Equal(new[] { "12,33,107", "45,5,104" }, All<DBPoint>("Z3").Select(p => $"{p.Position.X},{p.Position.Y},{p.Position.Z}").OrderBy(p => p));
    }

    [Fact]
    public void ShowHeight()
    {
        Input("12,33", Dem);
        commands.ShowHeight();
        Assert.Contains("ισούται με : 107.000", output.ToString());
        // A point off the DEM has no height to show.
        output.GetStringBuilder().Clear();
        Input("-50,-50", Dem);
        commands.ShowHeight();
        Assert.DoesNotContain("ισούται", output.ToString());
    }

    [Fact]
    public void GridSamplePoints()
    {
        var area = Pline("A", true, 1, 1, 29, 1, 29, 19, 1, 19);
        Input(area.H(), "10", Dem);
        commands.GridSamplePoints();
        // Spacing 10 inside 1..29 by 1..19 leaves X 10 and 20 at Y 10 only.
        Assert.Equal(new[] { "10,10,101", "20,10,102" }, All<DBPoint>("_SAMPLEPOINTS").Select(p => $"{p.Position.X},{p.Position.Y},{p.Position.Z}").OrderBy(p => p));
    }

    [Fact]
    public void SampleSection()
    {
        var sec = Line("SEC", 5, 5, 35, 5);
        Answer(Layers());
        Input(sec.H(), Dem, "0,-50", "100");
        commands.SampleSection();
        var profile = All<Polyline>("0").Single();
        // Vertices every 10 along the 30-long section, rising 1 each.
        Assert.Equal(new[] { "0,-50,0", "10,-49,0", "20,-48,0", "30,-47,0" }, Xy(profile, 4));
        Assert.Equal(2, All<DBText>("0").Count(t => t.TextString == "1"));
    }

    [Fact]
    public void Create3dBreaklines()
    {
        Pline("L", false, 0, 0, 3, 0, 4, 0);
        Point(0, 0, 10, "P");
        Point(4, 0, 20, "P");
        Active.CreateLayer("B3");
        Answer(Layers("L"), Layers("P"), Layers("B3"));
        Input("ALL", "ALL");
        commands.Create3dBreaklines();
        // The middle vertex is 3 of 4 along, so 10 + 0.75 * 10 = 17.5.
        Assert.Equal(new[] { "0,0,10", "3,0,17.5", "4,0,20" }, Xy(All<Polyline3d>("B3").Single(), 3));
    }
}
