/*
 * Dialog that fills three drop-downs from the caller's lists and, on OK, copies the chosen block,
 * code, layer, typed point names, scale and mode into read-only properties for the caller to read
 * after closing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace BelreZo
{
    public partial class frmBlockPlacement : Form
    {
        /// <summary>
        /// Starts true, and only OK clears it, so any other way of closing reads as cancelled.
        /// </summary>
        public bool ReturnCancelButtonClicked { get; private set; } = true;
        public string returnSelectedBlock { get; private set; }
        public string returnSelectedCode { get; private set; }
        /// <summary>
        /// The point names typed, separated by commas, spaces or new lines.
        /// </summary>
        public List<string> returnNamesFromTxtBox { get; private set; }
        public double returnDwgScale { get; private set; }
        public string returnSelectedLayer { get; private set; }
        /// <summary>
        /// True when the block goes to the points with the chosen code, false for the typed names.
        /// </summary>
        public bool returnCodeChecked { get; private set; }

        public frmBlockPlacement(List<string> blkNameLst, List<string> descriptionLst, List<string> layerLst)
        {
            InitializeComponent();
            cmbBlock.Items.AddRange(blkNameLst.ToArray());
            cmbCode.Items.AddRange(descriptionLst.ToArray());
            cmbLayer.Items.AddRange(layerLst.ToArray());
            // Guarded because setting SelectedIndex to 0 on an empty list throws.
            if (cmbBlock.Items.Count > 0) cmbBlock.SelectedIndex = 0;
            if (cmbCode.Items.Count > 0) cmbCode.SelectedIndex = 0;
            if (cmbLayer.Items.Count > 0) cmbLayer.SelectedIndex = 0;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            returnSelectedBlock = cmbBlock.Text;
            returnSelectedCode = cmbCode.Text;
            // For example, "P1, P2\r\nP3" gives P1, P2, P3, and empty text gives an empty list.
            returnNamesFromTxtBox = txtNames.Text.Split(new[] { ',', ' ', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries).ToList();
            // Non-numeric or empty text throws here, after the earlier properties are already set,
            // and before OK is recorded.
            returnDwgScale = Convert.ToDouble(txtScale.Text);
            returnSelectedLayer = cmbLayer.Text;
            returnCodeChecked = rdbCode.Checked;
            ReturnCancelButtonClicked = false;
            DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }
    }
}
