// Part of the plain stand-in for ZwCAD's .NET API: Entity (common properties, extents, transforms, intersections, filter test).
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using ZwSoft.ZwCAD.Colors;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.Runtime;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    public abstract class Entity : DBObject
    {
        /// <summary>Null until set; an entity appended without a layer goes on the current layer.</summary>
        [JsonProperty("Layer", Order = -2)] internal string layer;
        public string Layer { get => layer ?? "0"; set => layer = value; }
        [JsonProperty] public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        public int ColorIndex { get => Color.ColorIndex; set => Color = Color.FromColorIndex(ColorMethod.ByAci, (short)value); }
        [JsonProperty] public string Linetype { get; set; } = "ByLayer";
        [JsonProperty] public double LinetypeScale { get; set; } = 1;
        [JsonProperty] public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;
        [JsonProperty] public bool Visible { get; set; } = true;

        public void SetDatabaseDefaults() => SetDatabaseDefaults(HostApplicationServices.WorkingDatabase);
        public void SetDatabaseDefaults(Database db)
        {
            if (db != null) layer = db.clayer;
            Color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
            Linetype = "ByLayer";
            LineWeight = LineWeight.ByLayer;
        }

        /// <summary>The box around the entity; an entity with no geometry throws eInvalidExtents.</summary>
        public virtual Extents3d GeometricExtents => Extents3d.Of(ExtentPoints());
        internal virtual IEnumerable<Point3d> ExtentPoints() => Enumerable.Empty<Point3d>();

        public virtual void TransformBy(Matrix3d transform) { }

        /// <summary>The straight and arc pieces the entity is drawn with (curves only), in the plane of the drawing.</summary>
        internal virtual IEnumerable<Segment> Segments() => Enumerable.Empty<Segment>();

        public void IntersectWith(Entity entity, Intersect intersectType, Plane projectPlane, Point3dCollection points, long thisGraphicSystemMarker, long otherGraphicSystemMarker) =>
            IntersectWith(entity, intersectType, projectPlane, points, IntPtr.Zero, IntPtr.Zero);
        /// <summary>Adds the points where the two entities cross, in plan (XY); extending applies to a single straight line.</summary>
        public void IntersectWith(Entity entity, Intersect intersectType, Plane projectPlane, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker)
        {
            bool extA = intersectType == Intersect.ExtendThis || intersectType == Intersect.ExtendBoth;
            bool extB = intersectType == Intersect.ExtendArgument || intersectType == Intersect.ExtendBoth;
            var a = Segments().ToList();
            var b = entity.Segments().ToList();
            foreach (var sa in a)
                foreach (var sb in b)
                    foreach (var p in Segment.Intersections(sa, extA && a.Count == 1, sb, extB && b.Count == 1))
                        if (!points.Any(q => q.IsEqualTo(p, new Tolerance(1e-9, 1e-8)))) points.Add(p);
        }
    }

    /// <summary>
    /// The selection filter test: an entity passes when it matches every value: type names (DxfCode.Start), layer names
    /// (LayerName) and block names (BlockName), each a comma list with wildcards; other codes are not tested.
    /// </summary>
    public static class FilterMatch
    {
        public static bool Matches(Entity entity, IEnumerable<TypedValue> filter)
        {
            foreach (var tv in filter ?? Enumerable.Empty<TypedValue>())
            {
                var v = Convert.ToString(tv.Value, System.Globalization.CultureInfo.InvariantCulture);
                switch (tv.TypeCode)
                {
                    case (short)DxfCode.Start: if (!WildcardMatch.Matches(RXClass.GetClass(entity.GetType()).DxfName, v)) return false; break;
                    case (short)DxfCode.LayerName: if (!WildcardMatch.Matches(entity.Layer, v)) return false; break;
                    case (short)DxfCode.BlockName: if (!(entity is BlockReference br && WildcardMatch.Matches(br.Name, v))) return false; break;
                }
            }
            return true;
        }
    }
}
