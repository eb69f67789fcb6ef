using System;
using System.Linq;
using System.Windows.Forms;
using FenviVex.Common;

namespace FenviVex.Forms
{
    public partial class frmLayerSelector : Form
    {
        public frmLayerSelector(string layers)
        {
            InitializeComponent();
            var selected = (layers ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            // Layers named in the settings but missing from the drawing are offered too, so a
            // layer to be created can be chosen.
            foreach (var name in Extensions.GetLayerNames().Union(selected))
                clbLayers.Items.Add(name, selected.Contains(name));
        }

        public bool MultiSelect { get; set; } = true;

        public string SelectedLayers
        {
            get { return string.Join(",", clbLayers.CheckedItems.Cast<string>()); }
        }

        private void clbLayers_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (MultiSelect || e.NewValue != CheckState.Checked)
                return;
            foreach (int i in clbLayers.CheckedIndices.Cast<int>().ToList())
                if (i != e.Index)
                    clbLayers.SetItemChecked(i, false);
        }
    }
}
