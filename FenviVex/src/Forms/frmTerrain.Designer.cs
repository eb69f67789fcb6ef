namespace FenviVex.Forms
{
    partial class frmTerrain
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
            this.lblName = new System.Windows.Forms.Label();
            this.cmbName = new System.Windows.Forms.ComboBox();
            this.lblPoints = new System.Windows.Forms.Label();
            this.clbPoints = new System.Windows.Forms.CheckedListBox();
            this.lblBreaklines = new System.Windows.Forms.Label();
            this.clbBreaklines = new System.Windows.Forms.CheckedListBox();
            this.lblBoundary = new System.Windows.Forms.Label();
            this.clbBoundary = new System.Windows.Forms.CheckedListBox();
            this.chkFilterHeight = new System.Windows.Forms.CheckBox();
            this.lblMinHeight = new System.Windows.Forms.Label();
            this.txtMinHeight = new System.Windows.Forms.TextBox();
            this.lblMaxHeight = new System.Windows.Forms.Label();
            this.txtMaxHeight = new System.Windows.Forms.TextBox();
            this.lblTriangleColor = new System.Windows.Forms.Label();
            this.txtTriangleColor = new System.Windows.Forms.TextBox();
            this.pnlTriangleColor = new System.Windows.Forms.Panel();
            this.lblMajorColor = new System.Windows.Forms.Label();
            this.txtMajorColor = new System.Windows.Forms.TextBox();
            this.pnlMajorColor = new System.Windows.Forms.Panel();
            this.lblMinorColor = new System.Windows.Forms.Label();
            this.txtMinorColor = new System.Windows.Forms.TextBox();
            this.pnlMinorColor = new System.Windows.Forms.Panel();
            this.chkDrawTriangles = new System.Windows.Forms.CheckBox();
            this.lblIsodiastasi = new System.Windows.Forms.Label();
            this.txtIsodiastasi = new System.Windows.Forms.TextBox();
            this.lblIsoMajor = new System.Windows.Forms.Label();
            this.txtIsoMajor = new System.Windows.Forms.TextBox();
            this.chkSmooth = new System.Windows.Forms.CheckBox();
            this.chkLabelContours = new System.Windows.Forms.CheckBox();
            this.chkLabelMinor = new System.Windows.Forms.CheckBox();
            this.chkLabelsOver = new System.Windows.Forms.CheckBox();
            this.lblScale = new System.Windows.Forms.Label();
            this.txtScale = new System.Windows.Forms.TextBox();
            this.lblLabelDist = new System.Windows.Forms.Label();
            this.txtLabelDist = new System.Windows.Forms.TextBox();
            this.lblLabelHeight = new System.Windows.Forms.Label();
            this.txtLabelHeight = new System.Windows.Forms.TextBox();
            this.lblIsoNumDigits = new System.Windows.Forms.Label();
            this.txtIsoNumDigits = new System.Windows.Forms.TextBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(12, 15);
            this.lblName.Name = "lblName";
            this.lblName.TabIndex = 0;
            this.lblName.Text = "Όνομα";
            this.cmbName.Location = new System.Drawing.Point(110, 12);
            this.cmbName.Name = "cmbName";
            this.cmbName.Size = new System.Drawing.Size(200, 21);
            this.cmbName.TabIndex = 1;
            this.cmbName.SelectedIndexChanged += new System.EventHandler(this.cmbName_SelectedIndexChanged);
            this.lblPoints.AutoSize = true;
            this.lblPoints.Location = new System.Drawing.Point(12, 45);
            this.lblPoints.Name = "lblPoints";
            this.lblPoints.TabIndex = 2;
            this.lblPoints.Text = "Σημεία";
            this.clbPoints.Location = new System.Drawing.Point(12, 62);
            this.clbPoints.Name = "clbPoints";
            this.clbPoints.Size = new System.Drawing.Size(150, 154);
            this.clbPoints.TabIndex = 3;
            this.clbPoints.CheckOnClick = true;
            this.lblBreaklines.AutoSize = true;
            this.lblBreaklines.Location = new System.Drawing.Point(168, 45);
            this.lblBreaklines.Name = "lblBreaklines";
            this.lblBreaklines.TabIndex = 4;
            this.lblBreaklines.Text = "Breaklines";
            this.clbBreaklines.Location = new System.Drawing.Point(168, 62);
            this.clbBreaklines.Name = "clbBreaklines";
            this.clbBreaklines.Size = new System.Drawing.Size(150, 154);
            this.clbBreaklines.TabIndex = 5;
            this.clbBreaklines.CheckOnClick = true;
            this.lblBoundary.AutoSize = true;
            this.lblBoundary.Location = new System.Drawing.Point(324, 45);
            this.lblBoundary.Name = "lblBoundary";
            this.lblBoundary.TabIndex = 6;
            this.lblBoundary.Text = "Όριο";
            this.clbBoundary.Location = new System.Drawing.Point(324, 62);
            this.clbBoundary.Name = "clbBoundary";
            this.clbBoundary.Size = new System.Drawing.Size(150, 154);
            this.clbBoundary.TabIndex = 7;
            this.clbBoundary.CheckOnClick = true;
            this.chkFilterHeight.AutoSize = true;
            this.chkFilterHeight.Location = new System.Drawing.Point(12, 228);
            this.chkFilterHeight.Name = "chkFilterHeight";
            this.chkFilterHeight.TabIndex = 8;
            this.chkFilterHeight.Text = "Φίλτρο υψομέτρων";
            this.lblMinHeight.AutoSize = true;
            this.lblMinHeight.Location = new System.Drawing.Point(168, 230);
            this.lblMinHeight.Name = "lblMinHeight";
            this.lblMinHeight.TabIndex = 9;
            this.lblMinHeight.Text = "Από";
            this.txtMinHeight.Location = new System.Drawing.Point(200, 227);
            this.txtMinHeight.Name = "txtMinHeight";
            this.txtMinHeight.Size = new System.Drawing.Size(70, 20);
            this.txtMinHeight.TabIndex = 10;
            this.lblMaxHeight.AutoSize = true;
            this.lblMaxHeight.Location = new System.Drawing.Point(280, 230);
            this.lblMaxHeight.Name = "lblMaxHeight";
            this.lblMaxHeight.TabIndex = 11;
            this.lblMaxHeight.Text = "Έως";
            this.txtMaxHeight.Location = new System.Drawing.Point(312, 227);
            this.txtMaxHeight.Name = "txtMaxHeight";
            this.txtMaxHeight.Size = new System.Drawing.Size(70, 20);
            this.txtMaxHeight.TabIndex = 12;
            this.lblTriangleColor.AutoSize = true;
            this.lblTriangleColor.Location = new System.Drawing.Point(12, 262);
            this.lblTriangleColor.Name = "lblTriangleColor";
            this.lblTriangleColor.TabIndex = 13;
            this.lblTriangleColor.Text = "Χρώμα τριγώνων";
            this.txtTriangleColor.Location = new System.Drawing.Point(160, 259);
            this.txtTriangleColor.Name = "txtTriangleColor";
            this.txtTriangleColor.Size = new System.Drawing.Size(40, 20);
            this.txtTriangleColor.TabIndex = 14;
            this.txtTriangleColor.TextChanged += new System.EventHandler(this.txtColor_TextChanged);
            this.pnlTriangleColor.Location = new System.Drawing.Point(206, 259);
            this.pnlTriangleColor.Name = "pnlTriangleColor";
            this.pnlTriangleColor.Size = new System.Drawing.Size(20, 20);
            this.pnlTriangleColor.TabIndex = 15;
            this.lblMajorColor.AutoSize = true;
            this.lblMajorColor.Location = new System.Drawing.Point(12, 288);
            this.lblMajorColor.Name = "lblMajorColor";
            this.lblMajorColor.TabIndex = 16;
            this.lblMajorColor.Text = "Χρώμα κύριων";
            this.txtMajorColor.Location = new System.Drawing.Point(160, 285);
            this.txtMajorColor.Name = "txtMajorColor";
            this.txtMajorColor.Size = new System.Drawing.Size(40, 20);
            this.txtMajorColor.TabIndex = 17;
            this.txtMajorColor.TextChanged += new System.EventHandler(this.txtColor_TextChanged);
            this.pnlMajorColor.Location = new System.Drawing.Point(206, 285);
            this.pnlMajorColor.Name = "pnlMajorColor";
            this.pnlMajorColor.Size = new System.Drawing.Size(20, 20);
            this.pnlMajorColor.TabIndex = 18;
            this.lblMinorColor.AutoSize = true;
            this.lblMinorColor.Location = new System.Drawing.Point(12, 314);
            this.lblMinorColor.Name = "lblMinorColor";
            this.lblMinorColor.TabIndex = 19;
            this.lblMinorColor.Text = "Χρώμα δευτερευουσών";
            this.txtMinorColor.Location = new System.Drawing.Point(160, 311);
            this.txtMinorColor.Name = "txtMinorColor";
            this.txtMinorColor.Size = new System.Drawing.Size(40, 20);
            this.txtMinorColor.TabIndex = 20;
            this.txtMinorColor.TextChanged += new System.EventHandler(this.txtColor_TextChanged);
            this.pnlMinorColor.Location = new System.Drawing.Point(206, 311);
            this.pnlMinorColor.Name = "pnlMinorColor";
            this.pnlMinorColor.Size = new System.Drawing.Size(20, 20);
            this.pnlMinorColor.TabIndex = 21;
            this.chkDrawTriangles.AutoSize = true;
            this.chkDrawTriangles.Location = new System.Drawing.Point(12, 340);
            this.chkDrawTriangles.Name = "chkDrawTriangles";
            this.chkDrawTriangles.TabIndex = 22;
            this.chkDrawTriangles.Text = "Σχεδίαση τριγώνων";
            this.lblIsodiastasi.AutoSize = true;
            this.lblIsodiastasi.Location = new System.Drawing.Point(240, 262);
            this.lblIsodiastasi.Name = "lblIsodiastasi";
            this.lblIsodiastasi.TabIndex = 23;
            this.lblIsodiastasi.Text = "Ισοδιάσταση";
            this.txtIsodiastasi.Location = new System.Drawing.Point(380, 259);
            this.txtIsodiastasi.Name = "txtIsodiastasi";
            this.txtIsodiastasi.Size = new System.Drawing.Size(90, 20);
            this.txtIsodiastasi.TabIndex = 24;
            this.lblIsoMajor.AutoSize = true;
            this.lblIsoMajor.Location = new System.Drawing.Point(240, 288);
            this.lblIsoMajor.Name = "lblIsoMajor";
            this.lblIsoMajor.TabIndex = 25;
            this.lblIsoMajor.Text = "Κύριες ανά";
            this.txtIsoMajor.Location = new System.Drawing.Point(380, 285);
            this.txtIsoMajor.Name = "txtIsoMajor";
            this.txtIsoMajor.Size = new System.Drawing.Size(90, 20);
            this.txtIsoMajor.TabIndex = 26;
            this.chkSmooth.AutoSize = true;
            this.chkSmooth.Location = new System.Drawing.Point(240, 312);
            this.chkSmooth.Name = "chkSmooth";
            this.chkSmooth.TabIndex = 27;
            this.chkSmooth.Text = "Εξομάλυνση";
            this.chkLabelContours.AutoSize = true;
            this.chkLabelContours.Location = new System.Drawing.Point(240, 336);
            this.chkLabelContours.Name = "chkLabelContours";
            this.chkLabelContours.TabIndex = 28;
            this.chkLabelContours.Text = "Ετικέτες ισοϋψών";
            this.chkLabelMinor.AutoSize = true;
            this.chkLabelMinor.Location = new System.Drawing.Point(240, 360);
            this.chkLabelMinor.Name = "chkLabelMinor";
            this.chkLabelMinor.TabIndex = 29;
            this.chkLabelMinor.Text = "Ετικέτες δευτερευουσών";
            this.chkLabelsOver.AutoSize = true;
            this.chkLabelsOver.Location = new System.Drawing.Point(240, 384);
            this.chkLabelsOver.Name = "chkLabelsOver";
            this.chkLabelsOver.TabIndex = 30;
            this.chkLabelsOver.Text = "Ετικέτες πάνω στη γραμμή";
            this.lblScale.AutoSize = true;
            this.lblScale.Location = new System.Drawing.Point(240, 412);
            this.lblScale.Name = "lblScale";
            this.lblScale.TabIndex = 31;
            this.lblScale.Text = "Κλίμακα";
            this.txtScale.Location = new System.Drawing.Point(380, 409);
            this.txtScale.Name = "txtScale";
            this.txtScale.Size = new System.Drawing.Size(90, 20);
            this.txtScale.TabIndex = 32;
            this.lblLabelDist.AutoSize = true;
            this.lblLabelDist.Location = new System.Drawing.Point(240, 438);
            this.lblLabelDist.Name = "lblLabelDist";
            this.lblLabelDist.TabIndex = 33;
            this.lblLabelDist.Text = "Απόσταση ετικετών";
            this.txtLabelDist.Location = new System.Drawing.Point(380, 435);
            this.txtLabelDist.Name = "txtLabelDist";
            this.txtLabelDist.Size = new System.Drawing.Size(90, 20);
            this.txtLabelDist.TabIndex = 34;
            this.lblLabelHeight.AutoSize = true;
            this.lblLabelHeight.Location = new System.Drawing.Point(240, 464);
            this.lblLabelHeight.Name = "lblLabelHeight";
            this.lblLabelHeight.TabIndex = 35;
            this.lblLabelHeight.Text = "Ύψος ετικετών";
            this.txtLabelHeight.Location = new System.Drawing.Point(380, 461);
            this.txtLabelHeight.Name = "txtLabelHeight";
            this.txtLabelHeight.Size = new System.Drawing.Size(90, 20);
            this.txtLabelHeight.TabIndex = 36;
            this.lblIsoNumDigits.AutoSize = true;
            this.lblIsoNumDigits.Location = new System.Drawing.Point(240, 490);
            this.lblIsoNumDigits.Name = "lblIsoNumDigits";
            this.lblIsoNumDigits.TabIndex = 37;
            this.lblIsoNumDigits.Text = "Δεκαδικά";
            this.txtIsoNumDigits.Location = new System.Drawing.Point(380, 487);
            this.txtIsoNumDigits.Name = "txtIsoNumDigits";
            this.txtIsoNumDigits.Size = new System.Drawing.Size(90, 20);
            this.txtIsoNumDigits.TabIndex = 38;
            this.btnOK.Location = new System.Drawing.Point(318, 520);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 39;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.btnCancel.Location = new System.Drawing.Point(399, 520);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 40;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Text = "Άκυρο";
            // 
            // frmTerrain
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(486, 555);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.cmbName);
            this.Controls.Add(this.lblPoints);
            this.Controls.Add(this.clbPoints);
            this.Controls.Add(this.lblBreaklines);
            this.Controls.Add(this.clbBreaklines);
            this.Controls.Add(this.lblBoundary);
            this.Controls.Add(this.clbBoundary);
            this.Controls.Add(this.chkFilterHeight);
            this.Controls.Add(this.lblMinHeight);
            this.Controls.Add(this.txtMinHeight);
            this.Controls.Add(this.lblMaxHeight);
            this.Controls.Add(this.txtMaxHeight);
            this.Controls.Add(this.lblTriangleColor);
            this.Controls.Add(this.txtTriangleColor);
            this.Controls.Add(this.pnlTriangleColor);
            this.Controls.Add(this.lblMajorColor);
            this.Controls.Add(this.txtMajorColor);
            this.Controls.Add(this.pnlMajorColor);
            this.Controls.Add(this.lblMinorColor);
            this.Controls.Add(this.txtMinorColor);
            this.Controls.Add(this.pnlMinorColor);
            this.Controls.Add(this.chkDrawTriangles);
            this.Controls.Add(this.lblIsodiastasi);
            this.Controls.Add(this.txtIsodiastasi);
            this.Controls.Add(this.lblIsoMajor);
            this.Controls.Add(this.txtIsoMajor);
            this.Controls.Add(this.chkSmooth);
            this.Controls.Add(this.chkLabelContours);
            this.Controls.Add(this.chkLabelMinor);
            this.Controls.Add(this.chkLabelsOver);
            this.Controls.Add(this.lblScale);
            this.Controls.Add(this.txtScale);
            this.Controls.Add(this.lblLabelDist);
            this.Controls.Add(this.txtLabelDist);
            this.Controls.Add(this.lblLabelHeight);
            this.Controls.Add(this.txtLabelHeight);
            this.Controls.Add(this.lblIsoNumDigits);
            this.Controls.Add(this.txtIsoNumDigits);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmTerrain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Μοντέλο εδάφους";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.ComboBox cmbName;
        private System.Windows.Forms.Label lblPoints;
        private System.Windows.Forms.CheckedListBox clbPoints;
        private System.Windows.Forms.Label lblBreaklines;
        private System.Windows.Forms.CheckedListBox clbBreaklines;
        private System.Windows.Forms.Label lblBoundary;
        private System.Windows.Forms.CheckedListBox clbBoundary;
        private System.Windows.Forms.CheckBox chkFilterHeight;
        private System.Windows.Forms.Label lblMinHeight;
        private System.Windows.Forms.TextBox txtMinHeight;
        private System.Windows.Forms.Label lblMaxHeight;
        private System.Windows.Forms.TextBox txtMaxHeight;
        private System.Windows.Forms.Label lblTriangleColor;
        private System.Windows.Forms.TextBox txtTriangleColor;
        private System.Windows.Forms.Panel pnlTriangleColor;
        private System.Windows.Forms.Label lblMajorColor;
        private System.Windows.Forms.TextBox txtMajorColor;
        private System.Windows.Forms.Panel pnlMajorColor;
        private System.Windows.Forms.Label lblMinorColor;
        private System.Windows.Forms.TextBox txtMinorColor;
        private System.Windows.Forms.Panel pnlMinorColor;
        private System.Windows.Forms.CheckBox chkDrawTriangles;
        private System.Windows.Forms.Label lblIsodiastasi;
        private System.Windows.Forms.TextBox txtIsodiastasi;
        private System.Windows.Forms.Label lblIsoMajor;
        private System.Windows.Forms.TextBox txtIsoMajor;
        private System.Windows.Forms.CheckBox chkSmooth;
        private System.Windows.Forms.CheckBox chkLabelContours;
        private System.Windows.Forms.CheckBox chkLabelMinor;
        private System.Windows.Forms.CheckBox chkLabelsOver;
        private System.Windows.Forms.Label lblScale;
        private System.Windows.Forms.TextBox txtScale;
        private System.Windows.Forms.Label lblLabelDist;
        private System.Windows.Forms.TextBox txtLabelDist;
        private System.Windows.Forms.Label lblLabelHeight;
        private System.Windows.Forms.TextBox txtLabelHeight;
        private System.Windows.Forms.Label lblIsoNumDigits;
        private System.Windows.Forms.TextBox txtIsoNumDigits;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
    }
}
