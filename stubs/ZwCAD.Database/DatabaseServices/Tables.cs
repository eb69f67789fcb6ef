// Part of the plain stand-in for ZwCAD's .NET API: symbol tables, dictionaries, groups and layouts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using ZwSoft.ZwCAD.Colors;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.Runtime;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    /// <summary>Records by name (case-insensitive); the indexer throws for a missing name and Add for a duplicate one.</summary>
    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal readonly List<SymbolTableRecord> records = new List<SymbolTableRecord>();
        SymbolTableRecord Find(string name) => records.FirstOrDefault(r => !r.IsErased && string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(string name) => Find(name) != null;
        public bool Has(ObjectId id) => records.Any(r => !r.IsErased && r.ObjectId == id);
        public ObjectId this[string name] => (Find(name) ?? throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound: " + name)).ObjectId;
        public ObjectId Add(SymbolTableRecord record)
        {
            if (string.IsNullOrEmpty(record.Name) || Has(record.Name)) throw new Runtime.Exception(ErrorStatus.DuplicateRecordName, "eDuplicateRecordName: " + record.Name);
            records.Add(record);
            return Database?.Register(record) ?? ObjectId.Null;
        }
        public IEnumerator<ObjectId> GetEnumerator() => records.Where(r => !r.IsErased).Select(r => r.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override IEnumerable<DBObject> OwnedObjects() => records;
    }

    public abstract class SymbolTableRecord : DBObject
    {
        [JsonProperty(Order = -2)]
        public string Name { get; set; }
    }

    public class LayerTable : SymbolTable { }
    public class LinetypeTable : SymbolTable { }
    public class BlockTable : SymbolTable { }

    public class LinetypeTableRecord : SymbolTableRecord { }

    public class LayerTableRecord : SymbolTableRecord
    {
        [JsonProperty] public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByAci, 7);
        [JsonProperty] public bool IsFrozen { get; set; }
        [JsonProperty] public bool IsLocked { get; set; }
        [JsonProperty] public bool IsOff { get; set; }
        [JsonProperty] public LineWeight LineWeight { get; set; } = LineWeight.ByLineWeightDefault;
        [JsonProperty("Linetype")] string linetype = "Continuous";

        public ObjectId LinetypeObjectId
        {
            // A linetype name that is not in the linetype table gives the Continuous linetype in
            // this stub, unlike ZwCAD, which returns the id the record itself holds.
            get { var lt = (LinetypeTable)Database.LinetypeTableId.GetObject(OpenMode.ForRead); return lt.Has(linetype) ? lt[linetype] : Database.ContinuousLinetype; }
            set => linetype = ((LinetypeTableRecord)value.GetObject(OpenMode.ForRead)).Name;
        }

        /// <summary>Layer 0, the current layer and a layer that entities are on cannot be erased.</summary>
        public override void Erase(bool erasing)
        {
            if (erasing && Database != null && (Name == "0" || string.Equals(Name, Database.clayer, StringComparison.OrdinalIgnoreCase)
                || Database.AllEntities().Any(e => string.Equals(e.Layer, Name, StringComparison.OrdinalIgnoreCase))))
                throw new Runtime.Exception(ErrorStatus.CannotBeErasedByCaller, "eCannotBeErasedByCaller: layer " + Name);
            base.Erase(erasing);
        }
    }

    /// <summary>A block definition, model space or a layout's paper space: its entities in drawing order.</summary>
    public class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        internal readonly List<Entity> entities = new List<Entity>();
        [JsonProperty] public Point3d Origin { get; set; }

        public ObjectId AppendEntity(Entity entity)
        {
            entities.Add(entity);
            if (Database != null)
            {
                entity.layer = entity.layer ?? Database.clayer;
                Database.Register(entity);
            }
            return entity.ObjectId;
        }
        public IEnumerator<ObjectId> GetEnumerator() => entities.Where(e => !e.IsErased).Select(e => e.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override IEnumerable<DBObject> OwnedObjects() => entities;
        internal override void OnRegistered() { foreach (var e in entities) e.layer = e.layer ?? Database.clayer; }

        public bool IsLayout => Name.StartsWith(ModelSpace, StringComparison.OrdinalIgnoreCase) || Name.StartsWith(PaperSpace, StringComparison.OrdinalIgnoreCase);
        public bool IsAnonymous => Name.StartsWith("*");
    }

    public struct DBDictionaryEntry
    {
        public DBDictionaryEntry(ObjectId value) { Value = value; }
        public ObjectId Value { get; }
    }

    /// <summary>Named entries (case-insensitive, sorted). SetAt("*", o) gives the object a new anonymous key.</summary>
    public class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>
    {
        internal readonly SortedDictionary<string, DBObject> Entries = new SortedDictionary<string, DBObject>(StringComparer.OrdinalIgnoreCase);
        int anonymous;
        IEnumerable<KeyValuePair<string, DBObject>> Live => Entries.Where(e => !e.Value.IsErased);
        public int Count => Live.Count();
        public bool Contains(string key) => Entries.TryGetValue(key, out var o) && !o.IsErased;
        public ObjectId GetAt(string key) => Contains(key) ? Entries[key].ObjectId : throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound: " + key);
        public ObjectId SetAt(string key, DBObject value)
        {
            if (key == "*")
                do key = "*A" + ++anonymous; while (Entries.ContainsKey(key));
            Entries[key] = value;
            return Database?.Register(value) ?? ObjectId.Null;
        }
        public string NameAt(ObjectId id) => Live.First(e => e.Value.ObjectId == id).Key;
        public IEnumerator<DBDictionaryEntry> GetEnumerator() => Live.Select(e => new DBDictionaryEntry(e.Value.ObjectId)).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override IEnumerable<DBObject> OwnedObjects() => Entries.Values;
    }

    /// <summary>A named set of entity ids, kept in the group dictionary.</summary>
    public class Group : DBObject
    {
        [JsonProperty("Entities")] readonly List<ObjectId> ids = new List<ObjectId>();
        public void InsertAt(int index, ObjectId id) => ids.Insert(index, id);
        public ObjectId[] GetAllEntityIds() => ids.ToArray();
    }

    public class Layout : DBObject
    {
        [JsonProperty] public string LayoutName { get; set; }
        [JsonProperty] public int TabOrder { get; set; }
        [JsonProperty("Block")] public ObjectId BlockTableRecordId { get; set; }
    }

    /// <summary>The layouts of the working database; CurrentLayout is the name of the current one.</summary>
    public class LayoutManager
    {
        public static LayoutManager Current { get; } = new LayoutManager();
        static Database Db => HostApplicationServices.WorkingDatabase;
        DBDictionary Layouts => (DBDictionary)Db.LayoutDictionaryId.GetObject(OpenMode.ForRead);
        public string CurrentLayout
        {
            get => Db.currentLayout;
            set { if (!Layouts.Contains(value)) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound: " + value); Db.currentLayout = Layouts.NameAt(Layouts.GetAt(value)); }
        }
    }
}
