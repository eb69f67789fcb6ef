/*
 * A dialog that is prefilled from saved settings and returns a text height and a scale
 * denominator. OK parses both fields into the properties and clears the cancel flag. Cancel only
 * closes the dialog, so callers check the flag before reading the values.
 */
using System;
using System.Windows.Forms;
using BelreZo.Properties;

namespace BelreZo
{
    public partial class frmGeneralSettings : Form
    {
        /// <summary>
        /// True unless the dialog was closed with OK.
        /// </summary>
        public bool ReturnCancelButtonClicked { get; private set; } = true;
        public double ReturnBlTxtHeight { get; private set; }
        /// <summary>
        /// The scale denominator: 500 for "1:500".
        /// </summary>
        public double DwgScale { get; private set; }

        public frmGeneralSettings()
        {
            InitializeComponent();
            txtTextHeight.Text = Settings.Default.defaultTextHeight.ToString();
            cmbScale.Text = Settings.Default.defaultScale;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            ReturnBlTxtHeight = Convert.ToDouble(txtTextHeight.Text);
            // Substring(2) drops the first two characters, so "1:500" gives 500. Text that is
            // shorter than two characters, or not numeric, throws before the flag below is
            // cleared.
            DwgScale = Convert.ToDouble(cmbScale.Text.Substring(2));
            ReturnCancelButtonClicked = false;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
