Imports ZwSoft.ZwCAD.DatabaseServices
Imports ObvaTec
Imports S = ObvaTec.My.MySettings

''' <summary>The rules the jobs rest on.</summary>
Public Class RuleTests

    <Fact>
    Public Sub SaveFreezeListTakesOnlyThawedImageLayersThatAreNotCurrent()
        Dim db = NewDrawing().Database
        ' Each layer tests one rule: the current one, one already frozen, one with a lower case
        ' prefix, and S-IMAGE-x, the only one expected to be frozen on save.
        JobTests.Layers(db, "S-IMAGE-cur", "S-IMAGE-frozen", "s-image-lower", "S-IMAGE-x")
        Using tr = db.TransactionManager.StartTransaction
            ' Layer opens the record read-only, so UpgradeOpen comes before the change.
            JobTests.Layer(db, "S-IMAGE-frozen").UpgradeOpen()
            JobTests.Layer(db, "S-IMAGE-frozen").IsFrozen = True
            db.Clayer = JobTests.Layer(db, "S-IMAGE-cur").ObjectId
            tr.Commit()
        End Using
        Dim cls As New clsObvaTec
        S.Default.controlImageFreeze = True
        Dim dwg = Path.Combine(TempDir(), "d.dwg")
        ' The current layer and the already frozen one are left out, and the prefix match is case
        ' sensitive, so only S-IMAGE-x is listed.
        Assert.Contains("Freezed Layers S-IMAGE-x in saved Drawing.", Run(Sub() db.SaveAs(dwg, DwgVersion.Current)))
        Assert.True(JobTests.Layer(db, "S-IMAGE-frozen").IsFrozen)
        Assert.False(JobTests.Layer(db, "s-image-lower").IsFrozen Or JobTests.Layer(db, "S-IMAGE-x").IsFrozen)
        ' With the setting off, the save prints nothing about freezing and the file keeps
        ' S-IMAGE-x thawed.
        S.Default.controlImageFreeze = False
        Assert.DoesNotContain("Freezed", Run(Sub() db.SaveAs(dwg, DwgVersion.Current)))
        Dim saved As New Database(False, True)
        saved.ReadDwgFile(dwg, FileShare.Read, True, "")
        Assert.False(JobTests.Layer(saved, "S-IMAGE-x").IsFrozen)
        ' Restored so later tests find the feature on.
        S.Default.controlImageFreeze = True
    End Sub

    <Fact>
    Public Sub NamePatternFactorsThatFailOrFallBelowOneInsertNothing()
        Dim dir = TempDir()
        ' Its world file places it over the 452100 tile inside the boundary, so without the name
        ' pattern it is found; with the pattern, letters stand where digits are expected and
        ' nothing is inserted.
        JobTests.Png(Path.Combine(dir, "ABCDE42010.png"), 4, 4, 25, 452112.5, 4201087.5)
        Assert.Contains("1 images inserted", JobTests.FindImages(dir, True, False))
        Assert.Contains("0 images inserted", JobTests.FindImages(dir, True, True))
        dir = TempDir()
        ' The name reads 45210 east, as in Tiles, where the world x is ten times that; here the
        ' world x of 4533.5 is about a tenth of it, and nothing is inserted.
        JobTests.Png(Path.Combine(dir, "4521042010.png"), 4, 4, 25, 4521 + 12.5, 4201087.5)
        Assert.Contains("0 images inserted", JobTests.FindImages(dir, True, True, "XXXXXYYYYY"))
        S.Default.imagePathDb = ""
    End Sub

    Private Shared Function Ok(values As String, ParamArray texts As String()) As dlgKanavosParameters
        ' Shown modeless so fields can be set directly; texts holds control name and value pairs.
        Dim d As New dlgKanavosParameters(values)
        d.Show()
        For i = 0 To texts.Length - 1 Step 2
            Find(Of TextBox)(d, texts(i)).Text = texts(i + 1)
        Next
        ' Queues an OK for the refusal message box a bad value opens.
        Answer(Click("OK"))
        d.btnOK.PerformClick()
        Return d
    End Function

    <Fact>
    Public Sub KanavosParametersReadAndWriteTheirValueString()
        ' Fields are scale, text border distance, text height, cross size, cross distance and
        ' direction; vertical reads back as VerticallyToBoundary.
        Dim d = Ok("500;2;2.5;5;100;vertical")
        Assert.Equal(DialogResult.OK, d.DialogResult)
        Assert.Equal("500;2;2.5;5;100;vertical", d.UserNewSettingValues)
        Assert.Equal({500, 2, 2.5, 5, 100}, {d.MapScale, d.TextBorderDistance, d.TextHeight, d.CrossSize, d.CrossDistance})
        Assert.Equal(TwKanavos.KanavosDirection.VerticallyToBoundary, d.Direction)
        ' From an empty string, blank fields are written as 0 and the direction falls back to
        ' parallel.
        d = Ok("", "txbScale", "1000", "txbTextHeight", "2", "txbCrossDistance", "50")
        Assert.Equal("1000;0;2;0;50;parallel", d.UserNewSettingValues)
        ' Each bad value opens a message naming its field; the dialog stays visible and yields an
        ' empty value string.
        For Each bad In {({"txbCrossSize", "x"}, "Μη αριθμητική τιμή: Πλάτος σταυρών (mm)"), ({"txbScale", "0"}, "Μη έγκυρη τιμή: Κλίμακα"), ({"txbCrossDistance", "-5"}, "Μη έγκυρη τιμή: Διάστημα μεταξύ σταυρών (mm)")}
            d = Ok("500;2;2.5;5;100;parallel", bad.Item1)
            Assert.Equal(bad.Item2, Messages.Single)
            Assert.True(d.Visible)
            Assert.Equal("", d.UserNewSettingValues)
            d.Close()
        Next
    End Sub

    Private Shared Function CrossCentres(x0 As Double, y0 As Double, x1 As Double, y1 As Double) As IEnumerable(Of Point3d)
        Dim doc = NewDrawing()
        Dim id = New TwKanavos(doc).Kanavos(Add(doc.Database, Rect(x0, y0, x1, y1)), 1000, 1, 2, 5, 100)
        Dim btr As BlockTableRecord = id.GetObject(OpenMode.ForRead)
        ' Block lines are relative to the boundary corner, so x0, y0 are added back; rounding to
        ' six decimals lets Distinct merge the arms of one cross, and only strictly interior
        ' starts are kept.
        Return btr.Cast(Of ObjectId).Select(Function(i) i.GetObject(OpenMode.ForRead)).OfType(Of Line).
            Where(Function(l) l.Length = 5 AndAlso l.StartPoint.X > 0 AndAlso l.StartPoint.Y > 0 AndAlso l.StartPoint.X < x1 - x0 AndAlso l.StartPoint.Y < y1 - y0).
            Select(Function(l) New Point3d(Math.Round(l.StartPoint.X + x0, 6), Math.Round(l.StartPoint.Y + y0, 6), 0)).Distinct.OrderBy(Function(p) p.X).ThenBy(Function(p) p.Y)
    End Function

    <Fact>
    Public Sub GridSnapsToTheSpacingOnBothSidesOfZero()
        ' Crosses sit on multiples of 100, not steps from the corner: 1234.5 to 1480 gives 1300
        ' and 1400, and -260 to -40 gives -200 and -100.
        Assert.Equal({New Point3d(1300, 1300, 0), New Point3d(1300, 1400, 0), New Point3d(1400, 1300, 0), New Point3d(1400, 1400, 0)}, CrossCentres(1234.5, 1234.5, 1480, 1480))
        Assert.Equal({New Point3d(-200, -200, 0), New Point3d(-200, -100, 0), New Point3d(-100, -200, 0), New Point3d(-100, -100, 0)}, CrossCentres(-260, -260, -40, -40))
    End Sub
End Class
