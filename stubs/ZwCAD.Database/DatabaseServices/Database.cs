// Part of the plain stand-in for ZwCAD's .NET API: Database, DBObject and transactions. Transactions do not roll back:
// every change is made on the objects at once; Commit, Abort and Dispose only end the transaction.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using ZwSoft.ZwCAD.Runtime;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    /// <summary>
    /// A drawing: its objects in a handle-keyed dictionary. new Database(true, true) is a new drawing with layer 0,
    /// model space and one layout; new Database(false, true) then ReadDwgFile(path, ...) opens a drawing file (JSON);
    /// SaveAs(path, DwgVersion.Current) writes one.
    /// </summary>
    public partial class Database : IDisposable
    {
        internal readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
        internal long handseed = 1;
        internal string clayer = "0";
        internal string currentLayout = "Model";
        internal const long BlockTableHandle = 1, LayerTableHandle = 2, LinetypeTableHandle = 5, NamedObjectsHandle = 0xC;

        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            Register(new BlockTable { Handle = new Handle(BlockTableHandle) });
            Register(new LayerTable { Handle = new Handle(LayerTableHandle) });
            Register(new LinetypeTable { Handle = new Handle(LinetypeTableHandle) });
            Register(new DBDictionary { Handle = new Handle(NamedObjectsHandle) });
            handseed = 0x10;
            if (buildDefaultDrawing) AddDefaults();
        }

        /// <summary>Adds what a drawing always has, where missing: layer 0, the standard linetypes, model and paper space, the group and layout dictionaries and their layouts.</summary>
        internal void AddDefaults()
        {
            var nod = (DBDictionary)Lookup(NamedObjectsHandle);
            if (!nod.Contains("ACAD_GROUP")) nod.SetAt("ACAD_GROUP", new DBDictionary());
            if (!nod.Contains("ACAD_LAYOUT")) nod.SetAt("ACAD_LAYOUT", new DBDictionary());
            var lt = (LinetypeTable)Lookup(LinetypeTableHandle);
            foreach (var n in new[] { "ByBlock", "ByLayer", "Continuous" })
                if (!lt.Has(n)) lt.Add(new LinetypeTableRecord { Name = n });
            var layers = (LayerTable)Lookup(LayerTableHandle);
            if (!layers.Has("0")) layers.Add(new LayerTableRecord { Name = "0" });
            if (!layers.Has(clayer)) clayer = "0";
            var bt = (BlockTable)Lookup(BlockTableHandle);
            var layouts = (DBDictionary)nod.GetAt("ACAD_LAYOUT").GetObject(OpenMode.ForRead);
            foreach (var (space, layout, order) in new[] { (BlockTableRecord.ModelSpace, "Model", 0), (BlockTableRecord.PaperSpace, "Layout1", 1) })
            {
                if (!bt.Has(space)) bt.Add(new BlockTableRecord { Name = space });
                if (!layouts.Entries.Values.OfType<Layout>().Any(l => l.BlockTableRecordId == bt[space]))
                    layouts.SetAt(layout, new Layout { LayoutName = layout, TabOrder = order, BlockTableRecordId = bt[space] });
            }
            if (!layouts.Contains(currentLayout)) currentLayout = "Model";
        }

        public TransactionManager TransactionManager { get; }
        public string Filename { get; internal set; } = "";
        public ObjectId BlockTableId => new ObjectId(this, BlockTableHandle);
        public ObjectId LayerTableId => new ObjectId(this, LayerTableHandle);
        public ObjectId LinetypeTableId => new ObjectId(this, LinetypeTableHandle);
        public ObjectId NamedObjectsDictionaryId => new ObjectId(this, NamedObjectsHandle);
        public ObjectId GroupDictionaryId => NamedEntry("ACAD_GROUP");
        public ObjectId LayoutDictionaryId => NamedEntry("ACAD_LAYOUT");
        ObjectId NamedEntry(string key) { var nod = (DBDictionary)Lookup(NamedObjectsHandle); return nod.Contains(key) ? nod.GetAt(key) : ObjectId.Null; }
        public ObjectId LayerZero => ((LayerTable)Lookup(LayerTableHandle))["0"];
        internal ObjectId ContinuousLinetype => ((LinetypeTable)Lookup(LinetypeTableHandle))["Continuous"];

        /// <summary>The current layer; setting it to a frozen layer or a missing one throws, as the host does.</summary>
        public ObjectId Clayer
        {
            get => ((LayerTable)Lookup(LayerTableHandle))[clayer];
            set
            {
                var l = value.GetObject(OpenMode.ForRead) as LayerTableRecord ?? throw new Runtime.Exception(ErrorStatus.InvalidInput);
                if (l.IsFrozen) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidLayer");
                clayer = l.Name;
            }
        }

        /// <summary>Model space while the Model layout is current, else the current layout's paper space.</summary>
        public ObjectId CurrentSpaceId => CurrentLayoutObject?.BlockTableRecordId ?? ((BlockTable)Lookup(BlockTableHandle))[BlockTableRecord.ModelSpace];
        internal Layout CurrentLayoutObject
        {
            get
            {
                var d = (DBDictionary)LayoutDictionaryId.GetObject(OpenMode.ForRead);
                return d.Contains(currentLayout) ? (Layout)d.GetAt(currentLayout).GetObject(OpenMode.ForRead) : null;
            }
        }

        public Handle Handseed => new Handle(handseed);

        public bool TryGetObjectId(Handle handle, out ObjectId id)
        {
            id = objects.ContainsKey(handle.Value) ? new ObjectId(this, handle.Value) : ObjectId.Null;
            return !id.IsNull;
        }

        internal DBObject Lookup(long handle) => objects.TryGetValue(handle, out var o) ? o : null;

        /// <summary>Puts the object (and the objects it owns) in this database under its handle, or the next free one if it has none or that one is taken.</summary>
        internal ObjectId Register(DBObject o)
        {
            long handle = o.Handle.Value;
            if (o.Database == this) return o.ObjectId;
            if (o.Database != null) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eAlreadyInDb");
            if (handle == 0 || objects.ContainsKey(handle)) handle = handseed;
            handseed = Math.Max(handseed, handle + 1);
            o.Handle = new Handle(handle);
            o.Database = this;
            objects[handle] = o;
            foreach (var sub in o.OwnedObjects().ToList())
                Register(sub);
            o.OnRegistered();
            return o.ObjectId;
        }

        /// <summary>Every live entity in every block table record (model space, layouts, block definitions), attributes included.</summary>
        internal IEnumerable<Entity> AllEntities() =>
            objects.Values.OfType<Entity>().Where(e => !e.IsErased);

        public event DatabaseIOEventHandler BeginSave;
        public event DatabaseIOEventHandler SaveComplete;

        public void Dispose() { }
    }

    public class DBObject : RXObject
    {
        [JsonProperty(Order = -3)]
        public Handle Handle { get; internal set; }
        public Database Database { get; internal set; }
        public ObjectId ObjectId => Database == null ? ObjectId.Null : new ObjectId(Database, Handle.Value);
        public bool IsErased { get; private set; }
        public bool IsWriteEnabled { get; private set; } = true;

        public void UpgradeOpen() => IsWriteEnabled = true;
        public void Erase() => Erase(true);
        public virtual void Erase(bool erasing)
        {
            if (Database == null) throw new Runtime.Exception(ErrorStatus.NullObjectId);
            IsErased = erasing;
            foreach (var o in OwnedObjects()) o.Erase(erasing);
        }

        /// <summary>A copy that is not in any database (its owned objects copied too).</summary>
        public virtual object Clone() => DrawingFile.Copy(this);

        /// <summary>The objects this one owns and writes with itself (entities of a block, attributes, vertices, dictionary entries).</summary>
        internal virtual IEnumerable<DBObject> OwnedObjects() => Enumerable.Empty<DBObject>();
        internal virtual void OnRegistered() { }
    }

    public class TransactionManager
    {
        readonly Database db;
        internal TransactionManager(Database db) { this.db = db; }
        public Transaction StartTransaction() => new Transaction(this);
        public void QueueForGraphicsFlush() { }
        public void FlushGraphics() { }
        internal Database Database => db;
    }

    public class Transaction : IDisposable
    {
        internal Transaction(TransactionManager manager) { TransactionManager = manager; }
        public TransactionManager TransactionManager { get; }
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.GetObject(mode);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.GetObject(mode, openErased);
        /// <summary>Puts an object made by the caller into the database if an owner has not already done so.</summary>
        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (add && obj.Database == null) TransactionManager.Database.Register(obj);
        }
        public void Commit() { }
        public void Abort() { }
        public void Dispose() { }
    }
}
