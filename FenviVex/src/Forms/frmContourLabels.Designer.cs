namespace FenviVex.Forms
{
    partial class frmContourLabels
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
            this.lblTerrain = new System.Windows.Forms.Label();
            this.cmbTerrain = new System.Windows.Forms.ComboBox();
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
            this.lblTerrain.AutoSize = true;
            this.lblTerrain.Location = new System.Drawing.Point(12, 15);
            this.lblTerrain.Name = "lblTerrain";
            this.lblTerrain.TabIndex = 0;
            this.lblTerrain.Text = "Μοντέλο";
            this.cmbTerrain.Location = new System.Drawing.Point(130, 12);
            this.cmbTerrain.Name = "cmbTerrain";
            this.cmbTerrain.Size = new System.Drawing.Size(150, 21);
            this.cmbTerrain.TabIndex = 1;
            this.cmbTerrain.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.chkLabelMinor.AutoSize = true;
            this.chkLabelMinor.Location = new System.Drawing.Point(12, 42);
            this.chkLabelMinor.Name = "chkLabelMinor";
            this.chkLabelMinor.TabIndex = 2;
            this.chkLabelMinor.Text = "Ετικέτες δευτερευουσών";
            this.chkLabelsOver.AutoSize = true;
            this.chkLabelsOver.Location = new System.Drawing.Point(12, 66);
            this.chkLabelsOver.Name = "chkLabelsOver";
            this.chkLabelsOver.TabIndex = 3;
            this.chkLabelsOver.Text = "Ετικέτες πάνω στη γραμμή";
            this.lblScale.AutoSize = true;
            this.lblScale.Location = new System.Drawing.Point(12, 96);
            this.lblScale.Name = "lblScale";
            this.lblScale.TabIndex = 4;
            this.lblScale.Text = "Κλίμακα";
            this.txtScale.Location = new System.Drawing.Point(190, 93);
            this.txtScale.Name = "txtScale";
            this.txtScale.Size = new System.Drawing.Size(90, 20);
            this.txtScale.TabIndex = 5;
            this.lblLabelDist.AutoSize = true;
            this.lblLabelDist.Location = new System.Drawing.Point(12, 122);
            this.lblLabelDist.Name = "lblLabelDist";
            this.lblLabelDist.TabIndex = 6;
            this.lblLabelDist.Text = "Απόσταση ετικετών";
            this.txtLabelDist.Location = new System.Drawing.Point(190, 119);
            this.txtLabelDist.Name = "txtLabelDist";
            this.txtLabelDist.Size = new System.Drawing.Size(90, 20);
            this.txtLabelDist.TabIndex = 7;
            this.lblLabelHeight.AutoSize = true;
            this.lblLabelHeight.Location = new System.Drawing.Point(12, 148);
            this.lblLabelHeight.Name = "lblLabelHeight";
            this.lblLabelHeight.TabIndex = 8;
            this.lblLabelHeight.Text = "Ύψος ετικετών";
            this.txtLabelHeight.Location = new System.Drawing.Point(190, 145);
            this.txtLabelHeight.Name = "txtLabelHeight";
            this.txtLabelHeight.Size = new System.Drawing.Size(90, 20);
            this.txtLabelHeight.TabIndex = 9;
            this.lblIsoNumDigits.AutoSize = true;
            this.lblIsoNumDigits.Location = new System.Drawing.Point(12, 174);
            this.lblIsoNumDigits.Name = "lblIsoNumDigits";
            this.lblIsoNumDigits.TabIndex = 10;
            this.lblIsoNumDigits.Text = "Δεκαδικά";
            this.txtIsoNumDigits.Location = new System.Drawing.Point(190, 171);
            this.txtIsoNumDigits.Name = "txtIsoNumDigits";
            this.txtIsoNumDigits.Size = new System.Drawing.Size(90, 20);
            this.txtIsoNumDigits.TabIndex = 11;
            this.btnOK.Location = new System.Drawing.Point(124, 204);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 12;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.btnCancel.Location = new System.Drawing.Point(205, 204);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 13;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Text = "Άκυρο";
            // 
            // frmContourLabels
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(292, 239);
            this.Controls.Add(this.lblTerrain);
            this.Controls.Add(this.cmbTerrain);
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
            this.Name = "frmContourLabels";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Ετικέτες ισοϋψών";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblTerrain;
        private System.Windows.Forms.ComboBox cmbTerrain;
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
