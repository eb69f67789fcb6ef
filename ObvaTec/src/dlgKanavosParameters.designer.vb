<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgKanavosParameters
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblDirection = New System.Windows.Forms.Label()
        Me.lblFraction = New System.Windows.Forms.Label()
        Me.rdbVertical = New System.Windows.Forms.RadioButton()
        Me.rdbParallel = New System.Windows.Forms.RadioButton()
        Me.lblTextHeight = New System.Windows.Forms.Label()
        Me.lblCrossSize = New System.Windows.Forms.Label()
        Me.txbScale = New System.Windows.Forms.TextBox()
        Me.lblTextBorderDistance = New System.Windows.Forms.Label()
        Me.txbCrossDistance = New System.Windows.Forms.TextBox()
        Me.txbCrossSize = New System.Windows.Forms.TextBox()
        Me.txbTextHeight = New System.Windows.Forms.TextBox()
        Me.lblScale = New System.Windows.Forms.Label()
        Me.lblCrossDistance = New System.Windows.Forms.Label()
        Me.txbTextBorderDistance = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOK.Location = New System.Drawing.Point(221, 217)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(67, 23)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(296, 217)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        '
        'lblDirection
        '
        Me.lblDirection.AutoSize = True
        Me.lblDirection.Location = New System.Drawing.Point(12, 150)
        Me.lblDirection.Name = "lblDirection"
        Me.lblDirection.Size = New System.Drawing.Size(204, 13)
        Me.lblDirection.TabIndex = 15
        Me.lblDirection.Text = "Φορά κειμένου σε σχέση με το πλαίσιο"
        '
        'lblFraction
        '
        Me.lblFraction.AutoSize = True
        Me.lblFraction.Location = New System.Drawing.Point(218, 9)
        Me.lblFraction.Name = "lblFraction"
        Me.lblFraction.Size = New System.Drawing.Size(24, 13)
        Me.lblFraction.TabIndex = 9
        Me.lblFraction.Text = "1 / "
        '
        'rdbVertical
        '
        Me.rdbVertical.AutoSize = True
        Me.rdbVertical.Location = New System.Drawing.Point(35, 193)
        Me.rdbVertical.Name = "rdbVertical"
        Me.rdbVertical.Size = New System.Drawing.Size(126, 17)
        Me.rdbVertical.TabIndex = 7
        Me.rdbVertical.TabStop = True
        Me.rdbVertical.Text = "Κάθετη κατεύθυνση"
        Me.rdbVertical.UseVisualStyleBackColor = True
        '
        'rdbParallel
        '
        Me.rdbParallel.AutoSize = True
        Me.rdbParallel.Location = New System.Drawing.Point(35, 170)
        Me.rdbParallel.Name = "rdbParallel"
        Me.rdbParallel.Size = New System.Drawing.Size(143, 17)
        Me.rdbParallel.TabIndex = 6
        Me.rdbParallel.TabStop = True
        Me.rdbParallel.Text = "Παράλληλη κατεύθυνση"
        Me.rdbParallel.UseVisualStyleBackColor = True
        '
        'lblTextHeight
        '
        Me.lblTextHeight.AutoSize = True
        Me.lblTextHeight.Location = New System.Drawing.Point(12, 65)
        Me.lblTextHeight.Name = "lblTextHeight"
        Me.lblTextHeight.Size = New System.Drawing.Size(149, 13)
        Me.lblTextHeight.TabIndex = 12
        Me.lblTextHeight.Text = "Ύψος γραμματοσειράς (mm)"
        '
        'lblCrossSize
        '
        Me.lblCrossSize.AutoSize = True
        Me.lblCrossSize.Location = New System.Drawing.Point(12, 94)
        Me.lblCrossSize.Name = "lblCrossSize"
        Me.lblCrossSize.Size = New System.Drawing.Size(118, 13)
        Me.lblCrossSize.TabIndex = 13
        Me.lblCrossSize.Text = "Πλάτος σταυρών (mm)"
        '
        'txbScale
        '
        Me.txbScale.Location = New System.Drawing.Point(263, 6)
        Me.txbScale.Name = "txbScale"
        Me.txbScale.Size = New System.Drawing.Size(100, 20)
        Me.txbScale.TabIndex = 1
        '
        'lblTextBorderDistance
        '
        Me.lblTextBorderDistance.AutoSize = True
        Me.lblTextBorderDistance.Location = New System.Drawing.Point(12, 36)
        Me.lblTextBorderDistance.Name = "lblTextBorderDistance"
        Me.lblTextBorderDistance.Size = New System.Drawing.Size(234, 13)
        Me.lblTextBorderDistance.TabIndex = 11
        Me.lblTextBorderDistance.Text = "Απόσταση γραμματοσειράς από πλαίσιο (mm)"
        '
        'txbCrossDistance
        '
        Me.txbCrossDistance.Location = New System.Drawing.Point(263, 122)
        Me.txbCrossDistance.Name = "txbCrossDistance"
        Me.txbCrossDistance.Size = New System.Drawing.Size(100, 20)
        Me.txbCrossDistance.TabIndex = 5
        '
        'txbCrossSize
        '
        Me.txbCrossSize.Location = New System.Drawing.Point(263, 91)
        Me.txbCrossSize.Name = "txbCrossSize"
        Me.txbCrossSize.Size = New System.Drawing.Size(100, 20)
        Me.txbCrossSize.TabIndex = 4
        '
        'txbTextHeight
        '
        Me.txbTextHeight.Location = New System.Drawing.Point(263, 62)
        Me.txbTextHeight.Name = "txbTextHeight"
        Me.txbTextHeight.Size = New System.Drawing.Size(100, 20)
        Me.txbTextHeight.TabIndex = 3
        '
        'lblScale
        '
        Me.lblScale.AutoSize = True
        Me.lblScale.Location = New System.Drawing.Point(12, 9)
        Me.lblScale.Name = "lblScale"
        Me.lblScale.Size = New System.Drawing.Size(46, 13)
        Me.lblScale.TabIndex = 10
        Me.lblScale.Text = "Κλίμακα"
        '
        'lblCrossDistance
        '
        Me.lblCrossDistance.AutoSize = True
        Me.lblCrossDistance.Location = New System.Drawing.Point(12, 125)
        Me.lblCrossDistance.Name = "lblCrossDistance"
        Me.lblCrossDistance.Size = New System.Drawing.Size(169, 13)
        Me.lblCrossDistance.TabIndex = 14
        Me.lblCrossDistance.Text = "Διάστημα μεταξύ σταυρών (mm)"
        '
        'txbTextBorderDistance
        '
        Me.txbTextBorderDistance.Location = New System.Drawing.Point(263, 33)
        Me.txbTextBorderDistance.Name = "txbTextBorderDistance"
        Me.txbTextBorderDistance.Size = New System.Drawing.Size(100, 20)
        Me.txbTextBorderDistance.TabIndex = 2
        '
        'dlgKanavosParameters
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(376, 252)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblDirection)
        Me.Controls.Add(Me.lblFraction)
        Me.Controls.Add(Me.rdbVertical)
        Me.Controls.Add(Me.rdbParallel)
        Me.Controls.Add(Me.lblTextHeight)
        Me.Controls.Add(Me.lblCrossSize)
        Me.Controls.Add(Me.txbScale)
        Me.Controls.Add(Me.lblTextBorderDistance)
        Me.Controls.Add(Me.txbCrossDistance)
        Me.Controls.Add(Me.txbCrossSize)
        Me.Controls.Add(Me.txbTextHeight)
        Me.Controls.Add(Me.lblScale)
        Me.Controls.Add(Me.lblCrossDistance)
        Me.Controls.Add(Me.txbTextBorderDistance)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgKanavosParameters"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Κάναβος"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblDirection As System.Windows.Forms.Label
    Friend WithEvents lblFraction As System.Windows.Forms.Label
    Friend WithEvents rdbVertical As System.Windows.Forms.RadioButton
    Friend WithEvents rdbParallel As System.Windows.Forms.RadioButton
    Friend WithEvents lblTextHeight As System.Windows.Forms.Label
    Friend WithEvents lblCrossSize As System.Windows.Forms.Label
    Friend WithEvents txbScale As System.Windows.Forms.TextBox
    Friend WithEvents lblTextBorderDistance As System.Windows.Forms.Label
    Friend WithEvents txbCrossDistance As System.Windows.Forms.TextBox
    Friend WithEvents txbCrossSize As System.Windows.Forms.TextBox
    Friend WithEvents txbTextHeight As System.Windows.Forms.TextBox
    Friend WithEvents lblScale As System.Windows.Forms.Label
    Friend WithEvents lblCrossDistance As System.Windows.Forms.Label
    Friend WithEvents txbTextBorderDistance As System.Windows.Forms.TextBox
End Class
