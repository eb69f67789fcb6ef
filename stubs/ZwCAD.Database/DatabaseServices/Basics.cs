// Part of the plain stand-in for ZwCAD's .NET API: ids, handles, typed values, extents and enums of ZwSoft.ZwCAD.DatabaseServices.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.Runtime;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1 }
    public enum Intersect { OnBothOperands = 0, ExtendThis = 1, ExtendArgument = 2, ExtendBoth = 3 }
    public enum Poly3dType { SimplePoly = 0, QuadSplinePoly = 1, CubicSplinePoly = 2 }
    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextAlign = 3, TextMid = 4, TextFit = 5 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }
    public enum AttachmentPoint
    {
        TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6, BottomLeft = 7, BottomCenter = 8, BottomRight = 9,
        BaseLeft = 10, BaseCenter = 11, BaseRight = 12, BaseAlign = 13, BaseFit = 17, BaseMid = 21
    }
    public enum LineWeight
    {
        ByLineWeightDefault = -3, ByBlock = -2, ByLayer = -1, LineWeight000 = 0, LineWeight005 = 5, LineWeight009 = 9, LineWeight013 = 13,
        LineWeight015 = 15, LineWeight018 = 18, LineWeight020 = 20, LineWeight025 = 25, LineWeight030 = 30, LineWeight035 = 35, LineWeight040 = 40,
        LineWeight050 = 50, LineWeight053 = 53, LineWeight060 = 60, LineWeight070 = 70, LineWeight080 = 80, LineWeight090 = 90, LineWeight100 = 100,
        LineWeight106 = 106, LineWeight120 = 120, LineWeight140 = 140, LineWeight158 = 158, LineWeight200 = 200, LineWeight211 = 211
    }
    /// <summary>
    /// Only three of the host's DXF group codes are declared here, each with the same number the
    /// host gives it.
    /// </summary>
    public enum DxfCode { Start = 0, BlockName = 2, LayerName = 8 }

    public struct Handle
    {
        public Handle(long value) { Value = value; }
        public long Value { get; }
        public override string ToString() => Value.ToString("X");
        public override bool Equals(object o) => o is Handle h && h.Value == Value;
        public override int GetHashCode() => Value.GetHashCode();
    }

    /// <summary>An object's database and handle; GetObject looks the object up (no transaction needed).</summary>
    public struct ObjectId
    {
        internal ObjectId(Database db, long handle) { Database = handle == 0 ? null : db; handle_ = db == null ? 0 : handle; }
        readonly long handle_;
        public Database Database { get; }
        public static ObjectId Null => default;
        public bool IsNull => Database == null;
        public Handle Handle => new Handle(handle_);
        internal DBObject Object => Database?.Lookup(handle_);
        /// <summary>True for an erased object, and for an id whose object is no longer in the drawing.</summary>
        public bool IsErased => !IsNull && (Object?.IsErased ?? true);
        public RXClass ObjectClass => Object == null ? null : RXClass.GetClass(Object.GetType());
        public DBObject GetObject(OpenMode mode) => GetObject(mode, false);
        public DBObject GetObject(OpenMode mode, bool openErased) => GetObject(mode, openErased, false);
        /// <summary>
        /// This stub ignores both the open mode and forceOpenOnLockedLayer and returns the same
        /// stored object every time. The host's GetObject works only inside a transaction, and it
        /// throws when an entity on a locked layer is opened for write without forcing.
        /// </summary>
        public DBObject GetObject(OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            var o = Object;
            if (o == null) throw new Runtime.Exception(IsNull ? ErrorStatus.NullObjectId : ErrorStatus.KeyNotFound);
            if (o.IsErased && !openErased) throw new Runtime.Exception(ErrorStatus.WasErased);
            return o;
        }
        public static bool operator ==(ObjectId a, ObjectId b) => a.Database == b.Database && a.handle_ == b.handle_;
        public static bool operator !=(ObjectId a, ObjectId b) => !(a == b);
        public override bool Equals(object o) => o is ObjectId id && id == this;
        public override int GetHashCode() => handle_.GetHashCode();
        public override string ToString() => $"({handle_:X})";
    }

    public class ObjectIdCollection : Collection<ObjectId>
    {
        /// <summary>
        /// Only the empty constructor exists here. The host's collection can also be built from an
        /// array of ids.
        /// </summary>
        public ObjectIdCollection() { }
    }

    public struct TypedValue
    {
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public short TypeCode { get; }
        public object Value { get; }
        public override string ToString() => $"({TypeCode},{Value})";
    }

    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }
        /// <summary>Moves the nearer side out by the vector on each axis (a negative component grows the minimum side).</summary>
        public void ExpandBy(Vector3d v)
        {
            MinPoint = new Point3d(MinPoint.X + Math.Min(0, v.X), MinPoint.Y + Math.Min(0, v.Y), MinPoint.Z + Math.Min(0, v.Z));
            MaxPoint = new Point3d(MaxPoint.X + Math.Max(0, v.X), MaxPoint.Y + Math.Max(0, v.Y), MaxPoint.Z + Math.Max(0, v.Z));
        }
        internal static Extents3d Of(IEnumerable<Point3d> points)
        {
            var list = points.ToList();
            if (list.Count == 0) throw new Runtime.Exception(ErrorStatus.InvalidExtents);
            return new Extents3d(new Point3d(list.Min(p => p.X), list.Min(p => p.Y), list.Min(p => p.Z)),
                new Point3d(list.Max(p => p.X), list.Max(p => p.Y), list.Max(p => p.Z)));
        }
        public override string ToString() => $"({MinPoint},{MaxPoint})";
    }

    public static class HostApplicationServices
    {
        public static Database WorkingDatabase { get; set; }
    }

    public class DatabaseIOEventArgs : EventArgs
    {
        public DatabaseIOEventArgs(string fileName) { FileName = fileName; }
        public string FileName { get; }
    }
    public delegate void DatabaseIOEventHandler(object sender, DatabaseIOEventArgs e);

    /// <summary>A view: centre and size in drawing units (what Editor.GetCurrentView answers).</summary>
    public class ViewTableRecord : DBObject
    {
        public Point2d CenterPoint { get; set; }
        public double Width { get; set; } = 1;
        public double Height { get; set; } = 1;
    }

    /// <summary>Wildcard matching as the host's filters do it: comma lists, * ? # @ . [..] and a leading ~ for "not".</summary>
    public static class WildcardMatch
    {
        public static bool Matches(string text, string patterns)
        {
            text = text ?? "";
            foreach (var p in (patterns ?? "").Split(','))
            {
                bool neg = p.StartsWith("~");
                if (Match(text, neg ? p.Substring(1) : p, 0, 0) != neg) return true;
            }
            return false;
        }
        static bool Match(string s, string p, int i, int j)
        {
            if (j == p.Length) return i == s.Length;
            char c = p[j];
            if (c == '*') return Match(s, p, i, j + 1) || (i < s.Length && Match(s, p, i + 1, j));
            if (i == s.Length) return false;
            char t = s[i];
            if (c == '[')
            {
                int end = p.IndexOf(']', j + 1);
                if (end > j)
                {
                    var set = p.Substring(j + 1, end - j - 1);
                    bool not = set.StartsWith("~"), hit = false;
                    if (not) set = set.Substring(1);
                    for (int k = 0; k < set.Length; k++)
                        if (k + 2 < set.Length && set[k + 1] == '-') { hit |= char.ToUpperInvariant(t) >= char.ToUpperInvariant(set[k]) && char.ToUpperInvariant(t) <= char.ToUpperInvariant(set[k + 2]); k += 2; }
                        else hit |= char.ToUpperInvariant(t) == char.ToUpperInvariant(set[k]);
                    return hit != not && Match(s, p, i + 1, end + 1);
                }
            }
            if (c == '`' && j + 1 < p.Length) { j++; c = p[j]; return char.ToUpperInvariant(t) == char.ToUpperInvariant(c) && Match(s, p, i + 1, j + 1); }
            bool ok = c == '?' || (c == '#' && char.IsDigit(t)) || (c == '@' && char.IsLetter(t)) || (c == '.' && !char.IsLetterOrDigit(t))
                || char.ToUpperInvariant(t) == char.ToUpperInvariant(c);
            return ok && Match(s, p, i + 1, j + 1);
        }
    }
}
