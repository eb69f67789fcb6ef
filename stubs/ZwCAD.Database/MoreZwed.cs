// Part of the plain stand-in for ZwCAD's .NET API: objects that enumerate what they own are still written to the drawing file as objects.
using Newtonsoft.Json;

namespace ZwSoft.ZwCAD.DatabaseServices
{
    [JsonObject] public partial class BlockTableRecord { }
    [JsonObject] public partial class DBDictionary { }
    [JsonObject] public partial class Polyline3d { }
}
