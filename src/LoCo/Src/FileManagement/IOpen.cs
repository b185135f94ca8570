using LoCo.Src.FileManagement.OpenFormats;

namespace LoCo.Src.FileManagement
{
    /// <summary>
    /// Abstract class that holds one method used to open the file and return the image information
    /// </summary>
    abstract class IOpen
    {
        //Holds the loaded image
        public ImageInformation imageInformation { get; protected set; }

        /// <summary>
        /// Opens a bitmap given the path
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public abstract ImageInformation OpenFile(string path);
    }
}
