/*
 * Edits one of the caller's terrain definitions in a dialog. The constructor fills three checked
 * lists with the names from Extensions.GetLayerNames and the name combo with the Terrain objects
 * themselves. It loads the contour and label boxes from the saved settings, then shows the last
 * terrain, or a new one named DTM when the list is empty. Picking a terrain in the combo reloads
 * its fields through ShowTerrain. OK checks every box, finds the terrain by name or appends a new
 * one to the shared list, copies the fields into it and exposes it as Current, alongside the
 * contour options and the triangle checkbox.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using FenviVex.Common;
using FenviVex.Properties;

namespace FenviVex.Forms
{
    public partial class frmTerrain : Form
    {
        /// <summary>
        /// The caller's own list, not a copy: a terrain added on OK is visible to the caller
        /// afterwards.
        /// </summary>
        List<Terrain> terrains;
        /// <summary>
        /// Reassigned on every OK click, even one later rejected for its name, layers, heights or
        /// colours, so it is only meaningful once DialogResult is OK.
        /// </summary>
        ContourOptions contourOptions;

        public frmTerrain(List<Terrain> terrains)
        {
            InitializeComponent();
            this.terrains = terrains;
            var layers = Extensions.GetLayerNames().ToArray();
            clbPoints.Items.AddRange(layers);
            clbBreaklines.Items.AddRange(layers);
            clbBoundary.Items.AddRange(layers);
            // The items are Terrain objects rather than strings, which lets
            // cmbName_SelectedIndexChanged cast SelectedItem straight back to a Terrain.
            cmbName.Items.AddRange(terrains.ToArray());
            txtIsodiastasi.Text = Settings.Default.Isodiastasi.ToString();
            txtIsoMajor.Text = Settings.Default.IsoMajor.ToString();
            chkLabelMinor.Checked = Settings.Default.LabelMinor;
            // The scale is shown with a "1:" prefix, and that whole text is what btnOK_Click hands
            // to ContourLabelOptions.TryCreate.
            txtScale.Text = "1:" + Settings.Default.Scale;
            txtLabelDist.Text = Settings.Default.LabelDist.ToString();
            txtLabelHeight.Text = Settings.Default.LabelHeight.ToString();
            txtIsoNumDigits.Text = Settings.Default.IsoNumDigits.ToString();
            chkLabelsOver.Checked = Settings.Default.LabelsOver;
            // A fresh DTM terrain is only displayed here; it joins the list only if OK succeeds
            // and no terrain has that name.
            ShowTerrain(terrains.LastOrDefault() ?? new Terrain("DTM", new string[0]));
        }

        /// <summary>
        /// Null until OK succeeds; then it is either the list's terrain whose name matched or the
        /// one just appended.
        /// </summary>
        public Terrain Current { get; private set; }

        public bool DrawTriangles { get { return chkDrawTriangles.Checked; } }

        public ContourOptions GetContourOptions()
        {
            return contourOptions;
        }

        /// <summary>
        /// Only the terrain's own fields are replaced; the contour and label boxes keep their
        /// settings-based values.
        /// </summary>
        private void ShowTerrain(Terrain terrain)
        {
            cmbName.Text = terrain.Name;
            CheckLayers(clbPoints, terrain.PointLayers);
            CheckLayers(clbBreaklines, terrain.BreakLineLayers);
            CheckLayers(clbBoundary, terrain.BoundaryLayers);
            chkFilterHeight.Checked = terrain.FilterHeight;
            txtMinHeight.Text = terrain.MinHeight.ToString();
            txtMaxHeight.Text = terrain.MaxHeight.ToString();
            txtTriangleColor.Text = terrain.TriangleLayerColorString;
            txtMajorColor.Text = terrain.MajorContourLayerColorString;
            txtMinorColor.Text = terrain.MinorContourLayerColorString;
        }

        /// <summary>
        /// A list item is checked only when it exactly equals one comma-separated name,
        /// case-sensitively and without trimming: "Pts,Brk" checks "Pts" and "Brk" but not "pts" or
        /// " Brk". A null string throws on Split.
        /// </summary>
        private static void CheckLayers(CheckedListBox clb, string layers)
        {
            var names = layers.Split(',');
            for (int i = 0; i < clb.Items.Count; i++)
                clb.SetItemChecked(i, names.Contains((string)clb.Items[i]));
        }

        /// <summary>
        /// The inverse of CheckLayers, joined in list order: with items A, B and C and A and C
        /// checked, the result is "A,C".
        /// </summary>
        private static string CheckedLayers(CheckedListBox clb)
        {
            return string.Join(",", clb.CheckedItems.Cast<string>());
        }

        /// <summary>
        /// Typing a name that matches no entry loads nothing, so the boxes keep the previous
        /// terrain's values, and a new terrain saved under that name takes them.
        /// </summary>
        private void cmbName_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cmbName.SelectedItem is Terrain terrain)
                ShowTerrain(terrain);
        }

        private void txtColor_TextChanged(object sender, EventArgs e)
        {
            // All three swatches are recomputed, not only the one whose text changed.
            pnlTriangleColor.BackColor = txtTriangleColor.Text.ToColor();
            pnlMajorColor.BackColor = txtMajorColor.Text.ToColor();
            pnlMinorColor.BackColor = txtMinorColor.Text.ToColor();
        }

        /// <summary>
        /// A value that does not parse keeps the dialog open.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // Label options come first; when they fail, contour options are not attempted and stay
            // null, which the check below rejects.
            var labelOptions = ContourLabelOptions.TryCreate(txtScale.Text, txtLabelDist.Text, txtLabelHeight.Text, txtIsoNumDigits.Text, chkLabelsOver.Checked);
            contourOptions = labelOptions == null ? null : ContourOptions.TryCreate(txtIsodiastasi.Text, txtIsoMajor.Text, chkSmooth.Checked, chkLabelContours.Checked, chkLabelMinor.Checked, labelOptions);
            string name = cmbName.Text.Trim();
            // Heights are parsed in the current culture, and no order between min and max is
            // required.
            if (contourOptions == null || name == "" || clbPoints.CheckedItems.Count == 0
                || !double.TryParse(txtMinHeight.Text, out double min) || !double.TryParse(txtMaxHeight.Text, out double max)
                || new[] { txtTriangleColor, txtMajorColor, txtMinorColor }.Any(t => t.Text.ToColor().IsEmpty))
            {
                MessageBox.Show("Ελέγξτε τις τιμές", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // Names are compared with ordinal, case-sensitive equality, so "dtm" does not find
            // "DTM" and is added as a separate terrain.
            Current = terrains.FirstOrDefault(t => t.Name == name);
            if (Current == null)
            {
                // The empty layer array given here is overwritten at once by the checked layers
                // below.
                Current = new Terrain(name, new string[0]);
                terrains.Add(Current);
            }
            // Fields are written only after all checks pass, so a rejected click leaves the
            // terrain itself unchanged.
            Current.PointLayers = CheckedLayers(clbPoints);
            Current.BreakLineLayers = CheckedLayers(clbBreaklines);
            Current.BoundaryLayers = CheckedLayers(clbBoundary);
            Current.FilterHeight = chkFilterHeight.Checked;
            // Reaching this line means both TryParse calls ran and succeeded, so min and max hold
            // the parsed values.
            Current.MinHeight = min;
            Current.MaxHeight = max;
            Current.TriangleLayerColorString = txtTriangleColor.Text;
            Current.MajorContourLayerColorString = txtMajorColor.Text;
            Current.MinorContourLayerColorString = txtMinorColor.Text;
            // Setting DialogResult closes the modal dialog and hands OK back to the caller.
            DialogResult = DialogResult.OK;
        }
    }
}
