// Part of the plain stand-in for ZwCAD's .NET API: the application, its documents, their locks and command events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;

namespace ZwSoft.ZwCAD.ApplicationServices
{
    public static partial class Application
    {
        static readonly Dictionary<string, object> variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        public static Version Version { get; } = new Version(24, 0, 0, 0);
        public static object ZcadApplication { get; } = new Interop.ZcadApplication();
        public static object GetSystemVariable(string name) => variables.TryGetValue(name, out var value) ? value : null;
        public static void SetSystemVariable(string name, object value) => variables[name] = value;
        public static DialogResult ShowModalDialog(Form formToShow) => formToShow.ShowDialog();
        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow) => formToShow.ShowDialog(owner);
    }

    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);
    public partial class DocumentCollectionEventArgs : EventArgs
    {
        internal DocumentCollectionEventArgs(Document document) { Document = document; }
        public Document Document { get; }
    }

    public partial class DocumentCollection : IEnumerable
    {
        readonly List<Document> documents = new List<Document>();
        Document active;
        public event DocumentCollectionEventHandler DocumentBecameCurrent;
        public int Count => documents.Count;
        public IEnumerator GetEnumerator() => documents.GetEnumerator();

        public Document MdiActiveDocument
        {
            get
            {
                if (active == null) Add("");
                return active;
            }
            set
            {
                active = value;
                HostApplicationServices.WorkingDatabase = value?.Database;
                DocumentBecameCurrent?.Invoke(this, new DocumentCollectionEventArgs(value));
            }
        }

        /// <summary>A new drawing (layer 0, model space and one layout); the template is not read.</summary>
        public Document Add(string templateFileName) => Show(new Document(new Database(true, false), "Drawing" + (documents.Count + 1) + ".dwg"));

        /// <summary>Opens a drawing file (the stand-in's JSON) as the active document.</summary>
        public Document Open(string fileName, bool forReadOnly = false)
        {
            var db = new Database(false, true);
            db.ReadDwgFile(fileName, FileShare.Read, true, "");
            return Show(new Document(db, Path.GetFullPath(fileName)));
        }

        Document Show(Document document)
        {
            documents.Add(document);
            MdiActiveDocument = document;
            return document;
        }
    }

    public delegate void CommandEventHandler(object sender, CommandEventArgs e);
    public partial class CommandEventArgs : EventArgs
    {
        public CommandEventArgs(string globalCommandName) { GlobalCommandName = globalCommandName.ToUpperInvariant(); }
        public string GlobalCommandName { get; }
    }

    public partial class Document
    {
        internal Document(Database database, string name)
        {
            Database = database;
            Name = name;
            Editor = new Editor(this);
        }

        public Database Database { get; }
        public Editor Editor { get; }
        public string Name { get; internal set; }
        public DatabaseServices.TransactionManager TransactionManager => Database.TransactionManager;
        public event CommandEventHandler CommandWillStart, CommandEnded, CommandCancelled;
        public DocumentLock LockDocument() => new DocumentLock();

        /// <summary>Queues the string as typed input: a space or a new line ends a line, ESC (char 27) cancels.</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            Editor.Queue(command);
        }

        internal void OnCommand(string name, int stage)
        {
            var e = new CommandEventArgs(name);
            (stage == 0 ? CommandWillStart : stage == 1 ? CommandEnded : CommandCancelled)?.Invoke(this, e);
        }
    }

    public sealed partial class DocumentLock : IDisposable
    {
        public void Dispose() { }
    }
}

namespace ZwSoft.ZwCAD.Interop
{
    /// <summary>The late-bound application object: its Version is the release year.</summary>
    public partial class ZcadApplication
    {
        public string Version => "2024";
    }
}
