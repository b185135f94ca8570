namespace LoCo.Src.FileManagement.Help
{
    /// <summary>
    /// Width and height of one image plane, in pixels.
    /// </summary>
    public class Size
    {
        public int width { get; set; }
        public int height { get; set; }

        public Size()
        {
        }

        public Size(int width, int height)
        {
            this.width = width;
            this.height = height;
        }
    }
}
