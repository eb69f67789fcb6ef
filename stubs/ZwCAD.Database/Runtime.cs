// Part of the plain stand-in for ZwCAD's .NET API: ZwSoft.ZwCAD.Runtime (exceptions, command attributes, RX classes).
using System;
using System.Collections.Generic;

namespace ZwSoft.ZwCAD.Runtime
{
    public enum ErrorStatus
    {
        InvalidInput = 4, KeyNotFound = 6, InvalidExtents = 11, NullObjectId = 16, WasErased = 52,
        DuplicateRecordName = 91, CannotBeErasedByCaller = 155
    }

    public class Exception : System.Exception
    {
        /// <summary>
        /// The status only becomes part of the message here; this stub has no ErrorStatus property,
        /// unlike ZwCAD's exception, which exposes it.
        /// </summary>
        public Exception(ErrorStatus status) : base("e" + status) { }
        public Exception(ErrorStatus status, string message) : base(message) { }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public string GlobalName { get; }
    }

    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    public class DisposableWrapper : IDisposable
    {
        /// <summary>
        /// Dispose does nothing in this stub, unlike ZwCAD, where it releases the wrapped native
        /// object.
        /// </summary>
        public void Dispose() { }
    }

    public class RXObject : DisposableWrapper { }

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
            var t = type;
            while (t != null && !names.ContainsKey(t.Name)) t = t.BaseType;
            var n = t != null ? names[t.Name] : new[] { "AcDb" + type.Name, type.Name.ToUpperInvariant() };
            Name = n[0];
            DxfName = n[1];
        }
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
