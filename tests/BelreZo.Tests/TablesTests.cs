using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BelreZo;
using Sydevex.Maps.Dwg;
using Xunit;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;

/// <summary>Issue 5's dialogs answered in the order they open, and the drawing read back.</summary>
static class B5
{
    static Timer timer;
    public static string Message;

    public static void Answer(params Action<Form>[] answers)
    {
        timer?.Stop();
        var queue = new Queue<Action<Form>>(answers);
        Form seen = null;
        timer = new Timer { Interval = 150 };
        timer.Tick += (s, e) =>
        {
            var form = System.Windows.Forms.Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible);
            if (form == null || queue.Count == 0) return;
            // A form is answered on the second tick it is seen, once it has finished opening.
            if (form != seen) { seen = form; return; }
            seen = null;
            queue.Dequeue()(form);
        };
        timer.Start();
    }

    public static void Stop() => timer?.Stop();

    static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(k => new[] { k }.Concat(All(k)));

    public static Action<Form> Ok(params object[] nameValues) => f =>
    {
        for (int i = 0; i < nameValues.Length; i += 2)
        {
            var c = f.Controls.Find((string)nameValues[i], true)[0];
            var v = nameValues[i + 1];
            if (c is NumericUpDown n) n.Value = Convert.ToDecimal(v);
            else if (c is CheckBox chk) chk.Checked = (bool)v;
            else if (c is RadioButton rb) rb.Checked = (bool)v;
            else if (c is ComboBox cmb) cmb.SelectedIndex = (int)v;
            else c.Text = (string)v;
        }
        ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick();
    };

    /// <summary>Mono's file dialog: the names typed, quoted, then Open.</summary>
    public static Action<Form> Files(params string[] files) => f =>
    {
        All(f).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = string.Join(" ", files.Select(x => "\"" + x + "\""));
        All(f).OfType<Button>().First(b => b.Text == "Open").PerformClick();
    };

    public static Action<Form> Reply(DialogResult result) => f =>
    {
        Message = string.Join("|", f.GetType().GetFields(BindingFlags.NonPublic | BindingFlags.Instance).Where(x => x.FieldType == typeof(string)).Select(x => x.GetValue(f)));
        f.DialogResult = result;
    };

    public static string H(this Entity e) => e.Handle.ToString();

    public static T Add<T>(T e, string layer = "0") where T : Entity
    {
        Active.CreateLayer(layer);
        e.Layer = layer;
        Active.AppendEntity(e);
        return e;
    }

    public static Polyline Pline(bool closed, params double[] xy)
    {
        var p = new Polyline { Closed = closed };
        for (int i = 0; i < xy.Length / 2; i++) p.AddVertexAt(i, new Point2d(xy[2 * i], xy[2 * i + 1]), 0, 0, 0);
        return Add(p, "L");
    }

    public static List<T> All<T>(string layer = null) where T : Entity
    {
        var list = new List<T>();
        Active.Database.ForEach<T>(e => layer == null || e.Layer == layer, e => list.Add(e));
        return list;
    }

    public static string Xy(Point3d p) => $"{p.X:0.###},{p.Y:0.###}";
}

public class TablesTests : IDisposable
{
    readonly BelreZo.Commands commands = new BelreZo.Commands();
    readonly StringWriter output = new StringWriter();

    public TablesTests()
    {
        Cad.NewDrawing();
        BelreZo.Commands.PointLimit = 1000;
        Console.SetOut(output);
    }

    public void Dispose() => B5.Stop();

    // Each table's rows, top down, the cells of a row joined by |.
    static List<List<string>> Tables()
    {
        var texts = B5.All<DBText>(KtimaDGM.HelpingTools.LayerTable);
        return B5.All<Polyline>(KtimaDGM.HelpingTools.LayerTable).OrderBy(f => f.GetPoint3dAt(0).X).Select(f =>
        {
            var ext = f.GeometricExtents;
            return texts.Where(t => t.AlignmentPoint.X > ext.MinPoint.X && t.AlignmentPoint.X < ext.MaxPoint.X && t.AlignmentPoint.Y > ext.MinPoint.Y && t.AlignmentPoint.Y < ext.MaxPoint.Y)
                .GroupBy(t => Math.Round(t.AlignmentPoint.Y, 3)).OrderByDescending(g => g.Key)
                .Select(g => string.Join("|", g.OrderBy(t => t.AlignmentPoint.X).Select(t => t.TextString))).ToList();
        }).ToList();
    }

    static Action<Form> Parameters(int kind, string prefix, bool clockwise, double rowHeight, double maxHeight) =>
        B5.Ok("cmbPointNameType", kind, "txtPrefix", prefix, "rbClockwise", clockwise, "rbCounterClockwise", !clockwise, "numOffset", 2, "numBlTxtHeight", 1.5,
            "numRowHeight", rowHeight, "numCol1Width", 10, "numCol2Width", 25, "numCol3Width", 25, "numTbTxtHeight", 2, "numDecimalNum", 2,
            "numTableMaxHeight", maxHeight, "chkCoordsDist", true, "numCoordsDistWidth", 15, "chkWriteNames", true);

    void Table(Polyline p, Action<Form> parameters)
    {
        B5.Answer(parameters);
        Cad.Input(p.H(), "200,100");
        commands.CreateTable();
    }

    [Fact]
    public void CreateLayers()
    {
        commands.CreateLayers();
        using (var tr = Active.Database.TransactionManager.StartTransaction())
        {
            var lt = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
            Assert.Equal(new short[] { 1, 3, 7 }, new[] { KtimaDGM.HelpingTools.LayerPoints, KtimaDGM.HelpingTools.LayerLabels, KtimaDGM.HelpingTools.LayerTable }
                .Select(n => ((LayerTableRecord)tr.GetObject(lt[n], OpenMode.ForRead)).Color.ColorIndex));
        }
    }

    [Fact]
    public void CreateTable()
    {
        Table(B5.Pline(true, 0, 0, 100, 0, 100, 100, 0, 100), Parameters(1, "K", true, 5, 25));
        // Three rows fit under the title and header in 25: the fourth vertex starts a second table.
        var tables = Tables();
        Assert.Equal(new[] { "ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ", "Α/Α|X|Y|S", "KΑ|0.00|0.00|100.00", "KΒ|0.00|100.00|100.00", "KΓ|100.00|100.00|100.00" }, tables[0]);
        Assert.Equal(new[] { "ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ", "Α/Α|X|Y|S", "KΔ|100.00|0.00|100.00" }, tables[1]);
        var frames = B5.All<Polyline>(KtimaDGM.HelpingTools.LayerTable).Select(f => f.GeometricExtents).OrderBy(e => e.MinPoint.X).ToList();
        Assert.Equal("200,100 275,75 280,100 355,85", string.Join(" ", frames.Select(e => $"{e.MinPoint.X},{e.MaxPoint.Y} {e.MaxPoint.X},{e.MinPoint.Y}")));
        // The names outside the corners, the offset away along the bisector; a vertex block at each corner.
        var labels = B5.All<DBText>(KtimaDGM.HelpingTools.LayerLabels).Select(t => $"{t.TextString}@{B5.Xy(t.AlignmentPoint)}h{t.Height}").OrderBy(s => s);
        Assert.Equal(new[] { "KΑ@-1.414,-1.414h1.5", "KΒ@-1.414,101.414h1.5", "KΓ@101.414,101.414h1.5", "KΔ@101.414,-1.414h1.5" }, labels);
        Assert.Equal(4, B5.All<BlockReference>(KtimaDGM.HelpingTools.LayerPoints).Count);
    }

    [Theory]
    [InlineData("closed", 0, "P", true, "P1|0.00|0.00|100.00,P2|0.00|100.00|100.00,P3|100.00|100.00|100.00,P4|100.00|0.00|100.00")]
    [InlineData("ends", 0, "", false, "1|0.00|0.00|100.00,2|100.00|0.00|100.00,3|100.00|100.00|100.00,4|0.00|100.00|100.00")]
    [InlineData("open", 1, "", true, "Α|0.00|0.00|100.00,Β|100.00|0.00|100.00,Γ|100.00|100.00|100.00,Δ|0.00|100.00|")]
    public void VertexNamingFollowsKindPrefixAndDirection(string shape, int kind, string prefix, bool clockwise, string rows)
    {
        // A polyline ending where it starts is a polygon too; an open one keeps its own order, its last row without a side.
        var xy = new double[] { 0, 0, 100, 0, 100, 100, 0, 100 };
        var p = B5.Pline(shape == "closed", shape == "ends" ? xy.Concat(new double[] { 0, 0 }).ToArray() : xy);
        Table(p, Parameters(kind, prefix, clockwise, 5, 100));
        Assert.Equal(rows, string.Join(",", Tables().Single().Skip(2)));
    }

    [Theory]
    [InlineData(50, "30")]
    [InlineData(30, "30")]
    [InlineData(29.9, "25 15")]
    public void TablesSplitAtTheMaximumHeight(double maxHeight, string heights)
    {
        Table(B5.Pline(true, 0, 0, 100, 0, 100, 100, 0, 100), Parameters(0, "", true, 5, maxHeight));
        var frames = B5.All<Polyline>(KtimaDGM.HelpingTools.LayerTable).Select(f => f.GeometricExtents).OrderBy(e => e.MinPoint.X);
        Assert.Equal(heights, string.Join(" ", frames.Select(e => e.MaxPoint.Y - e.MinPoint.Y)));
    }

    [Fact]
    public void RowHeightOverAFifthOfTheMaximumIsRefused()
    {
        B5.Answer(Parameters(0, "", true, 6.1, 30), B5.Reply(DialogResult.OK));
        Cad.Input(B5.Pline(true, 0, 0, 100, 0, 100, 100, 0, 100).H(), "200,100");
        commands.CreateTable();
        Assert.Contains("δεν πρέπει να ξεπερνάει το 1/5", B5.Message);
        Assert.Empty(B5.All<Entity>().Where(e => e.Layer != "L"));
    }
}
