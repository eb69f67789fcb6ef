// Shared test helpers: the active drawing, editor input and answers to modal dialogs.
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ZwSoft.ZwCAD.ApplicationServices;
using Application = ZwSoft.ZwCAD.ApplicationServices.Application;

static class Cad
{
    /// <summary>A new drawing (layer 0, model space, one layout) as the active document.</summary>
    public static Document NewDrawing() => Application.DocumentManager.Add("");

    /// <summary>A JSON drawing (path relative to the test project's folder, or absolute) as the active document.</summary>
    public static Document Open(string file) => Application.DocumentManager.Open(Path.Combine(Path.GetDirectoryName(typeof(Cad).Assembly.Location), "..", file));

    /// <summary>The editor's answers, one line per prompt; after the last one, input ends (ESC).</summary>
    public static void Input(params string[] lines) => Console.SetIn(new StringReader(string.Join("\n", lines) + "\n"));

    /// <summary>Call before the command: once a form of type T opens, answer fills it and clicks its button.</summary>
    public static void Answer<T>(Action<T> answer) where T : Form => Answer(f => f as T, answer);

    /// <summary>The same for a form found by its title (a MessageBox, a file dialog).</summary>
    public static void Answer(string title, Action<Form> answer) => Answer(f => f.Text == title ? f : null, answer);

    static void Answer<T>(Func<Form, T> find, Action<T> answer) where T : Form
    {
        var timer = new Timer { Interval = 200 };
        timer.Tick += (s, e) =>
        {
            var form = System.Windows.Forms.Application.OpenForms.Cast<Form>().Select(find).FirstOrDefault(f => f != null && f.Visible);
            if (form == null) return;
            timer.Stop();
            answer(form);
        };
        timer.Start();
    }
}
