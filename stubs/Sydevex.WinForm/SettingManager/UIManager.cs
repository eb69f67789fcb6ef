// Stand-in for the maker's Sydevex.WinForm.SettingManager: keeps a form's size, place and grid column widths as one string.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace Sydevex.WinForm.SettingManager
{
    public static class UIManager
    {
        // "left;top;width;height|grid:w,w,...|grid:w,..."
        public static string GetUserSettings(Form form, params DataGridView[] grids)
        {
            var b = form.WindowState == FormWindowState.Normal ? form.Bounds : form.RestoreBounds;
            var parts = new List<string> { string.Join(";", b.Left, b.Top, b.Width, b.Height) };
            foreach (var g in grids == null || grids.Length == 0 ? Grids(form) : grids)
                parts.Add(g.Name + ":" + string.Join(",", g.Columns.Cast<DataGridViewColumn>().Select(c => c.Width)));
            return string.Join("|", parts);
        }

        public static void SetUserSettings(Form form, string settings)
        {
            if (string.IsNullOrEmpty(settings)) return;
            var parts = settings.Split('|');
            var v = parts[0].Split(';').Select(s => int.Parse(s, CultureInfo.InvariantCulture)).ToArray();
            form.StartPosition = FormStartPosition.Manual;
            form.Bounds = new Rectangle(v[0], v[1], v[2], v[3]);
            var grids = Grids(form).ToDictionary(g => g.Name);
            foreach (var p in parts.Skip(1))
            {
                var i = p.LastIndexOf(':');
                if (!grids.TryGetValue(p.Substring(0, i), out var g)) continue;
                var w = p.Substring(i + 1).Split(',');
                for (int c = 0; c < w.Length && c < g.Columns.Count; c++) g.Columns[c].Width = int.Parse(w[c], CultureInfo.InvariantCulture);
            }
        }

        static IEnumerable<DataGridView> Grids(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                if (c is DataGridView g) yield return g;
                foreach (var s in Grids(c)) yield return s;
            }
        }
    }
}
