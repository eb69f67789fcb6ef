' Holds a snapshot of a raster image definition from the active ZWCAD drawing: its object id, its
' source and active file paths, and whether it is loaded. It reports whether the active path has
' been changed from the source.
Imports Sydevex.Framework
Imports ProcessDriver
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.DatabaseServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.LayerFilters
Imports ZwSoft.ZwCAD.UserInterface

Public Class fImage
    Public Property IsLoaded() As Boolean
    Public Property NewPath() As String
    Public Property SourcePath() As String
    Public Property ObjectId() As ObjectId

    ''' <summary>
    ''' True only when NewPath is non-empty and differs from SourcePath. For example, source "a.png"
    ''' with active "b.png" gives True, and an empty active path gives False.
    ''' </summary>
    Public ReadOnly Property IsModified() As Boolean
        Get
            Return (SourcePath <> NewPath) And Not String.IsNullOrEmpty(NewPath)
        End Get
    End Property

    ''' <summary>
    ''' Copies the definition's values once, at construction, so later changes to the definition are
    ''' not reflected here.
    ''' </summary>
    Public Sub New(ByVal rimgdef As RasterImageDef)
        Dim acDoc As Document = ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim acEd As Editor = acDoc.Editor
        ObjectId = rimgdef.ObjectId
        SourcePath = rimgdef.SourceFileName
        NewPath = rimgdef.ActiveFileName
        IsLoaded = rimgdef.IsLoaded
    End Sub
End Class
