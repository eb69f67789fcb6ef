// Stands in for the maker's ExternalProcessDriver configurations: what is sent to an external process.
using System.Collections.Generic;
using NetTopologySuite.Geometries;
using Newtonsoft.Json;

namespace ExternalProcessDriver
{
    public class PConfig
    {
        [JsonIgnore]
        public string ProcessFile { get; set; }
        public string MethodName { get; set; }
    }

    public class PConfigWithFile : PConfig
    {
        public string Filename { get; set; }
    }

    public class PConfigForSampleSection : PConfigWithFile
    {
        public List<LineString> LStrings { get; set; }
    }

    public class PConfigForSamplePoints : PConfigForSampleSection
    {
        public List<Coordinate> Points { get; set; }
        public List<Coordinate> ExcludePoints { get; set; }
    }
}
