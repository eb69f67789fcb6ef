' Adds CAD commands for raster images, layer cleanup, text export and replacement, web map lookup,
' sketch files and interactive polyline drawing. Two save handlers share freezedLayers. Before a
' DWG save, db_BeginSave freezes the image layers and records their names, and after the save
' db_SaveComplete thaws exactly those names. docCol_DocumentBecameCurrent rebinds db so these
' handlers follow the active drawing. While pd2 or pd3 is looping, ed_PointMonitor and the point
' prompt both add points to pois, and updatePoly2 or updatePoly3 rebuilds a preview polyline whose
' id is kept in PolyId. draw3dpoly and the two command handlers use a pair of flags to switch a
' 3DPOLY session on a chosen layer on and off.
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports Sydevex.Maps.Dwg
Imports System.Windows.Forms
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.DatabaseServices.Filters
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Geometry
Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.Colors
Imports Sydevex.Maps.Transforms
Imports NetTopologySuite.Geometries
Imports BelreZo
Imports SydevexCadLoader.Attributes
Imports SydevexCadLoader
Imports Application = ZwSoft.ZwCAD.ApplicationServices.Application


''' <summary>
''' Initialize and Terminate are empty, so all setup comes from the field initialisers, which run
''' when the instance is created. Each WithEvents field starts bound to the document or database
''' that is active at that moment.
''' </summary>
<CadCommandContainerAttribute()> _
Public Class clsObvaTec
    Implements IExtensionApplication

    Private WithEvents docCol As DocumentCollection = Application.DocumentManager
    ''' <summary>
    ''' Because db is declared WithEvents, assigning a new Database to it detaches BeginSave and
    ''' SaveComplete from the old database and attaches them to the new one.
    ''' docCol_DocumentBecameCurrent relies on this to move the handlers between drawings.
    ''' </summary>
    Private WithEvents db As Database = Application.DocumentManager.MdiActiveDocument.Database
    ''' <summary>
    ''' Holds the layer names that db_BeginSave froze for the current save. db_SaveComplete thaws
    ''' only these names, so layers that were already frozen before the save stay frozen.
    ''' </summary>
    Private freezedLayers As List(Of String)
    Public Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub
    ''' <summary>
    ''' Runs before each save of the watched database and does nothing unless the controlImageFreeze
    ''' setting is on. Only layers whose names start with "S-IMAGE" (case-sensitive) and that are
    ''' not yet frozen are frozen. The current layer is skipped because a current layer cannot be
    ''' frozen.
    ''' </summary>
    Private Sub db_BeginSave(sender As Object, e As DatabaseIOEventArgs) Handles db.BeginSave
        If My.Settings.controlImageFreeze Then
            Using t = db.TransactionManager.StartTransaction
                Dim lt As LayerTable = db.LayerTableId.GetObject(OpenMode.ForRead)
                ' The list is recreated on every save while the setting is on, even when the
                ' target is not a .dwg file. For example, saving to .dxf leaves the list empty,
                ' and SaveComplete then thaws nothing.
                freezedLayers = New List(Of String)
                If Path.GetExtension(e.FileName).ToLower = ".dwg" Then
                    For Each id As ObjectId In lt
                        Dim lr As LayerTableRecord = id.GetObject(OpenMode.ForRead)
                        ' Example: an unfrozen layer "S-IMAGE-ORTHO" that is not current gets
                        ' frozen and recorded. A layer "s-image" does not match because of its
                        ' case, and an "S-IMAGE" layer that is already frozen is left unrecorded.
                        If (Not lr.IsFrozen AndAlso lr.Name.StartsWith("S-IMAGE")) And id <> db.Clayer Then
                            ' The write is wrapped in a document lock because this code runs
                            ' inside a save event and not inside a command that already holds the
                            ' lock.
                            Using lock = Application.DocumentManager.MdiActiveDocument.LockDocument
                                freezedLayers.Add(lr.Name)
                                ' The record was opened for read while the table was scanned.
                                ' UpgradeOpen switches it to write so that IsFrozen can be set.
                                lr.UpgradeOpen()
                                lr.IsFrozen = True
                            End Using
                        End If
                    Next

                End If
                ' The freeze must be committed before the file is written, so that the saved
                ' drawing contains the frozen state.
                t.Commit()
            End Using


        End If
    End Sub
    ''' <summary>
    ''' Mirrors db_BeginSave after the file is written. It walks every layer and thaws each one
    ''' whose name is in freezedLayers, so the open drawing returns to how it looked before the save
    ''' while the file on disk keeps the layers frozen.
    ''' </summary>
    Private Sub db_SaveComplete(sender As Object, e As DatabaseIOEventArgs) Handles db.SaveComplete
        If My.Settings.controlImageFreeze Then
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Using t = db.TransactionManager.StartTransaction
                Dim ltid = db.LayerTableId
                Dim lt As LayerTable = ltid.GetObject(OpenMode.ForRead)
                For Each id As ObjectId In lt
                    Dim lr As LayerTableRecord = id.GetObject(OpenMode.ForRead)
                    If freezedLayers.Contains(lr.Name) Then
                        Using lock = Application.DocumentManager.MdiActiveDocument.LockDocument
                            lr.UpgradeOpen()
                            lr.IsFrozen = False
                        End Using
                    End If
                Next
                t.Commit()

            End Using
            ' A message and a regen happen only when BeginSave froze at least one layer. The regen
            ' redraws the images on the thawed layers.
            If freezedLayers.Any Then ed.WriteMessage(vbLf & String.Format("Freezed Layers {0} in saved Drawing.", String.Join(",", freezedLayers))) : ed.Regen()
        End If

    End Sub
    Private Sub docCol_DocumentBecameCurrent(sender As System.Object, e As DocumentCollectionEventArgs) Handles docCol.DocumentBecameCurrent
        ' The check skips the rebinding when no document is active, for example after the last
        ' drawing closes.
        If Application.DocumentManager.MdiActiveDocument IsNot Nothing Then db = Application.DocumentManager.MdiActiveDocument.Database
    End Sub

    ''' <summary>
    ''' Toggles the controlImageFreeze setting read by both save handlers. The prompt shows the
    ''' current value as its default, and AllowNone lets Enter end the prompt with status None.
    ''' Since settings are saved only in the Keyword branch, pressing Enter changes nothing.
    ''' </summary>
    Public Sub CONTROLIMAGEFREEZE()

        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim pko As New PromptKeywordOptions("" & vbLf & "Επιλέξτε ενεργοποίηση ή απενεργοποίση λειτουργίας κλεισίματος Layer εικόνων" & "<" & IIf(My.Settings.controlImageFreeze, "Yes", "No") & ">" & " [Yes/No]", "Yes No")
        pko.AllowNone = True
        Dim pr As PromptResult = ed.GetKeywords(pko)
        If pr.Status = PromptStatus.Keyword Then
            If pr.StringResult = "Yes" Then
                My.Settings.controlImageFreeze = True

            ElseIf pr.StringResult = "No" Then
                My.Settings.controlImageFreeze = False
            End If
            My.Settings.Save()
        End If

    End Sub

    ''' <summary>
    ''' Inserts every image file whose footprint meets a picked boundary polyline. The dialog
    ''' supplies the image folders. The candidate files may first be cut down using coordinates
    ''' encoded in their names, and each remaining file's real extent is then read and tested
    ''' against the boundary before the image is inserted.
    ''' </summary>
    Public Sub FindImages()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim pem As New PromptEntityOptions(vbCrLf & "Select bounding polyline:")
        Dim per As PromptEntityResult = ed.GetEntity(pem)
        If per.Status = PromptStatus.OK Then
            Dim dlg As New frmImagePathDb
            If dlg.ShowDialog = DialogResult.OK Then
                Using t = db.TransactionManager.StartTransaction
                    Dim bound As Polyline = per.ObjectId.GetObject(OpenMode.ForRead)
                    Dim d As New Sydevex.Maps.Dwg.DwgToGeom
                    Dim boundaryGeometry As Geometry = d.GetGeometry(bound)
                    ' A boundary whose first and last coordinates are equal is rebuilt as a
                    ' polygon, so the later Intersects test covers the enclosed area and not just
                    ' the outline. An open polyline stays a line, and only images it crosses are
                    ' found.
                    If boundaryGeometry.Coordinates.First.Equals(boundaryGeometry.Coordinates.Last) Then boundaryGeometry = d.GeometryFactory.CreatePolygon(d.GeometryFactory.CreateLinearRing(boundaryGeometry.Coordinates))
                    ' Each extension becomes a "*.ext" search pattern. With a three-letter
                    ' extension, the file search also returns longer extensions that begin with
                    ' it, so "*.tif" finds ".tiff" files as well.
                    Dim patterns = {"jpg", "ecw", "jp2", "tif", "bmp", "png"}
                    Dim files As New List(Of String)
                    ' Only entries that are enabled and whose folder exists are searched.
                    ' SearchInSubdirectories chooses between a recursive search and a
                    ' top-level-only search.
                    For Each imp In dlg.ImagePaths.Where(Function(x) x.Enabled And Directory.Exists(x.Path))
                        For Each pattern In patterns
                            files.AddRange(Directory.GetFiles(imp.Path, "*." & pattern, If(imp.SearchInSubdirectories, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)))
                        Next
                    Next
                    Dim boundaryEnvelope = boundaryGeometry.EnvelopeInternal
                    ' In name-pattern mode, the runs of X and Y in the pattern text mark where the
                    ' easting and northing digits sit in each file name. The first file serves as
                    ' the sample: its real envelope fixes a power-of-ten factor from digits to
                    ' coordinates, and its tile size.
                    If dlg.chkNamePattern.Checked Then
                        Dim one = files.FirstOrDefault
                        Dim oneenv As Envelope = GdalUtil.FromGdalDataset(one)
                        Dim xStart As Integer = dlg.cmbPattern.Text.IndexOf("X")
                        Dim xEnd As Integer = dlg.cmbPattern.Text.LastIndexOf("X")
                        Dim yStart As Integer = dlg.cmbPattern.Text.IndexOf("Y")
                        Dim yEnd As Integer = dlg.cmbPattern.Text.LastIndexOf("Y")
                        Dim filevalue As String = Path.GetFileNameWithoutExtension(one)
                        Dim lenfactorx As Integer = 0
                        Dim lenfactory As Integer = 0
                        Try
                            ' The factor is 10 raised to the rounded log10 of (real MinX / name
                            ' digits). Example: pattern "XXXX_YYYY", sample "4821_4205" with MinX
                            ' 482100 and MinY 4205000 gives 482100/4821 = 100, so lenfactorx is
                            ' 100. The Y ratio is 1000, so lenfactory is 1000.
                            lenfactorx = 10 ^ Math.Round(Math.Log10(oneenv.MinX / CDbl(filevalue.Substring(xStart, (xEnd - xStart) + 1))), 0)

                        Catch

                        End Try
                        ' A failed parse or a substring outside the name leaves the factor at 0. A
                        ' ratio that rounds to a negative power, for example 0.1, also stores 0 in
                        ' the Integer. Either case sends the search down the Else branch.
                        Try
                            lenfactory = 10 ^ Math.Round(Math.Log10(oneenv.MinY / CDbl(filevalue.Substring(yStart, (yEnd - yStart) + 1))), 0)
                        Catch

                        End Try
                        ' Both factors must be positive for the name filter to run. Otherwise the
                        ' file list is emptied, and no image is inserted.
                        If lenfactorx > 0 And lenfactory > 0 Then
                            ' Names shorter than the pattern are dropped first, so the Substring
                            ' calls below stay inside each name.
                            files = files.Where(Function(c) Path.GetFileNameWithoutExtension(c).Length >= dlg.cmbPattern.Text.Length).ToList
                            ' Each file's envelope is estimated from its name alone. The minimum
                            ' corner is the digits times the factor, and the width and height are
                            ' copied from the sample. Only files whose estimated box meets the
                            ' boundary's bounding box are kept, as a coarse filter before the
                            ' exact test below.
                            Dim tupleenvelope = files.Select(Function(x)
                                                                 Dim fname As String = Path.GetFileNameWithoutExtension(x)
                                                                 Dim minx As Double = lenfactorx * CDbl(fname.Substring(xStart, (xEnd - xStart) + 1))
                                                                 Dim miny As Double = lenfactory * CDbl(fname.Substring(yStart, (yEnd - yStart) + 1))
                                                                 Dim maxx As Double = minx + oneenv.Width
                                                                 Dim maxy As Double = miny + oneenv.Height
                                                                 Return New Tuple(Of String, Envelope)(x, New Envelope(minx, maxx, miny, maxy))
                                                             End Function).Where(Function(x) x.Item2.Intersects(boundaryEnvelope))

                            files = (From x In tupleenvelope Select x.Item1).ToList
                        Else
                            files = New List(Of String) From {}
                        End If


                    End If
                    ' The progress meter is advanced once per file, so its limit is the number of
                    ' candidates left after filtering.
                    Dim psm As New ProgressMeter
                    psm.Start("Searching for files")
                    psm.SetLimit(files.Count)
                    Dim countimages As Integer = 0
                    Dim ht As New HelpingTools
                    For Each f In files
                        ' The real extent of each file is read and turned into a closed five-point
                        ' rectangle. This rectangle is tested against the boundary geometry
                        ' itself, not against its envelope.
                        Dim genv As Envelope = GdalUtil.FromGdalDataset(f)
                        Dim rectfoundpolygon As Geometry = New Polygon(New LinearRing(New Coordinate() {New Coordinate(genv.MinX, genv.MinY), New Coordinate(genv.MinX, genv.MaxY), New Coordinate(genv.MaxX, genv.MaxY), New Coordinate(genv.MaxX, genv.MinY), New Coordinate(genv.MinX, genv.MinY)}))
                        If boundaryGeometry.Intersects(rectfoundpolygon) Then
                            ' Only files that pass this exact test are inserted and counted.
                            ht.ImageImport(f, True)
                            countimages += 1
                        End If
                        psm.MeterProgress()
                    Next
                    psm.Stop()
                    ed.WriteMessage(vbCrLf & String.Format("{0} images inserted", countimages))
                    t.Commit()
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes a world file for the picked raster image from its placement in the drawing. The pixel
    ''' size is the drawn width divided by the pixel count. Example: 2000 pixels placed 1000 units
    ''' wide give 0.5.
    ''' </summary>
    Public Sub EXPORTTFW()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim perres As PromptEntityResult
        perres = ed.GetEntity("Επιλέξτε την εικόνα")


        If perres.Status = PromptStatus.OK Then
            Using trans = db.TransactionManager.StartTransaction
                ' The class name is checked before the cast, so any other picked entity only
                ' produces a message.
                If perres.ObjectId.ObjectClass.Name = "AcDbRasterImage" Then
                    Dim ri As RasterImage = perres.ObjectId.GetObject(OpenMode.ForRead)
                    ' The same value is used for both axes. The file therefore gets square pixels,
                    ' zero rotation terms and a negative Y size, because rows run downward.
                    Dim xscalef As Double = ri.Width / ri.ImageWidth
                    Dim imagefile As String
                    Dim tfwfile As String
                    imagefile = CType(ri.ImageDefId.GetObject(OpenMode.ForRead), RasterImageDef).ActiveFileName
                    ' The sidecar extension is the first and last letter of the image extension
                    ' plus "w", for example tif gives tfw. For jpg, "jgw" is used when it exists,
                    ' and otherwise "jpw" is written.
                    If imagefile.ToLower.EndsWith("jpg") = True Then
                        tfwfile = imagefile.Substring(0, imagefile.Length - 3) & "jgw"
                        If IO.File.Exists(tfwfile) = False Then
                            tfwfile = imagefile.Substring(0, imagefile.Length - 3) & "jpw"
                        End If
                    ElseIf imagefile.ToLower.EndsWith("ecw") = True Then
                        tfwfile = imagefile.Substring(0, imagefile.Length - 3) & "eww"
                    ElseIf imagefile.ToLower.EndsWith("jp2") = True Then
                        tfwfile = imagefile.Substring(0, imagefile.Length - 3) & "j2w"
                    ElseIf imagefile.ToLower.EndsWith("tif") = True Then
                        tfwfile = imagefile.Substring(0, imagefile.Length - 3) & "tfw"
                    ElseIf imagefile.ToLower.EndsWith("bmp") = True Then
                        tfwfile = imagefile.Substring(0, imagefile.Length - 3) & "bpw"
                    ElseIf imagefile.ToLower.EndsWith("png") = True Then
                        tfwfile = imagefile.Substring(0, imagefile.Length - 3) & "pgw"
                    Else
                        ' Any other extension, such as tiff or jpeg, gets a w appended: x.tiffw.
                        tfwfile = imagefile & "w"
                    End If

                    ' FileClose with no arguments closes every file opened through FileOpen, which
                    ' frees file number 1 before it is reused.
                    FileClose()
                    FileOpen(1, tfwfile, Microsoft.VisualBasic.OpenMode.Output)
                    ' Lines are written in world-file order: x size, two rotation terms, y size,
                    ' then the centre of the top-left pixel. Position is taken as the lower-left
                    ' corner. Example: position (1000, 2000), height 500 and pixel 0.5 give C =
                    ' 1000.25 and F = 2499.75.
                    WriteLine(1, xscalef) : WriteLine(1, 0) : WriteLine(1, 0) : WriteLine(1, -xscalef) : WriteLine(1, ri.Position.X + xscalef / 2) : WriteLine(1, ri.Position.Y + ri.Height - xscalef / 2)
                    FileClose()
                Else
                    ed.WriteMessage("Το αντικείμενο που επιλέξατε δεν είναι raster image")

                End If
                ' The transaction only read objects, so it is aborted.
                trans.Abort()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Moves every entity in every block table record to layer "0": model space, layouts and block
    ''' definitions. Before the move, ByLayer colour, linetype and lineweight are replaced by the
    ''' old layer's values, so each entity looks the same afterwards.
    ''' </summary>
    Public Sub MERGELAYERS()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Using trans = db.TransactionManager.StartTransaction
            ' Layers are unlocked and thawed first, because entities on locked layers cannot be
            ' opened for write in the loop below.
            UnlockUnfreezeLayer("*")
            Dim layerTbl As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForRead)
            Dim selresult As PromptSelectionResult = ed.SelectAll
            Dim ss As SelectionSet = selresult.Value

            Dim ColorByLayerORIGINAL As Color
            ' ACI index 256 is the ByLayer colour, and it is used to recognise entities that
            ' inherit their colour.
            ColorByLayerORIGINAL = Color.FromColorIndex(ColorMethod.ByAci, 256)
            Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
            For Each btrId As ObjectId In bt
                Dim btr As BlockTableRecord = btrId.GetObject(OpenMode.ForWrite)
                For Each enId As ObjectId In btr
                    Dim en As Entity = enId.GetObject(OpenMode.ForWrite)
                    ' The entity's layer name indexes the layer table to give the record whose
                    ' properties are copied.
                    Dim lr As LayerTableRecord = layerTbl(en.Layer).GetObject(OpenMode.ForRead)
                    Dim ltr As LinetypeTableRecord = lr.LinetypeObjectId.GetObject(OpenMode.ForRead)
                    If en.Color = ColorByLayerORIGINAL Then
                        ' Example: an entity with ByLayer colour on a layer whose colour is 1 is
                        ' given explicit colour 1 before it moves to layer "0".
                        en.Color = lr.Color
                    End If
                    If en.Linetype = "ByLayer" Then
                        en.Linetype = ltr.Name
                    End If
                    If en.LineWeight = LineWeight.ByLayer Then
                        en.LineWeight = lr.LineWeight
                    End If
                    en.Layer = "0"
                Next
            Next
            trans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Builds a tab-separated report with one row per layer and puts it on the clipboard. Each row
    ''' shows whether colour, linetype and lineweight are all ByLayer, whether the checked entity
    ''' types lie at Z = 0, and how many entities of each .NET type the layer holds. As a side
    ''' effect, TEXT entities with an empty string are erased.
    ''' </summary>
    Public Sub LAYCAT()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Dim all As String = "Layer" & vbTab & "Color" & vbTab & "Linetype" & vbTab & "Lineweight" & vbTab & "Elevation/Z" & vbTab & "Object types / counts" & vbCrLf

        ' Unlocking and thawing every layer lets the empty texts on locked layers be erased and
        ' makes entities on frozen layers part of the selections.
        UnlockUnfreezeLayer("*")
        Using trans = db.TransactionManager.StartTransaction
            Dim layertableid As ObjectId = db.LayerTableId
            Dim layerTbl As LayerTable = layertableid.GetObject(OpenMode.ForRead)
            Dim ColorByLayerORIGINAL As Color
            ColorByLayerORIGINAL = Color.FromColorIndex(ColorMethod.ByAci, 256)
            For Each idlayer As ObjectId In layerTbl
                Dim layer As LayerTableRecord = idlayer.GetObject(OpenMode.ForRead)
                Dim ss As SelectionSet = SelSetGetLayer(layer.Name, "*")
                Dim typeCounts As New SortedList(Of String, Long)
                ' These defaults remain when the layer is empty or every entity matches. A single
                ' entity that differs switches the column to "*VARIES*" for good.
                Dim colorValue As String = "ByLayer"
                Dim linetype As String = "ByLayer"
                Dim lineweightValue As String = "ByLayer"
                Dim elevation As String = "0"
                If ss IsNot Nothing Then
                    Dim ids() = ss.GetObjectIds
                    For Each idobj In ids
                        Dim obj As Entity = idobj.GetObject(OpenMode.ForRead)
                        ' TypeName gives the .NET class name of the entity, such as "Line" or
                        ' "DBText", so the counts are grouped by class.
                        If typeCounts.ContainsKey(TypeName(obj)) Then
                            typeCounts(TypeName(obj)) += 1
                        Else
                            typeCounts.Add(TypeName(obj), 1)
                        End If
                        If obj.Color <> ColorByLayerORIGINAL Then colorValue = "*VARIES*"
                        If obj.Linetype <> "ByLayer" Then linetype = "*VARIES*"
                        If obj.LineWeight <> LineWeight.ByLayer Then lineweightValue = "*VARIES*"
                        ' Only these five types are checked for elevation. Any other type never
                        ' changes the elevation column.
                        Select Case TypeName(obj)
                            Case "Polyline"
                                If TryCast(obj, Polyline).Elevation <> 0.0 Then elevation = "*VARIES*"
                            Case "Polyline2d"
                                If TryCast(obj, Polyline2d).Elevation <> 0.0 Then elevation = "*VARIES*"
                            Case "Line"
                                If TryCast(obj, Line).StartPoint.Z <> 0.0 Or TryCast(obj, Line).EndPoint.Z <> 0.0 Then elevation = "*VARIES*"
                            Case "Arc"
                                If TryCast(obj, Arc).Center.Z <> 0.0 Then elevation = "*VARIES*"
                            Case "Circle"
                                If TryCast(obj, Circle).Center.Z <> 0.0 Then elevation = "*VARIES*"
                        End Select
                    Next
                End If
                ' A second selection, limited to TEXT, finds texts whose string is empty and
                ' erases them.
                ss = SelSetGetLayer(layer.Name, "TEXT")
                If ss IsNot Nothing Then
                    Dim ids() = ss.GetObjectIds
                    For Each idobj In ids
                        Dim obj As DBText = trans.GetObject(idobj, OpenMode.ForWrite)
                        If obj.TextString = "" Then obj.Erase(True)

                    Next
                End If

                all += layer.Name & vbTab & colorValue & vbTab & linetype & vbTab & lineweightValue & vbTab & elevation

                ' SortedList keeps its keys in sorted order, so the type counts come out
                ' alphabetically. Example row: "WALLS, ByLayer, *VARIES*, ByLayer, 0, Line:12,
                ' Polyline:3", with tabs between the fields.
                For idx As Long = 0 To typeCounts.Count - 1
                    all += vbTab & typeCounts.Keys(idx) & ":" & typeCounts.Values(idx)
                Next

                all += vbCrLf
            Next


            trans.Commit()
        End Using

        ' The header row is always present, so the clipboard text is never empty.
        Clipboard.SetText(all)
        MsgBox("Ο κατάλογος με τα αντικείμενα / ιδιότητες του κάθε layer βρίσκεται στο Clipboard. Κάντε paste στο Excel για να το δείτε", MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Lets the user repoint raster image definitions to new files. All definitions are found by
    ''' scanning handles, shown in a dialog, and each row marked as modified gets its new path and
    ''' is reloaded.
    ''' </summary>
    Public Sub ChangeImageLocation()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim imageDefs As New List(Of fImage)
        Using acTrans As Transaction = db.TransactionManager.StartTransaction()
            Dim cdid As ObjectId = Nothing
            ' Handseed is the next handle the database will assign, so 0 through Handseed − 1
            ' covers every handle in use. Example: a Handseed of 500 means handles 0 to 499 are
            ' tried.
            For i As Long = 0 To db.Handseed.Value - 1
                ' Handles that map to no object are filtered by the Null and erased checks below,
                ' and the Any test skips an id that has already been added.
                db.TryGetObjectId(New Handle(i), cdid)
                If cdid <> ObjectId.Null And Not cdid.IsErased Then
                    If cdid.ObjectClass.Name = "AcDbRasterImageDef" Then
                        If Not imageDefs.Any(Function(x) x.ObjectId = cdid) Then
                            Dim rid As RasterImageDef = cdid.GetObject(OpenMode.ForRead)

                            imageDefs.Add(New fImage(rid))
                        End If
                    End If
                End If
            Next
            acTrans.Commit()
        End Using

        Dim dlg As New frmChangeImageLocation(imageDefs)
        If Application.ShowModalDialog(dlg) = DialogResult.OK Then

            Using acTrans As Transaction = db.TransactionManager.StartTransaction()
                ' Raster reactors are off while the definitions change, and they are switched back
                ' on after the loop.
                RasterImage.EnableReactors(False)
                For Each row As DataGridViewRow In dlg.dgvImages.Rows
                    Dim f As fImage = row.DataBoundItem
                    If f.IsModified Then
                        Dim rid As RasterImageDef = f.ObjectId.GetObject(OpenMode.ForRead)
                        rid.UpgradeOpen()
                        ' An empty NewPath leaves the source file unchanged, but the definition is
                        ' still reloaded.
                        If Not String.IsNullOrEmpty(f.NewPath) Then rid.SourceFileName = f.NewPath
                        rid.Load()
                    End If
                Next
                RasterImage.EnableReactors(True)

                acTrans.Commit()
            End Using

        End If
    End Sub

    Public Sub TwSetGEPoint()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim ppr As PromptPointResult = ed.GetPoint(vbLf & "Επιλέξτε το σημείο")
        ' Cancelling the point pick skips the call.
        If ppr.Status = PromptStatus.OK Then SetGoogleCoords(ppr.Value)
    End Sub

    ''' <summary>
    ''' Opens Bing Maps centred on a picked point. A keyword answer changes the stored map style and
    ''' asks for the point again. The point is converted with Predefined.Egsa2Wgs, and the result's
    ''' Y and X are used as latitude and longitude.
    ''' </summary>
    Public Sub TwSetBMPoint()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim ppo As PromptPointOptions = New PromptPointOptions(vbLf & "Επιλέξτε το σημείο ή τη μορφή του χάρτη Bing Maps " & "<" & My.Settings.BingStyle & "> [Map/Hybrid/Satellite/Bird's eye]", "Map Hybrid Satellite Bird")
        Dim ppr As PromptPointResult = ed.GetPoint(ppo)
        Dim pts As String
        If ppr.Status = PromptStatus.Keyword Then
            My.Settings.BingStyle = ppr.StringResult
            ppr = ed.GetPoint(vbLf & "Επιλέξτε το σημείο" & ":")
        End If
        If ppr.Status = PromptStatus.OK Then
            Dim p As Point3d = ppr.Value
            Dim c As New Coordinate(p.X, p.Y)
            Dim zoom As Long = GetViewZoom()
            c = Predefined.Egsa2Wgs.MathTransform.Transform(c)
            ' Map styles become the one-letter style values in the address: Satellite gives a, Map
            ' gives r, Hybrid gives h and Bird gives o.
            Select Case My.Settings.BingStyle
                Case "Satellite"
                    pts = "a"
                Case "Map"
                    pts = "r"
                Case "Hybrid"
                    pts = "h"
                Case "Bird"
                    pts = "o"
            End Select
            ' Invariant numbers, so the address reads the same in every culture.
            Dim lat = c.Y.ToString(Globalization.CultureInfo.InvariantCulture), lon = c.X.ToString(Globalization.CultureInfo.InvariantCulture)
            ' With SetPin on, the same latitude and longitude are also passed as an "rtp=pos."
            ' point, so the map shows a pin at the picked spot as well as centring on it.
            If My.Settings.SetPin Then
                Process.Start("http://maps.bing.com/?cp=" & lat & "~" & lon & "&lvl=" & zoom & "&style=" & pts & "&rtp=pos." & lat & "_" & lon)
            Else
                Process.Start("http://maps.bing.com/?cp=" & lat & "~" & lon & "&lvl=" & zoom & "&style=" & pts)
            End If
            ' Settings, including a style chosen by keyword, are written only after a point has
            ' been picked.
            My.Settings.Save()
        End If

    End Sub


    ''' <summary>
    ''' Opens the files whose names begin with the text of a picked TEXT entity, searching the saved
    ''' folder and all its subfolders. Pressing Enter at the pick prompt lets the user change the
    ''' folder instead.
    ''' </summary>
    Public Sub DISPLAYFILEBYNAME()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' On first use no folder is stored yet, so one must be chosen before the search can run.
        If String.IsNullOrEmpty(My.Settings.lastpath) Then
            Dim fbd As New FolderBrowserDialog()
            If fbd.ShowDialog = DialogResult.OK Then
                My.Settings.lastpath = fbd.SelectedPath
                My.Settings.Save()
            Else
                ' No folder to search in: the command ends.
                Exit Sub
            End If
        End If
        Dim peo As New PromptEntityOptions(vbLf & String.Format("Επιλέξτε το text (enter για επιλογή φακέλου αναζήτησης):"))
        peo.SetRejectMessage(vbLf & "Πρέπει να επιλέξετε TEXT")
        ' With exact-match set to True, only DBText itself is accepted and subclasses of it are
        ' rejected.
        peo.AddAllowedClass(GetType(DBText), True)
        peo.AllowNone = True
        Dim perres As PromptEntityResult = ed.GetEntity(peo)
        If perres.Status = PromptStatus.None Then
            Dim fbd As New FolderBrowserDialog() With {.SelectedPath = My.Settings.lastpath}
            If fbd.ShowDialog = DialogResult.OK Then
                My.Settings.lastpath = fbd.SelectedPath
                My.Settings.Save()
            End If
            ' The dialog starts at the saved folder, so if it is cancelled, the message still
            ' shows that folder.
            ed.WriteMessage(vbCrLf & "Ο φάκελος αναζήτησης τέθηκε στο " + fbd.SelectedPath)
        ElseIf perres.Status = PromptStatus.OK Then
            Using t = db.TransactionManager.StartTransaction()
                Dim dbt As DBText = perres.ObjectId.GetObject(OpenMode.ForRead)
                Dim searchText As String = dbt.TextString
                ' Example: the text "A12" builds the pattern "A12*.*", which finds "A12.pdf" and
                ' "A12_rev.dwg" but not "B_A12.pdf".
                Dim files = Directory.GetFiles(My.Settings.lastpath, searchText & "*.*", SearchOption.AllDirectories)
                For Each foundFile As String In files
                    ' Only files whose extension passes KnownExtension are opened.
                    If KnownExtension(Path.GetExtension(foundFile)) Then
                        Process.Start(foundFile)
                    End If
                Next
                ' The "not found" message depends on whether any file matched at all, not on
                ' whether any file was opened.
                If Not files.Any Then
                    MsgBox(String.Format("Το αρχείο {0} δεν βρέθηκε στο path {1}", searchText, My.Settings.lastpath), MsgBoxStyle.Information)
                End If

                t.Commit()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Opens the sketch files for the parcel under a picked point. On layer "S-DIANOMH_A3" it finds
    ''' a polyline whose bounding box contains the point, then a text whose insertion point lies
    ''' inside that box. It then opens the JPG and PDF files in the KROKI folder beside the drawing
    ''' whose names contain that text.
    ''' </summary>
    Public Sub KROKI()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim layerschema = "S-DIANOMH_A3"
        Dim ppr As PromptPointResult = ed.GetPoint(vbCrLf & "Επιλέξτε το σημείο")
        If ppr.Status = PromptStatus.OK Then

            Dim dbpoint As Point3d = ppr.Value
            ' The layer is unlocked and thawed before selecting, so that its objects can be found.
            UnlockUnfreezeLayer(layerschema)
            ' Polylines and texts are requested in one set, and the loops below separate them by
            ' ObjectClass name.
            Dim ss As SelectionSet = SelSetGetLayer(layerschema, "LWPOLYLINE,TEXT")
            If ss Is Nothing = False Then
                Using trans = db.TransactionManager.StartTransaction
                    Dim selectedpoly As Polyline
                    Dim ids() = ss.GetObjectIds
                    For Each idobj In ids
                        If idobj.ObjectClass.Name = "AcDbPolyline" Then
                            Dim poly As Polyline = idobj.GetObject(OpenMode.ForRead)
                            ' The test uses the polyline's bounding box, not its outline. When
                            ' several boxes contain the point, the last one in selection order
                            ' wins.
                            If (poly.GeometricExtents.MinPoint.X <= dbpoint.X) Then
                                If (poly.GeometricExtents.MaxPoint.X >= dbpoint.X) Then
                                    If (poly.GeometricExtents.MinPoint.Y <= dbpoint.Y) Then
                                        If (poly.GeometricExtents.MaxPoint.Y >= dbpoint.Y) Then
                                            selectedpoly = poly
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                    Dim selectedtext As String
                    If selectedpoly Is Nothing = False Then

                        For Each idobj As ObjectId In ss.GetObjectIds
                            If idobj.ObjectClass.Name = "AcDbText" Then
                                Dim entext As DBText = idobj.GetObject(OpenMode.ForRead)
                                ' The same bounding-box test is applied to each text's insertion
                                ' point. When several texts qualify, the last one found supplies
                                ' the search string.
                                If selectedpoly.GeometricExtents.MinPoint.X <= entext.Position.X Then
                                    If selectedpoly.GeometricExtents.MaxPoint.X >= entext.Position.X Then
                                        If selectedpoly.GeometricExtents.MinPoint.Y <= entext.Position.Y Then
                                            If selectedpoly.GeometricExtents.MaxPoint.Y >= entext.Position.Y Then
                                                selectedtext = entext.TextString
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    End If
                    If Not String.IsNullOrEmpty(selectedtext) Then
                        Dim krokiFolder As String = IO.Path.Combine(Path.GetDirectoryName(db.Filename), "KROKI")
                        If Directory.Exists(krokiFolder) Then
                            Dim files() = Directory.GetFiles(krokiFolder, String.Format("*{0}*.pdf", selectedtext))
                            Dim jpg() = Directory.GetFiles(krokiFolder, String.Format("*{0}*.jpg", selectedtext))
                            ' JPG files are opened before PDF files, and each one opens in its
                            ' associated program.
                            For Each fi In jpg
                                Process.Start(fi)
                            Next
                            For Each fi In files
                                Process.Start(fi)
                            Next
                        End If

                    End If
                    trans.Commit()
                End Using
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes each selected TEXT entity to a text file as "string;X;Y" on its own line. Example:
    ''' "A12;482134.5;4205011.2". The coordinates are formatted with the current culture.
    ''' </summary>
    Public Sub TEXT2FILE()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim per As PromptSelectionResult = ed.GetSelection(New SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, "TEXT")}))
        If per.Status = PromptStatus.OK Then
            Dim ss As SelectionSet = per.Value
            Dim sfd As New SaveFileDialog With {.Filter = "*.txt|*.txt"}

            ' Cancelling the save dialog ends the command without writing anything.
            If sfd.ShowDialog <> DialogResult.OK Then

            Else
                Dim sw As New StreamWriter(sfd.FileName)

                Using trans = db.TransactionManager.StartTransaction()
                    For Each objid In ss.GetObjectIds
                        Dim txt As DBText = objid.GetObject(OpenMode.ForRead)
                        sw.WriteLine(String.Join(";", txt.TextString, txt.Position.X, txt.Position.Y))
                    Next
                    trans.Commit()
                End Using
                sw.Close()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies rules from a file with one "search;replacement" pair per line to every TEXT entity
    ''' in the drawing. For each text, the first rule whose search part occurs in it is applied.
    ''' </summary>
    Public Sub ReplaceString()

        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Dim ofd As New OpenFileDialog With {.Filter = "*.txt|*.txt"}
        If ofd.ShowDialog = DialogResult.OK Then
            Dim sr As New StreamReader(ofd.FileName)
            Dim replacecode As List(Of String())

            replacecode = New List(Of String())
            While Not sr.EndOfStream
                replacecode.Add(sr.ReadLine.Split(";"c))
            End While
            sr.Close()

            ' The selection covers TEXT entities on every layer.
            Dim ss = SelSetGetLayer("*", "TEXT")
            ' No text in the drawing: nothing to replace.
            If ss Is Nothing Then Exit Sub
            Dim ct As Integer
            Using trans = db.TransactionManager.StartTransaction()
                For Each objid In ss.GetObjectIds
                    Dim dbtext As DBText = objid.GetObject(OpenMode.ForRead)
                    ' A rule with an empty search part is contained in every text, so it matches
                    ' them all.
                    If replacecode.Any(Function(x) dbtext.TextString.Contains(x(0))) Then
                        dbtext.UpgradeOpen()
                        Dim repl = replacecode.First(Function(x) dbtext.TextString.Contains(x(0)))
                        ' The whole string is replaced, not just the matching part. Example: the
                        ' rule "OLD;NEW" turns "OLD-12" into "NEW".
                        dbtext.TextString = repl(1)
                        ct += 1
                    End If
                Next
                trans.Commit()
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Builds a block from a picked polyline and inserts it in model space at the polyline's
    ''' lower-left extents corner. The block is made by TwKanavos.Kanavos using dialog parameters
    ''' that start from the saved settings.
    ''' </summary>
    Public Sub TwModelKanavos()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Using trans = db.TransactionManager.StartTransaction
            Dim pemline As New PromptEntityOptions("Επιλέξτε την polyline")
            pemline.SetRejectMessage("Δεν επιλάξατε polyline")
            pemline.AddAllowedClass(GetType(Polyline), True)
            Dim per As PromptEntityResult = ed.GetEntity(pemline)
            ' Exit Sub leaves the Using block, which disposes the open transaction without
            ' committing it.
            If per.Status <> PromptStatus.OK Then ed.WriteMessage(vbCrLf & String.Format("Δεν επιλέξατε polyline")) : Exit Sub

            Dim dialog As New dlgKanavosParameters(My.Settings.KanavosParameters)

            If dialog.ShowDialog = DialogResult.OK Then
                Dim poly As Polyline = per.ObjectId.GetObject(OpenMode.ForRead)

                Dim kano As New TwKanavos(Application.DocumentManager.MdiActiveDocument)
                Dim blockid = kano.Kanavos(poly, dialog.MapScale, dialog.TextBorderDistance, dialog.TextHeight, dialog.CrossSize, dialog.CrossDistance, dialog.Direction)

                Dim bt As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
                Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)
                ' The reference is created at the origin, and its Position is then set to the
                ' extents minimum corner of the polyline.
                Dim blkref As BlockReference = New BlockReference(New Point3d(0, 0, 0), blockid) With {.Position = poly.GeometricExtents.MinPoint}

                btr.AppendEntity(blkref)
                trans.AddNewlyCreatedDBObject(blkref, True)

                ' The dialog's new values are stored in the settings, so the next run starts from
                ' them.
                My.Settings.KanavosParameters = dialog.UserNewSettingValues
            End If
            trans.Commit()
        End Using

    End Sub


    ''' <summary>
    ''' Installs the menu file named in cuxfilename. The path is built relative to the running
    ''' assembly as "..\cui\Basic" or "..\cui\Pro", chosen by the pro flag.
    ''' </summary>
    Public Sub GLOADMENU(pro As Boolean)

        Dim cuxfilename As String = "TopoNoesisZw.cuix"
        Dim cuxFolder As String = "Basic"
        If pro Then cuxFolder = "Pro"
        Dim applicationname As String = ""

        ' Example: with pro True, the file is looked for at "<assembly folder>\..\cui\Pro\"
        ' followed by cuxfilename.
        Dim cuxfullpath As String = IO.Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "..", "cui", cuxFolder, cuxfilename)
        Dim installer As New CadMenuInstaller(GetType(ZwSoft.ZwCAD.ApplicationServices.Application), "TopoNoesis", New System.IO.FileInfo(cuxfullpath), applicationname)
        installer.InstallMenus()

    End Sub

    ''' <summary>
    ''' Collects node-snapped points while pd2 or pd3 is looping, so hovering over a node adds a
    ''' vertex without a click. Each new point triggers a rebuild of the preview.
    ''' </summary>
    Private Sub ed_PointMonitor(sender As System.Object, e As PointMonitorEventArgs) Handles ed.PointMonitor

        If isDrawing2 = False And isDrawing3 = False Then Return

        ' The test is for equality, so the active snap mask must be exactly Node. A mask that
        ' combines Node with other modes fails it.
        If e.Context.ObjectSnapMask <> ObjectSnapMasks.Node Then Return

        Dim pt As Point3d = e.Context.ObjectSnappedPoint
        ' A snapped point at the origin is treated as no snap and ignored.
        If pt.DistanceTo(Point3d.Origin) = 0 Then Return
        ' The point must not already be in pois, and its history must show an object snap. Moving
        ' over the same node twice therefore adds it only once.
        If Not pois.Contains(pt) AndAlso (e.Context.History And PointHistory.ObjectSnapped) <> 0 Then
            pois.Add(pt)

            If isDrawing3 Then
                updatePoly3()
            Else
                updatePoly2()
            End If
        End If

    End Sub

    ''' <summary>
    ''' isDrawing2 and isDrawing3 are set by pd2 and pd3 while their loops run. pois is the shared
    ''' vertex list, and PolyId is the preview polyline, or Null when no preview exists.
    ''' </summary>
    Private isDrawing3, isDrawing2 As Boolean
    Dim pois As New Point3dCollection
    Dim PolyId As ObjectId
    ''' <summary>
    ''' Redraws the 3D preview by erasing the previous polyline and creating a new one from all
    ''' points in pois. The lock is taken here because the method is also called from the point
    ''' monitor, outside the command context.
    ''' </summary>
    Public Sub updatePoly3()
        Dim docu As Document = Application.DocumentManager.MdiActiveDocument
        Using Application.DocumentManager.MdiActiveDocument.LockDocument
            Using trans As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction

                ' Queueing a graphics flush and then flushing and updating the screen after the
                ' commit makes the preview show while the point prompt is still active.
                docu.TransactionManager.QueueForGraphicsFlush()
                If PolyId <> ObjectId.Null Then
                    Dim e As Polyline3d = trans.GetObject(PolyId, OpenMode.ForWrite)
                    e.Erase(True)
                    PolyId = ObjectId.Null
                End If

                ' With fewer than two points nothing is drawn. Example: after Back leaves one
                ' point, the old preview is erased and PolyId stays Null.
                If pois.Count >= 2 Then
                    Dim bt As BlockTable = trans.GetObject(docu.Database.BlockTableId, OpenMode.ForRead, False)
                    Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)
                    Dim newPoly3d As New Polyline3d(Poly3dType.SimplePoly, pois, False)
                    btr.AppendEntity(newPoly3d)
                    trans.AddNewlyCreatedDBObject(newPoly3d, True)
                    PolyId = newPoly3d.ObjectId

                End If
                trans.Commit()

            End Using
            docu.TransactionManager.FlushGraphics()
            docu.Editor.UpdateScreen()
        End Using
    End Sub
    ''' <summary>
    ''' Does the same as updatePoly3 but builds a lightweight 2D polyline. Each vertex keeps only X
    ''' and Y, so the Z values of the picked points are dropped.
    ''' </summary>
    Public Sub updatePoly2()
        Dim docu As Document = Application.DocumentManager.MdiActiveDocument
        Using Application.DocumentManager.MdiActiveDocument.LockDocument
            Using trans As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction

                docu.TransactionManager.QueueForGraphicsFlush()
                If PolyId <> ObjectId.Null Then
                    Dim e As Polyline = trans.GetObject(PolyId, OpenMode.ForWrite)
                    e.Erase(True)
                    PolyId = ObjectId.Null
                End If
                If pois.Count >= 2 Then
                    Dim bt As BlockTable = trans.GetObject(docu.Database.BlockTableId, OpenMode.ForRead, False)

                    Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)
                    Dim newPoly As New Polyline(pois.Count)
                    Dim cnt As Integer
                    For Each pt3d As Point3d In pois
                        Dim pt2d As Point2d = New Point2d(pt3d.X, pt3d.Y)

                        ' Bulge 0 and widths 0 give straight segments with no width.
                        newPoly.AddVertexAt(cnt, pt2d, 0, 0, 0)
                        cnt += 1
                    Next
                    btr.AppendEntity(newPoly)
                    trans.AddNewlyCreatedDBObject(newPoly, True)
                    PolyId = newPoly.ObjectId

                End If
                trans.Commit()

            End Using
            docu.TransactionManager.FlushGraphics()
            docu.Editor.UpdateScreen()
        End Using
    End Sub

    Private WithEvents ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
    Private WithEvents md As Document = Application.DocumentManager.MdiActiveDocument
    ''' <summary>
    ''' The two flags track a 3DPOLY session. Both False means idle, and both True means a session
    ''' started by draw3dpoly is running. Exactly one True marks a session that has been stopped and
    ''' is waiting for draw3dpoly to restore the previous layer.
    ''' </summary>
    Dim my3dpoly1 As Boolean = False
    Dim my3dpoly2 As Boolean = False
    Dim myprevLayer As String
    Dim mylastcommand As String

    ''' <summary>
    ''' Each call advances the session. From idle, it saves the current layer, creates and sets the
    ''' given layer and starts 3DPOLY. A call while running clears my3dpoly1. A call with exactly
    ''' one flag set restores myprevLayer and returns to idle.
    ''' </summary>
    Public Sub draw3dpoly(layer As String)
        If (my3dpoly1 Xor my3dpoly2) Then SetCurrentLayer(myprevLayer) : my3dpoly1 = False : my3dpoly2 = False : Exit Sub
        If Not my3dpoly1 And Not my3dpoly2 Then
            myprevLayer = GetCurrentLayer()
            CreateLayer(layer)
            SetCurrentLayer(layer)

            my3dpoly1 = True
            my3dpoly2 = True
            ' SendStringToExecute queues the command for the document without activating it and
            ' echoes the command, and the trailing space submits it.
            ed.Document.SendStringToExecute("3dpoly ", False, False, True)
        Else
            my3dpoly1 = False
        End If

    End Sub
    Private Sub md_CommandCancelled(sender As Object, e As CommandEventArgs) Handles md.CommandCancelled
        ' A cancelled 3DPOLY from this session clears my3dpoly1, leaving only my3dpoly2 set, so
        ' the next draw3dpoly call takes the restore branch. mylastcommand is then sent, followed
        ' by Escape (ChrW(27)).
        If e.GlobalCommandName = "3DPOLY" And my3dpoly1 = True And my3dpoly2 = True Then
            my3dpoly1 = False
            ed.Document.SendStringToExecute(mylastcommand + " " + ChrW(27), False, False, True)
        End If
    End Sub
    Private Sub md_CommandEnded(sender As Object, e As CommandEventArgs) Handles md.CommandEnded
        ' When 3DPOLY ends normally, the same string is sent, but both flags stay set.
        If e.GlobalCommandName = "3DPOLY" And my3dpoly1 = True And my3dpoly2 = True Then
            ed.Document.SendStringToExecute(mylastcommand + " " + ChrW(27), False, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Back removes the last point and redraws. Picking a point adds it and ends the loop, keeping
    ''' the polyline. Cancel erases the preview, which is drawn from two points on.
    ''' </summary>
    Public Sub pd2()
        ' A fresh collection is used, so points from an earlier session do not carry over. Setting
        ' isDrawing2 enables the point monitor for this loop.
        pois = New Point3dCollection
        isDrawing2 = True
        Do
            Dim opt2 As New PromptPointOptions("Επιλέξτε το επόμενο σημείο..[Back]", "Back")

            Dim res = ed.GetPoint(opt2)
            If res.Status = PromptStatus.Keyword Then
                If res.StringResult = "Back" Then
                    ' Back on an empty list removes nothing, but the preview is still rebuilt.
                    If pois.Count > 0 Then pois.RemoveAt(pois.Count - 1)
                    updatePoly2()
                End If
            ElseIf res.Status = PromptStatus.Cancel Then
                Using lock = Application.DocumentManager.MdiActiveDocument.LockDocument
                    Using trans As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
                        ' A preview exists only when at least two points were collected, so there
                        ' is nothing to erase below that.
                        If pois.Count >= 2 Then
                            Dim l As Polyline = trans.GetObject(PolyId, OpenMode.ForWrite)
                            l.Erase(True)
                            PolyId = ObjectId.Null
                        End If
                        trans.Commit()
                        isDrawing2 = False
                    End Using
                End Using
            Else
                ' A clicked point becomes the last vertex, and the loop then ends with the preview
                ' kept as a normal polyline. Example: snapping to A and B and then clicking C
                ' keeps the polyline A-B-C.
                pois.Add(res.Value)
                updatePoly2()
                isDrawing2 = False
            End If
        Loop While isDrawing2 = True
        ' Clearing PolyId stops the next session's first redraw from erasing the polyline just
        ' kept.
        PolyId = ObjectId.Null
    End Sub

    ''' <summary>
    ''' Works like pd2 but builds a 3D polyline, so the Z value of each point is kept. The point
    ''' monitor calls updatePoly3 while isDrawing3 is set.
    ''' </summary>
    Public Sub pd3()
        pois = New Point3dCollection
        isDrawing3 = True
        Do
            Dim opt2 As New PromptPointOptions("Επιλέξτε το επόμενο σημείο..[Back]", "Back")

            Dim res = ed.GetPoint(opt2)
            If res.Status = PromptStatus.Keyword Then
                If res.StringResult = "Back" Then
                    If pois.Count > 0 Then pois.RemoveAt(pois.Count - 1)
                    updatePoly3()
                End If
            ElseIf res.Status = PromptStatus.Cancel Then
                Using lock = Application.DocumentManager.MdiActiveDocument.LockDocument
                    Using trans As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
                        ' As in pd2, a preview exists only from two points on, so only then is
                        ' there something to erase.
                        If pois.Count >= 2 Then
                            Dim l As Polyline3d = trans.GetObject(PolyId, OpenMode.ForWrite)
                            l.Erase(True)
                            PolyId = ObjectId.Null
                        End If
                        trans.Commit()
                        isDrawing3 = False
                    End Using
                End Using
            Else
                pois.Add(res.Value)
                updatePoly3()
                isDrawing3 = False
            End If
        Loop While isDrawing3 = True
        ' PolyId is cleared so that the kept 3D polyline is not erased when the next drawing
        ' session begins.
        PolyId = ObjectId.Null


    End Sub
End Class
