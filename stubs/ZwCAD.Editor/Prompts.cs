// Part of the plain stand-in for ZwCAD's .NET API: prompt options and results, selections, point monitoring and jigs.
using System;
using System.Collections;
using System.Collections.Generic;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;

namespace ZwSoft.ZwCAD.EditorInput
{
    public enum PromptStatus { None = 5000, Keyword = -5005, Cancel = -5002, OK = 5100, Error = -5001 }

    public class Keyword
    {
        internal Keyword(string globalName, string localName) { GlobalName = globalName; LocalName = localName; }
        public string GlobalName { get; }
        public string LocalName { get; }
    }

    public class KeywordCollection : IEnumerable<Keyword>
    {
        readonly List<Keyword> list = new List<Keyword>();
        public void Add(string globalName) => Add(globalName, globalName);
        public void Add(string globalName, string localName) => list.Add(new Keyword(globalName, localName));
        public IEnumerator<Keyword> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public abstract class PromptOptions
    {
        protected PromptOptions(string message) { Message = message; }
        protected PromptOptions(string messageAndKeywords, string globalKeywords) : this(messageAndKeywords)
        {
            // Every keyword's local name here is its global name, and the bracketed list inside
            // the message is never read, unlike ZwCAD, which takes the local names from that list.
            foreach (var k in globalKeywords.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) Keywords.Add(k);
        }
        public string Message { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AllowNone { get; set; }
    }

    public class PromptPointOptions : PromptOptions
    {
        public PromptPointOptions(string message) : base(message) { }
        public PromptPointOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords) { }
    }

    public class PromptEntityOptions : PromptOptions
    {
        internal readonly Dictionary<Type, bool> Allowed = new Dictionary<Type, bool>();
        public PromptEntityOptions(string message) : base(message) { }
        public string RejectMessage { get; private set; }
        public void SetRejectMessage(string message) => RejectMessage = message;
        public void AddAllowedClass(Type type, bool exactMatch) => Allowed[type] = exactMatch;
    }

    public class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message) : base(message) { }
    }

    public class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords) { }
    }

    public abstract class PromptNumericalOptions : PromptOptions
    {
        protected PromptNumericalOptions(string message) : base(message) { }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
    }

    public class PromptDoubleOptions : PromptNumericalOptions
    {
        public PromptDoubleOptions(string message) : base(message) { }
    }

    public class PromptIntegerOptions : PromptNumericalOptions
    {
        public PromptIntegerOptions(string message) : base(message) { }
    }

    public class PromptDistanceOptions : PromptNumericalOptions
    {
        public PromptDistanceOptions(string message) : base(message) { }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
    }

    public class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; }
    }

    public class PromptResult
    {
        internal PromptResult(PromptStatus status, string stringResult = null) { Status = status; StringResult = stringResult; }
        public PromptStatus Status { get; }
        public string StringResult { get; }
    }

    public class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus status, string stringResult = null, Point3d value = default) : base(status, stringResult) { Value = value; }
        public Point3d Value { get; }
    }

    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus status, string stringResult = null, ObjectId objectId = default) : base(status, stringResult) { ObjectId = objectId; }
        public ObjectId ObjectId { get; }
    }

    public class PromptDoubleResult : PromptResult
    {
        internal PromptDoubleResult(PromptStatus status, string stringResult = null, double value = 0) : base(status, stringResult) { Value = value; }
        public double Value { get; }
    }

    public class PromptIntegerResult : PromptResult
    {
        internal PromptIntegerResult(PromptStatus status, string stringResult, int value) : base(status, stringResult) { Value = value; }
        public int Value { get; }
    }

    public class PromptSelectionResult : PromptResult
    {
        internal PromptSelectionResult(PromptStatus status, SelectionSet value) : base(status) { Value = value; }
        public SelectionSet Value { get; }
    }

    public class SelectionFilter
    {
        readonly TypedValue[] values;
        public SelectionFilter(TypedValue[] value) { values = value; }
        internal bool Matches(Entity entity) => FilterMatch.Matches(entity, values);
    }

    public class SelectionSet
    {
        readonly ObjectId[] ids;
        internal SelectionSet(ObjectId[] ids) { this.ids = ids; }
        public ObjectId[] GetObjectIds() => (ObjectId[])ids.Clone();
    }

    [Flags] public enum ObjectSnapMasks { Node = 8 }
    [Flags] public enum PointHistory { ObjectSnapped = 4 }

    public class InputPointContext
    {
        internal InputPointContext(Point3d snapped, ObjectSnapMasks mask, PointHistory history)
        {
            ObjectSnappedPoint = snapped; ObjectSnapMask = mask; History = history;
        }
        public Point3d ObjectSnappedPoint { get; }
        public ObjectSnapMasks ObjectSnapMask { get; }
        public PointHistory History { get; }
    }

    public delegate void PointMonitorEventHandler(object sender, PointMonitorEventArgs e);
    public class PointMonitorEventArgs : EventArgs
    {
        internal PointMonitorEventArgs(InputPointContext context) { Context = context; }
        public InputPointContext Context { get; }
    }

    public enum SamplerStatus { OK, NoChange, Cancel }

    [Flags] public enum UserInputControls { NullResponseAccepted = 2, Accept3dCoordinates = 128, UseBasePointElevation = 16384 }

    public class JigPromptPointOptions : PromptOptions
    {
        public JigPromptPointOptions(string message) : base(message) { }
        public UserInputControls UserInputControls { get; set; }
    }

    public class JigPrompts
    {
        readonly Editor editor;
        /// <summary>The input that ends the drag (a point, a keyword, Enter or ESC), or null while the cursor moves.</summary>
        internal PromptResult Final;
        internal JigPrompts(Editor editor) { this.editor = editor; }

        public PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            while (true)
            {
                var line = editor.Read(options.Message, true, out var move);
                PromptPointResult r;
                if (line == null) r = new PromptPointResult(PromptStatus.Cancel);
                else if (move != null) return new PromptPointResult(PromptStatus.OK, line, move.Value);
                else if (line == "" && (options.UserInputControls & UserInputControls.NullResponseAccepted) != 0) r = new PromptPointResult(PromptStatus.None);
                else if (Editor.Keyword(options, line) is string keyword) r = new PromptPointResult(PromptStatus.Keyword, keyword);
                else if (Editor.TryPoint(line, out var p)) r = new PromptPointResult(PromptStatus.OK, line, p);
                else { Editor.Invalid(); continue; }
                Final = r;
                return r;
            }
        }
    }

    public abstract class Jig
    {
        protected abstract SamplerStatus Sampler(JigPrompts prompts);
        internal SamplerStatus Sample(JigPrompts prompts) => Sampler(prompts);
        internal abstract void Apply();
    }

    public abstract class EntityJig : Jig
    {
        /// <summary>
        /// The entity argument is dropped in this stub and no Entity property exists, unlike
        /// ZwCAD's EntityJig, which keeps the entity it is given and exposes it as Entity.
        /// </summary>
        protected EntityJig(Entity entity) { }
        protected abstract bool Update();
        internal override void Apply() => Update();
    }
}
