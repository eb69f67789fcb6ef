' Helpers for managing layers, selections and simple planar geometry in the active ZwCAD drawing.
' The freeze, thaw and existence routines take a comma-separated list of VB Like patterns, such as
' CombineLayers builds, and test every record in the layer table against each pattern. Each
' routine opens its own transaction; those that change layers or entities commit it, while the
' read-only ones let it end without Commit. SelSetGetLayer builds a selection from layer and
' entity-type filters whose result DeleteSelection can erase, and Az and PolyPointDist work only
' on 2D points.
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Geometry
Imports ZwSoft.ZwCAD.Colors


Module modAssistRymo
    ''' <summary>
    ''' Kept as arrays so CombineLayers can turn them into the comma-separated pattern lists that
    ''' the layer routines and SelSetGetLayer's filter take.
    ''' </summary>
    Public RoadLayers As String() = New String() {"G-ODOS1-ETHNIKH", "G-ODOS2-EPARX", "G-ODOS3-LEOF", "G-ODOS4-DHMO"}
    Public AnchoredRoadLayers As String() = New String() {"G-ODOS1-ETHNIKH-ANCHORED", "G-ODOS2-EPARX-ANCHORED", "G-ODOS3-LEOF-ANCHORED", "G-ODOS4-DHMO-ANCHORED"}
    Public TRoadNameLayer As String() = New String() {"T-ROADNAMES"}
    Public OtherDwgPrefix As String = "_OTHER-"
    Public RName As String = "ΑΓΝΩΣΤΟΣ"
    Public toler As Double = 0.000001
    Public TopologyCounter As Long = 0

    ''' <summary>
    ''' Appends a comma after every name and then cuts the last one, so {"A","B"} becomes "A,B," and
    ''' then "A,B"; an empty array leaves result empty and returns an empty string.
    ''' </summary>
    Public Function CombineLayers(ByVal Layers As String()) As String
        Dim result As String = ""
        For Each l In Layers
            result = result & l & ","
        Next
        If result <> "" Then
            Return result.Substring(0, result.Length - 1)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same joining for the items selected in a ListBox; each selected item must be a String for
    ''' the loop's cast to succeed.
    ''' </summary>
    Public Function CombineLayers(ByVal Layers As System.Windows.Forms.ListBox.SelectedObjectCollection) As String
        Dim result As String = ""
        For Each l As String In Layers
            result = result & l & ","
        Next
        If result <> "" Then
            Return result.Substring(0, result.Length - 1)
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Returns, in input order, the patterns that match at least one layer name. A pattern is
    ''' appended once per matching layer, so a wildcard that matches three layers appears three
    ''' times.
    ''' </summary>
    Public Function GetOnlyExistingLayers(ByVal Layers As String, ByVal Doc As Document) As String
        Dim OnlyRoadsLayers = ""
        Dim db As Database = Doc.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTbl As LayerTable = db.LayerTableId.GetObject(OpenMode.ForRead)
            For Each l In Layers.Split(",")
                For Each itm As ObjectId In lyrTbl
                    Dim lyrTblRec As LayerTableRecord = itm.GetObject(OpenMode.ForRead)
                    ' Like treats *, ?, # and [ ] as wildcards, so a plain name matches only a
                    ' layer of that exact name.
                    If lyrTblRec.Name Like l Then
                        OnlyRoadsLayers = OnlyRoadsLayers & l & ","
                    End If
                Next
            Next
            If OnlyRoadsLayers.Length > 0 Then
                OnlyRoadsLayers = OnlyRoadsLayers.TrimEnd(",")
            End If
        End Using
        Return OnlyRoadsLayers
    End Function

    ''' <summary>
    ''' Freezes every layer whose name matches any pattern in the comma list, except the current
    ''' layer. Every record is opened for write, even when it does not match.
    ''' </summary>
    Public Sub FreezeLayer(ByVal LayerName As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTbl As LayerTable = db.LayerTableId.GetObject(OpenMode.ForRead)
            For Each l In LayerName.Split(",")
                For Each itm As ObjectId In lyrTbl
                    Dim lyrTblRec As LayerTableRecord = itm.GetObject(OpenMode.ForWrite)
                    If lyrTblRec.Name Like l And itm <> db.Clayer Then
                        lyrTblRec.IsFrozen = True
                    End If
                Next
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' For each matching layer: unlocks it, turns it on and thaws it. Thawing is not applied to the
    ''' current layer.
    ''' </summary>
    Public Sub UnlockUnfreezeLayer(ByVal LayerName As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTbl As LayerTable = db.LayerTableId.GetObject(OpenMode.ForRead)
            For Each l In LayerName.Split(",")
                For Each itm As ObjectId In lyrTbl
                    Dim lyrTblRec As LayerTableRecord = itm.GetObject(OpenMode.ForWrite)
                    If lyrTblRec.Name Like l Then
                        lyrTblRec.IsLocked = False
                        If db.Clayer <> itm Then
                            lyrTblRec.IsFrozen = False
                        End If
                        lyrTblRec.IsOff = False
                    End If
                Next
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Adds a layer with color index 7 in ByColor mode. Any ZwCAD exception while building or
    ''' adding the record is swallowed before Commit is reached, so disposing the transaction leaves
    ''' the drawing unchanged.
    ''' </summary>
    Public Sub CreateLayer(ByVal LayerName As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTblRec As LayerTableRecord
            Dim lyrTbl As LayerTable = db.LayerTableId.GetObject(OpenMode.ForWrite)
            Try
                lyrTblRec = New LayerTableRecord With {.Name = LayerName}
                lyrTblRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 7)
                lyrTbl.Add(lyrTblRec)
                tr.AddNewlyCreatedDBObject(lyrTblRec, True)
                tr.Commit()
            Catch ex As ZwSoft.ZwCAD.Runtime.Exception
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Erases every layer that matches the single Like pattern; unlike the routines above, it does
    ''' not split on commas. Layer 0 is made current first, so a matching layer is not current when
    ''' it is erased. That switch is committed even when nothing matches, and a layer whose Erase
    ''' throws is kept while the others are still erased.
    ''' </summary>
    Public Sub DeleteLayer(ByVal LayerName As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTblId As ObjectId = db.LayerTableId
            Dim lyrTbl As LayerTable = lyrTblId.GetObject(OpenMode.ForWrite)
            db.Clayer = db.LayerZero
            For Each itm As ObjectId In lyrTbl
                Dim lyrTblRec As LayerTableRecord = itm.GetObject(OpenMode.ForWrite)
                If lyrTblRec.Name Like LayerName Then
                    Try
                        lyrTblRec.Erase()
                    Catch ex As ZwSoft.ZwCAD.Runtime.Exception
                    End Try
                End If
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Erases every entity of the set in one transaction. A Nothing set does nothing, and an entity
    ''' whose Erase throws is skipped without stopping the rest.
    ''' </summary>
    Public Sub DeleteSelection(ByVal ss As SelectionSet)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        If Not ss Is Nothing Then
            Using tr As Transaction = db.TransactionManager.StartTransaction
                For Each sitm As ObjectId In ss.GetObjectIds
                    Dim entity As DBObject = sitm.GetObject(OpenMode.ForWrite)
                    Try
                        entity.Erase()
                    Catch ex As ZwSoft.ZwCAD.Runtime.Exception
                    End Try
                Next
                tr.Commit()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Makes the named layer current, then thaws and unlocks it. If the table lookup throws because
    ''' the name is absent, the layer is first created with color 7.
    ''' </summary>
    Public Sub SetCurrentLayer(ByVal LayerName As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTbl As LayerTable = db.LayerTableId.GetObject(OpenMode.ForRead)
            Dim lyrId As ObjectId
            Dim lyrTblRec As LayerTableRecord
            Try
                lyrId = lyrTbl(LayerName)
            Catch ex As ZwSoft.ZwCAD.Runtime.Exception
                ' The table was opened for read and must be upgraded to write before Add.
                lyrTbl.UpgradeOpen()
                lyrTblRec = New LayerTableRecord With {.Name = LayerName}
                lyrTblRec.Color = Color.FromColorIndex(ColorMethod.ByColor, 7)
                lyrTbl.Add(lyrTblRec)
                tr.AddNewlyCreatedDBObject(lyrTblRec, True)
                lyrId = lyrTblRec.ObjectId
            End Try
            lyrTblRec = lyrId.GetObject(OpenMode.ForWrite)
            If lyrTblRec.IsFrozen Then
                lyrTblRec.IsFrozen = False
            End If
            If lyrTblRec.IsLocked Then
                lyrTblRec.IsLocked = False
            End If
            db.Clayer = lyrId

            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returning from inside the Using block disposes the read-only transaction without Commit.
    ''' </summary>
    Public Function GetCurrentLayer() As String
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim lyrTbl As LayerTable = db.LayerTableId.GetObject(OpenMode.ForRead)
            Dim lyrId = db.Clayer
            Dim lyrTblRec As LayerTableRecord = lyrId.GetObject(OpenMode.ForRead)
            Return lyrTblRec.Name
        End Using
    End Function

    ''' <summary>
    ''' Selects every entity on LayerName whose DXF type is in ObjectType. Both filter values accept
    ''' comma-separated lists and wildcards, so a CombineLayers result can be passed directly. When
    ''' nothing matches, Value is Nothing, which DeleteSelection accepts.
    ''' </summary>
    Public Function SelSetGetLayer(ByVal LayerName As String, Optional ObjectType As String = "LINE,LWPOLYLINE,POLYLINE,ARC,CIRCLE") As SelectionSet
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim filterList = New TypedValue() { _
            New TypedValue(DxfCode.LayerName, LayerName) _
            , New TypedValue(DxfCode.Start, ObjectType)}
        Dim selFilter = New SelectionFilter(filterList)
        Return ed.SelectAll(selFilter).Value
    End Function

    ''' <summary>
    ''' Places Pt at Z=0 for the closest-point lookup and drops the result's Z, so the distance is
    ''' planar. extend lets the closest point lie on the polyline's extension past its ends.
    ''' </summary>
    Public Function PolyPointDist(ByVal Poly As Polyline, ByVal Pt As Point2d, ByVal extend As Boolean) As Double
        Dim Pt3d = New Point3d(Pt.X, Pt.Y, 0)
        Pt3d = Poly.GetClosestPointTo(Pt3d, extend)
        Dim Pt2d = New Point2d(Pt3d.X, Pt3d.Y)
        Return Pt.GetDistanceTo(Pt2d)
    End Function

    ''' <summary>
    ''' Only these four properties are copied; all others keep the destination's values.
    ''' </summary>
    Public Sub MatchProperties(ByVal SourceEnt As Entity, ByVal DestinationEnt As Entity)
        'change attributes of new object to match standar parameter
        DestinationEnt.Layer = SourceEnt.Layer
        DestinationEnt.Color = SourceEnt.Color
        DestinationEnt.Linetype = SourceEnt.Linetype
        DestinationEnt.LinetypeScale = SourceEnt.LinetypeScale
    End Sub

    ''' <summary>
    ''' Returns the bearing from p1 to p2 in radians, clockwise from the +Y axis. First it takes the
    ''' acute angle to the Y axis, or π/2 when both points share Y, and then the quadrant adjusts
    ''' it. A difference of (1,1) gives π/4, (1,-1) gives π-π/4=3π/4, (-1,-1) gives π+π/4=5π/4,
    ''' (-1,1) gives 2π-π/4=7π/4 and (-1,0) gives π+π/2=3π/2. Identical points return π/2.
    ''' </summary>
    Public Function Az(ByVal p1 As Point2d, ByVal p2 As Point2d) As Double
        If p2.Y - p1.Y = 0 Then
            Az = Math.PI / 2
        Else
            Az = Math.Atan(Math.Abs(p2.X - p1.X) / Math.Abs(p2.Y - p1.Y))
        End If
        If p2.X - p1.X >= 0 And p2.Y - p1.Y <= 0 Then
            Az = Math.PI - Az
        ElseIf p2.X - p1.X < 0 And p2.Y - p1.Y <= 0 Then
            Az = Math.PI + Az
        ElseIf p2.X - p1.X < 0 And p2.Y - p1.Y >= 0 Then
            Az = 2 * Math.PI - Az
        End If
        ' Folds a result of exactly 2π back to 0, keeping the range below 2π.
        If Az = 2 * Math.PI Then
            Az = 0.0
        End If
    End Function

End Module
