// Part of the plain stand-in for ZwCAD's .NET API: the application, its documents, their locks and command events, and the late-bound application's menu groups, which load a .cuix (a zip holding MenuGroup.cui).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;

namespace ZwSoft.ZwCAD.ApplicationServices
{
    public static class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        public static Version Version { get; } = new Version(24, 0, 0, 0);
        public static object ZcadApplication { get; } = new Interop.ZcadApplication();
        /// <summary>
        /// The body is empty in this stub, so no system variable changes, unlike ZwCAD, which sets
        /// it.
        /// </summary>
        public static void SetSystemVariable(string name, object value) { }
        public static DialogResult ShowModalDialog(Form formToShow) => formToShow.ShowDialog();
    }

    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);
    public class DocumentCollectionEventArgs : EventArgs { }

    public class DocumentCollection
    {
        Document active;
        public event DocumentCollectionEventHandler DocumentBecameCurrent;

        public Document MdiActiveDocument
        {
            get
            {
                // With no document open, this stub creates a new one, unlike ZwCAD, where the
                // getter returns null.
                if (active == null) Add("");
                return active;
            }
            set
            {
                active = value;
                HostApplicationServices.WorkingDatabase = value?.Database;
                DocumentBecameCurrent?.Invoke(this, new DocumentCollectionEventArgs());
            }
        }

        /// <summary>A new drawing (layer 0, model space and one layout); the template is not read.</summary>
        public Document Add(string templateFileName) => Show(new Document(new Database(true, false)));

        /// <summary>Opens a drawing file (the stand-in's JSON) as the active document.</summary>
        public Document Open(string fileName, bool forReadOnly = false)
        {
            // forReadOnly is ignored in this stub, unlike ZwCAD, which opens the drawing read-only
            // when it is true.
            var db = new Database(false, true);
            db.ReadDwgFile(fileName, FileShare.Read, true, "");
            return Show(new Document(db));
        }

        Document Show(Document document)
        {
            MdiActiveDocument = document;
            return document;
        }
    }

    public delegate void CommandEventHandler(object sender, CommandEventArgs e);
    public class CommandEventArgs : EventArgs
    {
        public CommandEventArgs(string globalCommandName) { GlobalCommandName = globalCommandName.ToUpperInvariant(); }
        public string GlobalCommandName { get; }
    }

    public class Document
    {
        internal Document(Database database)
        {
            Database = database;
            Editor = new Editor(this);
        }

        public Database Database { get; }
        public Editor Editor { get; }
        public DatabaseServices.TransactionManager TransactionManager => Database.TransactionManager;
        public event CommandEventHandler CommandWillStart, CommandEnded, CommandCancelled;
        /// <summary>
        /// The lock returned here does nothing on creation or Dispose, unlike ZwCAD, which locks
        /// the document until the lock is disposed.
        /// </summary>
        public DocumentLock LockDocument() => new DocumentLock();

        /// <summary>Queues the string as typed input: a space or a new line ends a line, ESC (char 27) cancels.</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            // In this stub the string only becomes queued input for later prompts, and the other
            // three arguments are ignored; ZwCAD runs the string on the command line of the
            // document.
            Editor.Queue(command);
        }

        internal void OnCommand(string name, int stage)
        {
            var e = new CommandEventArgs(name);
            (stage == 0 ? CommandWillStart : stage == 1 ? CommandEnded : CommandCancelled)?.Invoke(this, e);
        }
    }

    public sealed class DocumentLock : IDisposable
    {
        public void Dispose() { }
    }
}

namespace ZwSoft.ZwCAD.Interop
{
    /// <summary>The late-bound application object: its Version is the release year.</summary>
    public class ZcadApplication
    {
        public string Version => "2024";
        public ZcadMenuGroups MenuGroups { get; } = new ZcadMenuGroups();
        public ZcadMenuBar MenuBar { get; } = new ZcadMenuBar();
    }

    public class ZcadMenuBar
    {
        internal readonly List<ZcadPopupMenu> Menus = new List<ZcadPopupMenu>();
        public int Count => Menus.Count;
    }

    public class ZcadMenuGroups : IEnumerable
    {
        readonly List<ZcadMenuGroup> groups = new List<ZcadMenuGroup>();
        public IEnumerator GetEnumerator() => groups.ToList().GetEnumerator();

        /// <summary>Reads the .cuix: its menu group's name, pop menus and their items with the macros they run.</summary>
        public ZcadMenuGroup Load(string menuFileName, object baseMenu = null)
        {
            var root = ReadMenuGroup(menuFileName);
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

        static XElement ReadMenuGroup(string menuFileName)
        {
            using (var zip = ZipFile.OpenRead(menuFileName))
            using (var s = zip.GetEntry("MenuGroup.cui").Open())
                return XElement.Load(s);
        }
    }

    public class ZcadMenuGroup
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

    public class ZcadPopupMenu : IEnumerable
    {
        readonly List<ZcadPopupMenuItem> items;
        internal ZcadPopupMenu(string name, IEnumerable<ZcadPopupMenuItem> items) { Name = name; this.items = items.ToList(); }
        public string Name { get; }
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

    public class ZcadPopupMenuItem
    {
        internal ZcadPopupMenuItem(string label, string macro) { Label = label; Macro = macro; }
        public string Label { get; }
        public string Macro { get; }
    }
}
