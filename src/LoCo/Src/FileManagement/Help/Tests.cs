using LoCo.Src.FileManagement.SaveFormats;
using LoCo.Src.Forms;
using System;
using System.Linq;

namespace LoCo.Src.FileManagement.Help
{
    /// <summary>
    /// This is a class that is used to test the compression algorithms
    /// Results from comprassion and decompression process will be stored in a class
    /// </summary>
    public class Tests
    {
        //Name of file format (TIFF, PNG, JPG)
        public string name { get; protected set; }
        //Time taken to save the file
        public TimeSpan time_save { get; set; }
        //Time taken to load file
        public TimeSpan time_load { get; set; }
        //Compression ratio of data after compression
        public double compressRatio_data { get; set; }
        //Compression ratio of the RAW BMP file
        public double compressRatio_file { get; set; }
        //Percent savings of the compression ratio
        public double spaceSavings { get; set; }
        //algorithm type
        public ISave algorithm { get; protected set; }
        //Path of the test file
        public string path { get; set; }
        //Progress form
        public TestingForm progressForm { get; set; }

        /// <summary>
        /// Initializes a new test that contains BMP file and the file extension the algoithm will test
        /// </summary>
        /// <param name="name"></param>
        /// <param name="algorithm"></param>
        public Tests(string name, ISave algorithm)
        {
            // The TimeSpan zero values and zero ratios mark a test that has not run yet.
            time_save = time_load = new TimeSpan();
            compressRatio_data = compressRatio_file = 0;
            this.name = name;
            // The path starts empty because RunTest appends to it. Callers set it to a folder
            // before running.
            this.path = string.Empty;
            this.algorithm = algorithm;
        }

        /// <summary>
        /// Runs the test
        /// </summary>
        public void RunTest()
        {
            //Add path
            this.path += "/" + algorithm.path;

            //Send updates as files are processed
            algorithm.path = this.path;
            // The algorithm gets a back-reference to this test and the progress form so that it
            // can report timings and ratios into this object while saving.
            algorithm.progressForm = this.progressForm;
            algorithm.test = this;

            //Test save file
            algorithm.SaveFile();

            //Test open file
            IOpen image = new Src.FileManagement.OpenFormats.OJPG(this);
            // Loading always goes through OJPG, whatever format was saved. The path is the one
            // already extended with the algorithm's own path segment.
            image.OpenFile(path);
        }

        /// <summary>
        /// The name is returned so a list control shows the format name, for example PNG.
        /// </summary>
        public override string ToString()
        {
            return name;
        }
    }    
}
