Public Class frmChangeImageLocation

    Public Sub New(ByVal images As List(Of fImage))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BindingSource1.DataSource = images
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        dgvImages.EndEdit()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
