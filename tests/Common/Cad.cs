// Shared test helpers: the active drawing, editor input, answers to modal dialogs and the entities a test draws.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Sydevex.Maps.Dwg;
using ZwSoft.ZwCAD.ApplicationServices;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;
using Application = ZwSoft.ZwCAD.ApplicationServices.Application;

static class Cad
{
    static Timer timer;

    /// <summary>A new drawing (layer 0, model space, one layout) as the active document.</summary>
    public static Document NewDrawing() => Application.DocumentManager.Add("");

    /// <summary>A JSON drawing (path relative to the test project's folder, or absolute) as the active document.</summary>
    public static Document Open(string file) => Application.DocumentManager.Open(Path.Combine(Path.GetDirectoryName(typeof(Cad).Assembly.Location), "..", file));

    /// <summary>The editor's answers, one line per prompt; after the last one, input ends (ESC).</summary>
    public static void Input(params string[] lines) => Console.SetIn(new StringReader(string.Join("\n", lines) + "\n"));

    /// <summary>The text of the last message box that opened since Answer was called.</summary>
    public static string Message;

    /// <summary>Call before the command: answers its modal dialogs in the order they open and closes any other, so a test cannot hang.</summary>
    public static void Answer(params Action<Form>[] answers)
    {
        timer?.Stop();
        Message = null;
        var queue = new Queue<Action<Form>>(answers);
        Form seen = null, done = null;
        timer = new Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            var form = System.Windows.Forms.Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible);
            // A form is answered on the second tick it is seen, once it has finished opening.
            if (form != seen) { seen = form; return; }
            if (form == null) return;
            seen = null;
            Message = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(form) as string ?? Message;
            // A form still open after its answer, or past the answers, is closed.
            var answer = queue.Count == 0 || form == done ? f => f.Close() : queue.Dequeue();
            done = form;
            // Answered outside the tick, so a dialog the answer opens is answered too.
            form.BeginInvoke(answer, form);
        };
        timer.Start();
    }

    /// <summary>Fills the named controls (text, check, combo index or text, number, checked list items) and clicks btnOK.</summary>
    public static Action<Form> Ok(params object[] nameValues) => f =>
    {
        for (int i = 0; i < nameValues.Length; i += 2)
        {
            var c = f.Controls.Find((string)nameValues[i], true)[0];
            var v = nameValues[i + 1];
            if (c is CheckedListBox l)
                for (int k = 0; k < l.Items.Count; k++) l.SetItemChecked(k, ((string[])v).Contains(l.Items[k].ToString()));
            else if (c is NumericUpDown n) n.Value = Convert.ToDecimal(v);
            else if (c is CheckBox x) x.Checked = (bool)v;
            else if (c is RadioButton r) r.Checked = (bool)v;
            else if (c is ComboBox b && v is int index) b.SelectedIndex = index;
            else c.Text = (string)v;
        }
        ((Button)f.Controls.Find("btnOK", true)[0]).PerformClick();
    };

    /// <summary>Closes the dialog with this result (a message box's Yes or No).</summary>
    public static Action<Form> Reply(DialogResult result) => f => f.DialogResult = result;

    /// <summary>Mono's open or save dialog: the file name (several quoted) typed, then Open or Save.</summary>
    public static Action<Form> Files(params string[] files) => f =>
    {
        var all = f.Controls.Cast<Control>();
        all.OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = files.Length == 1 ? files[0] : string.Join(" ", files.Select(x => "\"" + x + "\""));
        all.OfType<Button>().First(b => b.Text == "Open" || b.Text == "Save").PerformClick();
    };

    /// <summary>The handle as the editor reads it.</summary>
    public static string H(this Entity e) => e.Handle.ToString();

    /// <summary>Appends the entity to the current space on the layer (made when missing).</summary>
    public static T Add<T>(T e, string layer = "0") where T : Entity
    {
        Active.CreateLayer(layer);
        e.Layer = layer;
        Active.AppendEntity(e);
        return e;
    }

    /// <summary>A polyline through the x, y pairs, on the layer.</summary>
    public static Polyline Pline(string layer, bool closed, params double[] xy)
    {
        var p = new Polyline { Closed = closed };
        for (int i = 0; i < xy.Length / 2; i++) p.AddVertexAt(i, new Point2d(xy[2 * i], xy[2 * i + 1]), 0, 0, 0);
        return Add(p, layer);
    }

    /// <summary>The current space's entities of type T, on the layer when one is given.</summary>
    public static List<T> All<T>(string layer = null) where T : Entity
    {
        var list = new List<T>();
        Active.Database.ForEach<T>(e => layer == null || e.Layer == layer, e => list.Add(e));
        return list;
    }

    /// <summary>A point as x,y with up to three decimals.</summary>
    public static string Xy(Point3d p) => $"{p.X:0.###},{p.Y:0.###}";
}
