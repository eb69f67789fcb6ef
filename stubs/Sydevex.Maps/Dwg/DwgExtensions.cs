// Stands in for the maker's drawing extension methods: walking model space, opening objects.
using System;
using System.Linq;
using ZwSoft.ZwCAD.DatabaseServices;

namespace Sydevex.Maps.Dwg
{
    public static class DwgExtensions
    {
        /// <summary>
        /// Calls the action on every model space entity of type T that passes the filter, in one
        /// transaction; the entities are listed first, so the action may add or erase some.
        /// </summary>
        public static void ForEach<T>(this Database db, Func<T, bool> filter, Action<T> action) where T : Entity
        {
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(ModelSpaceId(tr, db), OpenMode.ForRead);
                foreach (var id in ms.Cast<ObjectId>().ToList())
                {
                    if (!id.IsErased && tr.GetObject(id, OpenMode.ForRead) is T t && filter(t))
                        action(t);
                }
                tr.Commit();
            }
        }

        public static void UsingModelSpace(this Database db, Action<Transaction, BlockTableRecord> action)
        {
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(ModelSpaceId(tr, db), OpenMode.ForWrite);
                action(tr, ms);
                tr.Commit();
            }
        }

        private static ObjectId ModelSpaceId(Transaction tr, Database db)
        {
            return ((BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead))[BlockTableRecord.ModelSpace];
        }

        public static T OpenAs<T>(this ObjectId id) where T : DBObject
        {
            return (T)id.GetObject(OpenMode.ForRead);
        }

        public static T ForWrite<T>(this T obj) where T : DBObject
        {
            if (!obj.IsWriteEnabled)
                obj.UpgradeOpen();
            return obj;
        }
    }
}
