// The host example: a console stand-in for ZwCAD that loads a plug-in, registers its commands and runs them (see the README).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using ZwSoft.ZwCAD.ApplicationServices;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.Runtime;

namespace Host
{
    static class Program
    {
        static readonly Dictionary<string, MethodInfo> commands = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
        static readonly Dictionary<Type, object> instances = new Dictionary<Type, object>();

        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length == 0) { Console.WriteLine("Usage: mono Host.exe plugin.dll [drawing.json]"); return 1; }
            var folder = Path.GetDirectoryName(Path.GetFullPath(args[0]));
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                var name = new AssemblyName(e.Name).Name;
                var file = Path.Combine(folder, name + ".dll");
                return AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name) ?? (File.Exists(file) ? Assembly.LoadFrom(file) : null);
            };
            if (args.Length > 1) Application.DocumentManager.Open(args[1]);
            else Application.DocumentManager.Add("");
            Load(Assembly.LoadFrom(args[0]));
            while (true)
            {
                Console.Out.Write("\nCommand: ");
                var line = Editor.NextLine();
                if (line == null) break;
                var words = line.Trim().Split(new[] { ' ' }, 2);
                var name = words[0];
                if (name == "" || name.Equals("ESC", StringComparison.OrdinalIgnoreCase)) continue;
                if (name.Equals("QUIT", StringComparison.OrdinalIgnoreCase)) break;
                Run(name, words.Length > 1 ? words[1].Trim() : null);
            }
            Console.Out.WriteLine();
            return 0;
        }

        static void Load(Assembly assembly)
        {
            Type[] types;
            try { types = assembly.GetTypes(); }
            catch (ReflectionTypeLoadException e) { types = e.Types.Where(t => t != null).ToArray(); }
            foreach (var type in types)
            {
                if (typeof(IExtensionApplication).IsAssignableFrom(type) && !type.IsAbstract)
                    ((IExtensionApplication)Activator.CreateInstance(type)).Initialize();
                foreach (var method in type.GetMethods())
                    foreach (CommandMethodAttribute a in method.GetCustomAttributes(typeof(CommandMethodAttribute), false))
                        commands[a.GlobalName] = method;
            }
        }

        static void Run(string name, string argument)
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            Editor.Cancelled = false;
            doc.OnCommand(name, 0);
            try
            {
                if (name.Equals("OPEN", StringComparison.OrdinalIgnoreCase)) Application.DocumentManager.Open(argument ?? doc.Editor.GetString("\nFile: ").StringResult);
                else if (name.Equals("SAVEAS", StringComparison.OrdinalIgnoreCase)) doc.Database.SaveAs(argument ?? doc.Editor.GetString("\nFile: ").StringResult, DwgVersion.Current);
                else if (name.Equals("LIST", StringComparison.OrdinalIgnoreCase)) List(doc);
                else if (commands.TryGetValue(name, out var method))
                {
                    var type = method.DeclaringType;
                    if (!method.IsStatic && !instances.ContainsKey(type)) instances[type] = Activator.CreateInstance(type);
                    method.Invoke(method.IsStatic ? null : instances[type], null);
                }
                else Console.Out.Write($"\nUnknown command \"{name.ToUpperInvariant()}\".");
            }
            catch (System.Exception e)
            {
                Console.Out.Write("\n" + ((e as TargetInvocationException)?.InnerException ?? e));
                Editor.Cancelled = true;
            }
            doc.OnCommand(name, Editor.Cancelled ? 2 : 1);
        }

        /// <summary>One line per entity of the current space: handle, DXF name, layer, position or vertices, text.</summary>
        static void List(Document doc)
        {
            var db = doc.Database;
            using (var tr = db.TransactionManager.StartTransaction())
            {
                foreach (ObjectId id in (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForRead))
                {
                    if (id.IsErased || !(tr.GetObject(id, OpenMode.ForRead) is Entity e)) continue;
                    Console.Out.Write($"\n{e.Handle} {id.ObjectClass.DxfName} {e.Layer} {Where(e, tr)}".TrimEnd());
                }
                tr.Commit();
            }
        }

        static string Where(Entity e, Transaction tr)
        {
            switch (e)
            {
                case Polyline p: return string.Join(" ", Enumerable.Range(0, p.NumberOfVertices).Select(i => P(p.GetPoint3dAt(i)))) + (p.Closed ? " closed" : "");
                case Polyline3d p: return string.Join(" ", p.Cast<ObjectId>().Select(v => P(((PolylineVertex3d)tr.GetObject(v, OpenMode.ForRead)).Position))) + (p.Closed ? " closed" : "");
                case Line l: return P(l.StartPoint) + " " + P(l.EndPoint);
                case Circle c: return P(c.Center) + " " + c.Radius.ToString(CultureInfo.InvariantCulture);
                case Arc a: return P(a.Center) + " " + a.Radius.ToString(CultureInfo.InvariantCulture);
                case DBPoint d: return P(d.Position);
                case DBText t: return P(t.Position) + " " + t.TextString;
                case MText m: return P(m.Location) + " " + m.Contents;
                case BlockReference b: return P(b.Position) + " " + b.Name;
                default: return "";
            }
        }

        static string P(Point3d p) => string.Format(CultureInfo.InvariantCulture, "{0:0.######},{1:0.######},{2:0.######}", p.X, p.Y, p.Z);
    }
}
