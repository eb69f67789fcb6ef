Imports ZwSoft.ZwCAD.DatabaseServices
Imports System.Reflection
Imports ZwSoft.ZwCAD.ApplicationServices
Imports Application = ZwSoft.ZwCAD.ApplicationServices.Application

''' <summary>A fresh drawing, editor input, and answers to the modal dialogs of one command in the order they open.</summary>
Module Ui
    ''' <summary>
    ''' One answer timer at a time: Answer replaces it, and Run stops it when the command ends.
    ''' </summary>
    Private timer As Timer
    ''' <summary>
    ''' Texts of message boxes answered through Click since the last Answer.
    ''' </summary>
    Public Messages As New List(Of String)

    Public Function NewDrawing() As Document
        ' Tests rely on the new document becoming the active one.
        Return Application.DocumentManager.Add("")
    End Function

    Public Sub Input(ParamArray lines As String())
        ' Each line answers one console prompt; the trailing line feed ends the last, so Input()
        ' with no lines gives one empty answer.
        Console.SetIn(New StringReader(String.Join(vbLf, lines) & vbLf))
    End Sub

    ''' <summary>Runs the command with standard output captured and returns what it wrote.</summary>
    Public Function Run(command As Action) As String
        Dim out = Console.Out, sw As New StringWriter
        Console.SetOut(sw)
        Try
            command()
        Finally
            ' In Finally, so a throwing command still restores standard output and stops
            ' answering.
            Console.SetOut(out)
            timer?.Stop()
        End Try
        Return sw.ToString
    End Function

    Public Sub Answer(ParamArray answers As Action(Of Form)())
        timer?.Stop()
        Messages.Clear()
        Dim queue As New Queue(Of Action(Of Form))(answers)
        Dim done As New HashSet(Of Form)
        timer = New Timer With {.Interval = 100}
        ' Every 100 ms the last opened visible form not yet answered gets the next action; each
        ' form is answered once, and forms opening after the queue empties are left alone.
        AddHandler timer.Tick, Sub()
                                   Dim f = System.Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible AndAlso Not done.Contains(x))
                                   If f Is Nothing OrElse queue.Count = 0 Then Return
                                   done.Add(f)
                                   ' Dequeued before it runs, so an action may call Answer itself
                                   ' to queue answers for the forms it opens.
                                   queue.Dequeue()(f)
                               End Sub
        timer.Start()
    End Sub

    Public Function Find(Of T As Control)(f As Form, name As String) As T
        ' Searches child controls at any depth and takes the first match.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Clicks the button with this text (Mono's message boxes and file dialogs, or a form's own).</summary>
    Public Function Click(text As String) As Action(Of Form)
        Return Sub(f)
                   ' Only Mono's message box has this private field, so its presence marks a box
                   ' whose text is recorded.
                   Dim msg = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                   If msg IsNot Nothing Then Messages.Add(CStr(msg.GetValue(f)))
                   Button(f, text).PerformClick()
               End Sub
    End Function

    Private Function Button(c As Control, text As String) As Button
        ' Depth first through nested containers, returning the first button with exactly this
        ' text.
        For Each k As Control In c.Controls
            If TypeOf k Is Button AndAlso k.Text = text Then Return k
            Dim b = Button(k, text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ''' <summary>Types a full file name into Mono's file dialog and confirms it.</summary>
    Public Function FileName(path As String) As Action(Of Form)
        Return Sub(f)
                   ' The file name box is the combo box still empty; the button is Save in a Save
                   ' As dialog, Open otherwise.
                   f.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "").Text = path
                   Button(f, If(f.Text = "Save As", "Save", "Open")).PerformClick()
               End Sub
    End Function

    Public Function Add(Of T As Entity)(db As Database, e As T) As T
        Using tr = db.TransactionManager.StartTransaction
            Dim ms As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
            ms.AppendEntity(e)
            tr.AddNewlyCreatedDBObject(e, True)
            tr.Commit()
        End Using
        Return e
    End Function

    Public Function Rect(x0 As Double, y0 As Double, x1 As Double, y1 As Double, Optional closed As Boolean = True) As Polyline
        Dim p As New Polyline
        ' Vertices run counter-clockwise from the x0, y0 corner when x0 < x1 and y0 < y1.
        For Each v In {New Point2d(x0, y0), New Point2d(x1, y0), New Point2d(x1, y1), New Point2d(x0, y1)}
            p.AddVertexAt(p.NumberOfVertices, v, 0, 0, 0)
        Next
        p.Closed = closed
        Return p
    End Function

    Public Function H(e As DBObject) As String
        ' The handle string is what the editor accepts to pick the entity.
        Return e.Handle.ToString
    End Function

    Public Function TempDir() As String
        ' A new GUID-named folder per call, so tests never share files.
        Dim d = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module
