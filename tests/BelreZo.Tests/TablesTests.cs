/*
 * Tests the layer and coordinate table commands. Table answers the options dialog with the given
 * control values before the command opens it, draws a closed 100 by 50 rectangle on layer L, and
 * gives its handle and the insertion point 200,100.
 */
using System;
using System.IO;
using System.Linq;
using Sydevex.Maps.Dwg;
using Xunit;
using ZwSoft.ZwCAD.DatabaseServices;
using K = KtimaDGM.HelpingTools;

public class TablesTests
{
    readonly BelreZo.Commands commands = new BelreZo.Commands();

    public TablesTests()
    {
        Cad.NewDrawing();
        BelreZo.Commands.PointLimit = 1000;
        Console.SetOut(new StringWriter());
    }

    void Table(params object[] parameters)
    {
        Cad.Answer(Cad.Ok(parameters));
        Cad.Input(Cad.Pline("L", true, 0, 0, 100, 0, 100, 50, 0, 50).H(), "200,100");
        commands.CreateTable();
    }

    [Fact]
    public void CreateLayers()
    {
        commands.CreateLayers();
        using var tr = Active.Database.TransactionManager.StartTransaction();
        var lt = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
        // Each of the three layer names from HelpingTools exists after the command.
        Assert.All(new[] { K.LayerPoints, K.LayerLabels, K.LayerTable }, n => Assert.True(lt.Has(n)));
    }

    [Fact]
    public void CreateTable()
    {
        Table("cmbPointNameType", 1, "txtPrefix", "K", "rbCounterClockwise", true);
        // Under the title and header, the vertices counter-clockwise from the first: name, X, Y and the side to the next.
        var rows = Cad.All<DBText>(K.LayerTable).GroupBy(t => Math.Round(t.AlignmentPoint.Y, 3)).OrderByDescending(g => g.Key)
            .Select(g => string.Join("|", g.OrderBy(t => t.AlignmentPoint.X).Select(t => t.TextString)));
        Assert.Equal(new[] { "KΑ|0.00|0.00|100.00", "KΒ|100.00|0.00|50.00", "KΓ|100.00|50.00|100.00", "KΔ|0.00|50.00|50.00" }, rows.Skip(2));
    }

    [Fact]
    public void RowHeightOverAFifthOfTheMaximumIsRefused()
    {
        // 6.1 exceeds 30 / 5 = 6, so the command stops and only the rectangle on L remains.
        Table("numRowHeight", 6.1, "numTableMaxHeight", 30);
        Assert.Contains("δεν πρέπει να ξεπερνάει το 1/5", Cad.Message);
        Assert.DoesNotContain(Cad.All<Entity>(), e => e.Layer != "L");
    }
}
