// Stand-in for Sydevex.WinForm.Controls' points-file reader: a file chosen in a dialog, one point a line.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace Sydevex.WinForm.Controls
{
    public class TopographicPoint
    {
        public string Name { get; set; }
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public string Description { get; set; }
    }

    public static class TopographicPointReader
    {
        /// <summary>
        /// Reads "name X Y Z [description]" lines (comma, semicolon, tab or space separated, decimal
        /// point) from the chosen file; lines that do not parse are skipped. Null on cancel.
        /// </summary>
        public static List<TopographicPoint> GetDialog()
        {
            using var dialog = new OpenFileDialog { Filter = "Αρχεία σημείων|*.txt;*.csv;*.xyz|Όλα τα αρχεία|*.*", Title = "Αρχείο σημείων" };
            if (dialog.ShowDialog() != DialogResult.OK) return null;
            var points = new List<TopographicPoint>();
            foreach (string line in File.ReadAllLines(dialog.FileName))
            {
                string[] f = line.Split(new[] { ',', ';', '\t', ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (f.Length < 4 || !double.TryParse(f[1], NumberStyles.Float, CultureInfo.InvariantCulture, out double x)
                    || !double.TryParse(f[2], NumberStyles.Float, CultureInfo.InvariantCulture, out double y)
                    || !double.TryParse(f[3], NumberStyles.Float, CultureInfo.InvariantCulture, out double z)) continue;
                points.Add(new TopographicPoint { Name = f[0], X = x, Y = y, Z = z, Description = string.Join(" ", f, 4, f.Length - 4) });
            }
            return points;
        }
    }
}
