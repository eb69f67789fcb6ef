// Stand-in for Sydevex.Maps.Dwg.Active's document and zoom members.
using ZwSoft.ZwCAD.ApplicationServices;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;

namespace Sydevex.Maps.Dwg
{
    public static partial class Active
    {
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
