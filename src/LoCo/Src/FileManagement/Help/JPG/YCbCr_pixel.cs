namespace LoCo.Src.FileManagement.Help.JPG
{
    /// <summary>
    /// YCbCr pixel
    /// </summary>
    public class YCbCr_pixel
    {
        /// <summary>
        /// Components are stored as bytes, so each one is 0..255.
        /// </summary>
        public byte Y { get; set; }
        public byte Cb { get; set; }
        public byte Cr { get; set; }


        /// <summary>
        /// Nastavit pixel
        /// </summary>
        /// <param name="ycbcr"></param>
        public YCbCr_pixel(YCbCr_pixel ycbcr)
        {
            this.Y = ycbcr.Y;
            this.Cb = ycbcr.Cb;
            this.Cr = ycbcr.Cr;
        }
        /// <summary>
        /// Inicializace struktury pixel
        /// </summary>
        public YCbCr_pixel()
        {
        }
    }
}
