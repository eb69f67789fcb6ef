/*
 * Holds one layer's name, lock state and colour as index and RGB strings.
 */
namespace BelreZo
{
    public class LayerInfo
    {
        public string name {set; get; }
        public bool isLocked{set; get; }
        public string layerColorIndex {set; get; }
        public string layerColorRGB {set; get; }

    }
}
