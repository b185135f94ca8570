/*
 * Loads an image, shows it in the picture box with its resolution and size in the info bar, and
 * saves it as JPEG with one of many option sets picked through the save dialog's filter. The
 * constructor builds saveFileOptions and the dialog filter in the same order, so the chosen
 * filter's position maps straight to a list entry. imageInformation is shared by loading, saving
 * and the test form; Save and Run Tests stay disabled until a load succeeds. Test results come
 * back through SetTestResults and testResultDir and are shown again by the last-results menu item.
 */
using LoCo.Src.Debug;
using LoCo.Src.FileManagement;
using LoCo.Src.FileManagement.Help;
using LoCo.Src.FileManagement.Help.JPG;
using LoCo.Src.FileManagement.OpenFormats;
using LoCo.Src.FileManagement.SaveFormats;
using LoCo.Src.Forms;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace LoCo
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// The image currently shown; replaced on each load, restored to its previous value if
        /// loading throws, and handed to SJPG and SelectTestsForm.
        /// </summary>
        private ImageInformation imageInformation;
        /// <summary>
        /// Starts as an empty list and is replaced as a whole by SetTestResults.
        /// </summary>
        public List<Tests> testResults;
        /// <summary>
        /// One entry per save dialog filter, in the same order as the filter string, so the
        /// dialog's 1-based FilterIndex minus one picks the matching entry.
        /// </summary>
        internal List<SaveOptions> saveFileOptions;

        private void OnFileExitClick(object sender, EventArgs e)
        {
            Log.Add("Ending application", Log.MSG_TYPE.message);
            Application.Exit();
        }

        private void OnFileSaveClick(object sender, EventArgs e)
        {
            Log.Add("Save Image - open dialog", Log.MSG_TYPE.message);
            DialogResult dr = saveFileDialog_single.ShowDialog();

            if(dr == DialogResult.OK)
            {
                Log.Add("Save Image - Dialog result = OK", Log.MSG_TYPE.message);
                string filepath = saveFileDialog_single.FileName;
                Log.Add("Save Image - Image filepath: " + filepath, Log.MSG_TYPE.message);
                statusInfo.Text = "Saving image: " + filepath;

                try
                {
                    // FilterIndex is 1-based: picking the third filter gives index 2, the third
                    // list entry.
                    int index = saveFileDialog_single.FilterIndex - 1;
                    SaveOptions options = saveFileOptions[index];

                    ISave save;
                    // An exact type match is required, so any other options type goes to the
                    // unsupported branch and its exception ends in the catch below.
                    if (options.GetType() == typeof(SaveOptions_JPEG))
                    {
                        statusInfo.Text = "Saving image - please wait...";
                        save = new SJPG(imageInformation, filepath, options);
                    }
                    else
                    {
                        Log.Add("Save Image - Error: Selected format is not supported", Log.MSG_TYPE.error);
                        throw new NotSupportedException("This format is not supported");
                    }
                    save.SaveFile();

                    // Save completed
                    statusInfo.Text = "File saved successfully... " + filepath;
                    Log.Add("Save Image - File saved successfully... " + filepath, Log.MSG_TYPE.message);
                }
                catch (Exception ex)
                {
                    Log.Add("Save Image - Unable to save image: " + ex.ToString(), Log.MSG_TYPE.error);
                    statusInfo.Text = "Saving failed!";
                }
            }
            else
            {
                statusInfo.Text = "Saving aborted by user";
                Log.Add("Save Image - Saving aborted by user", Log.MSG_TYPE.message);
            }
        }

        // Enable/disable menu items depending on loaded image
        private void EnableControl(bool enable = true)
        {
            Log.Add(enable ? "Enabling control elements" : "Disabling control elements", Log.MSG_TYPE.message);
            saveToolStripMenuItem.Enabled = enable;
            runTestsToolStripMenuItem.Enabled = enable;
        }

        public void EnableTestResults()
        {
            // The constructor disables this item, so it stays off until this is called.
            Log.Add("Enabling test result", Log.MSG_TYPE.message);
            openLastTestResultsToolStripMenuItem.Enabled = true;
        }

        private void OnFileOpenClick(object sender, EventArgs e)
        {
            Log.Add("Load Image - open dialog", Log.MSG_TYPE.message);
            DialogResult dr = openFileDialog_single.ShowDialog();

            if (dr == DialogResult.OK)
            {
                Log.Add("Load Image - Dialog result = OK", Log.MSG_TYPE.message);
                string filepath = openFileDialog_single.FileName;
                statusInfo.Text = "Opening image: " + filepath;
                Log.Add("Load Image - Image filepath: " + filepath, Log.MSG_TYPE.message);
                // Kept so the catch block can put back the image that was shown before this
                // attempt.
                ImageInformation previous = imageInformation;

                try
                {
                    IOpen openImage;
                    bool defaultLoading = false;
                    // True when the name ends in ".jpg", in any letter case: for "photo.JPG"
                    // (length 9), ".jpg" is last found at 5, which equals 9 - 4. Names ending in
                    // ".jpeg" take the default loader.
                    if (openFileDialog_single.SafeFileName.ToLower().LastIndexOf(".jpg") == openFileDialog_single.SafeFileName.Length - 4)
                    {
                        openImage = new OJPG(null);
                        statusInfo.Text = "Loading Image";
                        imageInformation = openImage.OpenFile(filepath);
                        // A null result from OJPG is treated as failure and the same file is
                        // loaded again with ODefault.
                        if (imageInformation == null)
                        {
                            // Loading image via OJPG failed - revert to default "Image.FromFile" method
                            defaultLoading = true;
                            openImage = new ODefault();
                            statusInfo.Text = "Loading Failed - reverting to Default method";
                            imageInformation = openImage.OpenFile(filepath);
                        }
                    }
                    else
                    {
                        defaultLoading = true;
                        openImage = new ODefault();
                        statusInfo.Text = "Loading Image - Default method";
                        imageInformation = openImage.OpenFile(filepath);
                    }
                    Log.Add("Load Image - Uploading image to pictureBox", Log.MSG_TYPE.message);
                    Log.Add("List<ImageInformation> imageInformations - file added", Log.MSG_TYPE.message);
                    // The picture box fills the form, so this compares against its size at load
                    // time: a 1200 x 400 image in an 801 x 530 box is wider, so it is zoomed to
                    // fit; smaller images are drawn at natural size.
                    if (imageInformation.general.width > pictureBox.Width || imageInformation.general.height > pictureBox.Height)
                    {
                        // Scale image
                        pictureBox.SizeMode = PictureBoxSizeMode.Zoom;
                    }
                    else
                    {
                        pictureBox.SizeMode = PictureBoxSizeMode.Normal;
                    }

                    pictureBox.Image = imageInformation.data; // Load image from bitmap located in ImageInformation

                    // Create message for status bar
                    string infoStr = string.Format("Resolution: {0} x {1} px ({2} bit) | size: ",
                        imageInformation.general.width,
                        imageInformation.general.height,
                        imageInformation.general.bitDepth) + FormatNumber(imageInformation.general.size) + " | Path: " + filepath;

                    statusbar_imageInfo.Text = infoStr;

                    if(defaultLoading)
                    {
                        statusInfo.Text = "Image loaded successfully via Default method";
                        Log.Add("Load Image - Image loaded successfully via Default method: " + infoStr, Log.MSG_TYPE.message);
                    }
                    else
                    {
                        statusInfo.Text = "Image loaded successfully";
                        Log.Add("Load Image - Image loaded successfully: " + infoStr, Log.MSG_TYPE.message);
                    }
                    // Runs only when every step above succeeded, so a failed load leaves the
                    // controls as they were.
                    EnableControl(true);
                }
                catch (Exception ex)
                {
                    // Any exception from either loader, including a null result from ODefault,
                    // ends here and leaves the image and the controls in their previous state.
                    imageInformation = previous;
                    Log.Add("Load Image - Unable to load image: " + ex.ToString(), Log.MSG_TYPE.error);
                    statusInfo.Text = "Loading failed...";
                }
            }
            else
            {
                statusInfo.Text = "Loading aborted by user...";
                Log.Add("Load Image - Loading aborted by user", Log.MSG_TYPE.message);
            }
        }

        // Expects size in bytes
        private string FormatNumber(long size)
        {
            double bytes = size;
            long base_num = 1024;
            int power = 0;
            while(bytes / base_num >= 1)
            {
                base_num *= 1024;
                power++;
            }

            bytes = bytes / Math.Pow(1024, power);
            string output = String.Format("{0:0.00}", bytes);
            switch(power)
            {
                case 0:
                    output += " B";
                    break;
                case 1:
                    output += " kB";
                    break;
                case 2:
                    output += " MB";
                    break;
                case 3:
                    output += " GB";
                    break;
                default:
                    output += " N/A";
                    break;
            }
            return output;
        }

        private void OnOpenLogDirectoryClick(object sender, EventArgs e)
        {
            // A relative path, so it resolves against the process's current working directory.
            string logDir = "Logs\\\\";
            Process.Start(logDir);
        }

        private void EnableLogs(object sender, EventArgs e)
        {
            // The check mark is set from what Log.Enable returns, not from the requested value, so
            // the menu shows the state Log reports.
            logsEnabledToolStripMenuItem.Checked = Log.Enable(!logsEnabledToolStripMenuItem.Checked);
        }

        public MainForm()
        {
            Log.Add("Creating MainForm", Log.MSG_TYPE.message);
            InitializeComponent();
            Log.Add("MainForm Initialized", Log.MSG_TYPE.message);

            // Generates all possible combinations of all save formats
            saveFileOptions = new List<SaveOptions>();

            Log.Add("Creating options for filters", Log.MSG_TYPE.message);
            // Builds one entry for each quantization type, subsampling mode, and both values of
            // two flags, so the count is Q × H × 4; with 2 quantization types and 3 subsampling
            // modes that gives 24 entries. The casts use the loop counters, so they map to enum
            // members only when the values run from 0 to count - 1.
            for (int q = 0; q < Enum.GetNames(typeof(QuantizationTables.Q_type)).Length; q++)
            {
                for (int h = 0; h < Enum.GetNames(typeof(SJPG.chromaSubsampling)).Length; h++)
                {
                    for (int g = 0; g < 2; g++)
                    {
                        for (int s = 0; s < 2; s++)
                        {
                            // The s flag is passed third and the g flag fourth.
                            saveFileOptions.Add(new SaveOptions_JPEG((SJPG.chromaSubsampling)h,
                                (QuantizationTables.Q_type)q, s == 1, g == 1));
                        }
                    }
                }
            }

            // Each entry adds "text (*.jpg)|*.jpg|"; the trailing pipe is cut off after the loop.
            // With an empty list, Remove would get -1 and throw.
            string filter = string.Empty;
            foreach (SaveOptions option in saveFileOptions)
            {
                if (option.GetType() == typeof(SaveOptions_JPEG))
                    filter += option.ToString() + " (*.jpg)|*.jpg|";
            }
            filter = filter.Remove(filter.Length - 1);
            saveFileDialog_single.Filter = filter;
            testResults = new List<Tests>();
            // Gives the field a non-null value before any image is loaded.
            imageInformation = new ImageInformation();

            Log.Add("List<ImageInformation> imageInformations - initialized", Log.MSG_TYPE.message);
            EnableControl(false);
            openLastTestResultsToolStripMenuItem.Enabled = false;
            // Logging starts on, and the check mark shows what Log.Enable returns.
            logsEnabledToolStripMenuItem.Checked = Log.Enable(true);
        }

        private void OnRunTestsClick(object sender, EventArgs e)
        {
            Log.Add("Preparing SelectTests Form", Log.MSG_TYPE.message);
            // The form gets the current image and is shown without blocking this window.
            SelectTestsForm frm = new SelectTestsForm(imageInformation);
            Log.Add("Showing SelectTests Form", Log.MSG_TYPE.message);
            frm.Show();
        }

        public void SetTestResults(List<Tests> testResults)
        {
            // Stores the given list itself, so openLastTestResultsToolStripMenuItem_Click shows
            // these results.
            this.testResults = testResults;
            statusInfo.Text = "Tests finished successfully...";
        }

        /// <summary>
        /// Passed with testResults to the results form when the last results are opened.
        /// </summary>
        public string testResultDir { get; set; }
        private void openLastTestResultsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Shows whatever testResults and testResultDir hold at click time, in a window that
            // does not block this one.
            TestResultsForm form = new TestResultsForm(testResults, testResultDir);
            form.Show();
        }
    }
}
