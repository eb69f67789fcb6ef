using System;
using System.Windows.Forms;
using KtimaDGM.Classes;

namespace BelreZo
{
    /// <summary>
    /// The coordinate table's parameters: how the vertices are named, the labels' offset and
    /// height, and the table's rows, columns, decimals and maximum height.
    /// </summary>
    public partial class frmTableParameters : Form
    {
        public frmTableParameters()
        {
            InitializeComponent();
            cmbPointNameType.SelectedIndex = 0;
        }

        public GeotemLabeler.NameKind ReturnPointNameType => cmbPointNameType.SelectedIndex == 1 ? GeotemLabeler.NameKind.Letters : GeotemLabeler.NameKind.Numbers;
        public string ReturnPrefix => txtPrefix.Text;
        /// <summary>True when the vertices are named clockwise.</summary>
        public bool ReturnPolyDirection => rbClockwise.Checked;
        public double ReturnOffsetValue => (double)numOffset.Value;
        public double ReturnBlTxtHeight => (double)numBlTxtHeight.Value;
        public bool ReturnWriteOrNo => chkWriteNames.Checked;
        public double ReturnRowHeight => (double)numRowHeight.Value;
        public double ReturnCoordsColumn1Width => (double)numCol1Width.Value;
        public double ReturnCoordsColumn2Width => (double)numCol2Width.Value;
        public double ReturnCoordsColumn3Width => (double)numCol3Width.Value;
        public double ReturnTbTxtHeight => (double)numTbTxtHeight.Value;
        public int ReturnDecimalNum => (int)numDecimalNum.Value;
        public double ReturnTableMaxHeight => (double)numTableMaxHeight.Value;

        /// <summary>Whether the side lengths are listed in the table.</summary>
        public bool GetCoordsDist()
        {
            return chkCoordsDist.Checked;
        }

        public double GetCoordsDistWidth()
        {
            return (double)numCoordsDistWidth.Value;
        }

        private void chkCoordsDist_CheckedChanged(object sender, EventArgs e)
        {
            numCoordsDistWidth.Enabled = chkCoordsDist.Checked;
        }
    }
}
