// Stand-in for the ZwCAD API (image definitions' colour depth), added for BelreZo's image layers.
namespace ZwSoft.ZwCAD.DatabaseServices
{
    public partial class RasterImageDef
    {
        /// <summary>Bits per pixel of the image file (1 for a bitonal image); 24 when System.Drawing cannot read it.</summary>
        public int ColorDepth
        {
            get
            {
                try
                {
                    using (var img = System.Drawing.Image.FromFile(ActiveFileName))
                        return System.Drawing.Image.GetPixelFormatSize(img.PixelFormat);
                }
                catch (System.Exception) { return 24; }
            }
        }
    }
}
