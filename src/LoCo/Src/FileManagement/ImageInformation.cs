using LoCo.Src.Debug;
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace LoCo.Src.FileManagement
{
    /// <summary>
    /// Contains display information about the image
    /// </summary>
	public class ImageInformation
	{
        //Class for general information
        public General general;

        //Bitmap that holds the picture
		public Image data { get; set; }

        //Constructor
        public ImageInformation()
		{
            // The default constructor leaves data null, and General keeps its "N/A" and -1
            // placeholders until LoadImage is called.
            Log.Add("ImageInformation - Creating", Log.MSG_TYPE.message);
            general = new General();
            Log.Add("ImageInformation - created with no data", Log.MSG_TYPE.message);
		}
		public ImageInformation(Image data, string path)
		{
            Log.Add("ImageInformation - Creating", Log.MSG_TYPE.message);
            general = new General();
			this.data = data;
            general.path = path;
            GetInformation();
            Log.Add("ImageInformation - created with data", Log.MSG_TYPE.message);
        }

        /// <summary>
        /// This reuses the existing General object, so fields that aren't refreshed keep their
        /// previous values.
        /// </summary>
        public void LoadImage(Image data, string path)
		{
			this.data = data;
            general.path = path;
            GetInformation();
            Log.Add("ImageInformation - data loaded", Log.MSG_TYPE.message);
        }

		/// <summary>
		/// Data must be non-null here. A null image throws before the try block, so only file
		/// lookup failures are caught.
		/// </summary>
		private void GetInformation()
		{
            //Gets the information about the image
            general.height = data.Height;
            general.width = data.Width;
            // This gives the bits per pixel of the pixel format, for example 24 for
            // Format24bppRgb.
            general.bitDepth = Image.GetPixelFormatSize(data.PixelFormat);

            // Size and name come from the file on disk. If the path isn't a valid file, they keep
            // their earlier or placeholder values and the dimensions are still set.
            try
            {
                //Use the I/O file class
                FileInfo file = new FileInfo(general.path);
                general.size = file.Length;
                general.name = file.Name;
                Log.Add("ImageInformation - general --> Name: " + general.name + " | Resolution: " + general.width + " x " + general.height + " px ( " + general.bitDepth + " ) | Size: " + general.size + " B", Log.MSG_TYPE.message);
            }
            catch (Exception)
            {
                Log.Add("GetInformation - Unable to obtain information from file", Log.MSG_TYPE.error);
            }
        }

        /// <summary>
        /// Holds generic information about the image
        /// </summary>
        public class General
        {
            //Width of the image in pixels
            public int width { get; set; }

            //Height of the image in pixels
            public int height { get; set; }

            //Size of the image file
            public long size { get; set; }

            //Bit depth
            public int bitDepth { get; set; }

            //Name of the file
            public string name { get; set; }

            //Where this file is stored
            public string path { get; set; }

            //Constructor
            public General()
            {
                // -1 and "N/A" mean the value is unknown, as distinct from a real zero-sized
                // image.
                width = height = -1;
                size = -1;
                bitDepth = -1;
                name = path = "N/A";
            }
        }
	}
}
