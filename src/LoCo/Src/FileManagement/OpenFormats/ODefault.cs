using LoCo.Src.Debug;
using System;
using System.Drawing;

namespace LoCo.Src.FileManagement.OpenFormats
{
    /// <summary>
    /// This is a blank class that is used to load images
    /// - Single Responsibility Principle
    /// </summary>
    class ODefault : IOpen
    {
        //Constructor
        public ODefault()
        {
            //Do nothing
        }

        public override ImageInformation OpenFile(string path)
        {
            //Use the default FromFile method
            Log.Add("Load Image - Loading DEFAULT image extension via FromFile method", Log.MSG_TYPE.message);
            try
            {
                // Image.FromFile keeps the file locked while the Image exists.
                imageInformation = new ImageInformation(Image.FromFile(path), path);
            }
            catch (Exception)
            {
                // The exception is rethrown after logging, so callers must handle the load failure
                // themselves.
                Log.Add("Load Image - Loading failed", Log.MSG_TYPE.message);
                throw;
            }
            Log.Add("Load Image - Loading succesfull", Log.MSG_TYPE.message);
            // The same object is also stored in imageInformation for later access through IOpen.
            return imageInformation;
        }
    }
}
