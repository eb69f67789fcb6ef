''' <summary>
''' Edits a list of image search folders kept in one settings string. The constructor parses that
''' string into ImagePath objects bound to the grid, rows are added and edited in memory, and OK
''' writes the list back and saves it with the form's layout settings, while Cancel saves nothing.
''' </summary>
Public Class frmImagePathDb

    Property ImagePaths As New List(Of ImagePath)
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim sImagePaths = My.Settings.imagePathDb.Split(New String() {"{}"}, StringSplitOptions.RemoveEmptyEntries)
        For Each sPath In sImagePaths
            Dim i = sPath.Split("|"c)
            Dim imagePath As New ImagePath() With {
                    .Path = i(0),
                    .Enabled = CBool(i(1)),
                    .SearchInSubdirectories = CBool(i(2))}
            ImagePaths.Add(imagePath)
        Next
        Sydevex.WinForm.SettingManager.UIManager.SetUserSettings(Me, My.Settings.frmImagePathDbSettings)
        BindingSource1.DataSource = ImagePaths

    End Sub
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) _
        Handles DataGridView1.CellClick
        ' Only clicks in column 1 open the folder picker, and RowIndex of -1 (the header) is
        ' excluded; the dialog starts at the path in column 0.
        If e.ColumnIndex = 1 And e.RowIndex >= 0 Then
            Dim filedlg As New FolderBrowserDialog With {
                .SelectedPath = CStr(DataGridView1.Rows(e.RowIndex).Cells(0).Value)}
            If filedlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                CType(DataGridView1.CurrentRow.DataBoundItem, ImagePath).Path = filedlg.SelectedPath
                ' The grid does not see the property change by itself, so the bindings are reset
                ' to refresh it.
                BindingSource1.ResetBindings(False)
            End If
        End If
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        ' Inverse of the constructor's parsing, giving one "path|Enabled|SearchInSubdirectories"
        ' record per row.
        My.Settings.imagePathDb = String.Join("{}", ImagePaths.Select(
                                                  Function(x) String.Join("|", x.Path, x.Enabled, x.SearchInSubdirectories)))
        My.Settings.frmImagePathDbSettings = Sydevex.WinForm.SettingManager.UIManager.GetUserSettings(Me, Nothing)
        My.Settings.Save()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Public Class ImagePath
        Public Property Path As String
        Public Property Enabled As Boolean
        Public Property SearchInSubdirectories As Boolean
    End Class
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The new row has no path and both flags False, so it is saved as "|False|False".
        Dim row As New ImagePath()
        ImagePaths.Add(row)
        BindingSource1.ResetBindings(False)
        ' Moves the current position to the newly added row.
        BindingSource1.Position = ImagePaths.IndexOf(row)
    End Sub

    Private Sub chkNamePattern_CheckedChanged(sender As Object, e As EventArgs) Handles chkNamePattern.CheckedChanged
        cmbPattern.Enabled = chkNamePattern.Checked
    End Sub
End Class
