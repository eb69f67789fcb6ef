' Builds a coordinate-grid block for each paper-space viewport and places it over that viewport at
' the viewport's scale. ViewportKanavos finds viewports in the current layout and turns each view
' into a temporary model-space rectangle. It passes that rectangle to Kanavos, which builds a new
' block of clipped crosses, edge ticks and coordinate labels, moved so the rectangle's lower-left
' corner is the block origin. ViewportKanavos then inserts that block at the viewport's lower-left
' corner, scaled by the viewport's CustomScale, and erases the rectangle. Intersection,
' AcadVersion and NextBlockName are helpers for Kanavos; all work goes through the document passed
' to the constructor, except NextBlockName, which uses the working database.
Imports ZwSoft.ZwCAD.Runtime
Imports api = ZwSoft.ZwCAD.ApplicationServices.Application
Imports dbsrv = ZwSoft.ZwCAD.DatabaseServices
Imports edInpt = ZwSoft.ZwCAD.EditorInput
Imports geom = ZwSoft.ZwCAD.Geometry

Public Class TwKanavos
    ''' <summary>
    ''' Document whose Database and Editor every method except NextBlockName works on.
    ''' </summary>
    Private acadDocument As ZwSoft.ZwCAD.ApplicationServices.Document
    ''' <summary>
    ''' Chooses the label rotation in Kanavos: VerticallyToBoundary turns labels on vertical grid
    ''' lines a quarter turn and leaves labels on horizontal lines unrotated; ParallelToBoundary
    ''' does the reverse.
    ''' </summary>
    Public Enum KanavosDirection
        ParallelToBoundary
        VerticallyToBoundary
    End Enum

    Public Enum KanavosFixCoords
        FixCoords
        NoFixCoords
    End Enum

    ''' <summary>
    ''' Only stores the document; no database work happens until a method is called.
    ''' </summary>
    Public Sub New(doc As ZwSoft.ZwCAD.ApplicationServices.Document)
        acadDocument = doc
    End Sub

    ''' <summary>
    ''' diastima is the grid spacing in paper units and is passed to Kanavos as crossDist; direction
    ''' is passed through unchanged.
    ''' </summary>
    Public Sub ViewportKanavos(Optional diastima As Double = 100,
                            Optional direction As KanavosDirection =
                                KanavosDirection.VerticallyToBoundary)
        Dim db = acadDocument.Database
        Dim oEditor = acadDocument.Editor
        Using objTrans As dbsrv.Transaction = db.TransactionManager.StartTransaction()
            Dim acLayLay = dbsrv.LayoutManager.Current

            Dim acLayLayName = acLayLay.CurrentLayout
            acLayLay.CurrentLayout = acLayLayName

            Dim btrt2 As dbsrv.BlockTable
            ' The block table is read only to look up the model-space record further down.
            btrt2 = DirectCast(objTrans.GetObject(db.BlockTableId,
                                                  dbsrv.OpenMode.ForRead, False), dbsrv.BlockTable)

            Dim btr As dbsrv.BlockTableRecord
            Dim acadLayId As dbsrv.ObjectId
            acadLayId = db.LayoutDictionaryId
            ' Resolves the current layout name through the layout dictionary to its own block
            ' table record, the paper space where the block references are inserted.
            acadLayId = DirectCast(acadLayId.GetObject(dbsrv.OpenMode.ForRead), dbsrv.DBDictionary).GetAt(
                acLayLayName)
            acadLayId =
                CType(acadLayId.GetObject(dbsrv.OpenMode.ForRead), dbsrv.Layout).BlockTableRecordId

            btr = CType(acadLayId.GetObject(dbsrv.OpenMode.ForWrite), dbsrv.BlockTableRecord)


            ' Model space is opened for write because the temporary view rectangles are appended
            ' there.
            Dim btr_Modelspace As dbsrv.BlockTableRecord =
                DirectCast(objTrans.GetObject(btrt2 _
            (dbsrv.BlockTableRecord.ModelSpace), dbsrv.OpenMode.ForWrite, False),
                dbsrv.BlockTableRecord)

            Dim filterType As String = "VIEWPORT"
            Dim filterValue(0) As dbsrv.TypedValue
            filterValue(0) = New dbsrv.TypedValue(dbsrv.DxfCode.Start, filterType)
            Dim SSFilter As New edInpt.SelectionFilter(filterValue)
            ' Only entities whose DXF type is VIEWPORT are taken from the fixed window from
            ' (-50000,-50000) to (50000,50000).
            Dim selV = oEditor.SelectWindow(New geom.Point3d(-50000, -50000, 0),
                                            New geom.Point3d(50000, 50000, 0),
                                            SSFilter)
            ' Without a viewport in the window there is nothing to build.
            If selV.Status <> edInpt.PromptStatus.OK Then Exit Sub
            Dim aiSelV() As dbsrv.ObjectId = selV.Value.GetObjectIds()


            For Each viewportId As dbsrv.ObjectId In aiSelV
                Dim vp As dbsrv.Viewport = DirectCast(viewportId.GetObject(dbsrv.OpenMode.ForRead), dbsrv.Viewport)
                ' ViewCenter and ViewHeight are in model units, while Width and Height are the
                ' viewport's size on paper.
                Dim pt As ZwSoft.ZwCAD.Geometry.Point2d = vp.ViewCenter
                Dim Height As Double = vp.ViewHeight
                ' Converts the paper width to model units with the same ratio as the height, e.g.
                ' a 200 by 100 viewport showing a ViewHeight of 500 gives a model width of 1000.
                Dim Width As Double = vp.Width * vp.ViewHeight / vp.Height
                ' Closed rectangle of the viewed model area, traced lower-left, upper-left,
                ' upper-right, lower-right and back to lower-left, so the fifth vertex repeats the
                ' first.
                Dim r As New dbsrv.Polyline()
                r.AddVertexAt(0, New geom.Point2d(pt.X - Width / 2, pt.Y - Height / 2), 0, 0,
                              0)
                r.AddVertexAt(1, New geom.Point2d(pt.X - Width / 2, pt.Y + Height / 2), 0, 0,
                              0)
                r.AddVertexAt(2, New geom.Point2d(pt.X + Width / 2, pt.Y + Height / 2), 0, 0,
                              0)
                r.AddVertexAt(3, New geom.Point2d(pt.X + Width / 2, pt.Y - Height / 2), 0, 0,
                              0)
                r.AddVertexAt(4, New geom.Point2d(pt.X - Width / 2, pt.Y - Height / 2), 0, 0,
                              0)
                ' The rectangle is added to model space so Kanavos can read its extents and clone
                ' it; it is erased again once the block exists.
                btr_Modelspace.AppendEntity(r)
                objTrans.AddNewlyCreatedDBObject(r, True)
                ' Passing 1000 / CustomScale as scale makes Kanavos's sizes come out in paper
                ' units. With CustomScale 0.5, scale is 2000, a diastima of 100 gives a grid of
                ' 200 model units, and the 0.5 insertion scale shows it as 100 on paper. Text
                ' offset 1, text height 5 and cross arm 10 scale the same way.
                Dim objectId As dbsrv.ObjectId =
                        Kanavos(r, 1000 / vp.CustomScale, 1.0, 5.0, 10.0, diastima, direction)
                ' Kanavos moves its contents so the rectangle's lower-left corner sits at the
                ' block origin, so inserting at the viewport's lower-left corner lines the grid up
                ' with the view.
                Dim blkRef As New dbsrv.BlockReference(vp.GeometricExtents.MinPoint, objectId)
                blkRef.ScaleFactors = New geom.Scale3d(vp.CustomScale)
                btr.AppendEntity(blkRef)
                objTrans.AddNewlyCreatedDBObject(blkRef, True)
                r.Erase(True)
            Next


            ' The blocks made by Kanavos, the references and the erasing of the rectangles are all
            ' committed here together.
            objTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the id of a new block that holds a copy of boundary, a cross at each grid node
    ''' inside it, and ticks and labels where grid lines cross it. Lengths are given per 1000 units
    ''' of scale.
    ''' </summary>
    Public Function Kanavos(boundary As dbsrv.Polyline, scale As Double, textBorderDist As Double,
                         textHeight As Double, crosSize As Double,
                         Optional crossDist As Double = 100,
                         Optional direction As KanavosDirection =
                             KanavosDirection.VerticallyToBoundary) As dbsrv.ObjectId
        Dim db = acadDocument.Database
        Dim oEditor = acadDocument.Editor
        ' Every size is scaled by scale / 1000, e.g. scale 2000 turns crossDist 100 into a grid of
        ' 200 and crosSize 10 into arms of 20.
        Dim gridDist = scale * crossDist / 1000
        crosSize = scale * crosSize / 1000
        textHeight = scale * textHeight / 1000
        textBorderDist = scale * textBorderDist / 1000
        Dim dReader As New Sydevex.Maps.Dwg.DwgToGeom
        Dim boundaryGeom As NetTopologySuite.Geometries.Polygon
        Using objTrans As dbsrv.Transaction = db.TransactionManager.StartTransaction()
            ' Converts the polyline into a geometry whose coordinates become the polygon used for
            ' the inside tests.
            Dim line = dReader.GetGeometry(boundary)
            Dim coords = line.Coordinates.ToList()
            ' A LinearRing needs its first and last coordinates equal, so the first point is
            ' appended when the outline is open.
            If Not coords.First().Equals2D(coords.Last()) Then coords.Add(coords.First().Copy())
            boundaryGeom = New NetTopologySuite.Geometries.Polygon(New NetTopologySuite.Geometries.LinearRing(coords.ToArray()))
            objTrans.Commit()
        End Using
        Dim ext As dbsrv.Extents3d = boundary.GeometricExtents
        ' The plane through the origin spanned by the current UCS X and Y axes is the projection
        ' plane for every boundary intersection below.
        Dim currentMatrix = oEditor.CurrentUserCoordinateSystem
        Dim objectCoordinateSystem3d As New geom.CoordinateSystem3d()
        objectCoordinateSystem3d = currentMatrix.CoordinateSystem3d
        Dim projectionPlane = New geom.Plane(New geom.Point3d(0.0, 0.0, 0.0),
                                                    objectCoordinateSystem3d.Xaxis,
                                                    objectCoordinateSystem3d.Yaxis)
        Dim fact As New NetTopologySuite.Geometries.GeometryFactory()
        Dim id As dbsrv.ObjectId
        Using objTrans As dbsrv.Transaction = db.TransactionManager.StartTransaction()
            Dim btrt As dbsrv.BlockTable
            Dim acadBlkId As dbsrv.ObjectId
            acadBlkId = db.BlockTableId
            btrt = DirectCast(acadBlkId.GetObject(dbsrv.OpenMode.ForWrite), dbsrv.BlockTable)
            Dim btr As New dbsrv.BlockTableRecord
            ' Uses the first free name made of "grid" plus a counter, so each call makes a new
            ' block definition rather than reusing one.
            btr.Name = NextBlockName("grid")
            btrt.Add(btr)
            objTrans.AddNewlyCreatedDBObject(btr, True)
            ' A clone of the boundary is added first, so the block also draws its frame.
            Dim Pline = DirectCast(boundary.Clone(), dbsrv.Polyline)
            btr.AppendEntity(Pline)
            objTrans.AddNewlyCreatedDBObject(Pline, True)
            ' Reopens the record from the table by name for write. Its id is what the function
            ' returns.
            btr = objTrans.GetObject(btrt(btr.Name), dbsrv.OpenMode.ForWrite)
            id = btr.ObjectId
            Dim dist As Double
            ' Snaps the start to a multiple of gridDist, with the sign of the value kept by VB's
            ' Mod. MinX 1234.5 and grid 100 give 1200, which is below MinX and skipped, so the
            ' first line is at 1300. MinX -1234.5 gives -1200, which is used directly.
            dist = ext.MinPoint.X - (ext.MinPoint.X Mod gridDist)
            Do While dist <= ext.MaxPoint.X
                If dist >= ext.MinPoint.X Then
                    Dim dist2 As Double
                    dist2 = ext.MinPoint.Y - (ext.MinPoint.Y Mod gridDist)
                    Do While dist2 <= ext.MaxPoint.Y
                        ' Contains is a strict interior test, so grid nodes lying exactly on the
                        ' boundary get no cross.
                        If dist2 >= ext.MinPoint.Y AndAlso boundaryGeom.Contains(fact.CreatePoint(New NetTopologySuite.Geometries.Coordinate(dist, dist2))) Then
                            ' Each of the four arms is drawn only if its outer end is also inside,
                            ' so crosses near the edge lose the arms that would stick out.
                            If boundaryGeom.Contains(fact.CreatePoint(New NetTopologySuite.Geometries.Coordinate(dist + crosSize, dist2))) Then
                                Dim objLine As New dbsrv.Line(New geom.Point3d(dist, dist2, 0), New geom.Point3d(dist + crosSize, dist2, 0))
                                btr.AppendEntity(objLine)
                                objTrans.AddNewlyCreatedDBObject(objLine, True)
                            End If
                            If boundaryGeom.Contains(fact.CreatePoint(New NetTopologySuite.Geometries.Coordinate(dist, dist2 + crosSize))) Then
                                Dim objLine As New dbsrv.Line(New geom.Point3d(dist, dist2, 0),
                                                              New geom.Point3d(dist, dist2 + crosSize, 0))
                                btr.AppendEntity(objLine)
                                objTrans.AddNewlyCreatedDBObject(objLine, True)
                            End If
                            If boundaryGeom.Contains(fact.CreatePoint(New NetTopologySuite.Geometries.Coordinate(dist - crosSize, dist2))) Then
                                Dim objLine As New dbsrv.Line(New geom.Point3d(dist, dist2, 0),
                                                              New geom.Point3d(dist - crosSize, dist2, 0))
                                btr.AppendEntity(objLine)
                                objTrans.AddNewlyCreatedDBObject(objLine, True)
                            End If
                            If boundaryGeom.Contains(fact.CreatePoint(New NetTopologySuite.Geometries.Coordinate(dist, dist2 - crosSize))) Then
                                Dim objLine As New dbsrv.Line(New geom.Point3d(dist, dist2, 0),
                                                              New geom.Point3d(dist, dist2 - crosSize, 0))
                                btr.AppendEntity(objLine)
                                objTrans.AddNewlyCreatedDBObject(objLine, True)
                            End If
                        End If
                        dist2 += gridDist
                    Loop
                End If
                dist += gridDist
            Loop
            ' Second pass over the same X positions: each vertical grid line is cut against the
            ' boundary to place edge ticks and X labels.
            dist = ext.MinPoint.X - (ext.MinPoint.X Mod gridDist)
            Do While dist <= ext.MaxPoint.X
                If dist >= ext.MinPoint.X Then
                    Dim iObjLine As New dbsrv.Line(New geom.Point3d(dist, ext.MinPoint.Y, 0),
                                                   New geom.Point3d(dist, ext.MaxPoint.Y, 0))
                    Dim pointcollection As New geom.Point3dCollection
                    pointcollection =
                        Intersection(boundary, iObjLine, projectionPlane)
                    ' The full-height line is only a probe for the intersection and is never added
                    ' to the database.
                    iObjLine.Dispose()
                    Dim ls As New List(Of Double)
                    For i As Integer = 0 To pointcollection.Count - 1
                        ls.Add(pointcollection(i).Y)
                    Next
                    ' Sorted crossings are read in pairs, each pair taken as the lower and upper
                    ' end of one span inside the boundary. A convex rectangle gives exactly one
                    ' pair.
                    ls = ls.OrderBy(Function(xx) xx).ToList
                    For i As Integer = 0 To ls.Count - 1 Step 2
                        Dim dist2Min As Double = ls(i)
                        Dim dist2Max As Double = ls(i + 1)
                        ' Ticks point inward from both ends of each span, each crosSize long.
                        Dim objLineB As New dbsrv.Line(New geom.Point3d(dist, dist2Min, 0),
                                                       New geom.Point3d(dist, dist2Min + crosSize, 0))
                        btr.AppendEntity(objLineB)
                        objTrans.AddNewlyCreatedDBObject(objLineB, True)
                        Dim objLineF As New dbsrv.Line(New geom.Point3d(dist, dist2Max, 0),
                                                       New geom.Point3d(dist, dist2Max - crosSize, 0))
                        btr.AppendEntity(objLineF)
                        objTrans.AddNewlyCreatedDBObject(objLineF, True)
                        ' The label is the X coordinate rounded to a whole number by the "#0"
                        ' format, measured before the block is moved, so it shows the original
                        ' drawing coordinate.
                        Dim mtext As New dbsrv.DBText With {
                            .TextString = dist.ToString("#0"),
                            .Height = textHeight
                        }
                        ' The label sits textBorderDist below the lower crossing. The alignment
                        ' point matches the position so the text is anchored there.
                        Dim ptB As geom.Point3d = New geom.Point3d(dist, dist2Min - textBorderDist, 0)
                        mtext.Position = ptB
                        mtext.HorizontalMode = dbsrv.TextHorizontalMode.TextRight
                        mtext.VerticalMode = dbsrv.TextVerticalMode.TextVerticalMid
                        mtext.AlignmentPoint = ptB
                        ' Justify is set after the two modes, so its value decides the final
                        ' anchoring of the label.
                        If direction = KanavosDirection.VerticallyToBoundary Then
                            mtext.Justify = dbsrv.AttachmentPoint.MiddleRight
                            mtext.Rotation = Math.PI / 2
                        Else
                            mtext.Justify = dbsrv.AttachmentPoint.MiddleCenter
                            mtext.Rotation = 0
                        End If
                        btr.AppendEntity(mtext)
                        objTrans.AddNewlyCreatedDBObject(mtext, True)
                    Next
                End If

                dist += gridDist
            Loop
            ' Third pass, the same steps for horizontal grid lines: X crossings are paired, ticks
            ' point inward, and Y labels sit textBorderDist left of the left crossing.
            dist = ext.MinPoint.Y - (ext.MinPoint.Y Mod gridDist)
            Do While dist <= ext.MaxPoint.Y
                If dist >= ext.MinPoint.Y Then
                    Dim iObjLine As New dbsrv.Line(New geom.Point3d(ext.MinPoint.X, dist, 0),
                                                   New geom.Point3d(ext.MaxPoint.X, dist, 0))
                    Dim pointcollection As New geom.Point3dCollection
                    pointcollection =
                        Intersection(boundary, iObjLine, projectionPlane)
                    iObjLine.Dispose()
                    Dim ls As New List(Of Double)
                    For i As Integer = 0 To pointcollection.Count - 1
                        ls.Add(pointcollection(i).X)
                    Next
                    ls = ls.OrderBy(Function(xx) xx).ToList
                    ' The loop bound is the crossing count, which equals the number of values
                    ' sorted into ls.
                    For i As Integer = 0 To pointcollection.Count - 1 Step 2
                        Dim dist2Min As Double = ls(i)
                        Dim dist2Max As Double = ls(i + 1)

                        Dim objLineB As New dbsrv.Line(New geom.Point3d(dist2Min, dist, 0),
                                                       New geom.Point3d(dist2Min + crosSize, dist, 0))
                        btr.AppendEntity(objLineB)
                        objTrans.AddNewlyCreatedDBObject(objLineB, True)
                        Dim objLineF As New dbsrv.Line(New geom.Point3d(dist2Max, dist, 0),
                                                       New geom.Point3d(dist2Max - crosSize, dist, 0))
                        btr.AppendEntity(objLineF)
                        objTrans.AddNewlyCreatedDBObject(objLineF, True)
                        Dim mtext As New dbsrv.DBText With {
                            .TextString = dist.ToString("#0"),
                            .Height = textHeight
                        }
                        Dim ptB As geom.Point3d = New geom.Point3d(dist2Min - textBorderDist, dist, 0)
                        mtext.Position = ptB
                        mtext.HorizontalMode = dbsrv.TextHorizontalMode.TextRight
                        mtext.VerticalMode = dbsrv.TextVerticalMode.TextVerticalMid
                        mtext.AlignmentPoint = ptB
                        ' Rotations here are the reverse of the vertical pass, so for a given
                        ' direction the labels of the two passes end up turned a quarter turn from
                        ' each other.
                        If direction = KanavosDirection.VerticallyToBoundary Then
                            mtext.Justify = dbsrv.AttachmentPoint.MiddleRight
                            mtext.Rotation = 0
                        Else
                            mtext.Justify = dbsrv.AttachmentPoint.MiddleCenter
                            mtext.Rotation = Math.PI / 2
                        End If
                        btr.AppendEntity(mtext)
                        objTrans.AddNewlyCreatedDBObject(mtext, True)
                    Next
                End If

                dist += gridDist
            Loop
            ' Moves everything in the block, including the copied frame, by minus the boundary's
            ' lower-left corner, so that corner becomes the block origin where the caller inserts
            ' it.
            Dim m As geom.Matrix3d = geom.Matrix3d.Displacement(New geom.Vector3d(-ext.MinPoint.X,
                                                                                  -ext.MinPoint.Y, 0))

            For Each item As dbsrv.ObjectId In btr
                Dim item2 = DirectCast(item.GetObject(dbsrv.OpenMode.ForWrite), dbsrv.Entity)
                item2.TransformBy(m)
            Next
            objTrans.Commit()
        End Using
        Return id
    End Function

    ''' <summary>
    ''' Returns all points where both curves really meet, projected onto projectionPlane, and picks
    ''' the IntersectWith overload by the host version.
    ''' </summary>
    Private Function Intersection(p1 As dbsrv.Curve, p2 As dbsrv.Curve,
                                 projectionPlane As Object) As geom.Point3dCollection

        Dim pointcollection As New geom.Point3dCollection
        ' From version 18.2 on, the Entity overload with a typed Plane and IntPtr markers is
        ' called; below it, the overload taking the plane as passed and integer markers.
        If AcadVersion() >= 18.2 Then
            DirectCast(p1, dbsrv.Entity).IntersectWith(DirectCast(p2, dbsrv.Entity),
                                                         dbsrv.Intersect.OnBothOperands,
                                                         CType(projectionPlane, geom.Plane),
                                                         pointcollection, IntPtr.Zero,
                                                         IntPtr.Zero)
        Else
            p1.IntersectWith(p2, dbsrv.Intersect.OnBothOperands, projectionPlane,
                                 pointcollection, 0, 0)
        End If
        Return pointcollection
    End Function

    ''' <summary>
    ''' Folds the host version into one number, Major plus Minor / 10, e.g. major 18 and minor 2
    ''' give 18.2.
    ''' </summary>
    Private Function AcadVersion()
        Dim oEditor = acadDocument.Editor
        Dim v = api.Version
        Return v.Major + (v.Minor / 10)

    End Function

    ''' <summary>
    ''' Returns prefix followed by the lowest counter from 1 up that is not yet a block name, e.g.
    ''' "grid2" when "grid1" and "grid3" exist. It only reads the table and commits nothing, so two
    ''' calls made before either name is added return the same name.
    ''' </summary>
    Public Function NextBlockName(ByVal prefix As Object) As String
        Dim Db As dbsrv.Database = dbsrv.HostApplicationServices.WorkingDatabase
        Dim resultString As String

        Using objTrans As dbsrv.Transaction = Db.TransactionManager.StartTransaction()
            Dim blockTbl = DirectCast(objTrans.GetObject(Db.BlockTableId, dbsrv.OpenMode.ForWrite, False),
                                      dbsrv.BlockTable)
            Dim count As Long = 1

            Do While blockTbl.Has(prefix & count)
                count = count + 1
            Loop

            resultString = prefix & count
        End Using
        Return resultString
    End Function

End Class
