/*
 * Exercises the BelreZo point commands end to end on a fresh drawing. Each test draws TOPO_POINT
 * blocks through HelpingTools, queues dialog answers or command-line input with the Cad helpers
 * and runs one command through Run. It then reads back block positions, attribute texts, heights
 * and colours, layer locks, saved settings or the view centre. The constructor starts every test
 * from scale 1:500 and text height 0.002, so a label's height is text height times the scale
 * denominator (0.002 × 500 = 1.0). It also redirects Console so the commands' messages can be
 * asserted, and Dispose puts the earlier writer back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BelreZo;
using BelreZo.Properties;
using Sydevex.Maps.Dwg;
using Xunit;
using ZwSoft.ZwCAD.Colors;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;
using Point = BelreZo.Point;

public class PointCommandsTests : IDisposable
{
    readonly string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
    readonly StringWriter output = new StringWriter();
    /// <summary>
    /// Captured before the constructor redirects Console, so Dispose can restore it.
    /// </summary>
    readonly TextWriter stdout = Console.Out;

    public PointCommandsTests()
    {
        Directory.CreateDirectory(dir);
        Cad.NewDrawing();
        Console.SetOut(output);
        Settings.Default.defaultScale = "1:500";
        Settings.Default.defaultTextHeight = 0.002;
    }

    public void Dispose() => Console.SetOut(stdout);

    /// <summary>The part's commands as TopoNoesis.Commands hands them on (Basic: 1000 points).</summary>
    static Commands Run(int pointLimit = 1000)
    {
        var commands = new Commands();
        // PointLimit is static, so it applies to every Commands instance, and each call of Run
        // sets it again.
        Commands.PointLimit = pointLimit;
        return commands;
    }

    /// <summary>TOPO_POINT blocks at 1:500, text 0.002, one per "name x y z [description]".</summary>
    static void Draw(params string[] points) => Draw(null, points);

    /// <summary>
    /// Defines the block at text 0.002 and scale 1:500, then inserts one reference per string with
    /// BlockElevation equal to Z; splitting on single spaces keeps only the fifth field as
    /// description, so a description with a space is cut to its first word.
    /// </summary>
    static void Draw(Color color, params string[] points)
    {
        var h = new HelpingTools();
        h.InsertBlockTopoPoint(0.002, 500);
        foreach (var f in points.Select(p => p.Split(' ')))
            h.InsertPOintRef(new Point { Name = f[0], X = double.Parse(f[1]), Y = double.Parse(f[2]), Z = double.Parse(f[3]), BlockElevation = double.Parse(f[3]), Description = f.Length > 4 ? f[4] : "",
                poNameColor = color, poElevationColor = color, poDescriptionColor = color }, true, null, 0d);
    }

    static List<BlockReference> Blocks(string name = "TOPO_POINT")
    {
        var db = Active.Database;
        // Only model space is searched and only references whose block name matches, so TREE
        // symbols and TOPO_POINT blocks are counted apart.
        var ms = (BlockTableRecord)((BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead))[BlockTableRecord.ModelSpace].GetObject(OpenMode.ForRead);
        return ms.Cast<ObjectId>().Select(id => id.GetObject(OpenMode.ForRead)).OfType<BlockReference>().Where(b => b.Name == name).ToList();
    }

    /// <summary>
    /// Keyed by tag, so a block with two attributes of one tag would make ToDictionary throw.
    /// </summary>
    static Dictionary<string, AttributeReference> Atts(BlockReference b) =>
        b.AttributeCollection.Cast<ObjectId>().Select(id => (AttributeReference)id.GetObject(OpenMode.ForRead)).ToDictionary(a => a.Tag);

    /// <summary>
    /// Single throws unless exactly one TOPO_POINT block has that name, which is why the Raport
    /// test, where name 1 appears twice, finds that block by position instead.
    /// </summary>
    static BlockReference Block(string name) => Blocks().Single(b => Atts(b)["POINT_NAME"].TextString == name);

    /// <summary>
    /// Opened for write so a test can lock a layer before a command runs.
    /// </summary>
    static LayerTableRecord Layer(string name) => (LayerTableRecord)((LayerTable)Active.Database.LayerTableId.GetObject(OpenMode.ForRead))[name].GetObject(OpenMode.ForWrite);

    static Action<Form> Scale(string height, string scale) => Cad.Ok("txtTextHeight", height, "cmbScale", scale);

    string PointsFile(params string[] lines)
    {
        // Every call writes the same points.txt, replacing its earlier lines.
        string file = Path.Combine(dir, "points.txt");
        File.WriteAllLines(file, lines);
        return file;
    }

    [Fact]
    public void Raport_AddsFilePointsToDrawnOnes_WithoutDuplicates_AtDialogHeightAndScale_AndZooms()
    {
        Draw("1 100 200 10.5 tree");
        // The file mixes comma, tab and space separators; its first line repeats drawn point 1
        // exactly, while its last has name 1 at X 105, so the expected names 1, 1, 2, 3 show that
        // only exact repeats are dropped.
        Cad.Answer(Cad.Files(PointsFile("1,100,200,10.5,tree", "2\t110\t200\t11\ttree", "3 120 230 12.25 old wall", "1,105,200,10,tree")), Scale("0.003", "1:200"));

        Run().Raport();

        Assert.Equal(new[] { "1", "1", "2", "3" }, Blocks().Select(b => Atts(b)["POINT_NAME"].TextString).OrderBy(x => x));
        var p3 = Atts(Block("3"));
        Assert.Equal(12.25.ToString("F3"), p3["POINT_ELEVATION"].TextString);
        Assert.Equal("old wall", p3["POINT_DESCRIPTION"].TextString);
        Assert.Equal(new Point3d(120, 230, 12.25), Block("3").Position);
        // Height is dialog text height times scale: 0.003 × 200 = 0.6.
        Assert.Equal(0.6, p3["POINT_NAME"].Height, 6);
        // The point already drawn keeps its drawn height.
        Assert.Equal(1.0, Atts(Blocks().First(b => b.Position.X == 100))["POINT_NAME"].Height, 6);
        // The dialog's choices become the stored defaults.
        Assert.Equal("1:200", Settings.Default.defaultScale);
        Assert.Equal(0.003, Settings.Default.defaultTextHeight);
        // The drawn point's labels follow their layers, so every label is made ByLayer.
        Assert.All(Blocks().SelectMany(b => Atts(b).Values), a => Assert.True(a.Color.IsByLayer));
        // The view centres on the extent of all points, X 100 to 120 and Y 200 to 230, which gives
        // (110, 215).
        Assert.Equal(new Point2d(110, 215), Active.Editor.GetCurrentView().CenterPoint);
    }

    [Fact]
    public void Raport_PastThePointLimit_RebuildsNothing()
    {
        Draw("1 100 200 10.5 tree");
        // The ObjectId shows whether the drawn block was erased and rebuilt.
        var before = Blocks().Single().ObjectId;
        Cad.Answer(Cad.Files(PointsFile("2,110,200,11,tree", "3,120,230,12,wall")), Scale("0.002", "1:500"));

        // One drawn point plus two file points make 3, above the limit of 2, so the drawn block
        // keeps its ObjectId and the output holds the checked word.
        Run(2).Raport();

        Assert.Equal(before, Blocks().Single().ObjectId);
        Assert.Contains("όριο", output.ToString());
    }

    [Fact]
    public void Raport_ColoursByDescription_WhenMostDrawnPointsAreColouredSo()
    {
        // Two of the three drawn points carry ACI 30 and one is ByLayer, so most drawn points are
        // coloured.
        Draw(Color.FromColorIndex(ColorMethod.ByAci, 30), "1 100 200 10 tree", "2 110 200 11 wall");
        Draw("3 120 200 12 tree");
        Cad.Answer(Cad.Files(PointsFile("4,130,200,13,tree")), Scale("0.002", "1:500"));

        Run().Raport();

        // Distinct().Single() also asserts that all labels of a block share one colour.
        var colours = Blocks().ToDictionary(b => Atts(b)["POINT_NAME"].TextString, b => Atts(b).Values.Select(a => a.Color).Distinct().Single());
        Assert.False(colours["4"].IsByLayer);
        // Point 4 takes the tree colour, and the drawn points are recoloured too: point 3 was
        // ByLayer before, and points 1 and 2 both had ACI 30 yet now differ.
        Assert.Equal(colours["1"], colours["4"]);
        Assert.Equal(colours["3"], colours["4"]);
        Assert.NotEqual(colours["2"], colours["4"]);
    }

    [Fact]
    public void GeneralSettings_NewHeightAndScale_RebuildSamePoints_AndRestoreLocks()
    {
        Draw("1 100 200 10.5 tree", "2 110 200 11 wall");
        // This lock must come back after the rebuild, while TOPO_ELEVATION, unlocked before, stays
        // unlocked.
        Layer("TOPO_NAME").IsLocked = true;
        Cad.Answer(Scale("0.004", "1:1000"));

        Run().GeneralSettings();

        Assert.Equal(new[] { new Point3d(100, 200, 10.5), new Point3d(110, 200, 11) }, Blocks().Select(b => b.Position).OrderBy(p => p.X));
        Assert.Equal(new[] { "tree", "wall" }, Blocks().Select(b => Atts(b)["POINT_DESCRIPTION"].TextString).OrderBy(x => x));
        // 0.004 × 1000 = 4.0.
        Assert.All(Blocks(), b => Assert.Equal(4.0, Atts(b)["POINT_NAME"].Height, 6));
        // Reloading drops in-memory values, so the assert below proves the new scale was saved.
        Settings.Default.Reload();
        Assert.Equal("1:1000", Settings.Default.defaultScale);
        Assert.True(Layer("TOPO_NAME").IsLocked);
        Assert.False(Layer("TOPO_ELEVATION").IsLocked);
    }

    [Fact]
    public void GeneralSettings_SameHeightAndScale_LeaveTheBlocks()
    {
        Draw("1 100 200 10.5 tree");
        var before = Blocks().Single().ObjectId;
        Cad.Answer(Scale("0.002", "1:500"));

        Run().GeneralSettings();

        // An unchanged ObjectId shows no rebuild when height and scale equal the current ones.
        Assert.Equal(before, Blocks().Single().ObjectId);
    }

    [Fact]
    public void GrowAndShrinkBlocks_StepAlongTheScaleLadder()
    {
        Draw("1 100 200 10.5 tree");

        Run().GrowBlocks();
        // One step up from 1:500 gives 1:1000, so the height becomes 0.002 × 1000 = 2.0.
        Assert.Equal("1:1000", Settings.Default.defaultScale);
        Assert.Equal(2.0, Atts(Block("1"))["POINT_NAME"].Height, 6);

        Run().ShrinkBlocks();
        Run().ShrinkBlocks();
        // Two steps down from 1:1000 pass 1:500 and reach 1:200: 0.002 × 200 = 0.4, and the
        // position survives each rebuild.
        Assert.Equal("1:200", Settings.Default.defaultScale);
        Assert.Equal(0.4, Atts(Block("1"))["POINT_NAME"].Height, 6);
        Assert.Equal(new Point3d(100, 200, 10.5), Block("1").Position);
    }

    [Fact]
    public void GrowAndShrinkBlocks_StopAtTheEndsOfTheLadder()
    {
        Draw("1 100 200 10.5 tree");
        var before = Blocks().Single().ObjectId;

        Settings.Default.defaultScale = "1:5000";
        // At the top step nothing grows and the message names 1:5000; 1:50 is likewise the bottom.
        Run().GrowBlocks();
        Assert.Contains("μέγιστη κλίμακα (1:5000)", output.ToString());
        Settings.Default.defaultScale = "1:50";
        Run().ShrinkBlocks();
        Assert.Contains("ελάχιστη κλίμακα (1:50)", output.ToString());
        // A scale off the ladder counts as its first step.
        Settings.Default.defaultScale = "1:300";
        // From 1:300, counted as 1:50, one step up gives 1:100, so those two scales are neighbours
        // on the ladder.
        Run().GrowBlocks();
        Assert.Equal("1:100", Settings.Default.defaultScale);

        // At least one of these steps rebuilt the block, so its ObjectId changed.
        Assert.NotEqual(before, Blocks().Single().ObjectId);
    }

    [Fact]
    public void UpdateColors_OneColourPerDescription_ThenByLayer()
    {
        Draw("1 100 200 10 tree", "2 110 200 11 wall", "3 120 200 12 tree");

        // Points 1 and 3 share the description tree, so they share one colour, and wall gets
        // another.
        Run().UpdateColorsPointListByDescription();
        var colours = Blocks().ToDictionary(b => Atts(b)["POINT_NAME"].TextString, b => Atts(b).Values.Select(a => a.Color).Distinct().Single());
        Assert.False(colours["1"].IsByLayer);
        Assert.Equal(colours["1"], colours["3"]);
        Assert.NotEqual(colours["1"], colours["2"]);

        // Switching back makes every label ByLayer again.
        Run().UpdateColorsPointListByLayer();
        Assert.All(Blocks().SelectMany(b => Atts(b).Values), a => Assert.True(a.Color.IsByLayer));
    }

    [Fact]
    public void PointAt0_AndPointAtZ_MoveTheBlocksWithTheirLabels()
    {
        Draw("1 100 200 10.5 tree");

        // The block and all its labels go to Z 0 while the elevation text keeps 10.5 in F3, and
        // PointAtZ later lifts them back to that elevation.
        Run().PointAt0();
        Assert.Equal(0, Block("1").Position.Z);
        Assert.All(Atts(Block("1")).Values, a => Assert.Equal(0, a.Position.Z));
        Assert.Equal(10.5.ToString("F3"), Atts(Block("1"))["POINT_ELEVATION"].TextString);

        Run().PointAtZ();
        Assert.Equal(10.5, Block("1").Position.Z);
        Assert.All(Atts(Block("1")).Values, a => Assert.Equal(10.5, a.Position.Z));
    }

    [Fact]
    public void FindPoint_PansToEachMatch_StarMatchesAPart()
    {
        Draw("A1 100 200 1", "B12 300 400 2", "C3 500 600 3");

        // The pattern *1 matches A1 and B12 but not C3; with two empty answers the view ends on
        // B12, while ESC after the pattern leaves it on A1.
        Cad.Input("*1", "", "");
        Run().FindPoint();
        Assert.Equal(new Point2d(300, 400), Active.Editor.GetCurrentView().CenterPoint);

        Cad.Input("*1", "ESC");
        Run().FindPoint();
        Assert.Equal(new Point2d(100, 200), Active.Editor.GetCurrentView().CenterPoint);

        Cad.Input("C3", "");
        Run().FindPoint();
        Assert.Equal(new Point2d(500, 600), Active.Editor.GetCurrentView().CenterPoint);

        // Without a star the text must match a whole name, and no point is named 1, so the
        // not-found message is printed.
        Cad.Input("1");
        Run().FindPoint();
        Assert.Contains("Δεν βρέθηκε text!!!", output.ToString());
    }

    [Fact]
    public void BlockPlacement_InsertsTheBlockAtTheCodedOrNamedPoints()
    {
        Draw("1 100 200 10 tree", "2 110 200 11 wall", "3 120 200 12 tree");
        Active.CreateLayer("SYMBOLS");
        // A TREE block definition holding one circle, so BlockPlacement has a block to insert.
        using (var tr = Active.Database.TransactionManager.StartTransaction())
        {
            var bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForWrite);
            var tree = new BlockTableRecord { Name = "TREE" };
            bt.Add(tree);
            tr.AddNewlyCreatedDBObject(tree, true);
            tree.AppendEntity(new Circle(Point3d.Origin, Vector3d.ZAxis, 1));
            tr.Commit();
        }
        // Fills the placement dialog: TREE on layer SYMBOLS at scale 2, choosing points either by
        // the code tree or by a typed list of names.
        void Answer(bool byCode, string names) => Cad.Answer(Cad.Ok("cmbBlock", "TREE", "cmbCode", "tree", "cmbLayer", "SYMBOLS", "rdbNames", !byCode, "txtNames", names, "txtScale", "2"));

        Answer(true, "");
        Run().BlockPlacement();
        // By code, points 1 and 3, described tree, get one TREE each at their full 3D positions.
        Assert.Equal(new[] { new Point3d(100, 200, 10), new Point3d(120, 200, 12) }, Blocks("TREE").Select(b => b.Position).OrderBy(p => p.X));
        Assert.All(Blocks("TREE"), b => { Assert.Equal("SYMBOLS", b.Layer); Assert.Equal(2, b.ScaleFactors.X); });

        Answer(false, "2, 9");
        Run().BlockPlacement();
        // By names 2 and 9, exactly one TREE sits at point 2's position, and name 9 matches no
        // drawn point.
        Assert.Single(Blocks("TREE"), b => b.Position == new Point3d(110, 200, 11));
    }

    [Fact]
    public void ExportToWord_WritesTheSelectedPointsToACoordinatesFile()
    {
        Draw("1 100.5 200 10.25 tree", "2 110 200.125 11 wall");
        string file = Path.Combine(dir, "coords.txt");
        Cad.Answer(Cad.Files(file));
        // The handle answers the selection prompt, so only point 2 is exported.
        Cad.Input(Block("2").Handle.ToString());

        Run().ExportToTxt();

        // Each line holds name, X, Y and Z with three decimals, then the description, joined by
        // tabs.
        Assert.Equal(new[] { "2\t110.000\t200.125\t11.000\twall" }, File.ReadAllLines(file));
    }

    [Fact]
    public void ProjectPoints_DrawsThePointsAlongTheSectionAboveTheBase()
    {
        Draw("1 10 5 103.2 tree", "2 40 -2 101 wall", "3 -5 1 100 pole");
        var line = new Line(new Point3d(0, 0, 0), new Point3d(100, 0, 0));
        Active.AppendEntity(line);
        // Answers: the section line by handle, ALL points, insertion point 1000,500 and base
        // elevation 100.
        Cad.Input(line.Handle.ToString(), "ALL", "1000,500", "100");

        Run().ProjectPoints();

        // A point whose foot lies before the start of the section is drawn before the insertion point.
        var drawn = Blocks().Where(b => b.Position.X >= 900).OrderBy(b => b.Position.X).ToList();
        // Each drawn block lies at X = 1000 + distance along the section and Y = 500 + (elevation
        // − 100), with Z taking the source Y, its offset across this section along the X axis;
        // point 1 (10, 5, 103.2) gives (1010, 503.2, 5), and Y is rounded because 500 + 3.2 need
        // not be exact in doubles, while the X ≥ 900 filter leaves out the source blocks at X 40
        // or less.
        Assert.Equal(new[] { new Point3d(995, 500, 1), new Point3d(1010, 503.2, 5), new Point3d(1040, 501, -2) }, drawn.Select(b => new Point3d(b.Position.X, Math.Round(b.Position.Y, 6), b.Position.Z)));
        Assert.Equal(new[] { "3", "1", "2" }, drawn.Select(b => Atts(b)["POINT_NAME"].TextString));
        // The elevation label of a drawn block shows its new Z, −2.000, not the source elevation
        // 101.
        Assert.Equal((-2.0).ToString("F3"), Atts(drawn[2])["POINT_ELEVATION"].TextString);
    }
}
