<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeImageLocation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.OK = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.dgvImages = New System.Windows.Forms.DataGridView()
        Me.dgvColSourcePath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvColNewPath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvColIsLoaded = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.dgvImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OK
        '
        Me.OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK.Location = New System.Drawing.Point(483, 338)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(75, 23)
        Me.OK.TabIndex = 0
        Me.OK.Text = "OK"
        Me.OK.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(564, 338)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 1
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'dgvImages
        '
        Me.dgvImages.AllowUserToAddRows = False
        Me.dgvImages.AllowUserToDeleteRows = False
        Me.dgvImages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvImages.AutoGenerateColumns = False
        Me.dgvImages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvImages.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvColSourcePath, Me.dgvColNewPath, Me.dgvColIsLoaded})
        Me.dgvImages.DataSource = Me.BindingSource1
        Me.dgvImages.Location = New System.Drawing.Point(12, 15)
        Me.dgvImages.Name = "dgvImages"
        Me.dgvImages.Size = New System.Drawing.Size(627, 308)
        Me.dgvImages.TabIndex = 2
        '
        'dgvColSourcePath
        '
        Me.dgvColSourcePath.DataPropertyName = "SourcePath"
        Me.dgvColSourcePath.HeaderText = "Path"
        Me.dgvColSourcePath.Name = "dgvColSourcePath"
        Me.dgvColSourcePath.ReadOnly = True
        Me.dgvColSourcePath.Width = 250
        '
        'dgvColNewPath
        '
        Me.dgvColNewPath.DataPropertyName = "NewPath"
        Me.dgvColNewPath.HeaderText = "New Path"
        Me.dgvColNewPath.Name = "dgvColNewPath"
        Me.dgvColNewPath.Width = 250
        '
        'dgvColIsLoaded
        '
        Me.dgvColIsLoaded.DataPropertyName = "IsLoaded"
        Me.dgvColIsLoaded.HeaderText = "Loaded"
        Me.dgvColIsLoaded.Name = "dgvColIsLoaded"
        Me.dgvColIsLoaded.ReadOnly = True
        Me.dgvColIsLoaded.Width = 60
        '
        'frmChangeImageLocation
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(651, 373)
        Me.Controls.Add(Me.dgvImages)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChangeImageLocation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Change Image Location"
        CType(Me.dgvImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents dgvImages As System.Windows.Forms.DataGridView
    Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents dgvColSourcePath As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvColNewPath As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvColIsLoaded As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class
