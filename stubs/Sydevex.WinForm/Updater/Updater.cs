// Stands in for the maker's updater: it has no update server, so it finds no update.
using System.Reflection;

namespace Sydevex.WinForm
{
    public class Updater
    {
        public static Updater GetInstance(string app) => new Updater();

        public void SetUpdateXmlFolder(string folder) { }

        public void SetupAssembly(Assembly assembly) { }

        public bool CheckAndUpdateSilent() => false;
    }
}
