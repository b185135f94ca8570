/*
 * Abstract base holding shared state (image information, bitmap, path, progress form, test) for
 * derived types that implement SaveFile and GetMaxProgressPoints.
 */
using System.Drawing;
using LoCo.Src.FileManagement.Help;
using LoCo.Src.Forms;

namespace LoCo.Src.FileManagement.SaveFormats
{
    public abstract class ISave
    {
        /// <summary>
        /// Readable by anyone, but only this class and derived types can set it.
        /// </summary>
        public ImageInformation imageInformation { get; protected set; }
        protected Bitmap bitmap { get; set; }
        public string path { get; set; }
        public TestingForm progressForm { get; set; }
        public Tests test { get; set; }

        public abstract void SaveFile();
        public abstract int GetMaxProgressPoints();
    }
}
