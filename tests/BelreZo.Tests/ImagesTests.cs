using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BelreZo.Properties;
using Sydevex.Maps.Dwg;
using Xunit;
using ZwSoft.ZwCAD.DatabaseServices;

public class ImagesTests : IDisposable
{
    readonly BelreZo.Commands commands = new BelreZo.Commands();
    readonly StringWriter output = new StringWriter();
    readonly string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

    public ImagesTests()
    {
        Cad.NewDrawing();
        BelreZo.Commands.PointLimit = 1000;
        Console.SetOut(output);
        Directory.CreateDirectory(dir);
        Settings.Default.selectedLayer = "";
    }

    public void Dispose() => Directory.Delete(dir, true);

    // A 4 x 2 pixel PNG (1 bit per pixel when bitonal), with its world file when world.
    string Image(string name, bool bitonal = false, bool world = true)
    {
        var file = Path.Combine(dir, name + ".png");
        using (var b = bitonal ? new Bitmap(4, 2, PixelFormat.Format1bppIndexed) : new Bitmap(4, 2)) b.Save(file, ImageFormat.Png);
        if (world) File.WriteAllText(Path.Combine(dir, name + ".pgw"), "2\n0\n0\n-2\n1001\n1999");
        return file;
    }

    static string Place(RasterImage i) => $"{i.Layer} {Cad.Xy(i.Orientation.Origin)} {Cad.Xy(i.Orientation.Origin + i.Orientation.Xaxis)} {Cad.Xy(i.Orientation.Origin + i.Orientation.Yaxis)} {i.ShowImage}";

    [Fact]
    public void ImageImport()
    {
        // A GeoTIFF without a world file: placed as GDAL reads it.
        var tif = Path.Combine(dir, "d.tif");
        System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("gdal_translate", $"-q -a_ullr 500 600 508 596 \"{Image("d")}\" \"{tif}\"") { UseShellExecute = false }).WaitForExit();
        Cad.Answer(Cad.Files(Image("a"), Image("c", world: false), tif), Cad.Reply(DialogResult.No));
        commands.ImageImport();
        // The world file's C, F is the centre of the top left pixel; c has none and GDAL finds it not georeferenced.
        Assert.Equal(new[] { "S-IMAGE-a 1000,1996 1008,1996 1000,2000 True", "S-IMAGE-d 500,596 508,596 500,600 True" },
            Cad.All<RasterImage>().Select(Place).OrderBy(s => s));
        Assert.Contains($"Files {Path.Combine(dir, "c.png")}\n are not inserted", output.ToString());
    }

    // The current layer, the frozen image layers and the stored choice.
    static string State(params string[] layers)
    {
        using (var tr = Active.Database.TransactionManager.StartTransaction())
        {
            var lt = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
            var frozen = layers.Where(l => ((LayerTableRecord)tr.GetObject(lt[l], OpenMode.ForRead)).IsFrozen);
            return ((LayerTableRecord)tr.GetObject(Active.Database.Clayer, OpenMode.ForRead)).Name + " [" + string.Join(",", frozen) + "] " + Settings.Default.selectedLayer;
        }
    }

    string[] Layers(bool bitonal, params string[] names)
    {
        var h = new BelreZo.HelpingTools();
        foreach (var n in names) h.ImageImport(Image(n, bitonal), true);
        return names.Select(n => "S-IMAGE-" + n).ToArray();
    }

    [Fact]
    public void LayerNext()
    {
        var colour = Layers(false, "a", "b", "c");
        Layers(true, "d");
        var states = Enumerable.Range(0, 4).Select(i => { commands.LayerNext(); return State(colour); });
        Assert.Equal(new[] { "S-IMAGE-a [S-IMAGE-b,S-IMAGE-c] S-IMAGE-a", "S-IMAGE-b [S-IMAGE-a,S-IMAGE-c] S-IMAGE-b",
            "S-IMAGE-c [S-IMAGE-a,S-IMAGE-b] S-IMAGE-c", "S-IMAGE-a [S-IMAGE-b,S-IMAGE-c] S-IMAGE-a" }, states);
        Assert.Equal("S-IMAGE-a [] S-IMAGE-a", State("S-IMAGE-d"));
    }

    [Fact]
    public void RymoNext()
    {
        var bitonal = Layers(true, "d", "e");
        Layers(false, "a");
        var states = Enumerable.Range(0, 3).Select(i => { commands.RymoNext(); return State(bitonal); });
        Assert.Equal(new[] { "S-IMAGE-d [S-IMAGE-e] S-IMAGE-d", "S-IMAGE-e [S-IMAGE-d] S-IMAGE-e", "S-IMAGE-d [S-IMAGE-e] S-IMAGE-d" }, states);
    }

    [Fact]
    public void WithNoImageLayerThawedLayerNextTurnsTo0AndRymoNextToTheFirst()
    {
        var colour = Layers(false, "a", "b");
        var bitonal = Layers(true, "d", "e");
        new BelreZo.HelpingTools().FreezeLayers(colour.Concat(bitonal).ToList());
        commands.LayerNext();
        Assert.Equal("0 [S-IMAGE-a,S-IMAGE-b] 0", State(colour));
        commands.RymoNext();
        Assert.Equal("S-IMAGE-d [S-IMAGE-e] S-IMAGE-d", State(bitonal));
        // No images of a kind: nothing changes.
        Cad.NewDrawing();
        commands.LayerNext();
        Assert.Equal("0 [] S-IMAGE-d", State());
    }
}
