Imports ZwSoft.ZwCAD.DatabaseServices
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports ObvaTec
Imports S = ObvaTec.My.MySettings

''' <summary>One test per job, through clsObvaTec as TopoNoesis creates it after a passing licence check.</summary>
Public Class JobTests

    ''' <summary>
    ''' Creates every named layer inside one transaction that is committed once at the end; each new
    ''' record is both added to the layer table and registered with the transaction, without which
    ''' it would not be kept on commit.
    ''' </summary>
    Friend Shared Sub Layers(db As Database, ParamArray names As String())
        Using tr = db.TransactionManager.StartTransaction
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
            For Each n In names
                Dim l As New LayerTableRecord With {.Name = n}
                lt.Add(l)
                tr.AddNewlyCreatedDBObject(l, True)
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Opens the layer record read-only by name, straight from its ObjectId rather than through a
    ''' transaction; callers that change it call UpgradeOpen first.
    ''' </summary>
    Friend Shared Function Layer(db As Database, name As String) As LayerTableRecord
        Return CType(db.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)(name).GetObject(OpenMode.ForRead)
    End Function

    ''' <summary>
    ''' Lists the entities of the current space, which is model space unless a test switches layout;
    ''' erased ids are skipped so an entity a job erased no longer counts.
    ''' </summary>
    Friend Shared Function Space(db As Database) As List(Of Entity)
        Dim ms As BlockTableRecord = db.CurrentSpaceId.GetObject(OpenMode.ForRead)
        Return ms.Cast(Of ObjectId).Where(Function(i) Not i.IsErased).Select(Function(i) CType(i.GetObject(OpenMode.ForRead), Entity)).ToList
    End Function

    ''' <summary>A png of w x h pixels with its world file (pixel size px, top left pixel centre at x, y).</summary>
    Friend Shared Function Png(name As String, w As Integer, h As Integer, px As Double, x As Double, y As Double) As String
        ' The pixels stay blank; only the image size and its world file matter to the jobs under
        ' test.
        Using b As New Drawing.Bitmap(w, h)
            b.Save(name, ImageFormat.Png)
        End Using
        ' World file lines in order: pixel width, two zero rotation terms, negated pixel height,
        ' then x and y; Png(n, 4, 4, 25, 452012.5, 4201087.5) writes 25, 0, 0, -25, 452012.5,
        ' 4201087.5. The invariant culture keeps a decimal point whatever the thread culture.
        File.WriteAllLines(Path.ChangeExtension(name, ".pgw"), {px, 0, 0, -px, x, y}.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture)))
        Return name
    End Function

    <Fact>
    Public Sub SavingAsDwgFreezesImageLayersInTheFileOnly()
        Dim db = NewDrawing().Database
        Layers(db, "S-IMAGE-a", "S-IMAGE-b", "K-OTHER")
        ' The instance is never called below; the assertions depend only on its having been
        ' constructed before the save.
        Dim cls As New clsObvaTec
        S.Default.controlImageFreeze = True
        Dim dir = TempDir()
        Dim out = Run(Sub() db.SaveAs(Path.Combine(dir, "d.dwg"), DwgVersion.Current))
        ' The saved file is read into a separate database so the frozen state checked is the one
        ' written to disk, not the one in memory.
        Dim saved As New Database(False, True)
        saved.ReadDwgFile(Path.Combine(dir, "d.dwg"), FileShare.Read, True, "")
        Assert.True(Layer(saved, "S-IMAGE-a").IsFrozen And Layer(saved, "S-IMAGE-b").IsFrozen)
        Assert.False(Layer(saved, "K-OTHER").IsFrozen)
        ' The open drawing itself keeps both image layers thawed after the save.
        Assert.False(Layer(db, "S-IMAGE-a").IsFrozen Or Layer(db, "S-IMAGE-b").IsFrozen)
        Assert.Contains("Freezed Layers S-IMAGE-a,S-IMAGE-b in saved Drawing.", out)
        ' A save under the .json extension is expected to leave the image layers thawed and print
        ' no freeze message.
        out = Run(Sub() db.SaveAs(Path.Combine(dir, "d.json"), DwgVersion.Current))
        saved = New Database(False, True)
        saved.ReadDwgFile(Path.Combine(dir, "d.json"), FileShare.Read, True, "")
        Assert.False(Layer(saved, "S-IMAGE-a").IsFrozen)
        Assert.DoesNotContain("Freezed", out)
    End Sub

    <Fact>
    Public Sub ControlImageFreezeSetsOrKeepsTheSetting()
        NewDrawing()
        Dim cls As New clsObvaTec
        ' No comes first so the setting starts from a known false; an empty answer must then keep
        ' it rather than reset it, and Yes turns it on.
        Input("No")
        Run(AddressOf cls.CONTROLIMAGEFREEZE)
        Assert.False(S.Default.controlImageFreeze)
        Input("")
        Run(AddressOf cls.CONTROLIMAGEFREEZE)
        Assert.False(S.Default.controlImageFreeze)
        Input("Yes")
        Run(AddressOf cls.CONTROLIMAGEFREEZE)
        Assert.True(S.Default.controlImageFreeze)
    End Sub

    ''' <summary>Three 100 m tiles named by the pattern XXXXXYYYYY: 452000, 452100 and 452500 east, 4201000 north.</summary>
    Friend Shared Function Tiles() As String
        ' Each tile is 4 pixels of 25 m, so 100 m square, named by the east coordinate divided by
        ' 10 followed by 42010: x = 452100 gives 4521042010.png. A top left pixel centre at x +
        ' 12.5, 4201087.5 puts the tile over x to x + 100 east and 4201000 to 4201100 north.
        Dim dir = TempDir()
        For Each x In {452000, 452100, 452500}
            Png(Path.Combine(dir, (x \ 10) & "42010.png"), 4, 4, 25, x + 12.5, 4201100 - 12.5)
        Next
        Return dir
    End Function

    Friend Shared Function FindImages(dir As String, closed As Boolean, namePattern As Boolean, Optional pattern As String = "XXXXXYYYYY") As String
        Dim db = NewDrawing().Database
        ' The boundary spans 452050 to 452210 east and 4200990 to 4201110 north, so it meets the
        ' 452000 and 452100 tiles but not 452500.
        Dim b = Rect(452050, 4200990, 452210, 4201110, closed)
        ' The extra first vertex sits on the west edge at 4201050 north. Closed, the outline is
        ' still the rectangle; open, the stretch from 452050, 4201110 back down to it is missing,
        ' so no segment passes over the 452100 tile, which is met only by lying inside the area,
        ' and the expected count drops from 2 to 1.
        b.AddVertexAt(0, New Point2d(452050, 4201050), 0, 0, 0)
        Add(db, b)
        Dim cls As New clsObvaTec
        Input(H(b))
        Answer(Sub(f)
                   Dim d = CType(f, frmImagePathDb)
                   ' A path list remembered in imagePathDb from an earlier call already fills the
                   ' dialog, so the folder is added only when the list is empty.
                   If d.ImagePaths.Count = 0 Then d.ImagePaths.Add(New frmImagePathDb.ImagePath With {.Path = dir, .Enabled = True})
                   d.chkNamePattern.Checked = namePattern
                   d.cmbPattern.Text = pattern
                   d.OK.PerformClick()
               End Sub)
        ' Returns the command's standard output, where the number of inserted images is reported.
        Return Run(AddressOf cls.FindImages)
    End Function

    <Fact>
    Public Sub SearchForImageInsertsTheImagesTheBoundaryMeets()
        Dim dir = Tiles()
        ' Cleared so the dialog starts with no remembered folders, and cleared again at the end so
        ' later tests start the same way.
        S.Default.imagePathDb = ""
        Assert.Contains("2 images inserted", FindImages(dir, True, False))
        ' After the first search the folder is stored as the path and two flags joined by bars.
        Assert.Equal(dir & "|True|False", S.Default.imagePathDb)
        Assert.Contains("1 images inserted", FindImages(dir, False, False))
        Dim out = FindImages(dir, True, True)
        Assert.Contains("2 images inserted", out)
        ' The active document is the drawing the last FindImages call created, so only the two
        ' images of the name pattern search are counted.
        Dim db = ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Assert.Equal(2, Space(db).OfType(Of RasterImage).Count)
        S.Default.imagePathDb = ""
    End Sub

    <Fact>
    Public Sub ExportTfwWritesTheWorldFileThatPlacedTheImage()
        Dim db = NewDrawing().Database
        Dim cls As New clsObvaTec
        ' A png's world file is x.pgw; an extension outside the known ones, as jpeg, gets x.jpegw.
        For Each name In {"a.png", "b.jpeg"}
            ' An 8 by 4 image of 0.5 m pixels with its top left pixel centre at 1000.25, 2001.75;
            ' its world file is first written as .pgw.
            Dim img = JobTests.Png(Path.Combine(TempDir(), name), 8, 4, 0.5, 1000.25, 2001.75)
            Dim world = If(name = "a.png", Path.ChangeExtension(img, ".pgw"), img & "w")
            If Not File.Exists(world) Then File.Move(Path.ChangeExtension(img, ".pgw"), world)
            ' The values read before import are the reference the exported file must match number
            ' for number.
            Dim before = File.ReadAllLines(world).Select(AddressOf Double.Parse).ToArray
            Call New BelreZo.HelpingTools().ImageImport(img, True)
            ' Deleting the world file ensures the file compared next is the one EXPORTTFW writes,
            ' not the one read at import.
            File.Delete(world)
            ' The last raster image in the space is the one just imported.
            Input(H(Space(db).OfType(Of RasterImage).Last))
            Run(AddressOf cls.EXPORTTFW)
            Assert.Equal(before, File.ReadAllLines(world).Select(AddressOf Double.Parse).ToArray)
        Next
        Input(H(Add(db, New Line(Point3d.Origin, New Point3d(1, 1, 0)))))
        Assert.Contains("δεν είναι raster image", Run(AddressOf cls.EXPORTTFW))
    End Sub

    <Fact>
    Public Sub MergeLayersPutsEverythingOnLayerZeroLookingTheSame()
        Dim db = NewDrawing().Database
        Layers(db, "A")
        Using tr = db.TransactionManager.StartTransaction
            Dim lt As LinetypeTable = tr.GetObject(db.LinetypeTableId, OpenMode.ForWrite)
            Dim dashed As New LinetypeTableRecord With {.Name = "DASHED"}
            lt.Add(dashed)
            tr.AddNewlyCreatedDBObject(dashed, True)
            Dim a As LayerTableRecord = Layer(db, "A")
            a.Color = ZwSoft.ZwCAD.Colors.Color.FromColorIndex(ZwSoft.ZwCAD.Colors.ColorMethod.ByAci, 1)
            a.LinetypeObjectId = dashed.ObjectId
            a.LineWeight = LineWeight.LineWeight050
            tr.Commit()
        End Using
        Dim l = Add(db, New Line(Point3d.Origin, New Point3d(1, 0, 0)) With {.Layer = "A"})
        ' The circle carries its own colour 3, which must survive the merge, while the line takes
        ' colour 1 from layer A.
        Dim c = Add(db, New Circle(Point3d.Origin, Vector3d.ZAxis, 1) With {.Layer = "A", .ColorIndex = 3})
        Dim cls As New clsObvaTec
        Run(AddressOf cls.MERGELAYERS)
        ' Both end on layer 0 while the line's ByLayer colour, linetype and lineweight become
        ' explicit copies of layer A's values, so the drawing looks unchanged.
        Assert.Equal({"0", "0"}, {l.Layer, c.Layer})
        Assert.Equal({1, 3}, {CInt(l.ColorIndex), CInt(c.ColorIndex)})
        Assert.Equal({"DASHED", "DASHED"}, {l.Linetype, c.Linetype})
        Assert.Equal(LineWeight.LineWeight050, l.LineWeight)
    End Sub

    <Fact>
    Public Sub LayCatPutsTheLayerCatalogueOnTheClipboard()
        Dim db = NewDrawing().Database
        Layers(db, "A")
        Add(db, New Line(Point3d.Origin, New Point3d(1, 0, 0)) With {.Layer = "A"})
        ' The circle sits at z 5 with colour 3 while the line is at z 0 and ByLayer, so layer A's
        ' colour and elevation columns read *VARIES*.
        Add(db, New Circle(New Point3d(0, 0, 5), Vector3d.ZAxis, 1) With {.Layer = "A", .ColorIndex = 3})
        ' The empty text still counts as DBText:1 in the catalogue, and LAYCAT is expected to
        ' erase it.
        Dim empty = Add(db, New DBText With {.Layer = "A", .TextString = ""})
        Dim cls As New clsObvaTec
        ' The OK click answers the message box that reports the clipboard copy; its text is kept
        ' in Messages.
        Answer(Click("OK"))
        Run(AddressOf cls.LAYCAT)
        Assert.Contains("Clipboard", Messages.Single)
        ' Rows are split on CR LF; after the header, object types follow in alphabetical order
        ' with their counts, one tab apart.
        Dim rows = Clipboard.GetText.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Layer" & vbTab & "Color" & vbTab & "Linetype" & vbTab & "Lineweight" & vbTab & "Elevation/Z" & vbTab & "Object types / counts", rows(0))
        Assert.Contains("A" & vbTab & "*VARIES*" & vbTab & "ByLayer" & vbTab & "ByLayer" & vbTab & "*VARIES*" & vbTab & "Circle:1" & vbTab & "DBText:1" & vbTab & "Line:1", rows)
        Assert.True(empty.IsErased)
    End Sub

    <Fact>
    Public Sub ChangeImageLocationRelinksTheEditedPaths()
        Dim db = NewDrawing().Database
        Dim dir = TempDir()
        Dim a = Png(Path.Combine(dir, "a.png"), 2, 2, 1, 0, 0), b = Png(Path.Combine(dir, "b.png"), 3, 3, 1, 0, 0)
        ' An image definition registered under key a in the drawing's image dictionary, with no
        ' image entity, is what the dialog lists.
        Dim def As New RasterImageDef With {.SourceFileName = a}
        Using tr = db.TransactionManager.StartTransaction
            Dim dict As DBDictionary = tr.GetObject(RasterImageDef.CreateImageDictionary(db), OpenMode.ForWrite)
            dict.SetAt("a", def)
            tr.AddNewlyCreatedDBObject(def, True)
            tr.Commit()
        End Using
        Dim cls As New clsObvaTec
        Answer(Sub(f)
                   Dim g = Find(Of DataGridView)(f, "dgvImages")
                   ' The grid shows the current path in its first column and takes the new one in
                   ' its second.
                   Assert.Equal(a, g.Rows(0).Cells(0).Value)
                   g.Rows(0).Cells(1).Value = b
                   Find(Of Button)(f, "OK").PerformClick()
               End Sub)
        Run(AddressOf cls.ChangeImageLocation)
        ' After OK the definition points at b and is loaded from it, so its width is b's 3 pixels
        ' instead of a's 2.
        Assert.Equal(b, def.SourceFileName)
        Assert.True(def.IsLoaded)
        Assert.Equal(3.0, def.Size.X)
    End Sub

    <Fact>
    Public Sub DisplayFileByNameSearchesThePickedTextsName()
        Dim db = NewDrawing().Database
        Dim dir = TempDir()
        File.WriteAllText(Path.Combine(dir, "K12_plan.pdf"), "")
        S.Default.lastpath = dir
        Dim t1 = Add(db, New DBText With {.TextString = "K12"}), t2 = Add(db, New DBText With {.TextString = "K99"})
        Dim cls As New clsObvaTec
        ' Without a search folder, cancelling its dialog ends the command.
        S.Default.lastpath = ""
        Answer(Click("Cancel"))
        Input(H(t1))
        Run(AddressOf cls.DISPLAYFILEBYNAME)
        ' Cancelling leaves the search folder unset.
        Assert.Equal("", S.Default.lastpath)
        S.Default.lastpath = dir
        Answer(Click("OK"))
        Input(H(t1))
        Run(AddressOf cls.DISPLAYFILEBYNAME)
        ' K12 is found as K12_plan.pdf in the folder, so no message box text is recorded.
        Assert.Empty(Messages)
        Answer(Click("OK"))
        Input(H(t2))
        Run(AddressOf cls.DISPLAYFILEBYNAME)
        ' A text with no matching file gets a message naming the text and the folder.
        Assert.Equal(String.Format("Το αρχείο K99 δεν βρέθηκε στο path {0}", dir), Messages.Single)
        Answer(Click("OK"))
        Input("")
        ' An empty answer to the pick prints that the search folder is set to dir.
        Assert.Contains("Ο φάκελος αναζήτησης τέθηκε στο " & dir, Run(AddressOf cls.DISPLAYFILEBYNAME))
    End Sub

    <Fact>
    Public Sub KrokiHandsOnTheFilesOfTheTextInThePickedSheet()
        Dim db = NewDrawing().Database
        Dim dir = TempDir(), kroki = Path.Combine(dir, "KROKI"), ran = Path.Combine(dir, "ran")
        Directory.CreateDirectory(kroki)
        ' Each file is a script noting its name, so the file handed on runs under Mono.
        For Each n In {"A-123.pdf", "A-124.pdf"}
            ' Each script appends its own path to the file ran.
            File.WriteAllText(Path.Combine(kroki, n), "#!/bin/sh" & vbLf & "echo ""$0"" >> " & ran & vbLf)
            ' The executable bit lets the operating system run the file when it is handed on.
            Diagnostics.Process.Start("chmod", "+x " & Path.Combine(kroki, n)).WaitForExit()
        Next
        Layers(db, "S-DIANOMH_A3")
        Add(db, Rect(0, 0, 100, 100)).Layer = "S-DIANOMH_A3"
        Add(db, New DBText With {.TextString = "123", .Position = New Point3d(50, 50, 0), .Layer = "S-DIANOMH_A3"})
        ' Saving puts the drawing in dir, beside the KROKI folder the command is expected to
        ' search.
        db.SaveAs(Path.Combine(dir, "d.json"), DwgVersion.Current)
        Dim cls As New clsObvaTec
        ' 200,200 is outside the 0 to 100 sheet and must hand on nothing; 10,10 is inside, where
        ' the sheet holds the text 123, so only A-123.pdf runs.
        Input("200,200")
        Run(AddressOf cls.KROKI)
        Input("10,10")
        Run(AddressOf cls.KROKI)
        ' The file runs in another process, so its result is polled every 100 ms for up to five
        ' seconds.
        For i = 1 To 50
            If File.Exists(ran) AndAlso File.ReadAllText(ran) <> "" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal({Path.Combine(kroki, "A-123.pdf")}, File.ReadAllLines(ran))
    End Sub

    <Fact>
    Public Sub SetGEPointWritesTheWgs84PointAsKml()
        Dim db = NewDrawing().Database
        Add(db, New Line(New Point3d(475500, 4201500, 0), New Point3d(476500, 4202500, 0)))
        Dim cls As New clsObvaTec
        S.Default.SetPin = True
        ' Kml files already in the temp folder are listed so the one this command writes is found
        ' by difference.
        Dim before = Directory.GetFiles(Path.GetTempPath, "*.kml")
        Input("476000,4202000")
        ' Written the same in a culture with a decimal comma; the failed launch is ignored.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("el-GR")
        Try
            Run(AddressOf cls.TwSetGEPoint)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Dim kml = File.ReadAllText(Directory.GetFiles(Path.GetTempPath, "*.kml").Except(before).Single)
        ' 476000, 4202000 is expected as about 23.72846 east and 37.96789 north.
        Assert.Matches("<longitude>23\.72846\d*</longitude>", kml)
        Assert.Matches("<latitude>37\.96789\d*</latitude>", kml)
        ' 60000000 / 2^17 is 457.763671875, formatted in the test's restored culture.
        Assert.Contains("<range>" & (60000000 / 2 ^ 17) & "</range>", kml)
        Assert.Matches("<coordinates>23\.728\d*,37\.967\d*</coordinates>", kml)
    End Sub

    <Fact>
    Public Sub SetBMPointTakesTheStyleAndHandsOnTheAddress()
        NewDrawing()
        Dim cls As New clsObvaTec
        Input("Hybrid", "476000,4202000")
        ' Handing on the address is expected to throw Win32Exception here, yet the chosen style
        ' must already be stored.
        Assert.Throws(Of Win32Exception)(Sub() Run(AddressOf cls.TwSetBMPoint))
        Assert.Equal("Hybrid", S.Default.BingStyle)
    End Sub

    <Fact>
    Public Sub Text2FileAndReplaceString()
        Dim db = NewDrawing().Database
        Dim t1 = Add(db, New DBText With {.TextString = "OT 12", .Position = New Point3d(1.5, 2, 0)})
        Dim t2 = Add(db, New DBText With {.TextString = "K7", .Position = New Point3d(3, 4, 0)})
        Dim cls As New clsObvaTec
        Dim txt = Path.Combine(TempDir(), "t.txt")
        ' The file name is typed into the save dialog, and ALL selects every text.
        Answer(FileName(txt))
        Input("ALL")
        Run(AddressOf cls.TEXT2FILE)
        ' One line per text in drawing order: the string, then x and y, separated by semicolons.
        Assert.Equal({"OT 12;1.5;2", "K7;3;4"}, File.ReadAllLines(txt))
        ' Each line is old;new. XX matches no text, and OT 12, which holds OT, becomes OT-new as a
        ' whole rather than OT-new 12.
        File.WriteAllLines(txt, {"XX;none", "OT;OT-new"})
        Answer(FileName(txt))
        Run(AddressOf cls.ReplaceString)
        Assert.Equal({"OT-new", "K7"}, {t1.TextString, t2.TextString})
        ' A drawing without texts has nothing to replace.
        NewDrawing()
        Answer(FileName(txt))
        ' No assertion follows; the run passes as long as the command ends without throwing.
        Run(AddressOf cls.ReplaceString)
    End Sub

    Private Shared Sub Nodes(db As Database)
        For Each p In {New Point3d(10, 10, 1), New Point3d(20, 10, 2), New Point3d(20, 20, 3)}
            Add(db, New DBPoint(p))
        Next
        ' The MOVE inputs name the three nodes at z 1, 2 and 3; Back drops the latest, 20,20, so
        ' the result keeps 10,10 and 20,10 and ends at 30,30,4.
        Input("MOVE 10,10", "MOVE 20,10", "MOVE 20,20", "Back", "30,30,4")
    End Sub

    <Fact>
    Public Sub Pd2AndPd3DrawThroughTheNodesPassed()
        Dim db = NewDrawing().Database
        Nodes(db)
        Dim cls As New clsObvaTec
        Run(AddressOf cls.pd2)
        Dim p = Space(db).OfType(Of Polyline).Single
        ' pd2 keeps only x and y; pd3 below keeps each node's z and the typed z of 4.
        Assert.Equal({New Point2d(10, 10), New Point2d(20, 10), New Point2d(30, 30)}, Enumerable.Range(0, p.NumberOfVertices).Select(Function(i) p.GetPoint2dAt(i)))
        db = NewDrawing().Database
        Nodes(db)
        cls = New clsObvaTec
        Run(AddressOf cls.pd3)
        Dim p3 = Space(db).OfType(Of Polyline3d).Single
        Assert.Equal({New Point3d(10, 10, 1), New Point3d(20, 10, 2), New Point3d(30, 30, 4)}, Enumerable.Range(0, 3).Select(Function(i) p3.GetPointAtParameter(i)))
    End Sub

    ''' <summary>
    ''' Collects the strings of the single line texts in a block definition, in its own order.
    ''' </summary>
    Friend Shared Function Texts(btr As BlockTableRecord) As List(Of String)
        Return btr.Cast(Of ObjectId).Select(Function(i) i.GetObject(OpenMode.ForRead)).OfType(Of DBText).Select(Function(t) t.TextString).ToList
    End Function

    <Fact>
    Public Sub ModelKanavosInsertsTheGridBlockAndKeepsTheValues()
        Dim db = NewDrawing().Database
        Dim b = Add(db, Rect(1000, 2000, 1250, 2150))
        Dim cls As New clsObvaTec
        Input(H(b))
        Answer(Sub(f)
                   Dim d = CType(f, dlgKanavosParameters)
                   d.txbScale.Text = "abc" : d.txbTextBorderDistance.Text = "2" : d.txbTextHeight.Text = "2.5"
                   d.txbCrossSize.Text = "5" : d.txbCrossDistance.Text = "50" : d.rdbParallel.Checked = True
                   ' The typo is refused; the dialog stays open with the values as typed, and only the scale is retyped.
                   Answer(Click("OK"), Sub(g)
                                           ' This nested Answer replaces the queue: the first
                                           ' action dismisses the refusal message box, the second
                                           ' retypes the scale on the still open dialog and
                                           ' presses OK again.
                                           CType(g, dlgKanavosParameters).txbScale.Text = "1000"
                                           d.btnOK.PerformClick()
                                       End Sub)
                   ' The first OK, with the scale abc, triggers the refusal.
                   d.btnOK.PerformClick()
               End Sub)
        Run(AddressOf cls.TwModelKanavos)
        Assert.Equal("Μη αριθμητική τιμή: Κλίμακα", Messages.Single)
        Dim r = Space(db).OfType(Of BlockReference).Single
        ' The grid block sits at the boundary's lower left corner, so its contents are relative to
        ' 1000, 2000.
        Assert.Equal(New Point3d(1000, 2000, 0), r.Position)
        Dim btr As BlockTableRecord = r.BlockTableRecord.GetObject(OpenMode.ForRead)
        ' Inside the 250 by 150 block, crosses every 50 units fall at x 50, 100, 150, 200 and y
        ' 50, 100, eight points; 32 lines of length 5 start at them, four per point.
        Assert.Equal(32, btr.Cast(Of ObjectId).Select(Function(i) i.GetObject(OpenMode.ForRead)).OfType(Of Line).Count(Function(l) l.Length = 5 AndAlso l.StartPoint.X Mod 50 = 0 AndAlso l.StartPoint.Y Mod 50 = 0 AndAlso l.StartPoint.X > 0 AndAlso l.StartPoint.Y > 0 AndAlso l.StartPoint.X < 250 AndAlso l.StartPoint.Y < 150))
        ' Labels carry real coordinates, such as 1050 east and 2100 north.
        Assert.Contains("1050", Texts(btr))
        Assert.Contains("2100", Texts(btr))
        ' Accepted values are saved as scale, text border distance, text height, cross size, cross
        ' distance, direction.
        Assert.Equal("1000;2;2.5;5;50;parallel", S.Default.KanavosParameters)
    End Sub

    <Fact>
    Public Sub ViewportKanavosPutsAGridInEachViewport()
        Dim doc = NewDrawing(), db = doc.Database
        ' Space now reads the paper space of Layout1, where the viewports are.
        LayoutManager.Current.CurrentLayout = "Layout1"
        ' A layout without viewports gets nothing.
        Call New TwKanavos(doc).ViewportKanavos()
        Assert.Empty(Space(db))
        ' On paper the viewport spans 50 to 250 by 50 to 150 and shows 500 model units over its
        ' 100 unit height, scale 0.2; across its width of 200 it shows 1000 units, so model x 600
        ' to 1600 and y 1850 to 2350.
        Add(db, New Viewport With {.CenterPoint = New Point3d(150, 100, 0), .Width = 200, .Height = 100, .ViewCenter = New Point2d(1100, 2100), .ViewHeight = 500})
        Call New TwKanavos(doc).ViewportKanavos()
        Dim r = Space(db).OfType(Of BlockReference).Single
        Assert.Equal(New Point3d(50, 50, 0), r.Position)
        Assert.Equal(0.2, r.ScaleFactors.X, 9)
        Dim btr As BlockTableRecord = r.BlockTableRecord.GetObject(OpenMode.ForRead)
        ' Inside that view lie the labels 1000 and 1500 east and 2000 north; Distinct drops
        ' repeats.
        Assert.Equal({"1000", "1500", "2000"}, Texts(btr).Distinct.OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub Draw3dPolySetsTheLayerAndRestoresItAfter()
        Dim doc = NewDrawing(), db = doc.Database
        Dim cls As New clsObvaTec
        ' Before any command runs, draw3dpoly creates layer T-3D and makes it current.
        cls.draw3dpoly("T-3D")
        Assert.Equal("T-3D", Layer(db, "T-3D").Name)
        Assert.Equal(Layer(db, "T-3D").ObjectId, db.Clayer)
        Input()
        Dim r() As ZwSoft.ZwCAD.EditorInput.PromptResult = Nothing
        Run(Sub() r = {doc.Editor.GetString("")})
        ' The first string the editor yields is the 3dpoly command that draw3dpoly queued.
        Assert.Equal("3dpoly", r(0).StringResult)
        ' Invokes the document's non-public OnCommand by reflection for 3DPOLY, as the host does
        ' when that command starts.
        doc.GetType.GetMethod("OnCommand", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(doc, {"3DPOLY", 2})
        Run(Sub() r = {doc.Editor.GetString(""), doc.Editor.GetString("")})
        Assert.Equal(ZwSoft.ZwCAD.EditorInput.PromptStatus.Cancel, r(1).Status)
        ' A second call puts back the layer that was current before, here layer 0 of the new
        ' drawing.
        cls.draw3dpoly("T-3D")
        Assert.Equal(db.LayerZero, db.Clayer)
    End Sub
End Class
