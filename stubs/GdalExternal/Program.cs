// Stands in for the maker's GdalExternal process, over Debian's GDAL tools (gdalinfo, gdallocationinfo).
// Reads one JSON request {MethodName, Filename, Points, ExcludePoints, LStrings} from stdin
// (coordinates as [x, y]) and writes the JSON answer to stdout; an error goes to stderr with exit code 1.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace GdalExternal
{
    static class Program
    {
        static int Main(string[] args)
        {
            try
            {
                var request = JObject.Parse(Console.In.ReadToEnd());
                var file = (string)request["Filename"];
                if (Path.DirectorySeparatorChar == '/')
                    file = file.Replace('\\', '/');
                object result;
                switch ((string)request["MethodName"])
                {
                    case "GetSamplePoints": result = GetSamplePoints(file, request); break;
                    case "GetSampleSection": result = GetSampleSection(file, request); break;
                    case "GetImageGeoTransform": result = GetImageGeoTransform(file); break;
                    default: throw new ArgumentException("Unknown method " + request["MethodName"]);
                }
                Console.Out.Write(JsonConvert.SerializeObject(result));
                return 0;
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex.Message);
                return 1;
            }
        }

        // [x, y, z] of the points and of the lines' vertices (except the excluded ones) where the DEM has a value.
        static List<double[]> GetSamplePoints(string file, JObject request)
        {
            var exclude = Coords(request["ExcludePoints"]);
            var points = Coords(request["Points"]);
            foreach (var line in request["LStrings"] ?? new JArray())
                points.AddRange(Coords(line).Where(c => !exclude.Any(e => Math.Abs(e[0] - c[0]) < 1e-6 && Math.Abs(e[1] - c[1]) < 1e-6)));
            var heights = Sample(file, points);
            return points.Select((c, i) => new[] { c[0], c[1], heights[i] }).Where(c => !double.IsNaN(c[2])).ToList();
        }

        // Each line as [x, y, z] at its vertices and every pixel size between them; z is NaN off the DEM.
        static List<List<double[]>> GetSampleSection(string file, JObject request)
        {
            var gt = (JArray)Info(file)["geoTransform"];
            double step = Math.Min(Math.Abs((double)gt[1]), Math.Abs((double)gt[5]));
            var sections = new List<List<double[]>>();
            foreach (var line in request["LStrings"] ?? new JArray())
            {
                var v = Coords(line);
                var pts = new List<double[]>();
                for (int i = 0; i < v.Count; i++)
                {
                    pts.Add(v[i]);
                    if (i == v.Count - 1)
                        break;
                    double dx = v[i + 1][0] - v[i][0], dy = v[i + 1][1] - v[i][1];
                    int n = (int)Math.Ceiling(Math.Sqrt(dx * dx + dy * dy) / step);
                    for (int k = 1; k < n; k++)
                        pts.Add(new[] { v[i][0] + dx * k / n, v[i][1] + dy * k / n });
                }
                var heights = Sample(file, pts);
                sections.Add(pts.Select((c, i) => new[] { c[0], c[1], heights[i] }).ToList());
            }
            return sections;
        }

        // The image's extent as minX, maxX, minY, maxY, then its six geotransform values; empty when it has none.
        static double[] GetImageGeoTransform(string file)
        {
            var info = Info(file);
            if (info["geoTransform"] == null)
                return new double[0];
            var gt = info["geoTransform"].Select(t => (double)t).ToArray();
            double w = (double)info["size"][0], h = (double)info["size"][1];
            var xs = new[] { gt[0], gt[0] + w * gt[1], gt[0] + h * gt[2], gt[0] + w * gt[1] + h * gt[2] };
            var ys = new[] { gt[3], gt[3] + w * gt[4], gt[3] + h * gt[5], gt[3] + w * gt[4] + h * gt[5] };
            return new[] { xs.Min(), xs.Max(), ys.Min(), ys.Max() }.Concat(gt).ToArray();
        }

        static List<double[]> Coords(JToken token) =>
            token == null || token.Type == JTokenType.Null ? new List<double[]>() : token.Select(c => c.Select(t => (double)t).ToArray()).ToList();

        static JObject Info(string file) => JObject.Parse(Run("gdalinfo", "-json \"" + file + "\"", ""));

        // The first band's value at each point (nearest cell); NaN outside the raster or on its no-data value.
        static double[] Sample(string file, List<double[]> points)
        {
            var band = Info(file)["bands"]?[0];
            double nodata = band?["noDataValue"] != null && band["noDataValue"].Type != JTokenType.String ? (double)band["noDataValue"] : double.NaN;
            var input = string.Concat(points.Select(c => c[0].ToString("R", CultureInfo.InvariantCulture) + " " + c[1].ToString("R", CultureInfo.InvariantCulture) + "\n"));
            var lines = Run("gdallocationinfo", "-valonly -geoloc \"" + file + "\"", input).Split('\n');
            var result = new double[points.Count];
            for (int i = 0; i < points.Count; i++)
                result[i] = i < lines.Length && double.TryParse(lines[i], NumberStyles.Float, CultureInfo.InvariantCulture, out var z) && z != nodata ? z : double.NaN;
            return result;
        }

        static string Run(string tool, string arguments, string input)
        {
            var psi = new ProcessStartInfo(tool, arguments)
            {
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (var p = Process.Start(psi))
            {
                var output = p.StandardOutput.ReadToEndAsync();
                var error = p.StandardError.ReadToEndAsync();
                p.StandardInput.Write(input);
                p.StandardInput.Close();
                p.WaitForExit();
                if (p.ExitCode != 0)
                    throw new Exception(tool + ": " + error.Result.Trim());
                return output.Result;
            }
        }
    }
}
