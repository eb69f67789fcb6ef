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
    string Image(string name, bool world = true)
    {
        var file = Path.Combine(dir, name + ".png");
        using (var b = new Bitmap(4, 2)) b.Save(file, ImageFormat.Png);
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

    // Bitonal images as scans come: 1-bit CCITT Group 4 TIFFs.
    string[] Layers(bool bitonal, params string[] names)
    {
        var h = new BelreZo.HelpingTools();
        foreach (var n in names)
        {
            var file = Image(n);
            // A bitonal scan as it usually comes: a 1-bit CCITT Group 4 TIFF with its world file.
            if (bitonal)
            {
                System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("convert", $"\"{file}\" -monochrome -compress Group4 \"{Path.ChangeExtension(file, ".tif")}\"") { UseShellExecute = false }).WaitForExit();
                File.Copy(Path.ChangeExtension(file, ".pgw"), Path.ChangeExtension(file, ".tfw"));
                file = Path.ChangeExtension(file, ".tif");
            }
            h.ImageImport(file, true);
        }
        return names.Select(n => "S-IMAGE-" + n).ToArray();
    }

    static void Thaw(string[] layers) { foreach (var l in layers) new BelreZo.HelpingTools().ActivateLayer(l); }

    [Fact]
    public void LayerNext()
    {
        var colour = Layers(false, "a", "b", "c");
        Layers(true, "d");
        // Before the last step every layer is thawed: the stored last layer still wraps to the first.
        var states = Enumerable.Range(0, 4).Select(i => { if (i == 3) Thaw(colour); commands.LayerNext(); return State(colour); });
        Assert.Equal(new[] { "S-IMAGE-a [S-IMAGE-b,S-IMAGE-c] S-IMAGE-a", "S-IMAGE-b [S-IMAGE-a,S-IMAGE-c] S-IMAGE-b",
            "S-IMAGE-c [S-IMAGE-a,S-IMAGE-b] S-IMAGE-c", "S-IMAGE-a [S-IMAGE-b,S-IMAGE-c] S-IMAGE-a" }, states);
        Assert.Equal("S-IMAGE-a [] S-IMAGE-a", State("S-IMAGE-d"));
    }

    [Fact]
    public void RymoNext()
    {
        var bitonal = Layers(true, "d", "e");
        Layers(false, "a");
        var states = Enumerable.Range(0, 3).Select(i => { if (i == 2) Thaw(bitonal); commands.RymoNext(); return State(bitonal); });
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
