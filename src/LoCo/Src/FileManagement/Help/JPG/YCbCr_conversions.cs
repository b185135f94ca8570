using System;
using System.Drawing;

namespace LoCo.Src.FileManagement.Help.JPG {

    /// <summary>
    /// Provides methods to convert ycbcr to rgb and vice versa
    /// </summary>
    static class YCbCr_conversions {
        /// <summary>
        /// RGB to YCbCr colorspace conversion
        /// </summary>
        /// <param name="rgb"></param>
        /// <returns>Corresponding ycbcr representation of the given parameter</returns>
        public static YCbCr_pixel RGBtoYCbCr(Color rgb)
        {
            // Each channel is rounded and then clamped to 0..255 so small float error can't wrap a
            // byte. Cb and Cr are centred on 128, so a grey pixel such as (100,100,100) maps to
            // Y=100, Cb=128, Cr=128.
            return new YCbCr_pixel()
            {
                Y = HelpFunctions.TruncBoundaries_byte((int)Math.Round(0.299 * rgb.R + 0.587 * rgb.G + 0.114 * rgb.B, 0)),
                Cb = HelpFunctions.TruncBoundaries_byte((int)Math.Round(-0.1687 * rgb.R - 0.3313 * rgb.G + 0.5 * rgb.B + 128, 0)),
                Cr = HelpFunctions.TruncBoundaries_byte((int)Math.Round(0.5 * rgb.R - 0.4187 * rgb.G - 0.0813 * rgb.B + 128, 0))
            };
        }

        /// <summary>
        /// YCbCr to RGB colorspace conversion
        /// </summary>
        /// <param name="ycbcr"></param>
        /// <returns>Corresponding rgb representation of the given parameter</returns>
        public static Color YCbCrtoRGB(YCbCr_pixel ycbcr)
        {
            // add alpha
            int alpha = 255;

            // convert
            int r = HelpFunctions.TruncBoundaries_byte((int)Math.Round(ycbcr.Y + 1.402 * (ycbcr.Cr - 128), 0));
            // Cb and Cr have 128 subtracted before scaling, which undoes the offset added in
            // RGBtoYCbCr. A round trip can still be off by one per channel from rounding.
            int g = HelpFunctions.TruncBoundaries_byte((int)Math.Round(ycbcr.Y - 0.34414 * (ycbcr.Cb - 128) - 0.71414 * (ycbcr.Cr - 128), 0));
            int b = HelpFunctions.TruncBoundaries_byte((int)Math.Round(ycbcr.Y + 1.772 * (ycbcr.Cb - 128), 0));

            // Alpha is always fully opaque because YCbCr_pixel carries no transparency.
            return Color.FromArgb(alpha, r, g, b);
        }
    }
}
