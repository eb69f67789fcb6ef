// Temporary: Active.Editor/Database until the fenvivex branch's Active is merged.
namespace Sydevex.Maps.Dwg
{
    public static partial class Active
    {
        public static ZwSoft.ZwCAD.EditorInput.Editor Editor => Document.Editor;
        public static ZwSoft.ZwCAD.DatabaseServices.Database Database => Document.Database;
    }
}
