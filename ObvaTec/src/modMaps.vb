' Shows the current drawing location in an external KML viewer. SetGoogleCoords converts a drawing
' point through the Egsa2Wgs transform to longitude and latitude, fills the [lat], [lon] and
' [range] placeholders of a KML template from the application settings, writes the text to a
' uniquely named temp file and asks the shell to open it. The range comes from GetViewZoom, which
' transforms the visible view's corners the same way and derives a map-style zoom level from their
' span.
Imports ZwSoft.ZwCAD.Geometry
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.Runtime
Imports NetTopologySuite.Geometries

Module modMaps

    Public Sub SetGoogleCoords(ByVal pPoint As Point3d)

        Dim ViewZoom As Long = GetViewZoom()
        ' The range halves with each zoom step: zoom 10 gives 60000000/1024 ≈ 58594.
        Dim fac As Double = 60000000 / 2 ^ ViewZoom

        Dim c = New NetTopologySuite.Geometries.Coordinate(pPoint.X, pPoint.Y)
        c = Sydevex.Maps.Transforms.Predefined.Egsa2Wgs.MathTransform.Transform(c)
        Dim myX = c.X
        Dim myY = c.Y

        Dim viewContents As String
        If (My.Settings.SetPin = True) Then
            viewContents = My.Settings.kmlViewPoint
        Else
            viewContents = My.Settings.kmlView
        End If
        ' Invariant culture keeps '.' as the decimal separator whatever the system locale is.
        viewContents = viewContents.Replace("[lat]", myY.ToString(Globalization.CultureInfo.InvariantCulture))
        viewContents = viewContents.Replace("[lon]", myX.ToString(Globalization.CultureInfo.InvariantCulture))
        viewContents = viewContents.Replace("[range]", fac.ToString(Globalization.CultureInfo.InvariantCulture))

        ' A new GUID per call keeps earlier temp files from being overwritten.
        Dim filename = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".kml")
        Dim sw As IO.StreamWriter = New System.IO.StreamWriter(filename)
        sw.Write(viewContents)
        sw.Close()
        sw.Dispose()

        ' Opens the file with the program registered for .kml; a failed launch is ignored.
        Try : Process.Start(filename)
        Catch ex As System.ComponentModel.Win32Exception
        End Try

    End Sub


    Public Function GetViewZoom() As Long
        'Get current screen zoom
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim bBox As New Coordinate
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Dim cView = ed.GetCurrentView
            Dim ll As New Coordinate(cView.CenterPoint.X - cView.Width / 2, cView.CenterPoint.Y - cView.Height / 2)
            Dim ur As New Coordinate(cView.CenterPoint.X + cView.Width / 2, cView.CenterPoint.Y + cView.Height / 2)
            ll = Sydevex.Maps.Transforms.Predefined.Egsa2Wgs.MathTransform.Transform(ll)
            ur = Sydevex.Maps.Transforms.Predefined.Egsa2Wgs.MathTransform.Transform(ur)
            tr.Abort()

            'Guesstimate zoom (double checked) probably due to distortion towards poles
            Dim ZoomValue1 As Double = System.Math.Log(360 / (ur.X - ll.X), 2) + 2
            Dim ZoomValue2 As Double = System.Math.Log(360 / (ur.Y - ll.Y), 2) + 2

            Return CType(Math.Min(ZoomValue1, ZoomValue2), Long)
        End Using
    End Function

End Module
