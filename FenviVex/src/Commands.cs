/*
 * Provides CAD commands for terrain work: building a triangulated terrain and drawing its
 * contours, labelling contours, drawing cross-section profiles from a stored terrain or a DEM
 * file, exporting a drawn section to text, finding line crossings, sampling DEM heights at points,
 * grid nodes or lines, and turning 2D lines and points into 3D polylines. Most commands follow one
 * path. A layer-selector dialog comes first, then an editor selection filtered by entity type and
 * layer. The selection is converted to NetTopologySuite geometries, processed by TerrainPrepare or
 * a Terrain, and the results are appended to the drawing. The static terrain list is shared by
 * every instance and read by the dialogs and by DtmSection. Layer filters, base height and the
 * last DEM path persist in Settings between runs, and the selection helpers return null on cancel
 * so callers can stop.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using System.IO;
using System.Drawing;
using KtimaDGMLib;
using FenviVex.Properties;
using SydevexCadLoader.Attributes;
using Sydevex.Maps.Dwg;
using NetTopologySuite.Geometries;
using NetTopologySuite.Operation.Union;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;
using FenviVex.Forms;
using Sydevex.Maps;
using Sydevex.Maps.Extensions;
using FenviVex.Common;
using OpenMode = ZwSoft.ZwCAD.DatabaseServices.OpenMode;
using Polyline = ZwSoft.ZwCAD.DatabaseServices.Polyline;
using Entity = ZwSoft.ZwCAD.DatabaseServices.Entity;
using Line = ZwSoft.ZwCAD.DatabaseServices.Line;
using Application = ZwSoft.ZwCAD.ApplicationServices.Application;
using Color = ZwSoft.ZwCAD.Colors.Color;
using FenviVex.PrepareData;
using Dwg = Sydevex.Maps.Dwg;

namespace FenviVex
{
    [CadCommandContainer]
    public class Commands
    {
        /// <summary>
        /// Shared converter that Create3dBreaklines and RaportCoords use to turn geometries into 3D
        /// polylines and DBPoint entities.
        /// </summary>
        GeomToDwg geomToDwg = new GeomToDwg(new GeometryFactory());
        /// <summary>
        /// Static, so every Commands instance sees the same terrains; it is handed to both terrain
        /// dialogs, and DtmSection reads only its first entry.
        /// </summary>
        static List<Terrain> terrains = new List<Terrain>();
        public static int PointLimit = int.MaxValue;

        /// <summary>
        /// Shows the terrain dialog and, on OK, triangulates the dialog's current terrain, draws
        /// its contours, optionally draws the triangles, and stores the contour options.
        /// </summary>
        public void DTMS()
        {
            frmTerrain dtmDlg = new frmTerrain(terrains);

            if (dtmDlg.ShowDialog() == DialogResult.OK)
            {

                //make cdt
                dtmDlg.Current.MaxEdgeLength = 100;

                // A failed triangulation ends the command before contours are drawn and before the
                // options are saved.
                if (!dtmDlg.Current.CreateCDT())
                    return;

                // The message is flushed with UpdateScreen so it shows before the contour
                // computation starts.
                Dwg.Active.WriteMessage("\n Υπολογισμός ισοϋψών ...");

                Dwg.Active.Editor.UpdateScreen();

                //draw countours
                var od = dtmDlg.GetContourOptions();
                // Contours are drawn with the options read from the dialog; the same options
                // object is saved afterwards.
                dtmDlg.Current.DrawContours(od);
                WipeoutFrameOff();
                //draw triangulation
                if (dtmDlg.DrawTriangles)
                {
                    dtmDlg.Current.DrawTriangles();
                }

                // Options reach the settings only after a successful run, so a cancelled dialog or
                // failed triangulation leaves the stored values unchanged.
                od.SaveToSettings();
            }
        }

        /// <summary>
        /// Labels contours in one of two ways. With a current terrain in the dialog, it clears that
        /// terrain's labels and labels every polyline on its major contour layer, and on the minor
        /// layer when asked. Without one, it labels polylines the user selects, using the static
        /// LabelContour with empty strings.
        /// </summary>
        public void LabelContours()
        {
            frmContourLabels dlg = new frmContourLabels(terrains);

            if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                ContourLabelOptions op = dlg.GetContourLabelOptions();
                var distance = op.ScaledLabelDist;
                var height = op.ScaledLabelHeight;

                if (dlg.Current != null)
                {
                    dlg.Current.ClearContourLabels();
                    // Scans all polylines in the database and keeps those whose layer name equals
                    // the terrain's major contour layer exactly.
                    Dwg.Active.Database.ForEach<Polyline>(pline => pline.Layer == dlg.Current.MajorContourLayer,
                        pline =>
                        {
                            dlg.Current.LabelContour(pline, op);
                        }
                    );

                    if (dlg.LabelMinor)
                    {
                        Dwg.Active.Database.ForEach<Polyline>(pline => pline.Layer == dlg.Current.MinorContourLayer,
                        pline =>
                        {
                            dlg.Current.LabelContour(pline, op);
                        }
                    );
                    }
                }
                else
                {
                    using Transaction tr = Dwg.Active.Database.TransactionManager.StartTransaction();
                    var plines = new List<Polyline>();
                    // The filter here is LWPOLYLINE alone, so only lightweight polylines can be
                    // picked for labelling.
                    var ids = GetLines("Επιλέξτε τις polylines", "LWPOLYLINE");
                    // GetLines returns null when the layer dialog or the selection is cancelled.
                    if (ids != null)
                    {
                        // Objects are opened inside the transaction started just above; the type
                        // filter means each one casts to Polyline.
                        ids.ForEach(f => plines.Add(f.GetObject(OpenMode.ForRead) as Polyline));
                        plines.ForEach(x => Terrain.LabelContour(x, op, "", ""));
                    }
                    tr.Commit();
                }

                op.SaveToSettings();

            }

            // This version check and setting match WipeoutFrameOff, and they run whether or not
            // the dialog was accepted.
            if (Application.Version > new Version("18.2.0.0"))
            {
                Application.SetSystemVariable("WIPEOUTFRAME", 0);
            }
        }

        /// <summary>
        /// Draws one profile per selected line through the first stored terrain's triangulation,
        /// laid side by side from a picked point. It also projects optional points onto each
        /// profile and draws vertical markers where optional lines cross the section line.
        /// </summary>
        public void DtmSection()
        {
            // With no terrain built yet, nothing is drawn.
            if (!terrains.Any())
                return;

            List<LineString> lstrings = GetLineStrings("\nΕπιλέξτε τις γραμμές τομών:");
            if (lstrings == null || !lstrings.Any())
                return;

            // Both projection selections are optional; a cancelled selection gives null and that
            // projection is skipped below.
            List<LineString> lvisible = GetLineStrings("΄\nΕπιλέξτε τις γραμμές για προβολή:");
            List<NetTopologySuite.Geometries.Coordinate> pvisible = GetPoints("\nΕπιλέξτε τα σημεία για προβολή:");

            PromptPointResult ppr = Dwg.Active.Editor.GetPoint("\n Επιλέξτε το σημείο εισαγωγής:");
            if (ppr.Status == PromptStatus.Cancel)
                return;

            var pt = ppr.Value;

            // AllowNone lets Enter keep the stored base height shown in the prompt.
            var ppdr = new PromptDoubleOptions(string.Format("\n Υψόμετρο βάσης <{0}>:", Settings.Default.BaseHeight))
            {
                AllowNone = true
            };
            var pdr = Dwg.Active.Editor.GetDouble(ppdr);
            if (pdr.Status == PromptStatus.Cancel)
                return;

            // Only a typed value replaces the stored base height; Enter (status None) keeps it.
            if (pdr.Status == PromptStatus.OK)
            {
                Settings.Default.BaseHeight = pdr.Value;
            }

            Settings.Default.Save();

            // The base height is subtracted from elevations so it sits at the insertion point's Y.
            // For example, with base 100, a Z of 123.5 is drawn 23.5 above pt.Y.
            double yOffset = Settings.Default.BaseHeight;
            int ic = 0;
            //everything in a terrain
            var trn = terrains.FirstOrDefault();
            foreach (var item in lstrings)
            {
                var section = trn.CDT.GetSection(item);
                // The counter numbers the profiles 1, 2, … and is passed as the label text to
                // AppendAsProfile.
                ic++;
                AppendAsProfile(section, yOffset, pt, ic.ToString());

                //add visibility
                if (pvisible != null)
                {
                    // Each point is placed at its distance along the section plus pt.X, and at its
                    // height above base plus pt.Y. For example, with a point 40 along, Z 110, base
                    // 100 and pt (1000, 500), it is drawn at (1040, 510).
                    var pts = pvisible.Select(x => new NetTopologySuite.Geometries.CoordinateZ(GetXU(section, x) + pt.X, x.Z - yOffset + pt.Y, 0)).ToList();
                    var gtd = new GeomToDwg();
                    var points = pts.Select(x => gtd.GetDbPoint(new NetTopologySuite.Geometries.Point(x))).ToList();
                    Dwg.Active.AppendEntities(points);
                }

                if (lvisible != null)
                {
                    foreach (var linel in lvisible)
                    {
                        // The plan section line is intersected with each visibility line; when
                        // they do not cross, the result is empty and is skipped.
                        var geom = item.Intersection(linel);
                        if (geom.IsEmpty) continue;
                        for (int i = 0; i < geom.Coordinates.Length; i++)
                        {
                            // The distance along the section, as for the visible points above.
                            var gg = GetXU(item, geom.Coordinates[i]);

                            // A 100-unit vertical marker goes at the crossing's distance along the
                            // section, on the crossing line's layer, which GetLineStrings stored
                            // in UserData.
                            var ln = new Line(new Point3d(pt.X + gg, pt.Y, 0), new Point3d(pt.X + gg, pt.Y + 100, 0))
                            { Layer = linel.UserData.ToString() };
                            Dwg.Active.AppendEntity(ln);
                        }
                    }
                }

                // The next profile starts after this line's length plus a 10-unit gap. For
                // example, a 250-long line moves the origin 260 to the right.
                pt = new Point3d(pt.X + (item.Length + 10), pt.Y, 0);
            }
        }

        /// <summary>
        /// Reads a drawn section polyline, a base line and a name text. Each polyline vertex is
        /// written as "x;y" relative to the base line's start point into a text file named after
        /// the text, in a chosen folder.
        /// </summary>
        public void ExportSection()
        {
            //selection of section on design cad
            PromptEntityResult ppo = Dwg.Active.Editor.GetEntity("\n Επιλέξτε τη γραμμή τομής:");
            if (ppo.Status == PromptStatus.Cancel)
                return;
            PromptEntityResult psx = Dwg.Active.Editor.GetEntity("\n Επιλέξτε τη γραμμή βάσης:");
            if (psx.Status == PromptStatus.Cancel)
                return;

            PromptEntityResult pnm = Dwg.Active.Editor.GetEntity("\n Επιλέξτε το όνομα:");
            if (pnm.Status == PromptStatus.Cancel)
                return;

            // A fixed 600 is added to every exported y. For example, vertex (1250, 830) with base
            // start (1000, 800) is written as 250;630.
            double height = 600;

            var fbd = new FolderBrowserDialog()
            {
                Description = "Επιλέξτε τον φάκελο"
            };

            if (fbd.ShowDialog() == DialogResult.OK)
            {
                string folder = fbd.SelectedPath;
                using (Transaction tr = Dwg.Active.Database.TransactionManager.StartTransaction())
                {
                    // The three picks are cast directly, so they must be a Line, a DBText and a
                    // Polyline in that order or the cast throws.
                    Line hline = (Line)psx.ObjectId.GetObject(OpenMode.ForRead);
                    var posx = hline.StartPoint.X;
                    var posy = hline.StartPoint.Y;

                    DBText dtname = (DBText)pnm.ObjectId.GetObject(OpenMode.ForRead);

                    Polyline line = (Polyline)ppo.ObjectId.GetObject(OpenMode.ForRead);
                    // StreamWriter with a path creates the file or overwrites an existing one of
                    // the same name.
                    using (var sw = new StreamWriter(Path.Combine(folder, dtname.TextString + ".txt")))
                    {
                        for (int i = 0; i < line.NumberOfVertices; i++)
                        {
                            Point2d vert = line.GetPoint2dAt(i);
                            var xcoord = vert.X - posx;
                            var ycoord = vert.Y - posy + height;
                            // double.ToString uses the current culture, so the decimal separator
                            // follows the system locale, while fields are separated by ';'.
                            sw.WriteLine(xcoord.ToString() + ";" + ycoord.ToString());
                        }
                    }
                    tr.Commit();
                }
            }
        }

        /// <summary>
        /// Finds for intersection between 2D lines 
        /// and prints the coordinates of the intersection points
        /// </summary>
        public void CheckIntersections()
        {
            // The last layer filter is offered in the dialog and whatever the user picks is
            // written back to the settings.
            string lfilter = Settings.Default.LAYERBRKLINES2D;
            List<LineString> lstrings = GetLineStrings(ref lfilter, "Επιλέξτε τις lines, polylines");
            Settings.Default.LAYERBRKLINES2D = lfilter;
            if (lstrings == null || !lstrings.Any())
                return;

            var prepare = new TerrainPrepare();
            // Crossing points found by TerrainPrepare are drawn as points on the current layer,
            // since no layer is passed.
            var intersections = prepare.GetIntersections(lstrings);
            RaportCoords(intersections);
        }

        /// <summary>
        /// Runs the shared lines-and-points selection and draws whatever
        /// TerrainPrepare.GetPolyPointWithNoPoints returns.
        /// </summary>
        public void GetPolyPointWithNoPoints()
        {
            var prepare = new TerrainPrepare();
            SelectPolysPointsAndPerform(prepare.GetPolyPointWithNoPoints);
        }

        /// <summary>
        /// Same pipeline as above, with TerrainPrepare.GetPointsCloseToPoly as the operation.
        /// </summary>
        public void GetPointsCloseToPoly()
        {
            var prepare = new TerrainPrepare();
            SelectPolysPointsAndPerform(prepare.GetPointsCloseToPoly);
        }

        /// <summary>
        /// Gathers points and lines to sample, points to exclude, an output layer and a DEM path.
        /// It samples heights with TerrainPrepare and draws the results as points on the chosen 3D
        /// layer.
        /// </summary>
        public void SamplePoints()
        {
            string pfilter = Settings.Default.LAYERPOINTS2D;
            var ipoints = GetPoints(ref pfilter, "Επιλέξτε τα σημεία στα οποία θέλετε να λάβετε υψόμετρα");
            Settings.Default.LAYERPOINTS2D = pfilter;

            string lfilter = Settings.Default.LAYERBRKLINES2D;
            var ilinestrings = GetLineStrings(ref lfilter,
                           "Επιλέξτε τις γραμμές στις οποίες θέλετε να λάβετε υψόμετρα");
            Settings.Default.LAYERBRKLINES2D = lfilter;

            // The command continues if at least one of the point or line selections was not
            // cancelled.
            if (ipoints == null && ilinestrings == null)
                return;

            string pfilt2d = Settings.Default.LAYERPOINTSNOHEIGHT;
            var nopoints = GetPoints(ref pfilt2d,
                           "Επιλέξτε τα σημεία των γραμμών που θα εξαιρεθούν από τη λήψη υψομέτρου");
            Settings.Default.LAYERPOINTSNOHEIGHT = pfilt2d;

            // MultiSelect is off, so exactly one output layer is chosen.
            var dlgs = new frmLayerSelector(Settings.Default.LAYERPOINTS3D) { Text = "Layer Δημιουργίας 3d points", MultiSelect = false };
            if (dlgs.ShowDialog() == DialogResult.Cancel)
                return;
            Settings.Default.LAYERPOINTS3D = dlgs.SelectedLayers;
            // Layer choices are saved before the DEM prompt, so they persist even if that prompt
            // is cancelled.
            Settings.Default.Save();


            var prepare = new TerrainPrepare();

            var dem = SelectDTM();
            if (dem == null)
                return;

            var result = prepare.SamplePoints(ipoints, ilinestrings, nopoints, dem);
            RaportCoords(result, Settings.Default.LAYERPOINTS3D);

            // The DEM used is remembered so the next DEM prompt offers it on Enter.
            Settings.Default.lastDem = dem;
            Settings.Default.Save();
        }

        /// <summary>
        /// Samples the DEM at one picked point and prints its height in the command line.
        /// </summary>
        public void ShowHeight()
        {
            NetTopologySuite.Geometries.Coordinate nPnt = new NetTopologySuite.Geometries.Coordinate();
            string pfilter = Settings.Default.LAYERPOINTS2D;

            PromptPointResult pResPnt = Dwg.Active.Editor.GetPoint("\n Επιλέξτε τo σημείo στo οποίo θέλετε να λάβετε υψόμετρo");
            if (pResPnt.Status != PromptStatus.OK)
                return;

            nPnt = new NetTopologySuite.Geometries.Coordinate(pResPnt.Value.X, pResPnt.Value.Y);

            var prepare = new TerrainPrepare();

            var dem = SelectDTM();
            if (dem == null)
                return;

            if (nPnt.IsEmpty() == true || nPnt == null)
            {
                return;
            }

            var ilinestrings = new List<LineString>();
            var nopoints = new List<NetTopologySuite.Geometries.Coordinate>();
            var ipoints = new List<NetTopologySuite.Geometries.Coordinate>();
            ipoints.Add(nPnt);
            // Empty line and exclusion lists make the sampler work on the single picked point
            // alone.
            var result = prepare.SamplePoints(ipoints, ilinestrings, nopoints, dem);

            // The sampler is given one point and its first result is shown with three decimals. A
            // point off the DEM gives an empty result and no height.
            if (!result.Any())
                return;
            // F3 prints the height with three decimals.
            Dwg.Active.Editor.WriteMessage(string.Format("\n Το υψόμετρο στο σημείο που ζητήσατε ισούται με : {0:F3}", result.FirstOrDefault().Z));

            Settings.Default.lastDem = dem;
            Settings.Default.Save();
        }

        /// <summary>
        /// Picks a closed polyline and builds a grid of points at multiples of an integer step
        /// inside its bounding box. It keeps the points that fall in the polygon, samples the DEM
        /// at them and draws the results on the _SAMPLEPOINTS layer.
        /// </summary>
        public void GridSamplePoints()
        {
            //determine polyline of search
            PromptEntityOptions peo = new PromptEntityOptions("\nΕπιλέξτε την περιοχή αναζήτησης ");
            peo.SetRejectMessage("\nΗ οντότητα που επιλέξατε δεν είναι Polyline");
            // With exactMatch true, only entities of exactly the Polyline class can be picked.
            peo.AddAllowedClass(typeof(Polyline), true);
            PromptEntityResult per = Dwg.Active.Editor.GetEntity(peo);

            if (per.Status != PromptStatus.OK)
                return;

            using (Transaction tr = Dwg.Active.Database.TransactionManager.StartTransaction())
            {
                var pline = (Polyline)tr.GetObject(per.ObjectId, OpenMode.ForRead);

                // Returning here disposes the transaction without committing; the polyline was
                // only read.
                if (pline.Closed == false)
                {
                    Dwg.Active.Editor.WriteMessage("\n Η Polyline που επιλέξατε δεν είναι κλειστή!");
                    return;
                }

                // The polygon is built from the polyline's vertices through the KtimaDGM converter
                // and factory.
                var authPoly = KtimaDGM.Active.LowGeometryFactory.CreatePolygon(((LineString)KtimaDGM.Active.LowConverter.GetLineString(pline)).CoordinateSequence);

                double gridStep = Settings.Default.GridStep;

                var pnti = new List<NetTopologySuite.Geometries.Point>();

                var ppo = new PromptIntegerOptions(string.Format("\n Επιλέξτε την τιμή του βήματος του κανάβου <{0}>", Settings.Default.GridStep.ToString()));
                ppo.AllowNegative = false;
                ppo.AllowNone = true;
                // Zero and negative values are rejected, so the step is positive, which the
                // snapping divisions and loop increments below rely on.
                ppo.AllowZero = false;
                var pir = Dwg.Active.Editor.GetInteger(ppo);

                if (pir.Status == PromptStatus.OK)
                    gridStep = pir.Value;
                else if (pir.Status == PromptStatus.Cancel)
                {
                    return;
                }

                Envelope env = authPoly.EnvelopeInternal;
                // Bounds snap inward to multiples of the step. For example, with step 5, MinX
                // 1003.2 gives ceil(200.64)·5 = 1005 and MaxX 1047.9 gives floor(209.58)·5 = 1045,
                // so there are 9 columns.
                double xfirst = Math.Ceiling(env.MinX / gridStep) * gridStep;
                double xmax = Math.Floor(env.MaxX / gridStep) * gridStep;
                double yfirst = Math.Ceiling(env.MinY / gridStep) * gridStep;
                double ymax = Math.Floor(env.MaxY / gridStep) * gridStep;

                var x = xfirst;
                // For a positive step the lower-bound test always holds; the loop ends once x
                // passes xmax.
                while (x >= xfirst && x <= xmax)
                {
                    var y = yfirst;
                    while (y >= yfirst && y <= ymax)
                    {
                        var xy = new NetTopologySuite.Geometries.Point(x, y);
                        pnti.Add(xy);
                        y += gridStep;
                    }
                    x += gridStep;
                }

                // The grid points are merged into one geometry so a single intersection with the
                // polygon keeps those inside or on its boundary.
                var pntcol = pnti.Union();
                var res = authPoly.Intersection(pntcol);
                var pnts = new List<NetTopologySuite.Geometries.Coordinate>();

                // Each component of the intersection is a point, and its coordinate is collected
                // for sampling.
                for (int i = 0; i < res.NumGeometries; i++)
                {
                    var geom = res.GetGeometryN(i);
                    pnts.Add(geom.Coordinate);
                }

                var prepare = new TerrainPrepare();

                var dem = SelectDTM();
                if (dem == null)
                    return;

                const string layer = "_SAMPLEPOINTS";
                KtimaDGM.Active.CreateLayer(layer);


                var result = prepare.SamplePoints(pnts, new List<NetTopologySuite.Geometries.LineString>(), new List<NetTopologySuite.Geometries.Coordinate>(), dem);
                // The output layer is stored as the 3D points layer, so SamplePoints offers it
                // next time.
                Settings.Default.LAYERPOINTS3D = layer;
                RaportCoords(result, layer);

                Settings.Default.lastDem = dem;
                Settings.Default.Save();

                // The DEM prompt, sampling and drawing all run while this transaction is open; it
                // is committed at the end.
                tr.Commit();
            }

        }
        /// <summary>
        /// Δημιουργία από 2d σχήματα (πολυγραμμή / γραμμή) και απο 2d σημεία
        /// 3dpolylines! 
        /// </summary>
        public void Create3dBreaklines()
        {
            // Each selection's layer filter is saved only if that selection was not cancelled.
            string lfilter = Settings.Default.LAYERBRKLINES2D;
            var lines = GetLineStrings(ref lfilter, "Επιλέξτε τις lines, polylines");
            if (lines == null)
                return;
            Settings.Default.LAYERBRKLINES2D = lfilter;

            string pfilter = Settings.Default.LAYERPOINTS3D;
            var points = GetPoints(ref pfilter, "Επιλέξτε τα σημεία");
            if (points == null)
                return;
            Settings.Default.LAYERPOINTS3D = pfilter;

            var dlgs = new frmLayerSelector(Settings.Default.LAYERBRKLINES3D) { Text = "Layer Δημιουργίας 3d poly", MultiSelect = false };
            if (dlgs.ShowDialog() == DialogResult.Cancel)
                return;
            Settings.Default.LAYERBRKLINES3D = dlgs.SelectedLayers;

            var prepare = new TerrainPrepare();
            // TerrainPrepare builds 3D line strings from the 2D lines and the selected points.
            var ls = prepare.Get3dLineStrings(lines, points);

            Dwg.Active.Database.UsingModelSpace((tr, ms) =>
            {
                // The target layer is created inside the model-space callback before any polyline
                // is placed on it.
                Dwg.Active.CreateLayer(Settings.Default.LAYERBRKLINES3D);
                foreach (var item in ls.Where(x => !x.IsEmpty))
                {
                    var poly3d = geomToDwg.GetPolyline3d(item);
                    poly3d.Layer = Settings.Default.LAYERBRKLINES3D;
                    ms.AppendEntity(poly3d);
                    tr.AddNewlyCreatedDBObject(poly3d, true);
                }
            });
            // The count reported is of all returned line strings.
            Dwg.Active.Editor.WriteMessage($"\nΔημιουργήθηκαν {ls.Count} 3d polyline");
        }

        /// <summary>
        /// Draws profiles along selected lines by sampling a DEM file in an external GdalExternal
        /// process. The profiles are laid out from a picked point through AppendAsProfile, and the
        /// base height and DEM path are then stored.
        /// </summary>
        public void SampleSection()
        {
            List<LineString> lstrings = GetLineStrings(
                "\nΕπιλέξτε τις γραμμές στις οποίες θέλετε να δημιουργήσετε τομές");
            if (lstrings == null || lstrings.Count == 0)
                return;

            string dem;
            PromptResult pres = Dwg.Active.Editor.GetString(string.Format(
                "\nEnter για το τρέχον DEM, Esc για παράθυρο <{0}>:", Settings.Default.lastDem));
            // Esc at the text prompt means "choose a file": it opens the file dialog, and
            // cancelling that ends the command.
            if (pres.Status == PromptStatus.Cancel)
            {
                OpenFileDialog ofd = new OpenFileDialog { Filter = "*.tif|*.tif|*.grd|*.grd|*.asc|*.asc|*.img|*.img" };
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    dem = ofd.FileName;
                }
                else
                    return;
            }
            else if (pres.Status == PromptStatus.OK)
            {
                // Enter with no text reuses the last DEM; typed text is taken as the path.
                if (string.IsNullOrEmpty(pres.StringResult))
                {
                    dem = Settings.Default.lastDem;
                }
                else
                    dem = pres.StringResult;
            }
            else
                return;

            PromptPointResult ppr = Dwg.Active.Editor.GetPoint("\n Επιλέξτε το σημείο εισαγωγής:");
            if (ppr.Status == PromptStatus.Cancel)
                return;
            var pt = ppr.Value;

            var ppdr = new PromptDoubleOptions(string.Format("\n Υψόμετρο βάσης <{0}>:", Settings.Default.BaseHeight))
            {
                AllowNone = true
            };
            var pdr = Dwg.Active.Editor.GetDouble(ppdr);
            if (pdr.Status == PromptStatus.Cancel)
                return;

            // Enter keeps the stored base height; a typed value replaces it and is saved below.
            double yOffset = pdr.Status == PromptStatus.OK ? pdr.Value : Settings.Default.BaseHeight;

            var client = new ExternalProcessDriver.GeoProcessCommunicator();

            // If the external process is not found, nothing is drawn, but the base height and DEM
            // are still saved.
            if (client.TryLocateExternalProcess("GdalExternal", out string file))
            {
                var config = new ExternalProcessDriver.PConfigForSampleSection()
                {
                    LStrings = lstrings,
                    Filename = dem,
                    MethodName = "GetSampleSection",
                    ProcessFile = file
                };
                // The process returns one coordinate list per input line; each becomes a
                // LineString profile.
                var cls = client.TransmitToProcess<List<List<NetTopologySuite.Geometries.Coordinate>>>(config);
                var sections = cls.Select(x => new LineString(x.ToArray())).ToList();
                AppendAsProfile(sections, yOffset, pt);
            }

            Settings.Default.BaseHeight = yOffset;
            Settings.Default.lastDem = dem;
            Settings.Default.Save();
        }


        #region Utilities
        /// <summary>
        /// Returns a DEM path or null. Esc opens a file dialog, and the chosen file is returned or
        /// null if it is cancelled. Enter returns the last DEM, typed text is returned as is, and
        /// any other prompt status gives null. Callers stop on null.
        /// </summary>
        private string SelectDTM()
        {
            string dem = "";
            PromptResult pres = Dwg.Active.Editor.GetString(string.Format("\nEnter για το τρέχον DEM, Esc για παράθυρο <{0}>:", Settings.Default.lastDem));
            if (pres.Status == PromptStatus.Cancel)
            {
                OpenFileDialog ofd = new OpenFileDialog { Filter = "*.tif|*.tif|*.grd|*.grd|*.asc|*.asc|*.img|*.img" };
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    dem = ofd.FileName;
                }
                else
                    dem = null;
            }
            else if (pres.Status == PromptStatus.OK)
            {
                if (string.IsNullOrEmpty(pres.StringResult))
                    dem = Settings.Default.lastDem;
                else
                    dem = pres.StringResult;
            }
            else
                dem = null;
            return dem;
        }

        /// <summary>
        /// Lays several profiles out left to right with a 5-unit gap and numbers them from 1. For
        /// example, lengths 120 and 80 from X 0 are placed at 0 and 125.
        /// </summary>
        private void AppendAsProfile(IEnumerable<NetTopologySuite.Geometries.LineString> sections,
             double yoffset, Point3d insertionPoint)
        {
            int ic = 0;
            double xstart = 0;
            foreach (var section in sections)
            {
                var id = (++ic).ToString();
                var pos = new Point3d(insertionPoint.X + xstart, insertionPoint.Y, 0);
                var length = section.Length;
                xstart += length + 5;
                AppendAsProfile(section, yoffset, pos, id);
            }
        }

        /// <summary>
        /// Draws each profile part from GetProfile, shifted to the insertion point and lowered by
        /// the base height. It then draws a horizontal axis as long as the plan section and a
        /// vertical axis up to the highest drawn Y. When an id is given, it writes that id at the
        /// insertion point and at the section's start in plan.
        /// </summary>
        private void AppendAsProfile(LineString section,
                double yoffset, Point3d insertionPoint, string id = "")
        {
            var geom = new GeomToDwg();
            double max = 0;
            foreach (var item in section.GetProfile())
            {
                max = 0;
                for (int i = 0; i < item.NumPoints; i++)
                {
                    var x = item.Coordinates[i].X + insertionPoint.X;
                    // For example, profile point (30, 112) with insertion (1000, 500) and base 100
                    // becomes (1030, 512).
                    var y = item.Coordinates[i].Y + insertionPoint.Y - yoffset;

                    // y already includes insertionPoint.Y, so max is an absolute drawing Y, which
                    // is what the vertical axis end point uses.
                    max = max < y ? y : max;
                    // Setting CoordinateValue overwrites the coordinate in place, so the profile
                    // item itself is moved before it is converted to a polyline.
                    item.Coordinates[i].CoordinateValue = new NetTopologySuite.Geometries.Coordinate(x, y);
                }
                Dwg.Active.AppendEntity(geom.GetPolyline(item));
            }
            Dwg.Active.AppendEntity(new Line(insertionPoint,
                       new Point3d(insertionPoint.X + section.Length, insertionPoint.Y, 0)));
            Dwg.Active.AppendEntity(new Line(insertionPoint, new Point3d(insertionPoint.X, max, 0)));

            // Without an id, only the profile and the axes are drawn.
            if (string.IsNullOrEmpty(id))
                return;

            Dwg.Active.AppendEntity(new DBText()
            {
                Position = insertionPoint,
                TextString = id,
                Height = 10
            });
            // A second label at the plan start of the section ties the plan line to its numbered
            // profile.
            Dwg.Active.AppendEntity(new DBText()
            {
                Position = new Point3d(section.Coordinates[0].X, section.Coordinates[0].Y, 0),
                TextString = id,
                Height = 10
            });
        }
        
     
        /// <summary>
        /// Draws each coordinate as a DBPoint in model space, on the given layer (created first) or
        /// the current one, and reports the count. A null list draws nothing and prints no message.
        /// </summary>
        private void RaportCoords(List<NetTopologySuite.Geometries.Coordinate> ints, string layer = "")
        {
            if (ints == null)
                return;
            if (!string.IsNullOrEmpty(layer))
            {
                Dwg.Active.CreateLayer(layer);
            }

            Dwg.Active.Database.UsingModelSpace((tr, ms) =>
            {
                foreach (var item in ints)
                {
                    var pnt = geomToDwg.GetDbPoint(new NetTopologySuite.Geometries.Point(item));
                    if (!string.IsNullOrEmpty(layer))
                        pnt.Layer = layer;

                    ms.AppendEntity(pnt);
                    tr.AddNewlyCreatedDBObject(pnt, true);
                }
            });
            Dwg.Active.Editor.WriteMessage($"\nΣημειώθηκαν {ints.Count} σημεία");
        }

        /// <summary>
        /// Shared pipeline: the user selects lines, then points, and their filters are saved. The
        /// given operation runs on them and its coordinates are drawn on the current layer.
        /// Cancelling either selection stops before the later steps.
        /// </summary>
        private void SelectPolysPointsAndPerform(Func<List<LineString>, List<NetTopologySuite.Geometries.Coordinate>, List<NetTopologySuite.Geometries.Coordinate>> func)
        {
            string lfilter = Settings.Default.LAYERBRKLINES2D;
            var lines = GetLineStrings(ref lfilter, "Επιλέξτε τις lines, polylines");
            if (lines == null)
                return;
            Settings.Default.LAYERBRKLINES2D = lfilter;


            string pfilter = Settings.Default.LAYERPOINTS3D;
            var points = GetPoints(ref pfilter, "Επιλέξτε τα σημεία");
            if (points == null)
                return;
            Settings.Default.LAYERPOINTS3D = pfilter;

            Settings.Default.Save();

            var ints = func(lines, points);
            RaportCoords(ints);
        }
        /// <summary>
        /// Starts with no layer filter, and the layers chosen in the dialog are not kept.
        /// </summary>
        private static List<NetTopologySuite.Geometries.Coordinate> GetPoints(string message = "Επιλέξτε τα σημεία")
        {
            string players = "";
            return GetPoints(ref players, message);
        }
        /// <summary>
        /// Shows the layer dialog, then selects points and block insertions on the chosen layers
        /// and returns their positions. It returns null if the dialog or the selection is
        /// cancelled, and an empty list for other non-OK selection results.
        /// </summary>
        private static List<NetTopologySuite.Geometries.Coordinate> GetPoints(ref string layers, string message = "Επιλέξτε τα σημεία")
        {

            PromptSelectionOptions pso = new PromptSelectionOptions { MessageForAdding = message };

            var dlgs = new frmLayerSelector(layers) { Text = message };
            if (dlgs.ShowDialog() == DialogResult.Cancel)
                return null;
            layers = dlgs.SelectedLayers;

            var pvalues = new List<TypedValue>
            {
                new TypedValue((int)DxfCode.Start, "INSERT,POINT")
            };
            // With no layer chosen the selection is limited by type alone, so points on any layer
            // qualify.
            if (!string.IsNullOrEmpty(layers))
            {
                pvalues.Add(new TypedValue((int)DxfCode.LayerName, layers));
            }

            SelectionFilter spf = new SelectionFilter(pvalues.ToArray());

            PromptSelectionResult res = Dwg.Active.Editor.GetSelection(pso, spf);

            var dtr = new Sydevex.Maps.Dwg.DwgToGeom();
            var points = new List<NetTopologySuite.Geometries.Coordinate>();
            if (res.Status == PromptStatus.OK)
            {
                using (Transaction Tm = Dwg.Active.Database.TransactionManager.StartTransaction())
                {
                    foreach (ObjectId objId in res.Value.GetObjectIds())
                    {
                        NetTopologySuite.Geometries.Coordinate coord = null;
                        // The type filter admits only points and block references, so anything
                        // that is not an AcDbPoint is read as a block and its insertion point is
                        // used.
                        if (objId.ObjectClass.Name == "AcDbPoint")
                        {
                            coord = dtr.GetCoordinate((objId.OpenAs<DBPoint>()).Position);
                        }
                        else
                            coord = dtr.GetCoordinate((objId.OpenAs<BlockReference>()).Position);

                        points.Add(coord);
                    }
                    Tm.Commit();
                }
            }
            else if (res.Status == PromptStatus.Cancel)
            {
                return null;
            }
            return points;
        }

        /// <summary>
        /// The transaction is opened before GetLines, so the layer dialog and selection run inside
        /// it, and returning null disposes it uncommitted. Each curve is converted to a LineString
        /// whose UserData holds the entity's layer name.
        /// </summary>
        private static List<LineString> GetLineStrings(ref string layers, string message = "Επιλέξτε τις lines, polylines")
        {
            var dtr = new DwgToGeom();
            var lstrings = new List<LineString>();
            using (Transaction Tm = Dwg.Active.Database.TransactionManager.StartTransaction())
            {
                var lines = GetLines(ref layers, message);
                if (lines == null)
                    return null;

                foreach (ObjectId item in lines)
                {
                    // The default filter admits only LINE, LWPOLYLINE and POLYLINE entities, all
                    // of which are Curves.
                    var el = (item.GetObject(OpenMode.ForRead) as Curve);
                    var l2 = (LineString)dtr.GetLineString(el);
                    l2.UserData = el.Layer;
                    lstrings.Add(l2);
                }
                Tm.Commit();
            }
            return lstrings;
        }
        /// <summary>
        /// Starts with no layer filter and discards the layers picked in the dialog.
        /// </summary>
        private static List<LineString> GetLineStrings(string message = "Επιλέξτε τις lines, polylines")
        {
            string layers = "";
            return GetLineStrings(ref layers, message);
        }


        /// <summary>
        /// Returns the object ids matching a comma-separated DXF type filter on the layers picked
        /// in the dialog. It returns null on a cancelled dialog or selection and an empty list for
        /// other non-OK results. Objects are not opened here; callers open them in their own
        /// transaction.
        /// </summary>
        private static List<ObjectId> GetLines(ref string layers, string message = "Επιλέξτε τις lines, polylines", string filter = "LWPOLYLINE,POLYLINE,LINE")
        {
            PromptSelectionOptions pso = new PromptSelectionOptions { MessageForAdding = "\n" + message };

            var dlgs = new frmLayerSelector(layers) { Text = message };
            if (dlgs.ShowDialog() == DialogResult.Cancel)
                return null;
            layers = dlgs.SelectedLayers;

            var opts = new List<TypedValue>
            {
                new TypedValue((int)DxfCode.Start, filter)
            };
            if (!string.IsNullOrEmpty(layers))
            {
                opts.Add(new TypedValue((int)DxfCode.LayerName, layers));
            }
            SelectionFilter spf = new SelectionFilter(opts.ToArray());
            PromptSelectionResult res = Dwg.Active.Editor.GetSelection(pso, spf);

            var edids = new List<ObjectId>();
            if (res.Status == PromptStatus.OK)
            {
                using (Transaction Tm = Dwg.Active.Database.TransactionManager.StartTransaction())
                {
                    edids = res.Value.GetObjectIds().ToList();
                    Tm.Commit();
                }
            }
            else if (res.Status == PromptStatus.Cancel)
            {
                return null;
            }
            return edids;
        }

        /// <summary>
        /// Same as above with no initial layer filter; the chosen layers are not returned.
        /// </summary>
        private static List<ObjectId> GetLines(string message = "Επιλέξτε τις lines, polylines", string filter = "LWPOLYLINE,POLYLINE,LINE")
        {
            string layers = "";
            return GetLines(ref layers, message, filter);
        }

        /// <summary>
        /// Returns the distance from the line's start to the point's nearest location on it. For
        /// example, for line (0,0)–(100,0) and point (40,7), the location falls at fraction 0.4 of
        /// the segment, giving 40.
        /// </summary>
        private double GetXU(LineString linearGeometry, NetTopologySuite.Geometries.Coordinate pt)
        {
            //ST_LineLocatePoint
            var ll = NetTopologySuite.LinearReferencing.LocationIndexOfPoint.IndexOf(linearGeometry, pt);
            return NetTopologySuite.LinearReferencing.LengthLocationMap.GetLength(linearGeometry, ll);
        }

        private static void WipeoutFrameOff()
        {
            if (Application.Version > new Version("18.2.0.0"))
            {
                Application.SetSystemVariable("WIPEOUTFRAME", 0);
            }
        }
        #endregion
    }
}
