// Part of the plain stand-in for ZwCAD's .NET API: points, texts, block references with attributes, images, wipeouts, viewports.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.Runtime;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    public class DBPoint : Entity
    {
        public DBPoint() { }
        public DBPoint(Point3d position) { Position = position; }
        [JsonProperty] public Point3d Position { get; set; }
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public override void TransformBy(Matrix3d m) => Position = m * Position;
    }

    /// <summary>
    /// Single-line text. As in the host, for any justification other than left/baseline (and aligned/fit) Position follows
    /// AlignmentPoint once the text is in a drawing (or AdjustAlignment is called). The box is estimated: each character
    /// 0.8 x Height x WidthFactor wide, Height tall, from Position along Rotation.
    /// </summary>
    public class DBText : Entity
    {
        internal const double CharWidth = 0.8;
        Point3d position;
        [JsonProperty] public Point3d Position { get => Database != null ? Aligned() : position; set => position = value; }
        [JsonProperty] public Point3d AlignmentPoint { get; set; }
        [JsonProperty] public string TextString { get; set; } = "";
        [JsonProperty] public double Height { get; set; } = 2.5;
        [JsonProperty] public double Rotation { get; set; }
        [JsonProperty] public double WidthFactor { get; set; } = 1;
        [JsonProperty] public TextHorizontalMode HorizontalMode { get; set; }
        [JsonProperty] public TextVerticalMode VerticalMode { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public bool IsDefaultAlignment => HorizontalMode == TextHorizontalMode.TextLeft && VerticalMode == TextVerticalMode.TextBase;

        static readonly Dictionary<AttachmentPoint, (TextHorizontalMode, TextVerticalMode)> modes = new Dictionary<AttachmentPoint, (TextHorizontalMode, TextVerticalMode)>
        {
            [AttachmentPoint.TopLeft] = (TextHorizontalMode.TextLeft, TextVerticalMode.TextTop), [AttachmentPoint.TopCenter] = (TextHorizontalMode.TextCenter, TextVerticalMode.TextTop),
            [AttachmentPoint.TopRight] = (TextHorizontalMode.TextRight, TextVerticalMode.TextTop), [AttachmentPoint.MiddleLeft] = (TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid),
            [AttachmentPoint.MiddleCenter] = (TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid), [AttachmentPoint.MiddleRight] = (TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid),
            [AttachmentPoint.BottomLeft] = (TextHorizontalMode.TextLeft, TextVerticalMode.TextBottom), [AttachmentPoint.BottomCenter] = (TextHorizontalMode.TextCenter, TextVerticalMode.TextBottom),
            [AttachmentPoint.BottomRight] = (TextHorizontalMode.TextRight, TextVerticalMode.TextBottom), [AttachmentPoint.BaseLeft] = (TextHorizontalMode.TextLeft, TextVerticalMode.TextBase),
            [AttachmentPoint.BaseCenter] = (TextHorizontalMode.TextCenter, TextVerticalMode.TextBase), [AttachmentPoint.BaseRight] = (TextHorizontalMode.TextRight, TextVerticalMode.TextBase),
            [AttachmentPoint.BaseAlign] = (TextHorizontalMode.TextAlign, TextVerticalMode.TextBase), [AttachmentPoint.BaseFit] = (TextHorizontalMode.TextFit, TextVerticalMode.TextBase),
            [AttachmentPoint.BaseMid] = (TextHorizontalMode.TextMid, TextVerticalMode.TextBase),
        };
        public AttachmentPoint Justify
        {
            get => modes.FirstOrDefault(kv => kv.Value == (HorizontalMode, VerticalMode)).Key is var k && k != 0 ? k : AttachmentPoint.BaseLeft;
            set => (HorizontalMode, VerticalMode) = modes[value];
        }

        double Width => (TextString ?? "").Length * CharWidth * Height * WidthFactor;
        Vector3d Along(double dx, double dy) => new Vector3d(dx * Math.Cos(Rotation) - dy * Math.Sin(Rotation), dx * Math.Sin(Rotation) + dy * Math.Cos(Rotation), 0);

        Point3d Aligned()
        {
            if (IsDefaultAlignment || HorizontalMode == TextHorizontalMode.TextAlign || HorizontalMode == TextHorizontalMode.TextFit) return position;
            double dx = HorizontalMode == TextHorizontalMode.TextRight ? -Width : HorizontalMode == TextHorizontalMode.TextLeft ? 0 : -Width / 2;
            double dy = VerticalMode == TextVerticalMode.TextTop ? -Height : VerticalMode == TextVerticalMode.TextVerticalMid || HorizontalMode == TextHorizontalMode.TextMid ? -Height / 2 : 0;
            return AlignmentPoint + Along(dx, dy);
        }
        /// <summary>
        /// The db argument is not used here, and the position is computed from this entity's own
        /// values only; the host aligns the text against the database it is given.
        /// </summary>
        public void AdjustAlignment(Database db) => position = Aligned();
        internal override void OnRegistered() => AdjustAlignment(Database);

        internal override IEnumerable<Point3d> ExtentPoints()
        {
            double w = Width, h = Height;
            return new[] { (0.0, 0.0), (w, 0.0), (w, h), (0.0, h) }.Select(c => Position + Along(c.Item1, c.Item2));
        }
        public override void TransformBy(Matrix3d m)
        {
            Height *= m.ScaleFactor; Rotation += m.RotationAngle;
            Position = m * Position; AlignmentPoint = m * AlignmentPoint;
        }
    }

    public class AttributeDefinition : DBText
    {
        public AttributeDefinition() { }
        /// <summary>
        /// The style argument is ignored in this stub, so the text style is never set; ZwCAD's
        /// constructor sets the text style from it.
        /// </summary>
        public AttributeDefinition(Point3d position, string text, string tag, string prompt, ObjectId style)
        { Position = position; TextString = text; Tag = tag; Prompt = prompt; }
        [JsonProperty] public string Tag { get; set; } = "";
        [JsonProperty] public string Prompt { get; set; } = "";
        [JsonProperty] public bool Invisible { get; set; }
    }

    public class AttributeReference : DBText
    {
        public AttributeReference() { }
        /// <summary>
        /// As with AttributeDefinition, the style argument is ignored in this stub, while ZwCAD's
        /// constructor applies it as the text style.
        /// </summary>
        public AttributeReference(Point3d position, string text, string tag, ObjectId style) { Position = position; TextString = text; Tag = tag; }
        [JsonProperty] public string Tag { get; set; } = "";
        [JsonProperty] public bool Invisible { get; set; }
        /// <summary>Takes the definition's text, tag and look, placed by the block reference's transform.</summary>
        public void SetAttributeFromBlock(AttributeDefinition def, Matrix3d blockTransform)
        {
            Tag = def.Tag; TextString = def.TextString; Invisible = def.Invisible;
            Layer = def.Layer; Color = def.Color; Linetype = def.Linetype; LineWeight = def.LineWeight;
            Height = def.Height; Rotation = def.Rotation; WidthFactor = def.WidthFactor;
            HorizontalMode = def.HorizontalMode; VerticalMode = def.VerticalMode;
            Position = def.Position; AlignmentPoint = def.AlignmentPoint;
            TransformBy(blockTransform);
        }
    }

    /// <summary>The attributes of a block reference, which owns them.</summary>
    public class AttributeCollection : IEnumerable<ObjectId>
    {
        readonly BlockReference owner;
        internal AttributeCollection(BlockReference owner) { this.owner = owner; }
        List<AttributeReference> Live => owner.attributes.Where(a => !a.IsErased).ToList();
        public ObjectId AppendAttribute(AttributeReference attribute)
        {
            owner.attributes.Add(attribute);
            return owner.Database?.Register(attribute) ?? ObjectId.Null;
        }
        public IEnumerator<ObjectId> GetEnumerator() => Live.Select(a => a.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockReference : Entity
    {
        [JsonProperty("Attributes")] internal readonly List<AttributeReference> attributes = new List<AttributeReference>();
        public BlockReference() { }
        public BlockReference(Point3d position, ObjectId blockTableRecord) { Position = position; BlockTableRecord = blockTableRecord; }
        [JsonProperty("Block")] public ObjectId BlockTableRecord { get; set; }
        [JsonProperty] public Point3d Position { get; set; }
        [JsonProperty] public double Rotation { get; set; }
        [JsonProperty] public Scale3d ScaleFactors { get; set; } = new Scale3d(1);
        public string Name => BlockTableRecord.IsNull ? "" : ((BlockTableRecord)BlockTableRecord.GetObject(OpenMode.ForRead)).Name;
        public AttributeCollection AttributeCollection => new AttributeCollection(this);
        /// <summary>Block coordinates to drawing coordinates: less the block origin, scaled, rotated, moved to Position.</summary>
        public Matrix3d BlockTransform
        {
            get
            {
                var origin = BlockTableRecord.IsNull ? Point3d.Origin : ((BlockTableRecord)BlockTableRecord.GetObject(OpenMode.ForRead)).Origin;
                var s = new Matrix3d(new double[] { ScaleFactors.X, 0, 0, 0, 0, ScaleFactors.Y, 0, 0, 0, 0, ScaleFactors.Z, 0, 0, 0, 0, 1 });
                return Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) * s * Matrix3d.Displacement(Point3d.Origin - origin);
            }
        }
        internal override IEnumerable<DBObject> OwnedObjects() => attributes;
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            var pts = new List<Point3d>();
            if (!BlockTableRecord.IsNull)
            {
                var m = BlockTransform;
                foreach (var e in ((BlockTableRecord)BlockTableRecord.GetObject(OpenMode.ForRead)).entities.Where(e => !e.IsErased && !(e is AttributeDefinition)))
                    pts.AddRange(e.ExtentPoints().Select(p => m * p));
            }
            foreach (var a in attributes.Where(a => !a.IsErased && !a.Invisible && !string.IsNullOrEmpty(a.TextString))) pts.AddRange(a.ExtentPoints());
            if (pts.Count == 0) pts.Add(Position);
            return pts;
        }
        public override void TransformBy(Matrix3d m)
        {
            double s = m.ScaleFactor;
            Position = m * Position; Rotation += m.RotationAngle;
            ScaleFactors = new Scale3d(ScaleFactors.X * s, ScaleFactors.Y * s, ScaleFactors.Z * s);
            foreach (var a in attributes) a.TransformBy(m);
        }
    }

    public class MText : Entity
    {
        [JsonProperty] public Point3d Location { get; set; }
        [JsonProperty] public string Contents { get; set; } = "";
        [JsonProperty] public double TextHeight { get; set; } = 2.5;
        [JsonProperty] public double Rotation { get; set; }
        [JsonProperty] public double Width { get; set; }
        [JsonProperty] public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        /// <summary>The contents without format codes, paragraphs as new lines.</summary>
        public string Text => System.Text.RegularExpressions.Regex.Replace(Contents.Replace("\\P", "\n"), @"\\[A-Za-z][^;\\]*;|[{}]", "");
        double ActualHeight => Text.Split('\n').Length * TextHeight * 5 / 3 - TextHeight * 2 / 3;
        double ActualWidth => Math.Max(Width, Text.Split('\n').Max(l => l.Length) * DBText.CharWidth * TextHeight);
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            double w = ActualWidth, h = ActualHeight; int a = (int)Attachment;
            double x0 = (a - 1) % 3 == 0 ? 0 : (a - 1) % 3 == 1 ? -w / 2 : -w, y0 = a <= 3 ? -h : a <= 6 ? -h / 2 : 0;
            return new[] { (x0, y0), (x0 + w, y0), (x0 + w, y0 + h), (x0, y0 + h) }.Select(c =>
                Location + new Vector3d(c.Item1 * Math.Cos(Rotation) - c.Item2 * Math.Sin(Rotation), c.Item1 * Math.Sin(Rotation) + c.Item2 * Math.Cos(Rotation), 0));
        }
        public override void TransformBy(Matrix3d m)
        {
            TextHeight *= m.ScaleFactor; Width *= m.ScaleFactor; Rotation += m.RotationAngle; Location = m * Location;
        }
    }

    /// <summary>An image placed by its lower-left corner (Orientation.Origin) and its full width and height vectors.</summary>
    public class RasterImage : Entity
    {
        /// <summary>
        /// In this stub the call does nothing, whatever the argument; in ZwCAD it switches the
        /// reactors that keep raster images in step with their definitions.
        /// </summary>
        public static void EnableReactors(bool enable) { }
        [JsonProperty("ImageDef")] public ObjectId ImageDefId { get; set; }
        [JsonProperty("Origin")] Point3d origin;
        [JsonProperty("U")] Vector3d u = Vector3d.XAxis;
        [JsonProperty("V")] Vector3d v = Vector3d.YAxis;
        [JsonProperty] public bool ShowImage { get; set; } = true;
        public CoordinateSystem3d Orientation
        {
            get => new CoordinateSystem3d(origin, u, v);
            set { origin = value.Origin; u = value.Xaxis; v = value.Yaxis; }
        }
        public Point3d Position => origin;
        public double Width => u.Length;
        public double Height => v.Length;
        RasterImageDef Def => ImageDefId.IsNull ? null : ImageDefId.GetObject(OpenMode.ForRead) as RasterImageDef;
        public double ImageWidth => Def?.Size.X ?? 0;
        public void AssociateRasterDef(RasterImageDef imageDef) { if (ImageDefId.IsNull) ImageDefId = imageDef.ObjectId; }
        internal override IEnumerable<Point3d> ExtentPoints() => new[] { origin, origin + u, origin + u + v, origin + v };
        public override void TransformBy(Matrix3d m) { origin = m * origin; u = m * u; v = m * v; }
    }

    /// <summary>An image file known to the drawing. Load reads the pixel size (System.Drawing, else gdalinfo).</summary>
    public class RasterImageDef : DBObject
    {
        [JsonProperty] public string SourceFileName { get; set; } = "";
        [JsonProperty] public bool IsLoaded { get; private set; }
        [JsonProperty] public Vector2d Size { get; private set; }
        [JsonProperty] public Vector2d ResolutionMMPerPixel { get; set; }
        public string ActiveFileName
        {
            get
            {
                if (string.IsNullOrEmpty(SourceFileName) || System.IO.Path.IsPathRooted(SourceFileName) || string.IsNullOrEmpty(Database?.Filename)) return SourceFileName;
                return System.IO.Path.GetFullPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Database.Filename), SourceFileName));
            }
        }

        public void Load()
        {
            var file = ActiveFileName;
            if (!System.IO.File.Exists(file)) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eFileNotFound: " + file);
            try
            {
                using (var s = System.IO.File.OpenRead(file))
                using (var img = System.Drawing.Image.FromStream(s, false, false))
                {
                    Size = new Vector2d(img.Width, img.Height);
                    ResolutionMMPerPixel = img.HorizontalResolution > 0 ? new Vector2d(25.4 / img.HorizontalResolution, 25.4 / img.VerticalResolution) : ResolutionMMPerPixel;
                }
            }
            catch (ArgumentException)
            {
                var size = GdalInfo(file)["size"];
                Size = new Vector2d((double)size[0], (double)size[1]);
            }
            IsLoaded = true;
        }

        /// <summary>Bits per pixel of the image file, as GDAL reads its bands (1 for a bitonal image); 24 when GDAL cannot read it.</summary>
        public int ColorDepth
        {
            get
            {
                try
                {
                    // Each band's NBITS, else the bits of its data type (Byte, UInt16, Float32, ...).
                    return GdalInfo(ActiveFileName)["bands"].Sum(b => (int?)b["metadata"]?["IMAGE_STRUCTURE"]?["NBITS"]
                        ?? ((string)b["type"] == "Byte" ? 8 : int.Parse(new string(((string)b["type"]).Where(char.IsDigit).ToArray()))));
                }
                catch (System.Exception) { return 24; }
            }
        }

        /// <summary>What gdalinfo -json tells of the file.</summary>
        static Newtonsoft.Json.Linq.JObject GdalInfo(string file)
        {
            var p = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("gdalinfo", "-json \"" + file + "\"") { UseShellExecute = false, RedirectStandardOutput = true });
            var info = Newtonsoft.Json.Linq.JObject.Parse(p.StandardOutput.ReadToEnd());
            p.WaitForExit();
            return info;
        }

        public static ObjectId GetImageDictionary(Database db)
        {
            var nod = (DBDictionary)db.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead);
            return nod.Contains("ACAD_IMAGE_DICT") ? nod.GetAt("ACAD_IMAGE_DICT") : ObjectId.Null;
        }
        public static ObjectId CreateImageDictionary(Database db)
        {
            var id = GetImageDictionary(db);
            return id.IsNull ? ((DBDictionary)db.NamedObjectsDictionaryId.GetObject(OpenMode.ForWrite)).SetAt("ACAD_IMAGE_DICT", new DBDictionary()) : id;
        }
    }

    /// <summary>A masking area: a closed boundary of plan points.</summary>
    public class Wipeout : RasterImage
    {
        [JsonProperty("Boundary")] readonly List<Point2d> boundary = new List<Point2d>();
        /// <summary>
        /// The normal argument is ignored here, so the boundary is always taken in the XY plane;
        /// ZwCAD places the wipeout in the plane of that normal.
        /// </summary>
        public void SetFrom(Point2dCollection points, Vector3d normal) { boundary.Clear(); boundary.AddRange(points); }
        internal override IEnumerable<Point3d> ExtentPoints() => boundary.Select(p => new Point3d(p.X, p.Y, 0));
        public override void TransformBy(Matrix3d m)
        {
            for (int i = 0; i < boundary.Count; i++) { var p = m * new Point3d(boundary[i].X, boundary[i].Y, 0); boundary[i] = new Point2d(p.X, p.Y); }
        }
    }

    /// <summary>A paper-space window (CenterPoint, Width, Height) showing model space around ViewCenter, ViewHeight tall.</summary>
    public class Viewport : Entity
    {
        [JsonProperty] public Point3d CenterPoint { get; set; }
        [JsonProperty] public double Width { get; set; }
        [JsonProperty] public double Height { get; set; }
        [JsonProperty] public Point2d ViewCenter { get; set; }
        [JsonProperty] public double ViewHeight { get; set; }
        [JsonProperty] public bool On { get; set; } = true;
        /// <summary>Paper units per model unit.</summary>
        public double CustomScale { get => ViewHeight == 0 ? 1 : Height / ViewHeight; set => ViewHeight = Height / value; }
        internal override IEnumerable<Point3d> ExtentPoints() =>
            new[] { CenterPoint - new Vector3d(Width / 2, Height / 2, 0), CenterPoint + new Vector3d(Width / 2, Height / 2, 0) };
        /// <summary>
        /// In this stub only the centre point moves; Width, Height and the model view are
        /// unchanged, whereas ZwCAD's transform also scales the viewport.
        /// </summary>
        public override void TransformBy(Matrix3d m) { CenterPoint = m * CenterPoint; }
    }
}
