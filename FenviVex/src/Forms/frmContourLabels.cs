/*
 * Modal dialog that fills its controls from saved settings, lets the user pick a terrain or none,
 * and on OK turns the four text fields into label options. Callers read Current, LabelMinor and
 * GetContourLabelOptions after ShowDialog returns OK.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using FenviVex.Properties;

namespace FenviVex.Forms
{
    public partial class frmContourLabels : Form
    {
        ContourLabelOptions labelOptions;

        public frmContourLabels(List<Terrain> terrains)
        {
            InitializeComponent();
            // The first entry, no terrain, labels the polylines the user picks.
            cmbTerrain.Items.Add("-");
            cmbTerrain.Items.AddRange(terrains.ToArray());
            // With no terrains, index 0, the "-" string, is chosen, so Current returns null.
            cmbTerrain.SelectedIndex = terrains.Count > 0 ? 1 : 0;
            chkLabelMinor.Checked = Settings.Default.LabelMinor;
            chkLabelsOver.Checked = Settings.Default.LabelsOver;
            // A stored scale of 500 shows as "1:500", so TryCreate receives the prefixed text.
            txtScale.Text = "1:" + Settings.Default.Scale;
            txtLabelDist.Text = Settings.Default.LabelDist.ToString();
            txtLabelHeight.Text = Settings.Default.LabelHeight.ToString();
            txtIsoNumDigits.Text = Settings.Default.IsoNumDigits.ToString();
        }

        public Terrain Current { get { return cmbTerrain.SelectedItem as Terrain; } }

        public bool LabelMinor { get { return chkLabelMinor.Checked; } }

        public ContourLabelOptions GetContourLabelOptions()
        {
            // Null until an OK click parses successfully, for example after Cancel.
            return labelOptions;
        }

        /// <summary>
        /// A value that does not parse keeps the dialog open.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            labelOptions = ContourLabelOptions.TryCreate(txtScale.Text, txtLabelDist.Text, txtLabelHeight.Text, txtIsoNumDigits.Text, chkLabelsOver.Checked);
            if (labelOptions == null)
            {
                MessageBox.Show("Ελέγξτε τις τιμές", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // btnOK has no DialogResult of its own, so only this line closes the dialog with OK.
            DialogResult = DialogResult.OK;
        }
    }
}
