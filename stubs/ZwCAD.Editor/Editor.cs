// Part of the plain stand-in for ZwCAD's .NET API: the editor, reading one line per prompt from standard input.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ZwSoft.ZwCAD.ApplicationServices;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;

namespace ZwSoft.ZwCAD.EditorInput
{
    public class Editor
    {
        const double Aperture = 0.001;
        static readonly Queue<string> queued = new Queue<string>();
        static bool moved;
        /// <summary>Set when a prompt is cancelled; the host reads it to raise CommandCancelled.</summary>
        internal static bool Cancelled;
        ViewTableRecord view;

        internal Editor(Document document) { Document = document; }

        public Document Document { get; }
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;
        public event PointMonitorEventHandler PointMonitor;

        public void WriteMessage(string message) => Console.Out.Write(message);
        /// <summary>
        /// Regen and UpdateScreen do nothing in this stub, unlike ZwCAD, which regenerates the
        /// drawing and refreshes the screen.
        /// </summary>
        public void Regen() { }
        public void UpdateScreen() { }

        internal static void Queue(string text)
        {
            var line = "";
            foreach (var c in text)
            {
                if (c == ' ' || c == '\n' || c == '\r') { queued.Enqueue(line); line = ""; }
                else if (c == '\x1b') { if (line != "") queued.Enqueue(line); queued.Enqueue("ESC"); line = ""; }
                else line += c;
            }
            if (line != "") queued.Enqueue(line);
        }

        /// <summary>The next input line: what SendStringToExecute queued, else standard input.</summary>
        internal static string NextLine()
        {
            var line = queued.Count > 0 ? queued.Dequeue() : Console.In.ReadLine();
            if (line != null && Console.IsInputRedirected) Console.Out.Write(line);
            return line;
        }

        /// <summary>Prints the prompt (not again after a MOVE) and reads a line: null for ESC or the end of input.
        /// With a cursor, MOVE x,y raises PointMonitor and comes back as the moved point.</summary>
        internal string Read(string message, bool cursor, out Point3d? move)
        {
            move = null;
            Console.Out.Write(moved ? "\n" : message.StartsWith("\n") || message.StartsWith("\r\n") ? message : "\n" + message);
            moved = false;
            var line = NextLine();
            if (line == null || line.Trim().Equals("ESC", StringComparison.OrdinalIgnoreCase)) { Cancelled = true; return null; }
            line = line.Trim();
            if (cursor && line.StartsWith("MOVE ", StringComparison.OrdinalIgnoreCase) && TryPoint(line.Substring(5), out var p))
            {
                moved = true;
                move = p;
                OnMove(p);
            }
            return line;
        }

        internal static bool TryPoint(string text, out Point3d point)
        {
            var parts = text.Split(',');
            var v = new double[3];
            point = Point3d.Origin;
            if (parts.Length < 2 || parts.Length > 3) return false;
            for (int i = 0; i < parts.Length; i++)
                if (!double.TryParse(parts[i], NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])) return false;
            point = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        internal static string Keyword(PromptOptions options, string line)
        {
            if (line == "") return null;
            return options.Keywords.Where(k => k.GlobalName.Equals(line, StringComparison.OrdinalIgnoreCase) || k.LocalName.Equals(line, StringComparison.OrdinalIgnoreCase)).Select(k => k.GlobalName).FirstOrDefault()
                ?? options.Keywords.Where(k => k.LocalName.StartsWith(line, StringComparison.OrdinalIgnoreCase)).Select(k => k.GlobalName).FirstOrDefault();
        }

        internal static void Invalid() => Console.Out.Write("\nInvalid input.");

        void OnMove(Point3d point)
        {
            var node = Entities(Document.Database.CurrentSpaceId).OfType<DBPoint>()
                .FirstOrDefault(d => new Point2d(d.Position.X, d.Position.Y).GetDistanceTo(new Point2d(point.X, point.Y)) <= Aperture);
            var context = node == null ? new InputPointContext(point, 0, 0) : new InputPointContext(node.Position, ObjectSnapMasks.Node, PointHistory.ObjectSnapped);
            PointMonitor?.Invoke(this, new PointMonitorEventArgs(context));
        }

        /// <summary>The entities of a block table record that are not erased.</summary>
        internal IEnumerable<Entity> Entities(ObjectId spaceId)
        {
            using (var tr = Document.Database.TransactionManager.StartTransaction())
            {
                var space = (BlockTableRecord)tr.GetObject(spaceId, OpenMode.ForRead);
                var list = new List<Entity>();
                foreach (ObjectId id in space)
                    if (!id.IsErased && tr.GetObject(id, OpenMode.ForRead) is Entity e) list.Add(e);
                tr.Commit();
                return list;
            }
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));
        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                var line = Read(options.Message, true, out var move);
                if (line == null) return new PromptPointResult(PromptStatus.Cancel);
                if (move != null) continue;
                if (line == "" && options.AllowNone) return new PromptPointResult(PromptStatus.None);
                var keyword = Keyword(options, line);
                if (keyword != null) return new PromptPointResult(PromptStatus.Keyword, keyword);
                if (TryPoint(line, out var p)) return new PromptPointResult(PromptStatus.OK, line, p);
                Invalid();
            }
        }

        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            while (true)
            {
                var line = Read(options.Message, false, out _);
                if (line == null) return new PromptEntityResult(PromptStatus.Cancel);
                if (line == "" && options.AllowNone) return new PromptEntityResult(PromptStatus.None);
                var keyword = Keyword(options, line);
                if (keyword != null) return new PromptEntityResult(PromptStatus.Keyword, keyword);
                var entity = Pick(line);
                if (entity == null) { Invalid(); continue; }
                if (options.Allowed.Count == 0 || options.Allowed.Any(a => a.Value ? entity.GetType() == a.Key : a.Key.IsInstanceOfType(entity)))
                    return new PromptEntityResult(PromptStatus.OK, line, entity.ObjectId);
                Console.Out.Write(options.RejectMessage);
            }
        }

        /// <summary>The entity whose handle (hex) the line holds, if it is in the drawing and not erased.</summary>
        Entity Pick(string line)
        {
            var db = Document.Database;
            if (!long.TryParse(line, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out var handle)
                || !db.TryGetObjectId(new Handle(handle), out var id) || id.IsErased) return null;
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var entity = tr.GetObject(id, OpenMode.ForRead) as Entity;
                tr.Commit();
                return entity;
            }
        }

        public PromptSelectionResult GetSelection(SelectionFilter filter) => GetSelection(new PromptSelectionOptions(), filter);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            while (true)
            {
                var line = Read(options.MessageForAdding ?? "\nSelect objects: ", false, out _);
                if (line == null) return new PromptSelectionResult(PromptStatus.Cancel, null);
                if (line == "") return new PromptSelectionResult(PromptStatus.None, null);
                IEnumerable<Entity> picked;
                if (line.Equals("ALL", StringComparison.OrdinalIgnoreCase))
                    picked = Entities(Document.Database.CurrentSpaceId);
                else
                {
                    var entities = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(Pick).ToList();
                    if (entities.Contains(null)) { Invalid(); continue; }
                    picked = entities.Distinct();
                }
                return Selected(picked, filter);
            }
        }

        public PromptSelectionResult SelectAll() => SelectAll(null);
        /// <summary>Every entity of model space and the layouts that passes the filter.</summary>
        public PromptSelectionResult SelectAll(SelectionFilter filter)
        {
            var db = Document.Database;
            var spaces = new List<ObjectId>();
            using (var tr = db.TransactionManager.StartTransaction())
            {
                foreach (ObjectId id in (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead))
                    if (((BlockTableRecord)tr.GetObject(id, OpenMode.ForRead)).IsLayout) spaces.Add(id);
                tr.Commit();
            }
            return Selected(spaces.SelectMany(Entities), filter);
        }

        /// <summary>The entities of the current space lying wholly inside the window.</summary>
        public PromptSelectionResult SelectWindow(Point3d pt1, Point3d pt2, SelectionFilter filter)
        {
            var box = new Extents3d(new Point3d(Math.Min(pt1.X, pt2.X), Math.Min(pt1.Y, pt2.Y), 0), new Point3d(Math.Max(pt1.X, pt2.X), Math.Max(pt1.Y, pt2.Y), 0));
            return Selected(Entities(Document.Database.CurrentSpaceId).Where(e => Inside(e.GeometricExtents, box)), filter);
        }

        static bool Inside(Extents3d e, Extents3d box) =>
            e.MinPoint.X >= box.MinPoint.X && e.MinPoint.Y >= box.MinPoint.Y && e.MaxPoint.X <= box.MaxPoint.X && e.MaxPoint.Y <= box.MaxPoint.Y;

        static PromptSelectionResult Selected(IEnumerable<Entity> entities, SelectionFilter filter)
        {
            var ids = entities.Where(e => filter == null || filter.Matches(e)).Select(e => e.ObjectId).ToArray();
            return ids.Length == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }

        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));
        public PromptResult GetString(PromptStringOptions options)
        {
            var line = Read(options.Message, false, out _);
            return line == null ? new PromptResult(PromptStatus.Cancel) : new PromptResult(PromptStatus.OK, line);
        }

        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            while (true)
            {
                var line = Read(options.Message, false, out _);
                if (line == null) return new PromptResult(PromptStatus.Cancel);
                if (line == "" && options.AllowNone) return new PromptResult(PromptStatus.None);
                var keyword = Keyword(options, line);
                if (keyword != null) return new PromptResult(PromptStatus.Keyword, keyword);
                Invalid();
            }
        }

        public PromptDoubleResult GetDouble(string message) => GetDouble(new PromptDoubleOptions(message));
        public PromptDoubleResult GetDouble(PromptDoubleOptions options) => Number(options, false, null);
        /// <summary>A distance typed, or the distance from the base point to a point typed.</summary>
        public PromptDoubleResult GetDistance(PromptDistanceOptions options) => Number(options, true, options.UseBasePoint ? options.BasePoint : (Point3d?)null);

        public PromptIntegerResult GetInteger(PromptIntegerOptions options)
        {
            var r = Number(options, false, null, true);
            return new PromptIntegerResult(r.Status, r.StringResult, (int)r.Value);
        }

        PromptDoubleResult Number(PromptNumericalOptions options, bool cursor, Point3d? basePoint, bool integer = false)
        {
            while (true)
            {
                var line = Read(options.Message, cursor, out var move);
                if (line == null) return new PromptDoubleResult(PromptStatus.Cancel);
                if (move != null) continue;
                if (line == "" && options.AllowNone) return new PromptDoubleResult(PromptStatus.None);
                var keyword = Keyword(options, line);
                if (keyword != null) return new PromptDoubleResult(PromptStatus.Keyword, keyword);
                double value;
                if (basePoint != null && TryPoint(line, out var p)) value = basePoint.Value.DistanceTo(p);
                else if (integer && int.TryParse(line, NumberStyles.Integer, CultureInfo.InvariantCulture, out var i)) value = i;
                else if (integer || !double.TryParse(line, NumberStyles.Float, CultureInfo.InvariantCulture, out value)) { Invalid(); continue; }
                if ((value < 0 && !options.AllowNegative) || (value == 0 && !options.AllowZero)) { Invalid(); continue; }
                return new PromptDoubleResult(PromptStatus.OK, line, value);
            }
        }

        /// <summary>Drags the jig: MOVE x,y samples it, a point ends the drag.</summary>
        public PromptResult Drag(Jig jig)
        {
            var prompts = new JigPrompts(this);
            while (true)
            {
                prompts.Final = null;
                var status = jig.Sample(prompts);
                if (status == SamplerStatus.OK) jig.Apply();
                if (prompts.Final != null) return status == SamplerStatus.Cancel ? new PromptResult(PromptStatus.Cancel) : prompts.Final;
            }
        }

        /// <summary>The view last set, at first the extents of the current space.</summary>
        public ViewTableRecord GetCurrentView()
        {
            if (view == null)
            {
                var ext = Entities(Document.Database.CurrentSpaceId).Select(e => e.GeometricExtents).ToList();
                view = new ViewTableRecord { Width = 1000, Height = 1000 };
                if (ext.Count > 0)
                {
                    double x0 = ext.Min(e => e.MinPoint.X), y0 = ext.Min(e => e.MinPoint.Y), x1 = ext.Max(e => e.MaxPoint.X), y1 = ext.Max(e => e.MaxPoint.Y);
                    view.CenterPoint = new Point2d((x0 + x1) / 2, (y0 + y1) / 2);
                    view.Width = Math.Max(x1 - x0, 1);
                    view.Height = Math.Max(y1 - y0, 1);
                }
            }
            return new ViewTableRecord { CenterPoint = view.CenterPoint, Width = view.Width, Height = view.Height };
        }

        public void SetCurrentView(ViewTableRecord value)
        {
            view = new ViewTableRecord { CenterPoint = value.CenterPoint, Width = value.Width, Height = value.Height };
        }
    }
}
