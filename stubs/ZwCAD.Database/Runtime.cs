// Part of the plain stand-in for ZwCAD's .NET API: ZwSoft.ZwCAD.Runtime (exceptions, command attributes, RX classes).
using System;
using System.Collections.Generic;

namespace ZwSoft.ZwCAD.Runtime
{
    public enum ErrorStatus
    {
        OK = 0, NotApplicable = 3, InvalidInput = 4, KeyNotFound = 6, InvalidExtents = 11, NullObjectId = 16, WasErased = 52,
        DuplicateRecordName = 91, CannotBeErasedByCaller = 155
    }

    public class Exception : System.Exception
    {
        public Exception() : this(ErrorStatus.NotApplicable) { }
        public Exception(ErrorStatus status) : base("e" + status) { ErrorStatus = status; }
        public Exception(ErrorStatus status, string message) : base(message) { ErrorStatus = status; }
        public ErrorStatus ErrorStatus { get; }
    }

    [Flags]
    public enum CommandFlags
    {
        Modal = 0, Transparent = 1, UsePickSet = 2, Redraw = 4, NoPerspective = 8, NoMultiple = 16, NoTileMode = 32,
        NoPaperSpace = 64, NoInternalLock = 256, Session = 0x200000
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) : this(globalName, CommandFlags.Modal) { }
        public CommandMethodAttribute(string globalName, CommandFlags flags) { GlobalName = globalName; Flags = flags; }
        public string GlobalName { get; }
        public CommandFlags Flags { get; }
    }

    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    public class DisposableWrapper : IDisposable
    {
        public bool IsDisposed { get; private set; }
        public void Dispose() { IsDisposed = true; Dispose(true); }
        protected virtual void Dispose(bool disposing) { }
    }

    public class RXObject : DisposableWrapper
    {
        public RXClass GetRXClass() => RXClass.GetClass(GetType());
    }

    /// <summary>Run-time class of a stand-in type: Name is the AcDb... name, DxfName the DXF type name.</summary>
    public class RXClass : RXObject
    {
        static readonly Dictionary<Type, RXClass> classes = new Dictionary<Type, RXClass>();
        static readonly Dictionary<string, string[]> names = new Dictionary<string, string[]>
        {
            ["DBObject"] = new[] { "AcDbObject", "" }, ["Entity"] = new[] { "AcDbEntity", "" }, ["Curve"] = new[] { "AcDbCurve", "" },
            ["Line"] = new[] { "AcDbLine", "LINE" }, ["Arc"] = new[] { "AcDbArc", "ARC" }, ["Circle"] = new[] { "AcDbCircle", "CIRCLE" },
            ["Polyline"] = new[] { "AcDbPolyline", "LWPOLYLINE" }, ["Polyline2d"] = new[] { "AcDb2dPolyline", "POLYLINE" },
            ["Polyline3d"] = new[] { "AcDb3dPolyline", "POLYLINE" }, ["PolylineVertex3d"] = new[] { "AcDb3dPolylineVertex", "VERTEX" },
            ["DBPoint"] = new[] { "AcDbPoint", "POINT" }, ["DBText"] = new[] { "AcDbText", "TEXT" }, ["MText"] = new[] { "AcDbMText", "MTEXT" },
            ["BlockReference"] = new[] { "AcDbBlockReference", "INSERT" }, ["AttributeReference"] = new[] { "AcDbAttribute", "ATTRIB" },
            ["AttributeDefinition"] = new[] { "AcDbAttributeDefinition", "ATTDEF" }, ["RasterImage"] = new[] { "AcDbRasterImage", "IMAGE" },
            ["RasterImageDef"] = new[] { "AcDbRasterImageDef", "IMAGEDEF" }, ["Wipeout"] = new[] { "AcDbWipeout", "WIPEOUT" },
            ["Viewport"] = new[] { "AcDbViewport", "VIEWPORT" }, ["Group"] = new[] { "AcDbGroup", "GROUP" },
            ["DBDictionary"] = new[] { "AcDbDictionary", "DICTIONARY" }, ["Layout"] = new[] { "AcDbLayout", "LAYOUT" },
            ["Xrecord"] = new[] { "AcDbXrecord", "XRECORD" }, ["LayerTableRecord"] = new[] { "AcDbLayerTableRecord", "LAYER" },
            ["BlockTableRecord"] = new[] { "AcDbBlockTableRecord", "BLOCK_RECORD" }, ["LinetypeTableRecord"] = new[] { "AcDbLinetypeTableRecord", "LTYPE" },
            ["LayerTable"] = new[] { "AcDbLayerTable", "TABLE" }, ["BlockTable"] = new[] { "AcDbBlockTable", "TABLE" }, ["LinetypeTable"] = new[] { "AcDbLinetypeTable", "TABLE" },
        };

        RXClass(Type type)
        {
            Type = type;
            var t = type;
            while (t != null && !names.ContainsKey(t.Name)) t = t.BaseType;
            var n = t != null ? names[t.Name] : new[] { "AcDb" + type.Name, type.Name.ToUpperInvariant() };
            Name = n[0];
            DxfName = n[1];
        }
        public Type Type { get; }
        public string Name { get; }
        public string DxfName { get; }
        public static RXClass GetClass(Type type)
        {
            lock (classes)
            {
                if (!classes.TryGetValue(type, out var c)) classes[type] = c = new RXClass(type);
                return c;
            }
        }
        public override string ToString() => Name;
    }
}
