// Part of the stand-in for ZwCAD: the progress meter and the late-bound application's menu groups, which load a .cuix (a zip holding MenuGroup.cui).
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Linq;
using System.Xml.Linq;

namespace ZwSoft.ZwCAD.Runtime
{
    /// <summary>The host's status-bar meter: it keeps its message, limit and position.</summary>
    public partial class ProgressMeter
    {
        string message;
        int limit, position;
        public void Start(string message) { this.message = message; position = 0; }
        public void SetLimit(int max) => limit = max;
        public void MeterProgress() => position++;
        public void Stop() { }
    }
}

namespace ZwSoft.ZwCAD.Interop
{
    public partial class ZcadApplication
    {
        public ZcadMenuGroups MenuGroups { get; } = new ZcadMenuGroups();
        public ZcadMenuBar MenuBar { get; } = new ZcadMenuBar();
    }

    public partial class ZcadMenuBar : IEnumerable
    {
        internal readonly List<ZcadPopupMenu> Menus = new List<ZcadPopupMenu>();
        public int Count => Menus.Count;
        public IEnumerator GetEnumerator() => Menus.GetEnumerator();
    }

    public partial class ZcadMenuGroups : IEnumerable
    {
        readonly List<ZcadMenuGroup> groups = new List<ZcadMenuGroup>();
        public ZcadMenuGroup Item(object index) => index is string name ? groups.First(g => g.Name == name) : groups[(int)index];
        public IEnumerator GetEnumerator() => groups.ToList().GetEnumerator();

        /// <summary>Reads the .cuix: its menu group's name, pop menus and their items with the macros they run.</summary>
        public ZcadMenuGroup Load(string menuFileName, object baseMenu = null)
        {
            var root = XElement.Parse(ReadEntry(File.ReadAllBytes(menuFileName), "MenuGroup.cui"));
            var mg = root.Element("MenuGroup");
            var macros = mg.Descendants("MenuMacro").ToDictionary(m => (string)m.Attribute("UID"), m => (string)m.Element("Macro").Element("Command"));
            var group = new ZcadMenuGroup(this, (string)mg.Attribute("Name"), menuFileName);
            foreach (var pm in mg.Descendants("PopMenu"))
                group.Menus.Add(new ZcadPopupMenu((string)pm.Element("Name"), pm.Elements("PopMenuItem").Select(i =>
                    new ZcadPopupMenuItem((string)i.Element("Name"), macros[(string)i.Descendants("MacroRef").First().Attribute("MenuMacroID")]))));
            groups.Add(group);
            return group;
        }

        internal void Remove(ZcadMenuGroup group) => groups.Remove(group);

        // A zip entry found through the central directory, stored or deflated.
        static string ReadEntry(byte[] zip, string name)
        {
            int U16(int at) => zip[at] | zip[at + 1] << 8;
            int U32(int at) => U16(at) | U16(at + 2) << 16;
            int end = zip.Length - 22;
            while (U32(end) != 0x06054b50) end--;
            for (int at = U32(end + 16), n = U16(end + 10); n-- > 0; at += 46 + U16(at + 28) + U16(at + 30) + U16(at + 32))
            {
                if (Encoding.UTF8.GetString(zip, at + 46, U16(at + 28)) != name) continue;
                int local = U32(at + 42), data = local + 30 + U16(local + 26) + U16(local + 28), size = U32(at + 20);
                Stream s = new MemoryStream(zip, data, size);
                if (U16(at + 10) == 8) s = new DeflateStream(s, CompressionMode.Decompress);
                using (var r = new StreamReader(s)) return r.ReadToEnd();
            }
            throw new FileNotFoundException(name);
        }
    }

    public partial class ZcadMenuGroup
    {
        readonly ZcadMenuGroups owner;
        internal ZcadMenuGroup(ZcadMenuGroups owner, string name, string file) { this.owner = owner; Name = name; MenuFileName = file; }
        public string Name { get; }
        public string MenuFileName { get; }
        public List<ZcadPopupMenu> Menus { get; } = new List<ZcadPopupMenu>();
        public void Unload()
        {
            foreach (var m in Menus) m.RemoveFromMenuBar();
            owner.Remove(this);
        }
    }

    public partial class ZcadPopupMenu : IEnumerable
    {
        readonly List<ZcadPopupMenuItem> items;
        internal ZcadPopupMenu(string name, IEnumerable<ZcadPopupMenuItem> items) { Name = name; this.items = items.ToList(); }
        public string Name { get; }
        public int Count => items.Count;
        public IEnumerator GetEnumerator() => items.GetEnumerator();
        public bool OnMenuBar => MenuBar.Menus.Contains(this);
        static ZcadMenuBar MenuBar => ((ZcadApplication)ApplicationServices.Application.ZcadApplication).MenuBar;
        /// <summary>Puts the menu on the menu bar and, as the host shows it, writes its items.</summary>
        public void InsertInMenuBar(object index)
        {
            MenuBar.Menus.Insert(System.Math.Min(System.Convert.ToInt32(index), MenuBar.Count), this);
            System.Console.Out.Write("\nMenu " + Name + ": " + string.Join(", ", items.Select(i => i.Label)));
        }
        public void RemoveFromMenuBar() => MenuBar.Menus.Remove(this);
    }

    public partial class ZcadPopupMenuItem
    {
        internal ZcadPopupMenuItem(string label, string macro) { Label = label; Macro = macro; }
        public string Label { get; }
        public string Macro { get; }
    }
}
