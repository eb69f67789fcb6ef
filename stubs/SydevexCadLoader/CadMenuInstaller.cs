// Stand-in for the maker's SydevexCadLoader menu installer: loads a .cuix menu group into the host's menu groups and puts its menus on the menu bar.
using System;
using System.IO;
using ZwSoft.ZwCAD.Interop;

namespace SydevexCadLoader
{
    public class CadMenuInstaller
    {
        readonly Type applicationType;
        readonly string groupName;
        readonly FileInfo cuixFile;

        public CadMenuInstaller(Type applicationType, string groupName, FileInfo cuixFile, string appName)
        {
            this.applicationType = applicationType;
            this.groupName = groupName;
            this.cuixFile = cuixFile;
        }

        /// <summary>A group of the same name already loaded is unloaded first, so the menu is replaced.</summary>
        public void InstallMenus()
        {
            var app = (ZcadApplication)applicationType.GetProperty("ZcadApplication").GetValue(null);
            foreach (ZcadMenuGroup loaded in app.MenuGroups)
                if (string.Equals(loaded.Name, groupName, StringComparison.OrdinalIgnoreCase)) loaded.Unload();
            var group = app.MenuGroups.Load(cuixFile.FullName);
            foreach (var menu in group.Menus)
                if (!menu.OnMenuBar) menu.InsertInMenuBar(app.MenuBar.Count);
        }
    }
}
