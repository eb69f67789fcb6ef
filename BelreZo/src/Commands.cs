/*
 * Provides the drawing commands for topographic points: importing them as TOPO_POINT block
 * references, building coordinate tables, rotating text and blocks along a line, exporting,
 * placing blocks, rescaling, recoloring attributes, finding points by name, cycling image layers,
 * importing images and projecting points onto a section. Every command builds its own helper
 * objects and, where it edits the drawing, opens its own transaction. State between commands lives
 * in Settings.Default, mainly defaultScale stored as "1:N", defaultTextHeight, selectedLayer and
 * ToleranceValue. Commands that rebuild the point blocks follow one order: record layer lock
 * states, unlock all layers, delete and redefine the block, reinsert the references, then relock
 * the recorded layers.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ExcelGeotem;
using NetTopologySuite.Geometries;
using ZwSoft.ZwCAD.ApplicationServices;
using ZwSoft.ZwCAD.Colors;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.EditorInput;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.Runtime;
using BelreZo.Properties;
using SydevexCadLoader.Attributes;
using KtimaDGM.Classes;
using Sydevex.Maps.Dwg;
using Sydevex.WinForm.Controls;
using Polyline = ZwSoft.ZwCAD.DatabaseServices.Polyline;

namespace BelreZo
{

    /// <summary>
    /// Command container whose public instance methods are the commands; no method keeps state
    /// between calls apart from the toler field and the saved settings.
    /// </summary>
    [CadCommandContainer]
    public class Commands
    {
        /// <summary>
        /// Layer names whose colors Raport compares against each point's attribute colors to decide
        /// which recoloring mode the drawing uses.
        /// </summary>
        private const string TOPONAME = "TOPO_NAME";
        private const string TOPOELEVATION = "TOPO_ELEVATION";
        private const string TOPODESCRIPTION = "TOPO_DESCRIPTION";
        /// <summary>
        /// Block name of a topographic point; selection filters and name checks use it to pick only
        /// point references.
        /// </summary>
        private const string TOPOPOINT = "TOPO_POINT";
        /// <summary>
        /// Attribute tags inside the TOPO_POINT block that the recoloring commands match on.
        /// </summary>
        private const string PONAME = "POINT_NAME";
        private const string POELEVATION = "POINT_ELEVATION";
        private const string PODESCRIPTION = "POINT_DESCRIPTION";

        /// <summary>
        /// Read from the saved settings when the instance is built; CreateTable passes it to the
        /// labeler and table builder and writes it back to the settings.
        /// </summary>
        double toler = Settings.Default.ToleranceValue;

        /// <summary>
        /// Public and static; starts at int.MaxValue.
        /// </summary>
        public static int PointLimit = int.MaxValue;

        /// <summary>
        /// Rebuilds every point block only when the dialog was confirmed and either the text height
        /// or the scale differs from the saved settings; otherwise the drawing is left untouched.
        /// </summary>
        public void GeneralSettings() // γενικές ρυθμίσεις
        {
            double dwgTextHeight = Settings.Default.defaultTextHeight;
            string dwgScale = Settings.Default.defaultScale;
            frmGeneralSettings frmGeneralSettings = new frmGeneralSettings();
            HelpingTools helpingTools = new HelpingTools();
            frmGeneralSettings.ShowDialog();
            if (!frmGeneralSettings.ReturnCancelButtonClicked)
            {
                // The saved scale is kept as "1:N", so Substring(2) drops the "1:" prefix: "1:500"
                // yields 500 for the comparison with the dialog's value.
                if (frmGeneralSettings.ReturnBlTxtHeight != dwgTextHeight || frmGeneralSettings.DwgScale != Convert.ToDouble(dwgScale.Substring(2)))
                {
                    // The lock states are captured before unlocking so that
                    // LockOrginalLockedLayers can later relock only the layers that were locked to
                    // begin with.
                    List<LayerInfo> listInfos = helpingTools.LayerLst();  // unlock layers
                    helpingTools.UnlockAllLayers();
                    // delete existing blocks
                    List<Point> blocklist = helpingTools.GetAllPointList();
                    // blocklist was read before this call, because once the references are deleted
                    // their names, positions and attribute values can no longer be collected.
                    helpingTools.DeleteAllTopoPointBlocks();
                    // save values to settings
                    double dwgScaleVal = frmGeneralSettings.DwgScale;
                    // Stored back in the same "1:N" form that every Substring(2) read in this
                    // class expects.
                    Settings.Default.defaultScale = $"1:{dwgScaleVal}";
                    Settings.Default.defaultTextHeight = frmGeneralSettings.ReturnBlTxtHeight;
                    Settings.Default.Save();
                    // create blocks definition
                    helpingTools.InsertBlockTopoPoint(frmGeneralSettings.ReturnBlTxtHeight, dwgScaleVal);
                    foreach (var point in blocklist)
                    {
                        // Each remembered point is reinserted into the new definition; the null
                        // list and zero height are passed as in ProjectPoints.
                        helpingTools.InsertPOintRef(point, true, null, 0d);
                    }
                    helpingTools.LockOrginalLockedLayers(listInfos); // lock layers that were locked
                }
            }
        }

        /// <summary>
        /// Delegates layer creation to the helper class from the KtimaDGM library rather than to
        /// this project's HelpingTools.
        /// </summary>
        public void CreateLayers() // δημιουργία layers
        {
            KtimaDGM.HelpingTools helpingTools = new KtimaDGM.HelpingTools();
            helpingTools.CreateLayersToCAD();

        }

        /// <summary>
        /// Turns one picked polyline into a numbered coordinate table plus labelled point blocks.
        /// The flow is: pick the polyline, convert it to a geometry, ask for table parameters and
        /// an insertion point, name its vertices through GeotemLabeler, then draw the table and the
        /// blocks.
        /// </summary>
        public void CreateTable()
        {

            Geometry poly;

            var entity = new PromptEntityOptions("\nΕπιλέξτε την polyline για την οποία επιθυμείτε να δημιουργήθει πίνακας συντεταγμένων");
            entity.SetRejectMessage("\nΗ οντότητα που επιλέξατε δεν είναι Polyline");
            entity.AddAllowedClass(typeof(Polyline), true);
            var result = Active.Editor.GetEntity(entity);
            if (result.Status != PromptStatus.OK) return;
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                Entity selObj = (Entity)tr.GetObject(result.ObjectId, OpenMode.ForRead);
                Polyline p = (Polyline)selObj;
                // The converter turns the selected entity into a geometry whose coordinates are
                // then used for the polygon and the labels.
                poly = KtimaDGM.Active.LowConverter.GetGeometry(selObj);

                // A polyline flagged closed, or whose first and last points coincide, is rebuilt
                // as a polygon from the same coordinates, so both cases are labelled as a closed
                // ring; an open one stays as converted.
                if (p.Closed || p.StartPoint == p.EndPoint)
                    poly = KtimaDGM.Active.LowGeometryFactory.CreatePolygon(poly.Coordinates);
                frmTableParameters f1 = new frmTableParameters();


                // Nothing is drawn unless the parameter dialog returns OK; the transaction is
                // still committed and the tolerance saved either way.
                if (f1.ShowDialog() == DialogResult.OK)
                {
                    //create_table
                    Editor ed = Active.Editor;
                    Database db = Active.Database;
                    PromptPointResult pdr = ed.GetPoint("\n Pick insertion point");


                    if (pdr.Status == PromptStatus.OK)
                    {
                        // Model space is opened for write here; the table and block helpers called
                        // below write into the drawing.
                        ObjectId outid = Active.Database.BlockTableId;
                        var blockId = ((BlockTable)outid.GetObject(OpenMode.ForRead))[BlockTableRecord.ModelSpace];
                        var btr = (BlockTableRecord)blockId.GetObject(OpenMode.ForWrite);

                        KtimaDGM.HelpingTools h = new KtimaDGM.HelpingTools();

                        Point3d pdrValue = pdr.Value;
                        List<Geotem> g = new List<Geotem>();
                        var ptNameDict = new SortedDictionary<Geotem.GeotemTypeEnum, GeotemLabeler.PointNameType>();

                        // The row height may be at most one fifth of the maximum table height:
                        // with a maximum of 100 a row of 20 passes and a row of 21 stops the
                        // command with a message and no table.
                        if (f1.ReturnRowHeight > (f1.ReturnTableMaxHeight / 5))
                        {
                            MessageBox.Show("Παρουσιάστηκαν σφάλματα. Η τιμή του ύψους γραμμής του πίνακα δεν πρέπει να ξεπερνάει το 1/5 της τιμής μέγιστου ύψους του πίνακα", "", MessageBoxButtons.OK, MessageBoxIcon.Information);
                            return;
                        }

                        // The polyline becomes the single geotem, typed OikOria, and the naming
                        // rules below are keyed by that same type.
                        g.Add(new Geotem()
                        {
                            Poly = poly,
                            GeotemType = Geotem.GeotemTypeEnum.OikOria //o τύπος του Polygon 
                        });

                        // Point naming follows the dialog's naming type and prefix; the dictionary
                        // maps each geotem type to its naming rule.
                        var polyNameType = new GeotemLabeler.PointNameType(); //type για τα ονόματα
                        polyNameType.Type = f1.ReturnPointNameType;
                        polyNameType.Prefix = f1.ReturnPrefix;
                        ptNameDict.Add(Geotem.GeotemTypeEnum.OikOria, polyNameType); //dictionary που θα εφαρμόσουμε στα geotem


                        List<KtimaDGM.Geometries.Point> noptlst = new List<KtimaDGM.Geometries.Point>();
                        // Returns the geotems with named points, using the tolerance, the
                        // traversal direction, the label offset and the block text height from the
                        // dialog; noptlst is passed in empty.
                        var geotemWithLabel = GeotemLabeler.GetGeotemWithNamedPoints(toler, g, ptNameDict, f1.ReturnPolyDirection, f1.ReturnOffsetValue, f1.ReturnBlTxtHeight, noptlst); //γεωμετρικά στοιχεία

                        List<ObjectId> tableIdLst = new List<ObjectId>();

                        if (g.Count == 0) return;

                        // The first labelled geotem supplies the table title and is passed to the
                        // table builder together with the whole list.
                        var first = geotemWithLabel.FirstOrDefault();
                        var coordsDist = f1.GetCoordsDist();
                        var coordsDistWidth = f1.GetCoordsDistWidth();


                        KtimaDGM.HelpingTools helperTools = new KtimaDGM.HelpingTools();
                        // Draws the table at the picked point from the dialog's row height, three
                        // column widths, text height, decimal count and maximum height plus the
                        // coordinate distance settings; no Excel collector is passed.
                        helperTools.CreateTableNew(toler, tableIdLst, first, f1.ReturnPolyDirection, geotemWithLabel, f1.ReturnBlTxtHeight, f1.ReturnBlTxtHeight, first.GetTableTitle(""), pdrValue,
                            f1.ReturnRowHeight, f1.ReturnCoordsColumn1Width,
                            f1.ReturnCoordsColumn2Width, f1.ReturnCoordsColumn3Width, f1.ReturnTbTxtHeight, f1.ReturnDecimalNum, f1.ReturnTableMaxHeight, coordsDist, coordsDistWidth, (ExcelGeotemDataCollector)null);
                        //blocks
                        h.CrtBlkRef(geotemWithLabel, f1.ReturnBlTxtHeight, f1.ReturnWriteOrNo, toler);
                    }
                }
                // Only the in-memory setting is updated here; Raport and GeneralSettings call
                // Save.
                Settings.Default.ToleranceValue = toler;
                tr.Commit();
            }

        }

        /// <summary>
        /// Imports topographic points chosen in a file dialog and merges them with the points
        /// already in the drawing. The merged list is capped by CheckPointLimit, deduplicated with
        /// PointComparer, and the TOPO_POINT block is redefined at the confirmed scale and height
        /// before every point is reinserted. Afterwards the attribute colors follow whichever mode
        /// most existing points used, the settings are saved and the view zooms to the points.
        /// </summary>
        public void Raport()
        {
            HelpingTools helperTools = new HelpingTools();
            Database db = Active.Database;
            double dwgTextHeight = Settings.Default.defaultTextHeight;
            string dwgScale = Settings.Default.defaultScale;
            // "1:500" gives 500; this value is used unless the settings dialog changes the scale.
            double dwgScaleval = Convert.ToDouble(Settings.Default.defaultScale.Substring(2));
            List<Point> pointList2 = new List<Point>();
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                List<Point> pointList = new List<Point>();
                List<TopographicPoint> topoPoints = TopographicPointReader.GetDialog();
                // A cancelled or empty reader dialog returns null and ends the command before
                // anything in the drawing changes.
                if (topoPoints == null) return;
                pointList = helperTools.CreatePoints(topoPoints);
                List<Point> myPoints = helperTools.GetAllPointList();
                if (myPoints.Count != 0)
                {
                    // When the drawing already has points, the text height saved in the settings
                    // is replaced by the height read from the drawing at the current scale; an
                    // empty string leaves it unchanged.
                    string currHeight = helperTools.GetHeightValue(Convert.ToDouble(dwgScale.Substring(2)));
                    if (currHeight != "")
                        Settings.Default.defaultTextHeight = Convert.ToDouble(currHeight);
                }

                // Vote counters: a point counts for the layer mode when all three of its attribute
                // colors equal their layer's color, given either as an index or as RGB, and for
                // the description mode otherwise.
                int changeByLayer = 0;
                int changeByDesc = 0;

                frmGeneralSettings frmSettings = new frmGeneralSettings();
                frmSettings.ShowDialog();
                // Everything that edits the drawing runs only when the settings dialog was not
                // cancelled; the recoloring and Save below run in both cases.
                if (!frmSettings.ReturnCancelButtonClicked)
                {
                    // Layer states are read before UnlockAllLayers so they can be restored at the
                    // end of this block.
                    List<LayerInfo> listI = helperTools.LayerLst();

                    // check which method for change
                    myPoints = helperTools.GetAllPointList();
                    if (myPoints.Count != 0)
                    {
                        foreach (var point in myPoints)
                        {
                            // The non-short-circuit & evaluates all three comparisons; each
                            // compares the color's string form with the layer's index string and
                            // its RGB string.
                            if ((point.poNameColor.ToString() == helperTools.GetLayerInfoFromList(listI, TOPONAME).layerColorIndex || point.poNameColor.ToString() == helperTools.GetLayerInfoFromList(listI, TOPONAME).layerColorRGB) &
                                (point.poElevationColor.ToString() == helperTools.GetLayerInfoFromList(listI, TOPOELEVATION).layerColorIndex || point.poElevationColor.ToString() == helperTools.GetLayerInfoFromList(listI, TOPOELEVATION).layerColorRGB) &
                                (point.poDescriptionColor.ToString() == helperTools.GetLayerInfoFromList(listI, TOPODESCRIPTION).layerColorIndex || point.poDescriptionColor.ToString() == helperTools.GetLayerInfoFromList(listI, TOPODESCRIPTION).layerColorRGB))
                                changeByLayer++;
                            else changeByDesc++;
                        }
                    }
                    // check point limit
                    myPoints.AddRange(pointList);
                    // The existing and the new points are capped together; an empty result commits
                    // and leaves without redefining the block, recoloring or zooming.
                    myPoints = HelpingTools.CheckPointLimit(myPoints);
                    if (myPoints.Count == 0)
                    {
                        trans.Commit();
                        return;
                    }

                    // remove duplicated points
                    pointList2 = myPoints.Distinct(new PointComparer()).ToList();

                    helperTools.UnlockAllLayers();

                    // dwgTextHeight was read before the text height was possibly replaced from the
                    // drawing above, so the comparison is against the value saved when the command
                    // started.
                    if (frmSettings.ReturnBlTxtHeight != dwgTextHeight || frmSettings.DwgScale != Convert.ToDouble(dwgScale.Substring(2)))
                    {
                        // save values to settings
                        dwgScaleval = frmSettings.DwgScale;
                        Settings.Default.defaultScale = $"1:{dwgScaleval}";
                        Settings.Default.defaultTextHeight = frmSettings.ReturnBlTxtHeight;
                    }

                    // Read before the blocks are deleted, so each existing point's own name and
                    // text height survive the redefinition.
                    var listWithNameAndHeights = helperTools.GetListOfPointNameAndHeight(dwgScaleval);
                    // create blocks definition
                    helperTools.DeleteAllTopoPointBlocks();
                    // The new definition uses the settings as they stand now, including any scale
                    // or height just taken from the dialog.
                    helperTools.InsertBlockTopoPoint(Settings.Default.defaultTextHeight, Convert.ToDouble(Settings.Default.defaultScale.Substring(2)));

                    foreach (var newpo in pointList2)
                    {
                        // By default the inserted text height is the base height times the scale
                        // denominator, e.g. 0.002 at 1:500 gives 1.0.
                        var newTxtHeight = Settings.Default.defaultTextHeight * dwgScaleval;

                        // When per-point heights were read from the drawing, the height stored for
                        // a point of the same name replaces the default, multiplied by the same
                        // scale.
                        if (listWithNameAndHeights != null)
                            newTxtHeight = listWithNameAndHeights.Where(x => x.Item1.Equals(newpo.Name)).Select(x => x.Item2).FirstOrDefault() * dwgScaleval;

                        helperTools.InsertPOintRef(newpo, false, listWithNameAndHeights, newTxtHeight);
                    }

                    // Relocks only the layers recorded as locked before UnlockAllLayers.
                    helperTools.LockOrginalLockedLayers(listI);  // lock layers that were locked
                }
                // The larger count picks the recoloring mode; on a tie, including when no points
                // existed, neither runs.
                if (changeByDesc > changeByLayer)
                    UpdateColorsPointListByDescription();
                else if (changeByDesc < changeByLayer)
                    UpdateColorsPointListByLayer();

                // Persists the scale and height set above as well as the text height taken from
                // the drawing.
                Settings.Default.Save();

                trans.Commit();

                // Zooms to the bounding rectangle of all merged points, e.g. points at (10,20) and
                // (30,5) give a window from (10,5) to (30,20).
                if (pointList2.Count != 0)
                {
                    var minX = pointList2.Min(x => x.X);
                    var minY = pointList2.Min(x => x.Y);
                    Point3d minPoint = new Point3d(minX, minY, 0);
                    var maxX = pointList2.Max(x => x.X);
                    var maxY = pointList2.Max(x => x.Y);
                    Point3d maxPoint = new Point3d(maxX, maxY, 0);
                    Active.ZoomWindow(minPoint, maxPoint);
                }
            }
        }

        /// <summary>
        /// Lets the user drag each selected TEXT or MTEXT along a picked line or polyline through
        /// TextJig. Each accepted drag adds a rotated copy and erases the original; a rejected drag
        /// leaves that original as it was and moves on to the next one.
        /// </summary>
        public void RotateTextToPolyline()
        {
            HelpingTools h = new HelpingTools();

            // DXF start code filter, so only single-line and multiline text can be selected.
            var filterList = new[]
            {
                new TypedValue((int)DxfCode.Start, "TEXT,MTEXT")
            };
            SelectionFilter filter = new SelectionFilter(filterList);

            PromptSelectionOptions objPrompt = new PromptSelectionOptions();
            objPrompt.MessageForAdding = "\nΕπιλέξτε τα σημεία που επιθυμείτε να περιστραφούν : ";

            PromptSelectionResult selRes = Active.Editor.GetSelection(objPrompt, filter);
            if (selRes.Status != PromptStatus.OK) return;
            PromptEntityOptions polyinfo =
       new PromptEntityOptions(
           "\nΕπιλέξτε την γραμμή : ");
               polyinfo.SetRejectMessage("\n Πρέπει να επιλέξετε Line ή Polyline");
            polyinfo.AddAllowedClass(typeof(Line), true);
            polyinfo.AddAllowedClass(typeof(Polyline), true);
            PromptEntityResult resultpoly = Active.Editor.GetEntity(polyinfo);

            if (resultpoly.Status != PromptStatus.OK) return;
            using (Transaction tr = Active.Document.TransactionManager.StartTransaction())
            {
                var selIds = selRes.Value.GetObjectIds();
                var picked = resultpoly.ObjectId.GetObject(OpenMode.ForRead);
                // A picked Line gives null here and is replaced by the polyline built below; that
                // polyline exists only in memory and is never added to the drawing.
                Polyline ls = picked as Polyline;
                // A picked Line is taken as the straight two-vertex polyline it is.
                if (picked is Line line)
                {
                    ls = new Polyline() { Elevation = line.StartPoint.Z };
                    ls.AddVertexAt(0, new Point2d(line.StartPoint.X, line.StartPoint.Y), 0, 0, 0);
                    ls.AddVertexAt(1, new Point2d(line.EndPoint.X, line.EndPoint.Y), 0, 0, 0);
                }
                foreach (var id in selIds)
                {
                    // The DXF class name of the id chooses DBText or MText handling without
                    // opening the object first.
                    if (id.ObjectClass.Name == "AcDbText")
                    {
                        DBText t = (DBText)id.GetObject(OpenMode.ForWrite);
                        // If the drag is rejected, the copy is never added to the database and the
                        // using block disposes it.
                        using (DBText temTxt = new DBText())
                        {
                            temTxt.SetDatabaseDefaults();
                            // The copy takes the guide's normal and is centred on its baseline, so
                            // TextJig can place and rotate it against the curve.
                            temTxt.Normal = ls.Normal;
                            temTxt.Justify = AttachmentPoint.BaseCenter;
                            temTxt.AlignmentPoint = Point3d.Origin;
                            temTxt.TextString = t.TextString;
                            temTxt.Height = t.Height;
                            temTxt.Layer = t.Layer;
                            // TextJig moves the copy along ls during the drag; the copy keeps the
                            // original's text, height and layer.
                            TextJig jigD = new TextJig(temTxt, ls);
                            if (Active.Editor.Drag(jigD).Status == PromptStatus.OK)
                            {
                                BlockTableRecord btr = (BlockTableRecord)tr.GetObject(Active.Database.CurrentSpaceId, OpenMode.ForWrite);
                                btr.AppendEntity(temTxt);
                                tr.AddNewlyCreatedDBObject(temTxt, true);
                                // Only after the copy is appended and registered with the
                                // transaction is the original erased, so the text is never lost.
                                t.Erase();
                            }
                        }
                    }
                    else if (id.ObjectClass.Name == "AcDbMText")
                    {
                        // MText keeps its contents, text height and layer; unlike DBText no
                        // justification is set.
                        MText t = (MText)id.GetObject(OpenMode.ForWrite);
                        using (MText temTxt = new MText())
                        {
                            temTxt.SetDatabaseDefaults();
                            temTxt.Normal = ls.Normal;
                            temTxt.Contents = t.Contents;
                            temTxt.TextHeight = t.TextHeight;
                            temTxt.Layer = t.Layer;
                            TextJig jigD = new TextJig(temTxt, ls);
                            if (Active.Editor.Drag(jigD).Status == PromptStatus.OK)
                            {
                                BlockTableRecord btr = (BlockTableRecord)tr.GetObject(Active.Database.CurrentSpaceId, OpenMode.ForWrite);
                                btr.AppendEntity(temTxt);
                                tr.AddNewlyCreatedDBObject(temTxt, true);
                                t.Erase();
                            }

                        }
                    }
                }

                tr.Commit();

            }
        }

        /// <summary>
        /// Drags each selected block reference along a picked polyline through BlockJig while its
        /// attributes follow. For each block the current attribute values are written into the
        /// definition's attribute definitions, fresh attribute references are built from them, and
        /// the jig moves the block with those attributes before one of the two sets is erased.
        /// </summary>
        public void RotateBlockToPolyline()

        {
            HelpingTools h = new HelpingTools();

            // Only INSERT entities, i.e. block references, can be selected.
            TypedValue[] filterList =
            {
            new TypedValue((int)DxfCode.Start, "INSERT")
};
            SelectionFilter filter = new SelectionFilter(filterList);
            PromptSelectionOptions objPrompt = new PromptSelectionOptions();

            objPrompt.MessageForAdding = "\nΕπιλέξτε τα BLocks που επιθυμείτε να περιστραφούν : ";
            PromptSelectionResult selRes = Active.Editor.GetSelection(objPrompt, filter);
            if (selRes.Status != PromptStatus.OK)
                return;
            PromptEntityOptions polyinfo =
        new PromptEntityOptions(
            "\nΕπιλέξτε την γραμμή : ");
            polyinfo.SetRejectMessage("\nmust be a Polyline.");
            polyinfo.AddAllowedClass(typeof(Polyline), true);
            PromptEntityResult resultpoly = Active.Editor.GetEntity(polyinfo);

            if (resultpoly.Status != PromptStatus.OK) return;
            using (Transaction tr = Active.Document.TransactionManager.StartTransaction())
            {
                BlockTable bt;
                var selIds = selRes.Value.GetObjectIds();
                bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                // Unlike the text command, only a Polyline is accepted as the guide.
                Polyline ls = (Polyline)resultpoly.ObjectId.GetObject(OpenMode.ForRead);
                foreach (var id in selIds)
                {

                    // Maps each newly built attribute reference to the text information of its
                    // definition, which BlockJig uses while dragging.
                    Dictionary<AttributeReference, TextInfo> attCollect = new Dictionary<AttributeReference, TextInfo>();
                    BlockReference blRef = (BlockReference)tr.GetObject(id, OpenMode.ForWrite);
                    var attCol = blRef.AttributeCollection;
                    var blName = blRef.Name;

                    BlockTableRecord btrTemp = (BlockTableRecord)tr.GetObject(Active.Database.CurrentSpaceId, OpenMode.ForWrite);
                    // The block's definition is opened for write because its attribute definitions
                    // get the reference's current values.
                    BlockTableRecord bTTRecord = (BlockTableRecord)tr.GetObject(bt[blName], OpenMode.ForWrite);

                    List<AttributeReference> attRef = new List<AttributeReference>();
                    // The existing attribute references are gathered so their values can be copied
                    // and so they can be erased after an accepted drag.
                    foreach (ObjectId attId in attCol)
                    {
                        var attTemp = (AttributeReference)tr.GetObject(attId, OpenMode.ForWrite);
                        attRef.Add(attTemp);
                    }
                    foreach (ObjectId defAttId in bTTRecord)
                    {
                        if (defAttId.ObjectClass.Name == "AcDbAttributeDefinition")
                        {
                            AttributeDefinition attDef = (AttributeDefinition)tr.GetObject(defAttId, OpenMode.ForWrite);

                            // When a reference with the same tag exists, its value is written into
                            // the shared definition, so SetAttributeFromBlock copies that value
                            // into the new reference; a tag without a match keeps the definition's
                            // own text.
                            if (attRef.Any(x => x.Tag == attDef.Tag))
                            {
                                var attRefTemp = attRef.Where(x => x.Tag == attDef.Tag).FirstOrDefault();

                                attDef.TextString = attRefTemp.TextString;
                            }


                            AttributeReference attRefNew = new AttributeReference();
                            // The new attribute is positioned through the block's current
                            // transform and appended to the reference before it is registered with
                            // the transaction.
                            attRefNew.SetAttributeFromBlock(attDef, blRef.BlockTransform);
                            blRef.AttributeCollection.AppendAttribute(attRefNew);
                            tr.AddNewlyCreatedDBObject(attRefNew, true);
                            attCollect.Add(attRefNew, new TextInfo(attDef));
                        }
                    }

                    // Position and rotation are remembered so a rejected drag can put the block
                    // back.
                    Point3d oldPosition = blRef.Position;
                    double oldRotation = blRef.Rotation;
                    BlockJig jig = new BlockJig(blRef, ls, attCollect);
                    // When the drag is not accepted, the block reference goes back to its place
                    // and rotation and keeps its old attributes: the newly built ones are removed
                    // in their stead.
                    if (Active.Editor.Drag(jig).Status != PromptStatus.OK)
                    {
                        blRef.Position = oldPosition;
                        blRef.Rotation = oldRotation;
                        attRef = attCollect.Keys.ToList();
                    }
                    // After an accepted drag the old attributes are removed. Only the newly built
                    // ones remain.
                    foreach (var attRefTemp in attRef)
                    {
                        attRefTemp.Erase();
                    }
                }
                tr.Commit();
            }
        }

        /// <summary>
        /// Writes the chosen point blocks to a coordinates file: the selection is limited to
        /// TOPO_POINT references, converted to points and handed to CreateCoordsFile.
        /// </summary>
        public void ExportToTxt()
        {
            HelpingTools h = new HelpingTools();
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                // Both conditions apply: the entity must be a block reference and its block name
                // must be TOPO_POINT.
                TypedValue[] filterList =
                {
                    new TypedValue((int)DxfCode.Start, "INSERT"),
                    new TypedValue((int)DxfCode.BlockName, TOPOPOINT)
                };
                SelectionFilter filter = new SelectionFilter(filterList);
                PromptSelectionOptions objPrompt = new PromptSelectionOptions();

                PromptSelectionResult selRes = Active.Editor.GetSelection(objPrompt, filter);
                if (selRes.Status != PromptStatus.OK)
                    return;
                List<Point> pointList = new List<Point>();
                ObjectId[] selIds = selRes.Value.GetObjectIds();
                pointList = h.GetSelectedPoints(selIds);
                h.CreateCoordsFile(pointList);
                tr.Commit();
            }
        }
        /// <summary>
        /// Inserts a chosen block at every point whose description equals the selected code or,
        /// when the code option is off, at every point whose name is in the list typed in the
        /// dialog. Blocks go on the chosen layer at the chosen scale.
        /// </summary>
        public void BlockPlacement() // εισάγει block στα σημεία με βάση τον κωδικό ή τα ονόματά τους

        {
            HelpingTools h = new HelpingTools();
            List<string> blkNameLst = h.getBlkNameLst();
            List<Point> pList = h.GetAllPointList();
            List<string> descriptionLst = h.getPointDescriptionLst(pList);
            // Layer names are offered in the dialog so the user can pick the layer for the
            // inserted blocks.
            List<string> layerLst = (from s in h.LayerLst()
                                     select s.name).ToList(); // για να επιλέξει layer για εισαγωγή block
            var frm = new frmBlockPlacement(blkNameLst, descriptionLst, layerLst);
            frm.ShowDialog();

            // Blocks are inserted only when the dialog returns OK and its cancel flag is not set.
            if (frm.DialogResult == DialogResult.OK)
            {
                if (frm.ReturnCancelButtonClicked == false)
                {
                    string selectedBlock = frm.returnSelectedBlock;
                    string selectedCode = frm.returnSelectedCode;
                    List<string> selectedNames = frm.returnNamesFromTxtBox;
                    double dwgScale = frm.returnDwgScale;
                    string selectedLayer = frm.returnSelectedLayer;
                    foreach (var po in pList)
                    {
                        if (frm.returnCodeChecked)
                        {
                            if (po.Description == selectedCode)
                            {
                                // The block goes at the point's full 3D position, elevation
                                // included.
                                Point3d poPosn = new Point3d(po.X, po.Y, po.Z);
                                h.InsertBlock(poPosn, dwgScale, selectedBlock, selectedLayer);
                            }
                        }
                        else // με βάση τα ονόματα
                        {
                            // Names match exactly and case-sensitively, so "P1" does not select
                            // "p1".
                            if (selectedNames.Any(x => x.Equals(po.Name)))
                            {
                                Point3d poPosn = new Point3d(po.X, po.Y, po.Z);
                                h.InsertBlock(poPosn, dwgScale, selectedBlock, selectedLayer);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Moves the point blocks one step up the fixed scale series, unless the current scale is
        /// already the last one.
        /// </summary>
        public void GrowBlocks()
        {
            HelpingTools h = new HelpingTools();
            Database db = Active.Database;
            // Fixed series of scale denominators that GrowBlocks and ShrinkBlocks step through.
            double[] dwgScaleArr = { 50, 100, 200, 500, 1000, 2000, 5000 };

            double currentDwgScale = Convert.ToDouble(Settings.Default.defaultScale.Substring(2));
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                int maxScaleIndex = 0;
                // Finds the position of the current scale in the series; a scale not in the series
                // leaves the index at 0, as if it were 1:50.
                for (int i = 0; i < dwgScaleArr.Length; i++)
                {
                    if (dwgScaleArr[i] == currentDwgScale) maxScaleIndex = i;

                }
                // At 1:5000 the index is 6, the last position, so only a message is written; at
                // 1:500 the index is 3 and the helper steps upward.
                if (maxScaleIndex == dwgScaleArr.Length - 1)
                {
                    Active.Editor.WriteMessage("Τα blocks βρίσκονται ήδη στην μέγιστη κλίμακα (1:5000)");
                }
                else
                {
                    // The helper gets the series, the current scale, its index and true for the
                    // upward direction.
                    h.InsertPointBlockAndRef(dwgScaleArr, currentDwgScale, maxScaleIndex, true);
                }
                tr.Commit();
            }
        }
        /// <summary>
        /// Mirror of GrowBlocks: moves the point blocks one step down the same series, stopping at
        /// its first entry.
        /// </summary>
        public void ShrinkBlocks()
        {
            HelpingTools h = new HelpingTools();
            Database db = Active.Database;
            double[] dwgScaleArr = { 50, 100, 200, 500, 1000, 2000, 5000 };

            double currentDwgScale = Convert.ToDouble(Settings.Default.defaultScale.Substring(2));
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                int maxScaleIndex = 0;
                for (int i = 0; i < dwgScaleArr.Length; i++)
                {
                    if (dwgScaleArr[i] == currentDwgScale) maxScaleIndex = i;

                }
                // Index 0 means 1:50, or a scale not found in the series, and in both cases
                // nothing is rescaled.
                if (maxScaleIndex == 0)
                {
                    Active.Editor.WriteMessage("Τα blocks βρίσκονται ήδη στην ελάχιστη κλίμακα (1:50)");
                }
                else
                {
                    // false selects the downward direction in the same helper GrowBlocks uses.
                    h.InsertPointBlockAndRef(dwgScaleArr, currentDwgScale, maxScaleIndex, false);
                }
                tr.Commit();
            }
        }

        /// <summary>
        /// Sets the name, description and elevation attributes of every TOPO_POINT reference in the
        /// drawing to take their color from their layer.
        /// </summary>
        public void UpdateColorsPointListByLayer()
        {

            HelpingTools h = new HelpingTools();
            Database db = Active.Database;

            List<Point> pointList = h.GetAllPointList();
            // SelectAll walks every entity; non-block ids are skipped by the class-name check
            // below.
            PromptSelectionResult selRes = Active.Editor.SelectAll();

            if (selRes.Status == PromptStatus.OK)
            {
                var selIds = selRes.Value.GetObjectIds();
                foreach (var selId in selIds)
                {
                    if (selId.ObjectClass.Name == "AcDbBlockReference")
                    {
                        // Each block reference gets its own transaction, and layers are unlocked
                        // and relocked around it so locked layers can still be recolored.
                        using (Transaction tr = db.TransactionManager.StartTransaction())
                        {
                            BlockReference br = (BlockReference)selId.GetObject(OpenMode.ForRead);
                            var attriCol = br.AttributeCollection;
                            List<LayerInfo> listI =
             h.LayerLst();
                            h.UnlockAllLayers();
                            foreach (ObjectId id in attriCol)
                            {
                                // The block-name check sits inside the attribute loop, so
                                // references of other blocks are opened and committed but left
                                // unchanged.
                                if (br.Name == TOPOPOINT)
                                {
                                    AttributeReference at = (AttributeReference)tr.GetObject(id, OpenMode.ForRead);
                                    // The attribute is opened again for write within the same
                                    // transaction so its color can be set.
                                    at = (AttributeReference)tr.GetObject(id, OpenMode.ForWrite);



                                    if (at.Tag == PONAME)
                                    {
                                        at.Color = ZwSoft.ZwCAD.Colors.Color.FromColorIndex(ColorMethod.ByLayer, 256);
                                    }
                                    else if (at.Tag == PODESCRIPTION)
                                    {
                                        at.Color = ZwSoft.ZwCAD.Colors.Color.FromColorIndex(ColorMethod.ByLayer, 256);
                                    }
                                    else if (at.Tag == POELEVATION)
                                    {
                                        at.Color = ZwSoft.ZwCAD.Colors.Color.FromColorIndex(ColorMethod.ByLayer, 256);
                                    }
                                }
                            }
                            tr.Commit();
                            // Relocks after the commit, using the lock states read before this
                            // reference's unlock.
                            h.LockOrginalLockedLayers(listI);  // lock layers that were locked
                        }
                    }
                }
            }


        }
        /// <summary>
        /// Colors the name, description and elevation attributes of every TOPO_POINT reference by
        /// the color the helper maps to that point's description.
        /// </summary>
        public void UpdateColorsPointListByDescription()
        {

            HelpingTools h = new HelpingTools();
            List<Point> pointList = h.GetAllPointList();
            Database db = Active.Database;



            PromptSelectionResult selRes = Active.Editor.SelectAll();

            if (selRes.Status == PromptStatus.OK)
            {
                var selIds = selRes.Value.GetObjectIds();
                foreach (var selId in selIds)
                {
                    if (selId.ObjectClass.Name == "AcDbBlockReference")
                    {
                        // The description-to-color map is built from all points' descriptions;
                        // every description found on a block must have an entry, since the indexer
                        // below looks it up directly.
                        var dictColors = h.colorsFromDescription(pointList);
                        using (Transaction tr = db.TransactionManager.StartTransaction())
                        {
                            BlockReference br = (BlockReference)selId.GetObject(OpenMode.ForRead);
                            if (br.Name == TOPOPOINT)
                            {
                                // The first pass only reads the description attribute; if a block
                                // holds several, the last one read wins.
                                var descrip = "";
                                var attriCol = br.AttributeCollection;
                                foreach (ObjectId id in attriCol)
                                {
                                    AttributeReference at = (AttributeReference)tr.GetObject(id, OpenMode.ForRead);
                                    if (at.Tag == PODESCRIPTION) descrip = at.TextString;
                                }
                                // A block with an empty or missing description keeps its colors
                                // and its layers are not unlocked.
                                if (!string.IsNullOrEmpty(descrip))
                                {
                                    List<LayerInfo> listI =
                h.LayerLst();
                                    h.UnlockAllLayers();
                                    foreach (ObjectId id in attriCol)
                                    {
                                        AttributeReference at = (AttributeReference)tr.GetObject(id, OpenMode.ForRead);
                                        at = (AttributeReference)tr.GetObject(id, OpenMode.ForWrite);
                                        if (at.Tag == PONAME)
                                        {
                                            // All three tagged attributes of a point receive the
                                            // same color from its description.
                                            at.Color = dictColors[descrip];
                                        }
                                        else if (at.Tag == PODESCRIPTION)
                                        {
                                            at.Color = dictColors[descrip];
                                        }
                                        else if (at.Tag == POELEVATION)
                                        {
                                            at.Color = dictColors[descrip];
                                        }
                                    }
                                    h.LockOrginalLockedLayers(listI);  // lock layers that were locked

                                }
                            }
                            tr.Commit();


                        }
                    }
                }
            }
        }

        /// <summary>
        /// Passes false to SetPointHeight; PointAtZ is the same call with true.
        /// </summary>
        public void PointAt0()
        {
            HelpingTools h = new HelpingTools();

            bool isZero = false;
            h.SetPointHeight(isZero);
        }
        public void PointAtZ()
        {
            HelpingTools h = new HelpingTools();

            bool isZero = true;
            h.SetPointHeight(isZero);
        }

        /// <summary>
        /// Finds point blocks by name and steps through them one at a time, panning to each and
        /// waiting for Enter before going on. A leading "*" turns the search into a substring
        /// match.
        /// </summary>
        public void FindPoint() // βρίσκει την θέση του point ανάλογα με το όνομα του
        {
            Editor ed = Active.Editor;

            PromptResult pdr = ed.GetString("\n Βρες το text:");
            HelpingTools h = new HelpingTools();
            // The string is used even if the prompt was cancelled; no status check is made.
            string userInput = pdr.StringResult;
            Point3d selPosition = Point3d.Origin;
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {

                ObjectId outid = Active.Database.BlockTableId;
                var blockId = ((BlockTable)outid.GetObject(OpenMode.ForRead))[BlockTableRecord.ModelSpace];
                var btr = (BlockTableRecord)blockId.GetObject(OpenMode.ForWrite);
                List<Point> list = h.GetAllPointList();
                List<Point> results = new List<Point>();
                foreach (var point in list)
                {
                    // "*12" keeps every point whose name contains "12"; without the star only an
                    // exact, case-sensitive name such as "12" matches.
                    if (userInput.StartsWith("*"))
                    {
                        if (point.Name.Contains(userInput.Remove(0, 1)))
                        {
                            results.Add(point);
                        }
                    }
                    else if (point.Name == userInput)
                        results.Add(point);

                }

                int counter = 0;
                PromptDoubleResult move = null;
                // With no match a message is written and the transaction still commits without
                // changes.
                if (results.Count == 0)
                {
                    ed.WriteMessage("Δεν βρέθηκε text!!!");
                }
                else
                {
                    foreach (var point in results)
                    {
                        // Each match's block reference supplies the position to pan to.
                        outid = point.ObjectId;

                        BlockReference b = (BlockReference)outid.GetObject(OpenMode.ForRead);
                        var point1 = b.GeometricExtents.MinPoint;
                        var point2 = b.GeometricExtents.MaxPoint;
                        selPosition = b.Position;

                        h.PanWin(ed, new Point2d(selPosition.X, selPosition.Y));
                        // Every match except the last prompts "Enter to continue"; the last one
                        // prompts "Enter to finish".
                        if (counter < results.Count - 1)
                        {
                            if (selPosition != Point3d.Origin)
                            {
                                // The distance prompt serves as a pause: it draws a dashed rubber
                                // band from the point, and AllowNone lets a bare Enter move on.
                                move = ed.GetDistance(new PromptDistanceOptions(
                                    $"\n{counter + 1}/{results.Count} text. Enter για συνέχεια...")
                                {
                                    BasePoint = selPosition,
                                    UseBasePoint = true,
                                    UseDashedLine = true,
                                    AllowNone = true
                                });

                                outid = point.ObjectId;

                                b = (BlockReference)outid.GetObject(OpenMode.ForRead);
                                point1 = b.GeometricExtents.MinPoint;
                                point2 = b.GeometricExtents.MaxPoint;
                                selPosition = b.Position;
                            }
                            counter++;
                        }
                        else
                        {
                            // A block at exactly the origin is panned to but gets no prompt.
                            if (selPosition != Point3d.Origin)
                                move = ed.GetDistance(new PromptDistanceOptions(
                                    $"\n{counter + 1}/{results.Count} text. Enter για τέλος...")
                                {
                                    BasePoint = selPosition,
                                    UseBasePoint = true,
                                    UseDashedLine = true,
                                    AllowNone = true
                                });
                            counter++;
                        }
                        // Escape at any prompt returns Cancel and stops the walk; Enter or a
                        // distance continues with the next match.
                        if (move == null) continue;
                        if (move.Status == PromptStatus.Cancel)
                        {
                            break;
                        }
                    }
                }

                tr.Commit();

            }
        }

        /// <summary>
        /// Makes the next layer holding non-bitonal images the only visible one, cycling through
        /// them in list order and remembering the choice in the selectedLayer setting.
        /// </summary>
        public void LayerNext()
        {
            HelpingTools h = new HelpingTools();
            ObjectIdCollection imColl = h.AllNonBitonalImagesColl();
            int n = 0;
            var im_layer = Settings.Default.selectedLayer;

            var tempLayerLst = new List<string>();
            h.listAllCadImages();

            // A null collection ends the command before any layer or setting changes.
            if (imColl == null) return;
            tempLayerLst = h.GetImageLayers(imColl);
            var activeLayerLst = h.GetActiveLayerLst(tempLayerLst);
            // With no active image layer the target falls back to the layer named "0".
            if (activeLayerLst.Count == 0)
            {
                im_layer = "0";
            }
            else if (activeLayerLst.Count == 1)
            {
                // With exactly one active image layer the next one in the list is chosen, wrapping
                // around: for [A,B,C] an active B gives C and an active C gives A.
                im_layer = activeLayerLst[0];
                n = tempLayerLst.IndexOf(im_layer);
                if (n == tempLayerLst.Count - 1)
                {
                    im_layer = tempLayerLst[0];
                }
                else
                {
                    im_layer = tempLayerLst[n + 1];
                }
            }
            else if (im_layer == "" || im_layer == null)
            {
                // With several active layers and no remembered one, the first image layer is
                // chosen.
                im_layer = tempLayerLst[0];
            }
            else
            {
                // Otherwise the step starts from the remembered layer; if it is not in the list n
                // stays 0 and the second layer, or the only one, is chosen.
                for (int i = 0; i < tempLayerLst.Count; i++)
                {
                    if (im_layer == tempLayerLst[i]) n = i;
                }
                if (n == tempLayerLst.Count - 1)
                {
                    im_layer = tempLayerLst[0];
                }
                else
                {
                    im_layer = tempLayerLst[n + 1];
                }
            }
            // Saved so the next call can continue the cycle from here.
            Settings.Default.selectedLayer = im_layer;
            // List.Remove drops only the first null entry before the list is passed on.
            tempLayerLst.Remove(null);
            // All image layers are frozen, then the target is activated, so only it stays shown
            // after the regen.
            h.FreezeLayers(tempLayerLst);
            h.ActivateLayer(im_layer);
            Active.Editor.Regen();
        }
        /// <summary>
        /// Same cycling as LayerNext but over layers holding bitonal images.
        /// </summary>
        public void RymoNext()
        {
            HelpingTools h = new HelpingTools();
            ObjectIdCollection imColl = h.AllBitonalImagesColl();
            int n = 0;
            var im_layer = Settings.Default.selectedLayer;
            h.listAllCadImages();

            if (imColl == null) return;
            var tempLayerLst = h.GetImageLayers(imColl);
            var activeLayerLst = h.GetActiveLayerLst(tempLayerLst);
            if (activeLayerLst.Count == 0)
            {
                // Unlike LayerNext, having no active layer selects the first image layer instead
                // of "0".
                im_layer = tempLayerLst[0];
            }
            else if (activeLayerLst.Count == 1)
            {
                im_layer = activeLayerLst[0];
                n = tempLayerLst.IndexOf(im_layer);
                if (n == tempLayerLst.Count - 1)
                {
                    im_layer = tempLayerLst[0];
                }
                else
                {
                    im_layer = tempLayerLst[n + 1];
                }
            }
            else if (im_layer == "" || im_layer == null)
            {
                im_layer = tempLayerLst[0];
            }
            else
            {
                for (int i = 0; i < tempLayerLst.Count; i++)
                {
                    if (im_layer == tempLayerLst[i]) n = i;
                }
                if (n == tempLayerLst.Count - 1)
                {
                    im_layer = tempLayerLst[0];
                }
                else
                {
                    im_layer = tempLayerLst[n + 1];
                }
            }
            Settings.Default.selectedLayer = im_layer;
            tempLayerLst.Remove(null);
            h.FreezeLayers(tempLayerLst);
            h.ActivateLayer(im_layer);
            Active.Editor.Regen();
        }
        /// <summary>
        /// Imports one or more image files chosen by the user, each in its own transaction, and
        /// reports the paths that failed.
        /// </summary>
        public void ImageImport()
        {
            Database db = Active.Database;
            Editor ed = Active.Editor;
            string notInserted = "";
            OpenFileDialog fileDiag = new OpenFileDialog()
            {
                Filter = "All Georeferenced Image Files|*.jpg;*.tif;*.png;*.bmp;*.jp2;*.ecw",
                Title = "Επιλέξτε τα αρχεία",
                Multiselect = true
            };

            if (fileDiag.ShowDialog() == DialogResult.OK)
            {

                bool boundary;
                // Answering No to the frames-only question sets boundary to true; Yes sets it to
                // false.
                if (MessageBox.Show("Θέλετε να εμφανιστούν μόνο τα πλαίσια των εικόνων;", "", MessageBoxButtons.YesNo) == DialogResult.No)
                {
                    boundary = true;
                }
                else
                {
                    boundary = false;
                }
                HelpingTools h = new HelpingTools();


                foreach (string s in fileDiag.FileNames)
                {
                    // A file that throws is recorded and skipped; the transaction is still
                    // committed, so earlier files stay inserted.
                    using (Transaction tr = db.TransactionManager.StartTransaction())
                    {
                        try
                        {
                            h.ImageImport(s, boundary);
                        }
                        catch
                        {

                            notInserted = notInserted + s + "\n";
                        }

                        tr.Commit();
                    }
                }
                ed.Regen();
                // Failed paths are joined with newlines and reported once after the regen.
                if (notInserted != "") ed.WriteMessage($"\nFiles {notInserted} are not inserted");
                fileDiag.InitialDirectory = Path.GetDirectoryName(fileDiag.FileName);

            }
        }
        /// <summary>
        /// Projects the selected points onto the picked section line and draws them at the picked
        /// point, their elevations relative to the base height.
        /// </summary>
        public void ProjectPoints()
        {
            HelpingTools h = new HelpingTools();
            PromptEntityOptions lineinfo = new PromptEntityOptions("\nΕπιλέξτε τη γραμμή τομής : ");
            lineinfo.SetRejectMessage("\n Πρέπει να επιλέξετε Line ή Polyline");
            lineinfo.AddAllowedClass(typeof(Line), true);
            lineinfo.AddAllowedClass(typeof(Polyline), true);
            PromptEntityResult resultline = Active.Editor.GetEntity(lineinfo);
            if (resultline.Status != PromptStatus.OK) return;
            TypedValue[] filterList =
            {
                new TypedValue((int)DxfCode.Start, "INSERT"),
                new TypedValue((int)DxfCode.BlockName, TOPOPOINT)
            };
            PromptSelectionOptions objPrompt = new PromptSelectionOptions();
            objPrompt.MessageForAdding = "\nΕπιλέξτε τα σημεία : ";
            PromptSelectionResult selRes = Active.Editor.GetSelection(objPrompt, new SelectionFilter(filterList));
            if (selRes.Status != PromptStatus.OK) return;
            PromptPointResult ppr = Active.Editor.GetPoint("\nΣημείο εισαγωγής της τομής : ");
            if (ppr.Status != PromptStatus.OK) return;
            PromptDoubleResult pdr = Active.Editor.GetDouble("\nΥψόμετρο βάσης : ");
            if (pdr.Status != PromptStatus.OK) return;
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                Curve line = (Curve)tr.GetObject(resultline.ObjectId, OpenMode.ForRead);
                // Only the curve's start and end points define the section; any vertices of a
                // polyline between them are not used.
                LineSegment section = new LineSegment(line.StartPoint.X, line.StartPoint.Y, line.EndPoint.X, line.EndPoint.Y);
                List<Point> points = h.GetSelectedPoints(selRes.Value.GetObjectIds());
                List<LayerInfo> listI = h.LayerLst();
                h.UnlockAllLayers();
                // Each projected point is inserted as a TOPO_POINT reference while all layers are
                // unlocked; the recorded lock states are restored afterwards.
                foreach (var point in Projector.Project(section, points, new Coordinate(ppr.Value.X, ppr.Value.Y), pdr.Value))
                {
                    h.InsertPOintRef(point, true, null, 0d);
                }
                h.LockOrginalLockedLayers(listI);
                tr.Commit();
            }
        }

    }
}
