// Stands in for the maker's ExternalProcessDriver: runs an external process beside this assembly,
// sends it the configuration as one JSON line on stdin and reads its JSON answer from stdout.
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using NetTopologySuite.Geometries;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ExternalProcessDriver
{
    public class GeoProcessCommunicator
    {
        public bool TryLocateExternalProcess(string name, out string file)
        {
            var dir = Path.GetDirectoryName(typeof(GeoProcessCommunicator).Assembly.Location);
            file = Path.Combine(dir, name + ".exe");
            return File.Exists(file);
        }

        public T TransmitToProcess<T>(PConfig config)
        {
            var settings = new JsonSerializerSettings { StringEscapeHandling = StringEscapeHandling.EscapeNonAscii };
            settings.Converters.Add(new GeometryConverter());
            var psi = new ProcessStartInfo(config.ProcessFile)
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (var p = Process.Start(psi))
            {
                var output = p.StandardOutput.ReadToEndAsync();
                var error = p.StandardError.ReadToEndAsync();
                using (var w = new StreamWriter(p.StandardInput.BaseStream, new UTF8Encoding(false)))
                    w.WriteLine(JsonConvert.SerializeObject(config, settings));
                p.WaitForExit();
                if (p.ExitCode != 0)
                    throw new Exception(config.MethodName + ": " + error.Result.Trim());
                return JsonConvert.DeserializeObject<T>(output.Result, settings);
            }
        }

        // Coordinates travel as [x, y] out and [x, y, z] back; a line as its coordinates.
        private class GeometryConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => typeof(Coordinate).IsAssignableFrom(t) || typeof(LineString).IsAssignableFrom(t);

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                if (value is LineString ls)
                    serializer.Serialize(writer, ls.Coordinates);
                else if (value is Coordinate c)
                    serializer.Serialize(writer, new[] { c.X, c.Y });
            }

            public override object ReadJson(JsonReader reader, Type t, object existing, JsonSerializer serializer)
            {
                var a = JArray.Load(reader);
                return new CoordinateZ((double)a[0], (double)a[1], a.Count > 2 ? (double)a[2] : double.NaN);
            }
        }
    }
}
