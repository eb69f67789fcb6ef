using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Sydevex.Maps.Dwg;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;

/// <summary>Answers the modal dialogs of one command in the order they open; draws test data.</summary>
static class Ui
{
    static Timer timer;
    public static string Message;

    public static void Answer(params Action<Form>[] answers)
    {
        Stop();
        var queue = new Queue<Action<Form>>(answers);
        var done = new HashSet<Form>();
        timer = new Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            var form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && !done.Contains(f));
            if (form == null) return;
            done.Add(form);
            // A dialog not foreseen is closed, so a failing test does not hang.
            if (queue.Count == 0) form.Close();
            else queue.Dequeue()(form);
        };
        timer.Start();
    }

    public static void Stop() => timer?.Stop();

    static T Get<T>(Form f, string name) where T : Control => (T)f.Controls.Find(name, true)[0];

    public static void Set(Form f, params object[] nameValues)
    {
        for (int i = 0; i < nameValues.Length; i += 2)
        {
            var c = f.Controls.Find((string)nameValues[i], true)[0];
            if (c is CheckedListBox clb)
                for (int k = 0; k < clb.Items.Count; k++) clb.SetItemChecked(k, ((string[])nameValues[i + 1]).Contains(clb.Items[k].ToString()));
            else if (c is CheckBox chk) chk.Checked = (bool)nameValues[i + 1];
            else if (c is ComboBox cmb && nameValues[i + 1] is int index) cmb.SelectedIndex = index;
            else c.Text = (string)nameValues[i + 1];
        }
    }

    public static Action<Form> Ok(params object[] nameValues) => f => { Set(f, nameValues); Get<Button>(f, "btnOK").PerformClick(); };

    public static Action<Form> Layers(params string[] names) => Ok("clbLayers", names);

    /// <summary>A terrain on the point and boundary layers, contours at 1 with majors at 5.</summary>
    public static Action<Form> Terrain(string points, string boundary = "", bool labels = false, bool triangles = false, string breaklines = "") =>
        Ok("cmbName", "T", "clbPoints", new[] { points }, "clbBreaklines", new[] { breaklines }, "clbBoundary", new[] { boundary },
           "chkFilterHeight", true, "txtMinHeight", "0", "txtMaxHeight", "3000", "txtIsodiastasi", "1", "txtIsoMajor", "5",
           "chkLabelContours", labels, "chkLabelMinor", false, "chkLabelsOver", false, "txtScale", "1:200", "txtLabelDist", "0.25",
           "txtLabelHeight", "0.003", "txtIsoNumDigits", "0", "chkDrawTriangles", triangles);

    /// <summary>Closes a message box, keeping its text.</summary>
    public static void CloseMessage(Form f)
    {
        Message = string.Join("|", f.GetType().GetFields(BindingFlags.NonPublic | BindingFlags.Instance)
            .Where(x => x.FieldType == typeof(string)).Select(x => x.GetValue(f)));
        f.Close();
    }

    public static string H(this Entity e) => e.Handle.ToString();

    public static T Add<T>(T e, string layer) where T : Entity
    {
        Active.CreateLayer(layer);
        e.Layer = layer;
        Active.AppendEntity(e);
        return e;
    }

    public static DBPoint Point(double x, double y, double z, string layer) => Add(new DBPoint(new Point3d(x, y, z)), layer);

    public static Polyline Pline(string layer, bool closed, params double[] xy)
    {
        var p = new Polyline { Closed = closed };
        for (int i = 0; i < xy.Length / 2; i++) p.AddVertexAt(i, new Point2d(xy[2 * i], xy[2 * i + 1]), 0, 0, 0);
        return Add(p, layer);
    }

    public static Line Line(string layer, double x1, double y1, double x2, double y2) => Add(new Line(new Point3d(x1, y1, 0), new Point3d(x2, y2, 0)), layer);

    /// <summary>5 x 5 points, 10 apart, on the plane z = 100 + x / 2 + y / 4.</summary>
    public static void Grid(string layer)
    {
        for (int x = 0; x <= 40; x += 10)
            for (int y = 0; y <= 40; y += 10) Point(x, y, 100 + x / 2.0 + y / 4.0, layer);
    }

    public static List<T> All<T>(string layer = null) where T : Entity
    {
        var list = new List<T>();
        Active.Database.ForEach<T>(e => layer == null || e.Layer == layer, e => list.Add(e));
        return list;
    }
}
