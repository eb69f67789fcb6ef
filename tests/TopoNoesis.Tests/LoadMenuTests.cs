// TN_LOADMENU through TopoNoesis.Commands: the Basic or the Pro menu loaded into the host.
using System.IO;
using System.Linq;
using TopoNoesis;
using Xunit;
using ZwSoft.ZwCAD.Interop;
using ZwSoft.ZwCAD.Runtime;

/// <summary>
/// Selects the Basic or Pro version by whether an AppVersion file exists beside the Commands
/// assembly, loads the menu twice, then reads the host's menu groups to check which menu file was
/// loaded, that it was loaded only once and which command macros it carries.
/// </summary>
public class LoadMenuTests
{
    static readonly string appVersion = Path.Combine(Path.GetDirectoryName(typeof(Commands).Assembly.Location), "AppVersion");

    [Theory]
    [InlineData(false, "Basic")]
    [InlineData(true, "Pro")]
    public void LoadMenu_LoadsTheVersionsMenuOnce(bool pro, string folder)
    {
        if (pro) File.WriteAllText(appVersion, "");
        try
        {
            new Commands().GLOADMENU();
            // The second call makes the Single lookup below fail if loading again adds another
            // TopoNoesis group.
            new Commands().GLOADMENU();
        }
        finally { File.Delete(appVersion); }
        var app = (ZcadApplication)ZwSoft.ZwCAD.ApplicationServices.Application.ZcadApplication;
        var group = app.MenuGroups.Cast<ZcadMenuGroup>().Single(g => g.Name == "TopoNoesis");
        // Compares only the folder and file name, so a path ending in Pro/TopoNoesisZw.cuix
        // reduces to Pro plus TopoNoesisZw.cuix.
        Assert.Equal(Path.Combine(folder, "TopoNoesisZw.cuix"), Path.Combine(Path.GetFileName(Path.GetDirectoryName(group.MenuFileName)), Path.GetFileName(group.MenuFileName)));
        Assert.All(group.Menus, m => Assert.True(m.OnMenuBar));
        // A macro such as "^C^CTN_DTMS " reduces to "TN_DTMS".
        var macros = group.Menus.SelectMany(m => m.Cast<ZcadPopupMenuItem>()).Select(i => i.Macro.Replace("^C", "").Trim()).ToList();
        var commands = typeof(Commands).GetMethods().SelectMany(m => m.GetCustomAttributes(typeof(CommandMethodAttribute), false)).Cast<CommandMethodAttribute>().Select(a => a.GlobalName).ToList();
        // Every macro must name a registered command.
        Assert.Subset(commands.ToHashSet(), macros.ToHashSet());
        Assert.Equal(pro, macros.Contains("TN_SAMPLEPOINTS"));
        Assert.Contains("TN_DTMS", macros);
        if (pro) Assert.Equal(commands.OrderBy(c => c), macros.Distinct().OrderBy(c => c));
    }
}
