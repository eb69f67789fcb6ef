/*
 * Builds a constrained Delaunay triangulation of a terrain from drawing entities on configured
 * layers, then writes triangle edges, contour polylines and contour labels back into model space.
 * CreateCDT must succeed before anything else runs. It gathers point and breakline vertices, forms
 * the initial triangulation, inserts breakline segments, then adds boundary rings both as segments
 * and as polygons. DrawTriangles, DrawContours and the clear helpers all read the shared CDT
 * field. Output layer names are derived from Name, and each layer's colour is an ACI index held as
 * a string.
 */
using FenviVex.Common;
using Sydevex.Maps.Dwg;
using Sydevex.Maps.Triangulate;
using Sydevex.Maps.Triangulate.QuadEdge;
using NetTopologySuite.Geometries;
using NetTopologySuite.Operation.Linemerge;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using ZwSoft.ZwCAD.Colors;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.Runtime;
using Color = ZwSoft.ZwCAD.Colors.Color;
using Vertex = Sydevex.Maps.Triangulate.QuadEdge.Vertex;
using Exception = System.Exception;

namespace FenviVex
{
    public class Terrain
    {
        /// <summary>
        /// The reader and writer share the static factory, whose precision model of 1000 rounds
        /// coordinates to a 0.001 grid, so 12.34567 becomes 12.346.
        /// </summary>
        DwgToGeom reader = new DwgToGeom(AppGeometryFactory);
        GeomToDwg writer = new GeomToDwg(AppGeometryFactory);
        private static GeometryFactory AppGeometryFactory = new GeometryFactory(new PrecisionModel(1000));
        /// <summary>
        /// Stays null until CreateCDT gets past its vertex checks; AddBreakLine, DrawTriangles and
        /// DrawContours all dereference it.
        /// </summary>
        public ConstrainedDelaunayTriangulator CDT;
        /// <summary>
        /// These strings are parsed with Convert.ToInt16 whenever a layer is created, so they must
        /// hold an integer ACI index such as "9".
        /// </summary>
        public string TriangleLayerColorString { get; set; } = "9";
        public string MajorContourLayerColorString { get; set; } = "2";
        public string MinorContourLayerColorString { get; set; } = "4";
        private const string triangleLayerConst = "TRIANGLES";
        private const string majorContourLayerConst = "CONTOUR_MAJOR";
        private const string minorContourLayerConst = "CONTOUR_MINOR";
        private const string majorContourLabelsLayerConst = "CONTOUR_MAJOR_ELEVATIONS";
        private const string minorContourLabelsLayerConst = "CONTOUR_MINOR_ELEVATIONS"; string name;
        /// <summary>
        /// breaklineLayers and boundaryLayers stay null until their setters run, and CreateCDT
        /// skips the breakline or boundary step while they are null.
        /// </summary>
        string[] pointLayers, breaklineLayers, boundaryLayers;
        /// <summary>
        /// Filled by CreateCDT, and only when breakline layers are set.
        /// </summary>
        public List<LineString> Breaklines;

        public Terrain(string name, string[] pointsLayer)
        {
            // Assigning through the property runs its setter, which already derives the five
            // output layer names; for example, name "A" gives "TRIANGLES_A" and "CONTOUR_MAJOR_A".
            this.Name = name;
            pointLayers = pointsLayer;
            MajorContourLayer = "CONTOUR_MAJOR_" + name;
            MinorContourLayer = "CONTOUR_MINOR_" + name;
            MajorContourLabelLayer = "CONTOUR_MAJOR_ELEVATIONS_" + name;
            MinorContourLabelLayer = "CONTOUR_MINOR_ELEVATIONS_" + name;
            TriangleLayer = "TRIANGLES_" + name;
        }

        /// <summary>
        /// Renaming moves future output and future clearing to the new layer names; entities
        /// already drawn on the old layers are left as they are.
        /// </summary>
        public string Name
        {
            get { return name; }
            set
            {
                name = value;
                MajorContourLayer = "CONTOUR_MAJOR_" + name;
                MinorContourLayer = "CONTOUR_MINOR_" + name;
                MajorContourLabelLayer = "CONTOUR_MAJOR_ELEVATIONS_" + name;
                MinorContourLabelLayer = "CONTOUR_MINOR_ELEVATIONS_" + name;
                TriangleLayer = "TRIANGLES_" + name;
            }
        }
        /// <summary>
        /// The value is split on commas without trimming, so "P1, P2" yields " P2", which matches
        /// no layer named "P2".
        /// </summary>
        public string PointLayers
        {
            get { return string.Join(",", pointLayers); }
            set { pointLayers = value.Split(','); }
        }
        public string BreakLineLayers
        {
            // Assigning any string, even an empty one, makes the array non-null, so CreateCDT then
            // runs its breakline step.
            get { if (breaklineLayers != null) return string.Join(",", breaklineLayers); else return string.Empty; }
            set { breaklineLayers = value.Split(','); }
        }
        public string BoundaryLayers
        {
            get { if (boundaryLayers != null) return string.Join(",", boundaryLayers); else return string.Empty; }
            set { boundaryLayers = value.Split(','); }
        }
        public string TriangleLayer { get; set; }
        public string MajorContourLayer { get; set; }
        public string MinorContourLayer { get; set; }
        public string MajorContourLabelLayer { get; set; }
        public string MinorContourLabelLayer { get; set; }
        /// <summary>
        /// Copied into the triangulator only when CreateCDT builds it, so a later change has no
        /// effect until CreateCDT runs again.
        /// </summary>
        public double MaxEdgeLength { get; set; } = 100;
        public System.Drawing.Color TriangleLayerColor { get { return TriangleLayerColorString.ToColor(); } }
        public System.Drawing.Color MajorContourLayerColor { get { return MajorContourLayerColorString.ToColor(); } }
        public System.Drawing.Color MinorContourLayerColor { get { return MinorContourLayerColorString.ToColor(); } }
        /// <summary>
        /// The inclusive range [MinHeight, MaxHeight] filters only vertices from point layers;
        /// breakline vertices are never height-filtered.
        /// </summary>
        public double MinHeight { get; set; }
        public double MaxHeight { get; set; } = 3e3;
        public bool FilterHeight { get; set; } = true;
        

        /// <summary>
        /// Reads every curve on the given layers and converts it to a line string; a curve that
        /// fails conversion is reported and skipped. LineMerger then joins pieces that share
        /// endpoints, so four separate lines forming a square merge into one closed chain of five
        /// coordinates. Each merged chain becomes a LinearRing, whose constructor rejects an open
        /// chain; that failure surfaces as the "not closed" exception that CreateCDT catches.
        /// </summary>
        private LinearRing[] GetRingFromCurves(string[] LayerNames)
        {
            List<LineString> TemporaryLines = new List<LineString>();
            Active.Database.ForEach<Curve>(
                c => LayerNames.Contains(c.Layer)
                , (curve => {
                    try { TemporaryLines.Add(GetLineStringFromCurve(curve)); }
                    catch (Exception e) { Active.WriteMessage(e.Message); }
                }));
            
            List<LinearRing> lines = new List<LinearRing>();
            // With no usable curves an empty array comes back; CreateCDT then adds no boundary
            // segments, and CreatePolygonsFromRings returns null for it.
            if (TemporaryLines.Count == 0) return lines.ToArray();
            LineMerger merger = new LineMerger();
            merger.Add(TemporaryLines);
            try
            {
                foreach (var merged in merger.GetMergedLineStrings())
                {
                    lines.Add(new LinearRing(merged.Coordinates));
                }
                return lines.ToArray();
            }
            catch
            {
                throw new Exception("Lines do not form a closed region!");
            }
        }

        /// <summary>
        /// Any conversion error is replaced by a generic message, which GetRingFromCurves writes to
        /// the command line before skipping the curve.
        /// </summary>
        private LineString GetLineStringFromCurve(Curve curve)
        {
            try
            {
                return reader.GetLineString(curve);
            }
            catch (Exception)
            {
                throw new Exception("Type not supported for an object!");
            }
        }

        private Polygon CreatePolygonFromRings(LinearRing[] rings)
        {
            if (rings.Length == 0) return null;
            LinearRing shell = rings.Aggregate((r1, r2) => r1.Area > r2.Area ? r1 : r2);
            List<LinearRing> holes = new List<LinearRing>();
            foreach (var hole in rings)
            {
                if (hole == shell) continue;
                holes.Add(hole);
            }
            return new Polygon(shell, holes.ToArray());
        }
        /// <summary>
        /// Groups rings into polygons. A ring becomes a hole of the first existing shell that
        /// contains it; otherwise it starts a new shell. Containment is tested against the bare
        /// shell, so with rings of area 100, 20 and 5 nested inside one another, both smaller rings
        /// become holes of the 100 ring. A ring lying outside every shell becomes its own polygon.
        /// </summary>
        private List<Polygon> CreatePolygonsFromRings(LinearRing[] rings)
        {
            if (rings.Length == 0) return null;
            Dictionary<LinearRing, List<LinearRing>> polys = new Dictionary<LinearRing, List<LinearRing>>();
            // Sorting by descending area makes every container come before the rings inside it;
            // otherwise a hole met first would be taken as a shell.
            rings = new List<LinearRing>(rings).OrderByDescending(r => new Polygon(r).Area).ToArray();
            foreach (var hole in rings)
            {
                bool added = false;
                foreach (var poly in polys.Keys)
                {
                    if (new Polygon(poly).Contains(hole))
                    {
                        polys[poly].Add(hole);
                        added = true;
                        break;
                    }
                }
                if (!added)
                    polys[hole] = new List<LinearRing>();
            }
            List<Polygon> result = new List<Polygon>();
            foreach (var poly in polys)
            {
                result.Add(new Polygon(poly.Key, poly.Value.ToArray()));
            }
            return result;
        }

        /// <summary>
        /// Collects 3D polylines, lightweight polylines and lines on the given layers; a null layer
        /// list gives an empty result. Unlike GetRingFromCurves, a conversion error is not caught
        /// here. CreateCDT calls this twice, once for vertices and once for segments, so the
        /// database is scanned twice.
        /// </summary>
        private IEnumerable<LineString> GetBreaklinesFromPoly3d(string[] LayerNames)
        {
            List<LineString> result = new List<LineString>();
            if (LayerNames == null) return result;
            Active.Database.ForEach<Polyline3d>(
                c => LayerNames.Contains(c.Layer)
                , (curve => {
                    result.Add(reader.GetLineString(curve));
                }));
            Active.Database.ForEach<Polyline>(
                c => LayerNames.Contains(c.Layer)
                , (curve => {
                    result.Add(reader.GetLineString(curve));
                }));
            Active.Database.ForEach<Line>(
                c => LayerNames.Contains(c.Layer)
                , (curve => {
                    result.Add(reader.GetLineString(curve));
                }));
            return result;
        }
        /// <summary>
        /// Every coordinate of every breakline becomes a vertex, so segment endpoints already exist
        /// in the initial triangulation before AddSegment runs.
        /// </summary>
        private IEnumerable<Vertex> GetVerticesFromPoly3d(string[] LayerNames)
        {
            var lines = GetBreaklinesFromPoly3d(LayerNames);
            List<Vertex> points = new List<Vertex>();

            foreach (var line in lines)
            {
                for (int i = 0; i < line.Coordinates.Count(); i++)
                {
                    points.Add(new ConstraintVertex(line.Coordinates[i]));
                }
            }
            return points;
        }
        /// <summary>
        /// Vertices come from point entities and from block references, using the point that
        /// reader.GetPoint returns for each.
        /// </summary>
        private IEnumerable<Vertex> GetVerticesFromPoints(string[] LayerNames)
        {
            List<Vertex> points = new List<Vertex>();
            Active.Database.ForEach<DBPoint>(
                c => LayerNames.Contains(c.Layer)
                , point =>
                {
                    points.Add(new ConstraintVertex(reader.GetPoint(point).Coordinate));
                });
            Active.Database.ForEach<BlockReference>(
                c => LayerNames.Contains(c.Layer)
                , point =>
                {
                    points.Add(new ConstraintVertex(reader.GetPoint(point).Coordinate));
                });
            // With the defaults and FilterHeight on, Z = -5 is dropped, Z = 0 and Z = 3000 are
            // kept, and Z = 3000.1 is dropped.
            return points.Where(x => !FilterHeight || (x.Coordinate.Z <= MaxHeight && x.Coordinate.Z >= MinHeight)).ToList();
        }
        /// <summary>
        /// A line with n points gives n - 1 segments. A closed ring's last coordinate repeats its
        /// first, so its closing edge is included. A rejected segment is reported and the rest are
        /// still added; CDT must already exist.
        /// </summary>
        public void AddBreakLine(LineString line)
        {
            for (int i = 0; i < line.NumPoints - 1; i++)
            {
                if (!CDT.AddSegment(new Segment(line.Coordinates[i], line.Coordinates[i + 1])))
                {
                    Active.WriteMessage("\n Segment " + new Segment(line.Coordinates[i], line.Coordinates[i + 1]).ToString() + " not added!");
                }
            }
        }
        /// <summary>
        /// Returns false after writing a message at whichever step fails. The order is fixed:
        /// vertices, initial Delaunay, breakline segments, then boundary segments and boundary
        /// polygons.
        /// </summary>
        public bool CreateCDT()
        {
            var Verteces = GetVerticesFromPoints(pointLayers).ToList();
            Verteces.AddRange(GetVerticesFromPoly3d(breaklineLayers));
            if (Verteces.Count == 0)
            {
                Active.WriteMessage("\n Δεν βρέθηκαν σημεία");
                return false;
            }

            // The count checked against the limit includes breakline vertices, not only surveyed
            // points.
            if (Verteces.Count > Commands.PointLimit)
            {
                Active.WriteMessage("\n Point limit reached. Cannot continue");
                return false;
            }

            CDT = new ConstrainedDelaunayTriangulator(Verteces, 0.001f);
            // Set before FormInitialDelaunay so the limit is in place when the triangulation is
            // formed.
            CDT.MaxEdgeLength = MaxEdgeLength;
            Active.WriteMessage("\n Υπολογισμός Τριγωνισμού Μοντέλου ...");
            // Repaints so the progress message shows before the long triangulation call.
            Active.Editor.UpdateScreen();
            try
            {
                CDT.FormInitialDelaunay();

            }
            catch (Exception e)
            {
                Active.WriteMessage(e.Message);
                return false;
            }
            if (breaklineLayers != null)
            {
                // Breaklines are read again from the database here, because the vertex pass kept
                // only their coordinates.
                Breaklines = GetBreaklinesFromPoly3d(breaklineLayers).ToList();
                Active.WriteMessage("\n Εφαρμογή breaklines Μοντέλου ...");
                Active.Editor.UpdateScreen();
                try
                {
                    for (int i = 0; i < Breaklines.Count; i++)
                    {
                        AddBreakLine(Breaklines[i]);
                    }
                }
                catch (Exception e)
                {
                    Active.WriteMessage(e.Message);
                    return false;
                }
            }
            // Boundary rings are first inserted as segments, so their edges become triangle edges,
            // and are then handed over as polygons. DrawTriangles later uses those polygons to
            // decide which edges to draw.
            if(boundaryLayers!=null)
            {
                LinearRing[] Bounds;
                try
                {
                    Bounds = GetRingFromCurves(boundaryLayers);
                }
                catch (Exception)
                {
                    System.Windows.Forms.MessageBox.Show("Οι γραμμές του ορίου δεν είναι κλειστές", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    // CDT already holds the triangulation with its breaklines at this point; only
                    // the boundary step is missing.
                    return false;
                }
                foreach (var bound in Bounds)
                {
                    AddBreakLine(bound);
                }
                var polys = CreatePolygonsFromRings(Bounds);
                if (polys != null)
                    CDT.AddBoundaries(polys);
            }
            return true;
        }
        /// <summary>
        /// Contours are computed before the old ones are erased, and each contour set is flattened
        /// into a single sequence of line strings before writing.
        /// </summary>
        public void DrawContours(ContourOptions contourOptions, bool eraseExisting = true, string progressMessage = "")
        {
            
            double Isodiastasi = contourOptions.Isodiastasi;
            var Smooth = contourOptions.Smooth;
            // Null options mean no smoothing; the default smoothing options are used whenever
            // Smooth is set.
            var SmoothOptions = Smooth ? new ConstrainedDelaunayTriangulator.ContourSmoothOptions() : null;
            var contours = CDT.GetContours(Isodiastasi, SmoothOptions);
            if(eraseExisting)
            {
                ClearContours();
                ClearContourLabels();
            }
            // Labelling reopens the new polylines by ObjectId, which needs an active transaction;
            // this one wraps the writing and labelling and commits them together.
            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {
                var polylines=WriteContours(contours.SelectMany(x => x), contourOptions, progressMessage);
                if (contourOptions.LabelContours)
                {
                    // Only major contours are labelled unless minor labels are asked for: those
                    // WriteContours put on the major layer.
                    polylines.Select(x => (Polyline)x.GetObject(ZwSoft.ZwCAD.DatabaseServices.OpenMode.ForRead)).Where(x => contourOptions.LabelMinorContours || x.Layer == MajorContourLayer).ToList().ForEach(x => LabelContour(x, contourOptions.ContourLabelOptions));
                }
                trans.Commit();
            }
        }
        /// <summary>
        /// Picks the label layer and colour from the polyline's layer; a polyline on any other
        /// layer gets no labels.
        /// </summary>
        public void LabelContour(Polyline pline, ContourLabelOptions contourLabelOptions)
        {
            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {
                if (pline.Layer == MajorContourLayer)
                {
                    LabelContour(pline, contourLabelOptions, MajorContourLabelLayer, MajorContourLayerColorString);
                }
                else if (pline.Layer == MinorContourLayer)
                {
                    LabelContour(pline, contourLabelOptions, MinorContourLabelLayer, MinorContourLayerColorString);
                }
                trans.Commit();
            }
        }

        /// <summary>
        /// With an empty labellayer no layer is created, and the labels go on the polyline's own
        /// layer.
        /// </summary>
        public static void LabelContour(Polyline pline, ContourLabelOptions contourLabelOptions, string labellayer = "", string LayerColorString = "")
        {
            if(!string.IsNullOrEmpty(labellayer))
            {
                if(!string.IsNullOrEmpty(LayerColorString))
                    Active.CreateLayer(labellayer, Color.FromColorIndex(ColorMethod.ByAci, Convert.ToInt16(LayerColorString)));
                else if (!string.IsNullOrEmpty(labellayer))
                    Active.CreateLayer(labellayer);
            }
            double Distance = contourLabelOptions.ScaledLabelDist;
            double Height = contourLabelOptions.ScaledLabelHeight;
            int numDigits = (int)contourLabelOptions.IsoNumDigits;
            Active.Database.UsingModelSpace((tr, ms) =>
            {
                DBDictionary groupDictionary = (DBDictionary)tr.
    GetObject(Active.Database.GroupDictionaryId, OpenMode.ForWrite);
                // Labels start half a spacing in, capped at half the length, then repeat every
                // Distance. With Distance 50 and length 200, labels sit at 25, 75, 125 and 175;
                // with length 30 there is one label at 15. Distance must be positive for the loop
                // to end.
                double currentDistance = Math.Min(Distance / 2, pline.Length / 2);
                while (currentDistance < pline.Length)
                {
                    Point3d labelPos = pline.GetPointAtDist(currentDistance);
                    Vector3d deriv = pline.GetFirstDerivative(labelPos);
                    // Atan of dy/dx keeps the angle between -90 and 90 degrees, so a tangent of
                    // (-1, -1) gives 45 degrees, the same as (1, 1), and the text never reads
                    // upside down.
                    double angle = Math.Atan(deriv.Y / deriv.X);

                    var layer = string.IsNullOrEmpty(labellayer) ? pline.Layer : labellayer;
                    DBText label = new DBText
                    {
                        TextString = pline.Elevation.ToString("F" + numDigits),
                        Layer = layer,
                        Position = labelPos,
                        HorizontalMode = TextHorizontalMode.TextCenter,
                        VerticalMode = contourLabelOptions.LabelPosition == ContourLabelOptions.LabelPositionEnum.Over ? TextVerticalMode.TextVerticalMid : TextVerticalMode.TextBottom,
                        AlignmentPoint = labelPos,
                        Justify = contourLabelOptions.LabelPosition == ContourLabelOptions.LabelPositionEnum.Over ? AttachmentPoint.MiddleCenter : AttachmentPoint.BottomCenter,
                        Height = Height
                    };
                    // The extents are taken before the rotation is set, so they describe the
                    // unrotated text; they are then widened along X by Height/10 in each
                    // direction.
                    Extents3d cext = label.GeometricExtents;
                    Vector3d leftOffset = new Vector3d(Height / 10, 0, 0);
                    Vector3d rightOffset = new Vector3d(-Height / 10, 0, 0);
                    cext.ExpandBy(leftOffset);
                    cext.ExpandBy(rightOffset);
                    // Five corners close the box by repeating the first. Each corner is shifted by
                    // minus half the box's width and height, then rotated by the label angle about
                    // labelPos, with Z set to 0.
                    var tes = new Point3d[]{
                            new Point3d(cext.MinPoint.X, cext.MinPoint.Y, 0),
                            new Point3d(cext.MinPoint.X, cext.MaxPoint.Y, 0),
                            new Point3d(cext.MaxPoint.X, cext.MaxPoint.Y, 0),
                            new Point3d(cext.MaxPoint.X, cext.MinPoint.Y, 0),
                            new Point3d(cext.MinPoint.X, cext.MinPoint.Y, 0)
                            }.ToList().Select(x => { x = x.TransformBy(Matrix3d.Displacement(new Vector3d((cext.MaxPoint.X - cext.MinPoint.X) / -2, (cext.MaxPoint.Y - cext.MinPoint.Y) / -2, 0))); x = x.TransformBy(Matrix3d.Rotation(angle, new Vector3d(0, 0, 1), labelPos)); return x; }).ToList();
                    label.Rotation = angle;
                    Point2dCollection edgePts = new Point2dCollection(tes.Select(x => new Point2d(x.X, x.Y)).ToArray());
                    Wipeout wo = null;

                    // Only labels placed over the line get a wipeout, which is appended to model
                    // space before the text.
                    if (contourLabelOptions.LabelPosition == ContourLabelOptions.LabelPositionEnum.Over)
                    {
                        wo = new Wipeout();
                        wo.SetFrom(edgePts, new Vector3d(0, 0, 0.1));
                        wo.SetDatabaseDefaults(Active.Database);
                        wo.Layer = layer;
                        ms.AppendEntity(wo);
                        tr.AddNewlyCreatedDBObject(wo, true);
                    }
                    ms.AppendEntity(label);
                    tr.AddNewlyCreatedDBObject(label, true);
                    if (contourLabelOptions.LabelPosition == ContourLabelOptions.LabelPositionEnum.Over)
                    {
                        // Grouping the wipeout with its text lets ClearContourLabels find both
                        // later. The "*" key makes the group anonymous.
                        Group grp = new Group();

                        grp.InsertAt(0, wo.ObjectId);
                        grp.InsertAt(1, label.ObjectId);
                        groupDictionary.SetAt("*", grp);
                        tr.AddNewlyCreatedDBObject(grp, true);

                    }
                    currentDistance = currentDistance + Distance;
                }
            });
        }
        /// <summary>
        /// An edge is drawn as a 3D polyline when no boundary polygons exist or when some boundary
        /// covers it. The progress limit is the total edge count, but the meter advances only for
        /// edges that are drawn.
        /// </summary>
        public void DrawTriangles(bool eraseExisting=true, string ProgressMessage = "")
        {
            if (eraseExisting)
            {
                ClearTriangles();
            }
            var ProgressBar = new ProgressMeter();
            var subdiv = CDT.Subdivision;
            Active.CreateLayer(TriangleLayer, Color.FromColorIndex(ColorMethod.ByAci, Convert.ToInt16(TriangleLayerColorString)));
            // The edges are built with the default factory, not the one with the 0.001 precision
            // model that the reader and writer use.
            var edges = subdiv.GetEdges(NetTopologySuite.Geometries.GeometryFactory.Default);
            ProgressBar.Start(ProgressMessage);
            ProgressBar.SetLimit(edges.Count);
            Active.Editor.UpdateScreen();
            var boundaries = CDT.GetBoundaries();
            Active.Database.UsingModelSpace((tr, ms) =>
            {
                foreach (var item in edges.Geometries)
                {
                    bool Covered = false;
                    foreach (var boundary in boundaries)
                    {
                        if (boundary.Covers(item))
                        {
                            Covered = true;
                            break;
                        }
                    }
                    if ((boundaries == null || !boundaries.Any()) || Covered)
                    {
                        var pline = writer.GetPolyline3d((LineString)item);
                        pline.Layer = TriangleLayer;
                        ms.AppendEntity(pline);
                        tr.AddNewlyCreatedDBObject(pline, true);
                        ProgressBar.MeterProgress();
                    }
                }
            });
            ProgressBar.Stop();
        }
        /// <summary>
        /// For each label layer, erases the group members that sit on that layer. A group is erased
        /// once all of its members that were still present have been erased, so a group whose
        /// entities lie on other layers survives. Each layer gets its own transaction, then
        /// Active.ClearLayer runs on it.
        /// </summary>
        public void ClearContourLabels()
        {
            foreach (string layerName in new string[] { MajorContourLabelLayer, MinorContourLabelLayer })
            {


                using (Transaction tr =
                    Active.Database.
                    TransactionManager.StartTransaction())
                {
                    DBDictionary nod =
                        (DBDictionary)tr.GetObject(Active.Database.NamedObjectsDictionaryId, OpenMode.ForRead);
                    // This is the group dictionary that LabelContour writes its wipeout and text
                    // groups into.
                    var groupDict = (DBDictionary)(tr.GetObject(nod.GetAt("ACAD_GROUP"), OpenMode.ForWrite));
                    foreach (DBDictionaryEntry dbde in groupDict)
                    {
                        Group grp = (Group)dbde.Value.GetObject(OpenMode.ForWrite);
                        var erase = true;
                        foreach (var eid in grp.GetAllEntityIds())
                        {
                            if (!eid.IsErased)
                            {
                                DBObject o = tr.GetObject(eid, OpenMode.ForWrite);
                                if (o is Entity)
                                {
                                    if (((Entity)o).Layer == layerName)
                                        o.Erase();
                                }
                                // Members on other layers stay unerased, so this flag blocks the
                                // group from being erased.
                                erase = erase && o.IsErased;
                            }
                        }
                        if (erase)
                        {
                            grp.Erase();
                        }
                    }
                    tr.Commit();
                }
                
                Active.ClearLayer(layerName, true);
            }
        }
        /// <summary>
        /// Creates both contour layers and writes each line string as a polyline, taking its
        /// elevation from the writer. A contour goes to the major layer when its elevation is a
        /// multiple of IsoMajor: with IsoMajor 5, elevation 100 gives a remainder of 0 and is
        /// major, while 103 gives an IEEERemainder of -2 and is minor. The returned ids let
        /// DrawContours label the new polylines.
        /// </summary>
        private List<ObjectId> WriteContours(IEnumerable<LineString> Contours, ContourOptions contourOptions, string progresMessage)
        {
            Active.CreateLayer(MajorContourLayer, Color.FromColorIndex(ColorMethod.ByAci, Convert.ToInt16(MajorContourLayerColorString)));
            Active.CreateLayer(MinorContourLayer, Color.FromColorIndex(ColorMethod.ByAci, Convert.ToInt16(MinorContourLayerColorString)));
            var ProgressBar = new ProgressMeter();
            // Count() enumerates the flattened contour sequence once, and the loop below
            // enumerates it again.
            ProgressBar.SetLimit(Contours.Count());
            ProgressBar.Start(progresMessage);
            Active.Editor.UpdateScreen();
            // This local writer shadows the field and is built without the shared geometry
            // factory.
            var writer = new GeomToDwg();
            double IsodiastasiMajor = contourOptions.IsoMajor;
            
            List<ObjectId> polylines = new List<ObjectId>();
            Active.Database.UsingModelSpace((tr, ms) =>
            {
                foreach (var countur in Contours)
                {
                    var pline = writer.GetPolyline(countur);
                    // A contour is major when its elevation is a multiple of IsoMajor, within 1e-6 so
                    // that floating-point leftovers such as 99.9999999 still count.
                    if (Math.Abs(Math.IEEERemainder(pline.Elevation, IsodiastasiMajor)) < 1e-6)
                    {
                        pline.Layer = MajorContourLayer;

                    }
                    else pline.Layer = MinorContourLayer;
                    var id = ms.AppendEntity(pline);
                    tr.AddNewlyCreatedDBObject(pline, true);
                    polylines.Add(id);

                    ProgressBar.MeterProgress();
                }
            });

            ProgressBar.Stop();
            return polylines;
        }
        /// <summary>
        /// Erases only lightweight polylines on the two contour layers, then their labels; other
        /// entity types on those layers stay.
        /// </summary>
        private void ClearContours()
        {
            foreach (string layerName in new string[] { MajorContourLayer, MinorContourLayer })
            {
                Active.Database.ForEach<Polyline>(
                   pline => pline.Layer == layerName
                   , pline =>
                   {
                       pline.ForWrite().Erase();
                   });
            }
            ClearContourLabels();
        }
        /// <summary>
        /// Erases only 3D polylines on the triangle layer, which is the entity type DrawTriangles
        /// writes.
        /// </summary>
        private void ClearTriangles()
        {        
            foreach (string layerName in new string[]{TriangleLayer})
            {
                Active.Database.ForEach<Polyline3d>(
                   pline => pline.Layer == layerName
                   , pline =>
                   {
                       pline.ForWrite().Erase();
                   });
            }
        }
        /// <summary>
        /// Returns the raw name field, which is null if Name was never given a value.
        /// </summary>
        public override string ToString()
        {
            return name;
        }
    }
}
