namespace BelreZo
{
    partial class frmBlockPlacement
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.lblBlock = new System.Windows.Forms.Label();
            this.cmbBlock = new System.Windows.Forms.ComboBox();
            this.rdbCode = new System.Windows.Forms.RadioButton();
            this.cmbCode = new System.Windows.Forms.ComboBox();
            this.rdbNames = new System.Windows.Forms.RadioButton();
            this.txtNames = new System.Windows.Forms.TextBox();
            this.lblLayer = new System.Windows.Forms.Label();
            this.cmbLayer = new System.Windows.Forms.ComboBox();
            this.lblScale = new System.Windows.Forms.Label();
            this.txtScale = new System.Windows.Forms.TextBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblBlock
            // 
            this.lblBlock.AutoSize = true;
            this.lblBlock.Location = new System.Drawing.Point(12, 15);
            this.lblBlock.Name = "lblBlock";
            this.lblBlock.Text = "Block";
            // 
            // cmbBlock
            // 
            this.cmbBlock.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbBlock.Location = new System.Drawing.Point(120, 12);
            this.cmbBlock.Name = "cmbBlock";
            this.cmbBlock.Size = new System.Drawing.Size(160, 21);
            this.cmbBlock.TabIndex = 0;
            // 
            // rdbCode
            // 
            this.rdbCode.AutoSize = true;
            this.rdbCode.Checked = true;
            this.rdbCode.Location = new System.Drawing.Point(12, 45);
            this.rdbCode.Name = "rdbCode";
            this.rdbCode.TabIndex = 1;
            this.rdbCode.TabStop = true;
            this.rdbCode.Text = "Κωδικός";
            // 
            // cmbCode
            // 
            this.cmbCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbCode.Location = new System.Drawing.Point(120, 44);
            this.cmbCode.Name = "cmbCode";
            this.cmbCode.Size = new System.Drawing.Size(160, 21);
            this.cmbCode.TabIndex = 2;
            // 
            // rdbNames
            // 
            this.rdbNames.AutoSize = true;
            this.rdbNames.Location = new System.Drawing.Point(12, 77);
            this.rdbNames.Name = "rdbNames";
            this.rdbNames.TabIndex = 3;
            this.rdbNames.Text = "Ονόματα";
            // 
            // txtNames
            // 
            this.txtNames.Location = new System.Drawing.Point(120, 76);
            this.txtNames.Multiline = true;
            this.txtNames.Name = "txtNames";
            this.txtNames.Size = new System.Drawing.Size(160, 60);
            this.txtNames.TabIndex = 4;
            // 
            // lblLayer
            // 
            this.lblLayer.AutoSize = true;
            this.lblLayer.Location = new System.Drawing.Point(12, 151);
            this.lblLayer.Name = "lblLayer";
            this.lblLayer.Text = "Layer";
            // 
            // cmbLayer
            // 
            this.cmbLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbLayer.Location = new System.Drawing.Point(120, 148);
            this.cmbLayer.Name = "cmbLayer";
            this.cmbLayer.Size = new System.Drawing.Size(160, 21);
            this.cmbLayer.TabIndex = 5;
            // 
            // lblScale
            // 
            this.lblScale.AutoSize = true;
            this.lblScale.Location = new System.Drawing.Point(12, 183);
            this.lblScale.Name = "lblScale";
            this.lblScale.Text = "Κλίμακα block";
            // 
            // txtScale
            // 
            this.txtScale.Location = new System.Drawing.Point(120, 180);
            this.txtScale.Name = "txtScale";
            this.txtScale.Size = new System.Drawing.Size(160, 20);
            this.txtScale.TabIndex = 6;
            this.txtScale.Text = "1";
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(124, 215);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 7;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(205, 215);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 8;
            this.btnCancel.Text = "Άκυρο";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // frmBlockPlacement
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(294, 250);
            this.Controls.Add(this.lblBlock);
            this.Controls.Add(this.cmbBlock);
            this.Controls.Add(this.rdbCode);
            this.Controls.Add(this.cmbCode);
            this.Controls.Add(this.rdbNames);
            this.Controls.Add(this.txtNames);
            this.Controls.Add(this.lblLayer);
            this.Controls.Add(this.cmbLayer);
            this.Controls.Add(this.lblScale);
            this.Controls.Add(this.txtScale);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmBlockPlacement";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Εισαγωγή block στα σημεία";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblBlock;
        private System.Windows.Forms.ComboBox cmbBlock;
        private System.Windows.Forms.RadioButton rdbCode;
        private System.Windows.Forms.ComboBox cmbCode;
        private System.Windows.Forms.RadioButton rdbNames;
        private System.Windows.Forms.TextBox txtNames;
        private System.Windows.Forms.Label lblLayer;
        private System.Windows.Forms.ComboBox cmbLayer;
        private System.Windows.Forms.Label lblScale;
        private System.Windows.Forms.TextBox txtScale;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
    }
}
