/*
 * Exercises the commands that lay selected text and block references along a picked line or
 * polyline. Each test starts a fresh drawing, queues the editor's answers with Cad.Input (the
 * objects by handle, then the path, then the answers for each object in turn), and checks the
 * result read back from the drawing as one formatted string.
 */
using System;
using System.IO;
using System.Linq;
using Sydevex.Maps.Dwg;
using Xunit;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;

public class RotateTests
{
    readonly BelreZo.Commands commands = new BelreZo.Commands();

    public RotateTests()
    {
        // Each test needs its own drawing, since Cad.All returns every matching entity in the
        // current space; the static limit is set again and command messages are discarded.
        Cad.NewDrawing();
        BelreZo.Commands.PointLimit = 1000;
        Console.SetOut(new StringWriter());
    }

    [Fact]
    public void RotateTextToPolyline()
    {
        var text = Cad.Add(new DBText { TextString = "T1", Height = 2, Position = new Point3d(5, 5, 0) }, "TX");
        var mtext = Cad.Add(new MText { Contents = "M1", TextHeight = 2, Location = new Point3d(7, 7, 0) }, "TX");
        var line = Cad.Pline("L", false, 0, 0, 100, 100);
        // The text dragged to 40,60 sits on the line at 50,50 along it; the drag of the MText is cancelled.
        Cad.Input(text.H() + " " + mtext.H(), line.H(), "40,60", "ESC");
        commands.RotateTextToPolyline();
        var t = Cad.All<DBText>().Single();
        // 40,60 projects onto y = x at (40 + 60) / 2 = 50 on both axes, and the path's direction
        // gives 45 degrees; layer and height carry over, while the handle changes because the text
        // is replaced.
        Assert.Equal("T1 TX 50,50 45 2", $"{t.TextString} {t.Layer} {Cad.Xy(t.AlignmentPoint)} {t.Rotation * 180 / Math.PI:0.###} {t.Height}");
        Assert.NotEqual(text.Handle, t.Handle);
        Assert.Equal("7,7", Cad.Xy(Cad.All<MText>().Single().Location));
        // A Line serves as the two-vertex polyline it is.
        Cad.Input(t.H(), Cad.Add(new Line(Point3d.Origin, new Point3d(100, -100, 0)), "L").H(), "60,-40");
        commands.RotateTextToPolyline();
        t = Cad.All<DBText>().Single();
        // 60,-40 projects onto y = -x at 50,-50, and the direction of -45 degrees reads back as
        // 315.
        Assert.Equal("50,-50 315", $"{Cad.Xy(t.AlignmentPoint)} {t.Rotation * 180 / Math.PI:0.###}");
    }

    [Fact]
    public void RotateBlockToPolyline()
    {
        // Defines block BLK with one attribute, NAME, two units right of its base point.
        using (var tr = Active.Database.TransactionManager.StartTransaction())
        {
            var bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForWrite);
            var def = new BlockTableRecord { Name = "BLK" };
            bt.Add(def);
            tr.AddNewlyCreatedDBObject(def, true);
            var att = new AttributeDefinition(new Point3d(2, 0, 0), "def", "NAME", "", ObjectId.Null) { Height = 1 };
            def.AppendEntity(att);
            tr.AddNewlyCreatedDBObject(att, true);
            tr.Commit();
        }
        // Inserts BLK at x,0 with its own attribute value at the same two-unit offset.
        BlockReference Block(double x, string name)
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                var br = Cad.Add(new BlockReference(new Point3d(x, 0, 0), bt["BLK"]));
                var a = new AttributeReference(new Point3d(x + 2, 0, 0), name, "NAME", ObjectId.Null) { Height = 1 };
                br.AttributeCollection.AppendAttribute(a);
                tr.Commit();
                return br;
            }
        }
        var b1 = Block(10, "P7");
        var b2 = Block(20, "P8");
        var line = Cad.Pline("L", false, 0, 0, 100, 100);
        Cad.Input(b1.H() + " " + b2.H(), line.H(), "40,60", "MOVE 70,70", "ESC");
        commands.RotateBlockToPolyline();
        // Saved and opened again: the first block along the line, its attribute rebuilt from the definition;
        // the cancelled one where it was, with its own attribute.
        var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        // Reading back after SaveAs and Open checks what was written to the file, not the objects
        // still in memory.
        Active.Database.SaveAs(file, DwgVersion.Current);
        Cad.Open(file);
        File.Delete(file);
        string Angle(double a) => $"{a * 180 / Math.PI:0.###}";
        // Unlike the text, the block keeps its handle; the attribute offset of 2 turned by 45
        // degrees is 1.414 on each axis, so 50 + 1.414 = 51.414.
        Assert.Equal(new[] { $"{b1.H()} 50,50 45 P7 51.414,51.414 45", $"{b2.H()} 20,0 0 P8 22,0 0" }, Cad.All<BlockReference>().Select(b => $"{b.H()} {Cad.Xy(b.Position)} {Angle(b.Rotation)} "
            + string.Join(";", b.AttributeCollection.Cast<ObjectId>().Select(id => (AttributeReference)id.GetObject(OpenMode.ForRead)).Select(a => $"{a.TextString} {Cad.Xy(a.Position)} {Angle(a.Rotation)}"))));
    }
}
