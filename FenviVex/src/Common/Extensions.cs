/*
 * Helpers for the active ZwCAD drawing that turn an ACI index string into a System.Drawing colour
 * and list the drawing's layer names in sorted order.
 */
using System.Collections.Generic;
using System.Linq;
using Sydevex.Maps.Dwg;
using ZwSoft.ZwCAD.DatabaseServices;
using Color = ZwSoft.ZwCAD.Colors.Color;
using ColorMethod = ZwSoft.ZwCAD.Colors.ColorMethod;

namespace FenviVex.Common
{
    public static class Extensions
    {
        /// <summary>
        /// The text is an ACI colour index; a text that is not one gives Color.Empty.
        /// </summary>
        public static System.Drawing.Color ToColor(this string aci)
        {
            // Text that does not parse as a short, or lies outside 0 to 256, such as "abc" or
            // "300", gives Color.Empty.
            if (!short.TryParse(aci, out short index) || index < 0 || index > 256)
                return System.Drawing.Color.Empty;
            return Color.FromColorIndex(ColorMethod.ByAci, index).ColorValue;
        }

        public static List<string> GetLayerNames()
        {
            var names = new List<string>();
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var lt = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
                // Each layer record is opened read-only within the one transaction.
                foreach (ObjectId id in lt)
                    names.Add(((LayerTableRecord)tr.GetObject(id, OpenMode.ForRead)).Name);
                tr.Commit();
            }
            // Names are sorted with the default culture-sensitive string comparer.
            return names.OrderBy(x => x).ToList();
        }
    }
}
