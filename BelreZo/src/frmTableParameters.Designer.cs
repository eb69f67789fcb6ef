namespace BelreZo
{
    partial class frmTableParameters
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmbPointNameType = new System.Windows.Forms.ComboBox();
            this.txtPrefix = new System.Windows.Forms.TextBox();
            this.rbClockwise = new System.Windows.Forms.RadioButton();
            this.rbCounterClockwise = new System.Windows.Forms.RadioButton();
            this.chkWriteNames = new System.Windows.Forms.CheckBox();
            this.chkCoordsDist = new System.Windows.Forms.CheckBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblPointNameType = new System.Windows.Forms.Label();
            this.lblPrefix = new System.Windows.Forms.Label();
            this.numOffset = new System.Windows.Forms.NumericUpDown();
            this.numBlTxtHeight = new System.Windows.Forms.NumericUpDown();
            this.numRowHeight = new System.Windows.Forms.NumericUpDown();
            this.numCol1Width = new System.Windows.Forms.NumericUpDown();
            this.numCol2Width = new System.Windows.Forms.NumericUpDown();
            this.numCol3Width = new System.Windows.Forms.NumericUpDown();
            this.numTbTxtHeight = new System.Windows.Forms.NumericUpDown();
            this.numDecimalNum = new System.Windows.Forms.NumericUpDown();
            this.numTableMaxHeight = new System.Windows.Forms.NumericUpDown();
            this.numCoordsDistWidth = new System.Windows.Forms.NumericUpDown();
            this.lblOffset = new System.Windows.Forms.Label();
            this.lblBlTxtHeight = new System.Windows.Forms.Label();
            this.lblRowHeight = new System.Windows.Forms.Label();
            this.lblCol1Width = new System.Windows.Forms.Label();
            this.lblCol2Width = new System.Windows.Forms.Label();
            this.lblCol3Width = new System.Windows.Forms.Label();
            this.lblTbTxtHeight = new System.Windows.Forms.Label();
            this.lblDecimalNum = new System.Windows.Forms.Label();
            this.lblTableMaxHeight = new System.Windows.Forms.Label();
            this.lblCoordsDistWidth = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.numOffset)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBlTxtHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRowHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCol1Width)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCol2Width)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCol3Width)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTbTxtHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDecimalNum)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTableMaxHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCoordsDistWidth)).BeginInit();
            this.SuspendLayout();
            this.lblPointNameType.Location = new System.Drawing.Point(12, 15);
            this.lblPointNameType.Name = "lblPointNameType";
            this.lblPointNameType.Size = new System.Drawing.Size(200, 20);
            this.lblPointNameType.Text = "Ονομασία κορυφών";
            this.cmbPointNameType.Location = new System.Drawing.Point(220, 12);
            this.cmbPointNameType.Name = "cmbPointNameType";
            this.cmbPointNameType.Size = new System.Drawing.Size(120, 20);
            this.cmbPointNameType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbPointNameType.Items.AddRange(new object[] {
            "Αριθμοί",
            "Γράμματα"});
            this.lblPrefix.Location = new System.Drawing.Point(12, 43);
            this.lblPrefix.Name = "lblPrefix";
            this.lblPrefix.Size = new System.Drawing.Size(200, 20);
            this.lblPrefix.Text = "Πρόθεμα";
            this.txtPrefix.Location = new System.Drawing.Point(220, 40);
            this.txtPrefix.Name = "txtPrefix";
            this.txtPrefix.Size = new System.Drawing.Size(120, 20);
            this.rbClockwise.Location = new System.Drawing.Point(12, 68);
            this.rbClockwise.Name = "rbClockwise";
            this.rbClockwise.Size = new System.Drawing.Size(160, 20);
            this.rbClockwise.Checked = true;
            this.rbClockwise.Text = "Δεξιόστροφα";
            this.rbCounterClockwise.Location = new System.Drawing.Point(180, 68);
            this.rbCounterClockwise.Name = "rbCounterClockwise";
            this.rbCounterClockwise.Size = new System.Drawing.Size(160, 20);
            this.rbCounterClockwise.Text = "Αριστερόστροφα";
            this.lblOffset.Location = new System.Drawing.Point(12, 99);
            this.lblOffset.Name = "lblOffset";
            this.lblOffset.Size = new System.Drawing.Size(200, 20);
            this.lblOffset.Text = "Απόσταση ονόματος από κορυφή";
            this.numOffset.Location = new System.Drawing.Point(220, 96);
            this.numOffset.Name = "numOffset";
            this.numOffset.Size = new System.Drawing.Size(120, 20);
            this.numOffset.DecimalPlaces = 2;
            this.numOffset.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numOffset.Value = new decimal(new int[] {1, 0, 0, 0});
            this.lblBlTxtHeight.Location = new System.Drawing.Point(12, 127);
            this.lblBlTxtHeight.Name = "lblBlTxtHeight";
            this.lblBlTxtHeight.Size = new System.Drawing.Size(200, 20);
            this.lblBlTxtHeight.Text = "Ύψος κειμένου ονομάτων";
            this.numBlTxtHeight.Location = new System.Drawing.Point(220, 124);
            this.numBlTxtHeight.Name = "numBlTxtHeight";
            this.numBlTxtHeight.Size = new System.Drawing.Size(120, 20);
            this.numBlTxtHeight.DecimalPlaces = 2;
            this.numBlTxtHeight.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numBlTxtHeight.Value = new decimal(new int[] {1, 0, 0, 0});
            this.lblRowHeight.Location = new System.Drawing.Point(12, 155);
            this.lblRowHeight.Name = "lblRowHeight";
            this.lblRowHeight.Size = new System.Drawing.Size(200, 20);
            this.lblRowHeight.Text = "Ύψος γραμμής πίνακα";
            this.numRowHeight.Location = new System.Drawing.Point(220, 152);
            this.numRowHeight.Name = "numRowHeight";
            this.numRowHeight.Size = new System.Drawing.Size(120, 20);
            this.numRowHeight.DecimalPlaces = 2;
            this.numRowHeight.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numRowHeight.Value = new decimal(new int[] {5, 0, 0, 0});
            this.lblCol1Width.Location = new System.Drawing.Point(12, 183);
            this.lblCol1Width.Name = "lblCol1Width";
            this.lblCol1Width.Size = new System.Drawing.Size(200, 20);
            this.lblCol1Width.Text = "Πλάτος στήλης ονομάτων";
            this.numCol1Width.Location = new System.Drawing.Point(220, 180);
            this.numCol1Width.Name = "numCol1Width";
            this.numCol1Width.Size = new System.Drawing.Size(120, 20);
            this.numCol1Width.DecimalPlaces = 2;
            this.numCol1Width.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numCol1Width.Value = new decimal(new int[] {10, 0, 0, 0});
            this.lblCol2Width.Location = new System.Drawing.Point(12, 211);
            this.lblCol2Width.Name = "lblCol2Width";
            this.lblCol2Width.Size = new System.Drawing.Size(200, 20);
            this.lblCol2Width.Text = "Πλάτος στήλης X";
            this.numCol2Width.Location = new System.Drawing.Point(220, 208);
            this.numCol2Width.Name = "numCol2Width";
            this.numCol2Width.Size = new System.Drawing.Size(120, 20);
            this.numCol2Width.DecimalPlaces = 2;
            this.numCol2Width.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numCol2Width.Value = new decimal(new int[] {25, 0, 0, 0});
            this.lblCol3Width.Location = new System.Drawing.Point(12, 239);
            this.lblCol3Width.Name = "lblCol3Width";
            this.lblCol3Width.Size = new System.Drawing.Size(200, 20);
            this.lblCol3Width.Text = "Πλάτος στήλης Y";
            this.numCol3Width.Location = new System.Drawing.Point(220, 236);
            this.numCol3Width.Name = "numCol3Width";
            this.numCol3Width.Size = new System.Drawing.Size(120, 20);
            this.numCol3Width.DecimalPlaces = 2;
            this.numCol3Width.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numCol3Width.Value = new decimal(new int[] {25, 0, 0, 0});
            this.lblTbTxtHeight.Location = new System.Drawing.Point(12, 267);
            this.lblTbTxtHeight.Name = "lblTbTxtHeight";
            this.lblTbTxtHeight.Size = new System.Drawing.Size(200, 20);
            this.lblTbTxtHeight.Text = "Ύψος κειμένου πίνακα";
            this.numTbTxtHeight.Location = new System.Drawing.Point(220, 264);
            this.numTbTxtHeight.Name = "numTbTxtHeight";
            this.numTbTxtHeight.Size = new System.Drawing.Size(120, 20);
            this.numTbTxtHeight.DecimalPlaces = 2;
            this.numTbTxtHeight.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numTbTxtHeight.Value = new decimal(new int[] {2, 0, 0, 0});
            this.lblDecimalNum.Location = new System.Drawing.Point(12, 295);
            this.lblDecimalNum.Name = "lblDecimalNum";
            this.lblDecimalNum.Size = new System.Drawing.Size(200, 20);
            this.lblDecimalNum.Text = "Δεκαδικά ψηφία";
            this.numDecimalNum.Location = new System.Drawing.Point(220, 292);
            this.numDecimalNum.Name = "numDecimalNum";
            this.numDecimalNum.Size = new System.Drawing.Size(120, 20);
            this.numDecimalNum.DecimalPlaces = 0;
            this.numDecimalNum.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numDecimalNum.Value = new decimal(new int[] {2, 0, 0, 0});
            this.lblTableMaxHeight.Location = new System.Drawing.Point(12, 323);
            this.lblTableMaxHeight.Name = "lblTableMaxHeight";
            this.lblTableMaxHeight.Size = new System.Drawing.Size(200, 20);
            this.lblTableMaxHeight.Text = "Μέγιστο ύψος πίνακα";
            this.numTableMaxHeight.Location = new System.Drawing.Point(220, 320);
            this.numTableMaxHeight.Name = "numTableMaxHeight";
            this.numTableMaxHeight.Size = new System.Drawing.Size(120, 20);
            this.numTableMaxHeight.DecimalPlaces = 2;
            this.numTableMaxHeight.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numTableMaxHeight.Value = new decimal(new int[] {100, 0, 0, 0});
            this.lblCoordsDistWidth.Location = new System.Drawing.Point(12, 351);
            this.lblCoordsDistWidth.Name = "lblCoordsDistWidth";
            this.lblCoordsDistWidth.Size = new System.Drawing.Size(200, 20);
            this.lblCoordsDistWidth.Text = "Πλάτος στήλης μηκών";
            this.numCoordsDistWidth.Location = new System.Drawing.Point(220, 348);
            this.numCoordsDistWidth.Name = "numCoordsDistWidth";
            this.numCoordsDistWidth.Size = new System.Drawing.Size(120, 20);
            this.numCoordsDistWidth.DecimalPlaces = 2;
            this.numCoordsDistWidth.Maximum = new decimal(new int[] {100000, 0, 0, 0});
            this.numCoordsDistWidth.Value = new decimal(new int[] {15, 0, 0, 0});
            this.chkCoordsDist.Location = new System.Drawing.Point(12, 376);
            this.chkCoordsDist.Name = "chkCoordsDist";
            this.chkCoordsDist.Size = new System.Drawing.Size(200, 20);
            this.chkCoordsDist.Checked = true;
            this.chkCoordsDist.Text = "Μήκη πλευρών στον πίνακα";
            this.chkCoordsDist.CheckedChanged += new System.EventHandler(this.chkCoordsDist_CheckedChanged);
            this.chkWriteNames.Location = new System.Drawing.Point(12, 404);
            this.chkWriteNames.Name = "chkWriteNames";
            this.chkWriteNames.Size = new System.Drawing.Size(200, 20);
            this.chkWriteNames.Checked = true;
            this.chkWriteNames.Text = "Γραφή ονομάτων κορυφών";
            this.btnOK.Location = new System.Drawing.Point(184, 438);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 20);
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Text = "OK";
            this.btnCancel.Location = new System.Drawing.Point(265, 438);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 20);
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Text = "Άκυρο";
            // 
            // frmTableParameters
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(352, 472);
            this.Controls.Add(this.lblPointNameType);
            this.Controls.Add(this.cmbPointNameType);
            this.Controls.Add(this.lblPrefix);
            this.Controls.Add(this.txtPrefix);
            this.Controls.Add(this.rbClockwise);
            this.Controls.Add(this.rbCounterClockwise);
            this.Controls.Add(this.lblOffset);
            this.Controls.Add(this.numOffset);
            this.Controls.Add(this.lblBlTxtHeight);
            this.Controls.Add(this.numBlTxtHeight);
            this.Controls.Add(this.lblRowHeight);
            this.Controls.Add(this.numRowHeight);
            this.Controls.Add(this.lblCol1Width);
            this.Controls.Add(this.numCol1Width);
            this.Controls.Add(this.lblCol2Width);
            this.Controls.Add(this.numCol2Width);
            this.Controls.Add(this.lblCol3Width);
            this.Controls.Add(this.numCol3Width);
            this.Controls.Add(this.lblTbTxtHeight);
            this.Controls.Add(this.numTbTxtHeight);
            this.Controls.Add(this.lblDecimalNum);
            this.Controls.Add(this.numDecimalNum);
            this.Controls.Add(this.lblTableMaxHeight);
            this.Controls.Add(this.numTableMaxHeight);
            this.Controls.Add(this.lblCoordsDistWidth);
            this.Controls.Add(this.numCoordsDistWidth);
            this.Controls.Add(this.chkCoordsDist);
            this.Controls.Add(this.chkWriteNames);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmTableParameters";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Πίνακας συντεταγμένων";
            ((System.ComponentModel.ISupportInitialize)(this.numOffset)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBlTxtHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRowHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCol1Width)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCol2Width)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCol3Width)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTbTxtHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDecimalNum)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTableMaxHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCoordsDistWidth)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.ComboBox cmbPointNameType;
        private System.Windows.Forms.TextBox txtPrefix;
        private System.Windows.Forms.RadioButton rbClockwise;
        private System.Windows.Forms.RadioButton rbCounterClockwise;
        private System.Windows.Forms.CheckBox chkWriteNames;
        private System.Windows.Forms.CheckBox chkCoordsDist;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblPointNameType;
        private System.Windows.Forms.Label lblPrefix;
        private System.Windows.Forms.NumericUpDown numOffset;
        private System.Windows.Forms.NumericUpDown numBlTxtHeight;
        private System.Windows.Forms.NumericUpDown numRowHeight;
        private System.Windows.Forms.NumericUpDown numCol1Width;
        private System.Windows.Forms.NumericUpDown numCol2Width;
        private System.Windows.Forms.NumericUpDown numCol3Width;
        private System.Windows.Forms.NumericUpDown numTbTxtHeight;
        private System.Windows.Forms.NumericUpDown numDecimalNum;
        private System.Windows.Forms.NumericUpDown numTableMaxHeight;
        private System.Windows.Forms.NumericUpDown numCoordsDistWidth;
        private System.Windows.Forms.Label lblOffset;
        private System.Windows.Forms.Label lblBlTxtHeight;
        private System.Windows.Forms.Label lblRowHeight;
        private System.Windows.Forms.Label lblCol1Width;
        private System.Windows.Forms.Label lblCol2Width;
        private System.Windows.Forms.Label lblCol3Width;
        private System.Windows.Forms.Label lblTbTxtHeight;
        private System.Windows.Forms.Label lblDecimalNum;
        private System.Windows.Forms.Label lblTableMaxHeight;
        private System.Windows.Forms.Label lblCoordsDistWidth;
    }
}
