// The plug-in started as the host starts it: its extension applications, then a save with no command run before.
using System;
using System.IO;
using System.Linq;
using TopoNoesis;
using Xunit;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Runtime;

/// <summary>
/// Adds a layer S-IMAGE-1 to a new drawing, starts every non-abstract extension application in the
/// plug-in as the host would, then saves to a temporary DWG and reads it back. The layer must be
/// frozen in the saved file but not in the open database.
/// </summary>
public class LoadPluginTests
{
    static bool Frozen(Database db) => ((LayerTableRecord)((LayerTable)db.LayerTableId.GetObject(OpenMode.ForRead))["S-IMAGE-1"].GetObject(OpenMode.ForRead)).IsFrozen;

    [Fact]
    public void SaveRightAfterLoading_FreezesImageLayersInTheFileOnly()
    {
        var db = Cad.NewDrawing().Database;
        using (var tr = db.TransactionManager.StartTransaction())
        {
            var layer = new LayerTableRecord { Name = "S-IMAGE-1" };
            ((LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForWrite)).Add(layer);
            tr.AddNewlyCreatedDBObject(layer, true);
            tr.Commit();
        }
        foreach (var type in typeof(Commands).Assembly.GetTypes().Where(t => typeof(IExtensionApplication).IsAssignableFrom(t) && !t.IsAbstract))
            ((IExtensionApplication)Activator.CreateInstance(type)).Initialize();
        var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dwg");
        db.SaveAs(file, DwgVersion.Current);
        // The database is read without building a default drawing, so the layer checked is the one
        // from the file.
        var saved = new Database(false, true);
        saved.ReadDwgFile(file, FileShare.Read, true, "");
        Assert.True(Frozen(saved));
        Assert.False(Frozen(db));
    }
}
