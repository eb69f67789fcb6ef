// Part of the plain stand-in for ZwCAD's .NET API: the drawing file, the stand-in's own JSON (no DWG/DXF).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;
using ZwSoft.ZwCAD.Colors;
using ZwSoft.ZwCAD.Geometry;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    /// <summary>
    /// This stub has a single member, where ZwCAD's DwgVersion lists many drawing file versions.
    /// </summary>
    public enum DwgVersion { Current = 29 }

    public partial class Database
    {
        /// <summary>Reads a drawing file (the stand-in's JSON) into this database, made with new Database(false, true).</summary>
        public void ReadDwgFile(string fileName, FileShare sharing, bool allowCPConversion, string password)
        {
            // sharing, allowCPConversion and password are ignored in this stub, whereas ZwCAD
            // opens a DWG file under those settings.
            DrawingFile.Read(this, JObject.Parse(File.ReadAllText(fileName)));
            Filename = Path.GetFullPath(fileName);
        }

        /// <summary>Writes the drawing file as the host's save does: BeginSave, the write, then SaveComplete.</summary>
        public void SaveAs(string fileName, DwgVersion version)
        {
            BeginSave?.Invoke(this, new DatabaseIOEventArgs(fileName));
            // The version argument is ignored and the file is always this JSON, whereas ZwCAD
            // writes a DWG file in the version asked for.
            File.WriteAllText(fileName, System.Text.RegularExpressions.Regex.Replace(DrawingFile.Write(this).ToString(Formatting.Indented),
                @"\[\s*([-0-9.Ee+]+(?:,\s*[-0-9.Ee+]+)*)\s*\]", m => "[" + System.Text.RegularExpressions.Regex.Replace(m.Groups[1].Value, @",\s*", ", ") + "]"));
            Filename = Path.GetFullPath(fileName);
            SaveComplete?.Invoke(this, new DatabaseIOEventArgs(fileName));
        }
    }

    /// <summary>
    /// The JSON layout: { "HandleSeed", "CurrentLayer", "CurrentLayout", "Linetypes": [..], "Layers": [..], "Blocks": [{ "Name",
    /// "Entities": [{ "Type": "Polyline", "Handle", "Layer", ... }] }], "Dictionaries": { "ACAD_GROUP": { "Handle", "Entries": { "*A1":
    /// { "Type": "Group", ... } } } } }. Points are [x, y, z], polyline vertices [x, y, bulge, start width, end width] (trailing
    /// zeros left out; { "Point": [x, y], "Bulge": b } is read too), colours "7" / "BYLAYER" / "255,0,0", references to other objects their handle in hex.
    /// A handle left out gets a new one; a property left out keeps its default.
    /// </summary>
    internal static class DrawingFile
    {
        [ThreadStatic] static Database reading;

        static readonly JsonSerializer serializer = JsonSerializer.Create(new JsonSerializerSettings
        {
            ContractResolver = new OptIn(),
            DefaultValueHandling = DefaultValueHandling.Ignore,
            NullValueHandling = NullValueHandling.Ignore,
            Converters = { new Conv(), new Newtonsoft.Json.Converters.StringEnumConverter() },
        });

        /// <summary>Only members marked [JsonProperty] are written, private ones too.</summary>
        sealed class OptIn : DefaultContractResolver
        {
            protected override List<MemberInfo> GetSerializableMembers(Type t)
            {
                var list = new List<MemberInfo>();
                for (var x = t; x != null && x != typeof(object); x = x.BaseType)
                    list.InsertRange(0, x.GetMembers(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly)
                        .Where(m => (m is FieldInfo || m is PropertyInfo) && m.IsDefined(typeof(JsonPropertyAttribute), false)));
                return list;
            }
            protected override JsonContract CreateContract(Type t) => typeof(DBObject).IsAssignableFrom(t) ? CreateObjectContract(t) : base.CreateContract(t);
            /// <summary>A value equal to a new object's is left out; points and vectors are always written.</summary>
            protected override IList<JsonProperty> CreateProperties(Type type, MemberSerialization ms)
            {
                var props = base.CreateProperties(type, ms);
                var fresh = type.IsAbstract || type.IsValueType || type.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, Type.EmptyTypes, null) == null
                    ? null : Activator.CreateInstance(type, true);
                foreach (var p in props)
                    if (new[] { typeof(Point3d), typeof(Point2d), typeof(Vector3d), typeof(Vector2d) }.Contains(p.PropertyType)) p.DefaultValueHandling = DefaultValueHandling.Include;
                    else if (fresh != null) p.DefaultValue = p.ValueProvider.GetValue(fresh);
                return props;
            }
        }

        sealed class Conv : JsonConverter
        {
            public override bool CanConvert(Type t) => t == typeof(Point3d) || t == typeof(Point2d) || t == typeof(Vector3d) || t == typeof(Vector2d)
                || t == typeof(Scale3d) || t == typeof(Color) || t == typeof(ObjectId) || t == typeof(Handle) || t == typeof(Polyline.Vertex);
            public override void WriteJson(JsonWriter w, object v, JsonSerializer s)
            {
                switch (v)
                {
                    case Point3d p: new JArray(p.X, p.Y, p.Z).WriteTo(w); break;
                    case Point2d p: new JArray(p.X, p.Y).WriteTo(w); break;
                    case Vector3d p: new JArray(p.X, p.Y, p.Z).WriteTo(w); break;
                    case Vector2d p: new JArray(p.X, p.Y).WriteTo(w); break;
                    case Scale3d p: new JArray(p.X, p.Y, p.Z).WriteTo(w); break;
                    case Polyline.Vertex p:
                        var a = new List<double> { p.Point.X, p.Point.Y, p.Bulge, p.StartWidth, p.EndWidth };
                        while (a.Count > 2 && a[a.Count - 1] == 0) a.RemoveAt(a.Count - 1);
                        new JArray(a).WriteTo(w); break;
                    case ObjectId id: w.WriteValue(id.IsNull ? null : id.Handle.ToString()); break;
                    default: w.WriteValue(v.ToString()); break;
                }
            }
            public override object ReadJson(JsonReader r, Type t, object existing, JsonSerializer s)
            {
                var tok = JToken.Load(r);
                if (t == typeof(Color)) return Color.Parse((string)tok);
                if (t == typeof(Handle)) return new Handle(Convert.ToInt64((string)tok, 16));
                if (tok is JObject v)
                    return new Polyline.Vertex { Point = v["Point"].ToObject<Point2d>(s), Bulge = (double?)v["Bulge"] ?? 0, StartWidth = (double?)v["StartWidth"] ?? 0, EndWidth = (double?)v["EndWidth"] ?? 0 };
                if (t == typeof(ObjectId)) return tok.Type == JTokenType.Null ? ObjectId.Null : new ObjectId(reading, Convert.ToInt64((string)tok, 16));
                var a = tok.Select(x => (double)x).Concat(new double[5]).ToArray();
                if (t == typeof(Polyline.Vertex)) return new Polyline.Vertex { Point = new Point2d(a[0], a[1]), Bulge = a[2], StartWidth = a[3], EndWidth = a[4] };
                var n = tok.Count();
                double z = a[2];
                if (t == typeof(Point3d)) return new Point3d(a[0], a[1], z);
                if (t == typeof(Vector3d)) return new Vector3d(a[0], a[1], z);
                if (t == typeof(Scale3d)) return new Scale3d(a[0], a[1], n > 2 ? a[2] : a[1]);
                if (t == typeof(Point2d)) return new Point2d(a[0], a[1]);
                return new Vector2d(a[0], a[1]);
            }
        }

        static JObject Obj(DBObject o, bool withType)
        {
            var j = JObject.FromObject(o, serializer);
            if (withType) j.AddFirst(new JProperty("Type", o.GetType().Name));
            if (o is BlockTableRecord b) j["Entities"] = new JArray(b.entities.Where(e => !e.IsErased).Select(e => Obj(e, true)));
            if (o is BlockReference r) j["Attributes"]?.Replace(new JArray(r.attributes.Where(a => !a.IsErased).Select(a => Obj(a, false))));
            if (o is DBDictionary d) j["Entries"] = new JObject(d.Entries.Where(e => !e.Value.IsErased).Select(e => new JProperty(e.Key, Obj(e.Value, true))));
            return j;
        }

        internal static JObject Write(Database db)
        {
            var nod = (DBDictionary)db.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead);
            JArray Table(long h) => new JArray(((SymbolTable)db.Lookup(h)).records.Where(r => !r.IsErased).Select(r => Obj(r, false)));
            return new JObject(
                new JProperty("HandleSeed", db.Handseed.ToString()),
                new JProperty("CurrentLayer", db.clayer),
                new JProperty("CurrentLayout", db.currentLayout),
                new JProperty("Linetypes", Table(Database.LinetypeTableHandle)),
                new JProperty("Layers", Table(Database.LayerTableHandle)),
                new JProperty("Blocks", Table(Database.BlockTableHandle)),
                new JProperty("Dictionaries", new JObject(nod.Entries.Where(e => !e.Value.IsErased).Select(e => new JProperty(e.Key, Obj(e.Value, false))))));
        }

        static readonly Dictionary<string, Type> types = typeof(DBObject).Assembly.GetTypes()
            .Where(t => typeof(DBObject).IsAssignableFrom(t) && !t.IsAbstract).ToDictionary(t => t.Name, StringComparer.OrdinalIgnoreCase);

        static T Create<T>(JObject j, Type fallback = null) where T : DBObject
        {
            Type type = fallback ?? typeof(T);
            if (j["Type"] != null && !types.TryGetValue((string)j["Type"], out type)) throw new InvalidDataException("Unknown object type " + j["Type"] + " at " + j.Path);
            var o = (T)Activator.CreateInstance(type, true);
            using (var r = j.CreateReader()) serializer.Populate(r, o);
            return o;
        }

        internal static void Read(Database db, JObject j)
        {
            var prev = reading;
            reading = db;
            try
            {
                void Table<TRec>(long h, string key) where TRec : SymbolTableRecord
                {
                    var table = (SymbolTable)db.Lookup(h);
                    foreach (JObject r in (JArray)j[key] ?? new JArray())
                    {
                        var rec = Create<TRec>(r);
                        if (rec is BlockTableRecord b)
                            foreach (JObject e in (JArray)r["Entities"] ?? new JArray())
                            {
                                var ent = Create<Entity>(e);
                                ent.layer = ent.layer ?? "0";
                                b.entities.Add(ent);
                            }
                        table.records.Add(rec);
                        table.Database.Register(rec);
                    }
                }
                var seed = j.Descendants().OfType<JProperty>().Where(p => p.Name == "Handle").Select(p => Convert.ToInt64((string)p.Value, 16)).DefaultIfEmpty(0).Max();
                db.handseed = Math.Max(seed + 1, 0x10);
                Table<LinetypeTableRecord>(Database.LinetypeTableHandle, "Linetypes");
                Table<LayerTableRecord>(Database.LayerTableHandle, "Layers");
                Table<BlockTableRecord>(Database.BlockTableHandle, "Blocks");
                var nod = (DBDictionary)db.Lookup(Database.NamedObjectsHandle);
                foreach (var d in ((JObject)j["Dictionaries"] ?? new JObject()).Properties())
                    nod.SetAt(d.Name, ReadDictionary((JObject)d.Value));
                if (j["HandleSeed"] != null) db.handseed = Math.Max(Convert.ToInt64((string)j["HandleSeed"], 16), db.handseed);
                db.clayer = (string)j["CurrentLayer"] ?? "0";
                db.currentLayout = (string)j["CurrentLayout"] ?? "Model";
                db.AddDefaults();
            }
            finally { reading = prev; }
        }

        /// <summary>A dictionary: { "Handle", "Entries": { key: { "Type", ... } } }.</summary>
        static DBDictionary ReadDictionary(JObject jo)
        {
            var d = Create<DBDictionary>(jo, typeof(DBDictionary));
            foreach (var e in ((JObject)jo["Entries"] ?? new JObject()).Properties())
            {
                var v = (JObject)e.Value;
                d.Entries[e.Name] = (string)v["Type"] == nameof(DBDictionary) ? ReadDictionary(v) : Create<DBObject>(v);
            }
            return d;
        }

        /// <summary>A copy of the object (and what it owns) outside any database: written and read back without handles.</summary>
        internal static DBObject Copy(DBObject o)
        {
            var j = Obj(o, true);
            foreach (var h in j.Descendants().OfType<JProperty>().Where(p => p.Name == "Handle").ToList()) h.Remove();
            j.Remove("Handle");
            var prev = reading;
            reading = o.Database ?? HostApplicationServices.WorkingDatabase;
            try { return Create<DBObject>(j); }
            finally { reading = prev; }
        }
    }
}
