// Stands in for the maker's Dwg.Active: the active drawing, its editor and small drawing helpers.
using System.Collections.Generic;
using ZwSoft.ZwCAD.ApplicationServices;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;
using ZwSoft.ZwCAD.Geometry;
using Color = ZwSoft.ZwCAD.Colors.Color;

namespace Sydevex.Maps.Dwg
{
    public static class Active
    {
        public static Database Database => Application.DocumentManager.MdiActiveDocument.Database;

        public static Editor Editor => Application.DocumentManager.MdiActiveDocument.Editor;

        public static void WriteMessage(string message)
        {
            Editor.WriteMessage(message);
        }

        /// <summary>
        /// Creates the layer when it is missing; an existing layer keeps its colour.
        /// </summary>
        public static ObjectId CreateLayer(string name, Color color = null)
        {
            using (var tr = Database.TransactionManager.StartTransaction())
            {
                var lt = (LayerTable)tr.GetObject(Database.LayerTableId, OpenMode.ForRead);
                if (lt.Has(name))
                {
                    tr.Commit();
                    return lt[name];
                }
                var ltr = new LayerTableRecord { Name = name };
                if (color != null)
                    ltr.Color = color;
                lt.UpgradeOpen();
                var id = lt.Add(ltr);
                tr.AddNewlyCreatedDBObject(ltr, true);
                tr.Commit();
                return id;
            }
        }

        /// <summary>
        /// Erases the model space entities on the layer, unlocking it first when asked.
        /// </summary>
        public static void ClearLayer(string name, bool unlock)
        {
            using (var tr = Database.TransactionManager.StartTransaction())
            {
                var lt = (LayerTable)tr.GetObject(Database.LayerTableId, OpenMode.ForRead);
                if (unlock && lt.Has(name))
                    ((LayerTableRecord)tr.GetObject(lt[name], OpenMode.ForWrite)).IsLocked = false;
                tr.Commit();
            }
            Database.ForEach<Entity>(e => e.Layer == name, e => e.ForWrite().Erase());
        }

        public static ObjectId AppendEntity(Entity entity)
        {
            var id = ObjectId.Null;
            Database.UsingModelSpace((tr, ms) =>
            {
                id = ms.AppendEntity(entity);
                tr.AddNewlyCreatedDBObject(entity, true);
            });
            return id;
        }

        public static void AppendEntities(IEnumerable<Entity> entities)
        {
            Database.UsingModelSpace((tr, ms) =>
            {
                foreach (var entity in entities)
                {
                    ms.AppendEntity(entity);
                    tr.AddNewlyCreatedDBObject(entity, true);
                }
            });
        }

        public static Document Document => Application.DocumentManager.MdiActiveDocument;

        /// <summary>
        /// Centres the view on the window and fits it in, keeping the view's proportions.
        /// </summary>
        public static void ZoomWindow(Point3d min, Point3d max)
        {
            using (ViewTableRecord view = Document.Editor.GetCurrentView())
            {
                double ratio = view.Width / view.Height;
                view.CenterPoint = new Point2d((min.X + max.X) / 2, (min.Y + max.Y) / 2);
                view.Width = System.Math.Max(max.X - min.X, (max.Y - min.Y) * ratio);
                view.Height = view.Width / ratio;
                Document.Editor.SetCurrentView(view);
            }
        }
    }
}
