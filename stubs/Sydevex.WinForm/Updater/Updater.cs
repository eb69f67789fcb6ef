// Stands in for the maker's updater: it has no update server, so it finds no update.
using System.Collections.Generic;
using System.Reflection;

namespace Sydevex.WinForm
{
    public partial class Updater
    {
        static readonly Dictionary<string, Updater> instances = new Dictionary<string, Updater>();
        string xmlFolder;
        Assembly assembly;

        public static Updater GetInstance(string app)
        {
            if (!instances.TryGetValue(app, out var updater))
                instances[app] = updater = new Updater();
            return updater;
        }

        public void SetUpdateXmlFolder(string folder) { xmlFolder = folder; }

        public void SetupAssembly(Assembly assembly) { this.assembly = assembly; }

        public bool CheckAndUpdateSilent() { return false; }
    }
}
