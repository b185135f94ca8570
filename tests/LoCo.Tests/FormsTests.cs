/*
 * Drives the main window, the test selection form, the testing form and the results form as a user
 * would, reading their private controls by reflection through Field. Open answers the file dialog
 * with a timer that fires inside the dialog's own message loop. PumpUntil keeps the message loop
 * of the test thread running, so the worker thread of TestingForm can marshal its progress and its
 * final hand-over back to the forms. The images come from JpegTests.Png and are written to the
 * current directory; tests run one at a time because of the assembly attribute in JpegTests.cs.
 */
using LoCo;
using LoCo.Src.FileManagement;
using LoCo.Src.FileManagement.Help;
using LoCo.Src.Forms;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace LoCo.Tests
{
    public class FormsTests
    {
        /// <summary>
        /// Looks up a non-public instance field by its exact name; a misspelt name makes GetField
        /// return null, and the call then throws NullReferenceException instead of failing an
        /// assertion.
        /// </summary>
        static T Field<T>(object form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>
        /// Returns when done() holds or after the given number of seconds, with no error on
        /// timeout, so the assertions that follow are what report a run that never finished.
        /// </summary>
        static void PumpUntil(Func<bool> done, int seconds = 120)
        {
            Stopwatch sw = Stopwatch.StartNew();
            while (!done() && sw.Elapsed.TotalSeconds < seconds)
            {
                // Runs queued window messages on this thread, including the Invoke calls of
                // TestingForm's worker thread; without it the worker would wait in Invoke and
                // Finish would never run.
                Application.DoEvents();
                Thread.Sleep(10);
            }
        }

        [Fact]
        public void Start_MainWindowWithSaveFilterAndDisabledControls()
        {
            MainForm form = new MainForm();

            Assert.Equal("LoCo - Lossy Compression Comparison", form.Text);
            Assert.False(Field<ToolStripMenuItem>(form, "saveToolStripMenuItem").Enabled);
            Assert.False(Field<ToolStripMenuItem>(form, "runTestsToolStripMenuItem").Enabled);
            Assert.False(Field<ToolStripMenuItem>(form, "openLastTestResultsToolStripMenuItem").Enabled);
            Assert.True(Field<ToolStripMenuItem>(form, "logsEnabledToolStripMenuItem").Checked);

            // One filter entry per option, in list order, since Save picks the option by position.
            string[] filter = Field<SaveFileDialog>(form, "saveFileDialog_single").Filter.Split('|');
            // The expected count, 84, is the seven Q_type values times three subsamplings times
            // four settings of the optimal and parallel flags that appear in the filter names.
            Assert.Equal(7 * 3 * 4, form.saveFileOptions.Count);
            // A save filter is a sequence of "description|pattern" pairs, so the split gives
            // exactly two strings for each option.
            Assert.Equal(2 * form.saveFileOptions.Count, filter.Length);
            for (int i = 0; i < form.saveFileOptions.Count; i++)
                Assert.Equal(form.saveFileOptions[i] + " (*.jpg)", filter[2 * i]);
            Assert.Equal("JFIF 4:4:4 Standard Quality (*.jpg)", filter[0]);
            // Index 14 is the description of option 7 (14 / 2), the eighth entry of the list.
            Assert.Equal("JFIF 4:2:2 Standard Quality (Optimal) - Parallel (*.jpg)", filter[14]);
            form.Dispose();
        }

        // Clicks File > Open and answers the dialog with the path, as a user types it.
        static void Open(MainForm form, string path)
        {
            OpenFileDialog dialog = Field<OpenFileDialog>(form, "openFileDialog_single");
            // The timer lives on the UI thread and is started before the menu click, because the
            // answer has to come while the dialog is open; 300 ms gives the dialog time to appear.
            System.Windows.Forms.Timer answer = new System.Windows.Forms.Timer { Interval = 300 };
            answer.Tick += (s, e) =>
            {
                // Stopping first makes the handler run only once.
                answer.Stop();
                // The combo box and the button are fields internal to the framework's FileDialog;
                // if they are not found under these names, GetField returns null and the handler
                // throws.
                BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
                ((ComboBox)typeof(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog)).Text = path;
                ((Button)typeof(FileDialog).GetField("openSaveButton", flags).GetValue(dialog)).PerformClick();
            };
            answer.Start();
            Field<ToolStripMenuItem>(form, "openToolStripMenuItem").PerformClick();
        }

        [Fact]
        public void Open_ShowsTheImageAndAFailedOpenKeepsIt()
        {
            MainForm form = new MainForm();
            form.Show();
            // Writes a 37 x 21 gradient as shown.png; broken.jpg is plain text with a JPEG
            // extension.
            JpegTests.Png("shown", JpegTests.Gradient);
            File.WriteAllText("broken.jpg", "no image");

            Open(form, Path.GetFullPath("shown.png"));
            Assert.Equal("Image loaded successfully via Default method", Field<ToolStripStatusLabel>(form, "statusInfo").Text);
            // 37 x 21 and 24 bit are Png's default size and its Format24bppRgb pixel format.
            Assert.StartsWith("Resolution: 37 x 21 px (24 bit) | size: ", Field<ToolStripStatusLabel>(form, "statusbar_imageInfo").Text);
            Assert.True(Field<ToolStripMenuItem>(form, "saveToolStripMenuItem").Enabled);
            ImageInformation shown = Field<ImageInformation>(form, "imageInformation");

            // Neither OJPG nor ODefault reads it: the image shown stays the one to save and test.
            Open(form, Path.GetFullPath("broken.jpg"));
            Assert.Equal("Loading failed...", Field<ToolStripStatusLabel>(form, "statusInfo").Text);
            // Reference equality: the failed open must leave the same ImageInformation object in
            // place, not a copy.
            Assert.Same(shown, Field<ImageInformation>(form, "imageInformation"));
            form.Close();
        }

        [Fact]
        public void StatusBarSize_InTheLargestPowerOf1024()
        {
            MethodInfo format = typeof(MainForm).GetMethod("FormatNumber", BindingFlags.NonPublic | BindingFlags.Instance);
            MainForm form = new MainForm();
            // FormatNumber is private, so it is called through MethodInfo.Invoke with the size
            // boxed as a long.
            Func<long, string> text = size => (string)format.Invoke(form, new object[] { size });

            Assert.Equal("0.00 B", text(0));
            Assert.Equal("1023.00 B", text(1023));
            // 1536 / 1024 = 1.5, shown with two decimals.
            Assert.Equal("1.50 kB", text(1536));
            Assert.Equal("2.00 MB", text(2L << 20));
            Assert.Equal("1.00 GB", text(1L << 30));
            // 2^40 is asserted as "1.00 N/A", the text shown beyond GB.
            Assert.Equal("1.00 N/A", text(1L << 40));
            form.Dispose();
        }

        [Fact]
        public void RunTests_TickedVariantsRunAndTheirResultsReachTheMainWindow()
        {
            MainForm main = new MainForm();
            main.Show();
            ImageInformation image = JpegTests.Png("tests", JpegTests.Gradient);
            SelectTestsForm select = new SelectTestsForm(image);
            select.Show();
            CheckedListBox list = Field<CheckedListBox>(select, "checkedListBox_tests");
            // Every option in the main window's list is a SaveOptions_JPEG, so all of them appear
            // as tests.
            Assert.Equal(main.saveFileOptions.Count, list.Items.Count);

            // With nothing ticked, OnRunClick only logs and returns, so the form stays open and no
            // results arrive.
            Field<Button>(select, "button_run").PerformClick();
            Assert.True(select.Visible);
            Assert.Empty(main.testResults);

            foreach (string name in new[] { "JFIF 4:4:4 75% Quality", "JFIF 4:2:2 Standard Quality (Optimal)", "JFIF 4:2:0 95% Quality - Parallel" })
                list.SetItemChecked(list.Items.Cast<object>().Select(o => o.ToString()).ToList().IndexOf(name), true);
            Field<Button>(select, "button_run").PerformClick();
            // Waits up to 120 seconds for Finish to hand the three results to the main window.
            PumpUntil(() => main.testResults.Count == 3);

            Assert.Equal(3, main.testResults.Count);
            Assert.True(Field<ToolStripMenuItem>(main, "openLastTestResultsToolStripMenuItem").Enabled);
            Assert.Equal("Tests finished successfully...", Field<ToolStripStatusLabel>(main, "statusInfo").Text);
            Assert.Equal(3, Directory.GetFiles(main.testResultDir, "*.jpg").Length);
            foreach (LoCo.Src.FileManagement.Help.Tests test in main.testResults)
            {
                // After the run, test.path is read as the path of the saved file.
                long size = new FileInfo(test.path).Length;
                Assert.True(test.time_save > TimeSpan.Zero && test.time_load > TimeSpan.Zero, test.name);
                Assert.True(test.time_load < new TimeSpan(23, 59, 59), test.name);
                // The file ratio is the PNG size divided by the JPEG size: for example 6000 bytes
                // over 1500 gives 4, and savings of (1 - 0.25) * 100 = 75.
                Assert.Equal((double)image.general.size / size, test.compressRatio_file, 6);
                Assert.Equal((1 - (double)size / image.general.size) * 100, test.spaceSavings, 6);
                Assert.True(test.compressRatio_data > 1, test.name);
            }

            // The results form is built straight from the main window's results; column 4 holds
            // the file ratio, formatted as "0.00".
            TestResultsForm results = new TestResultsForm(main.testResults, main.testResultDir);
            ListView rows = Field<ListView>(results, "listView_results");
            Assert.Equal(3, rows.Items.Count);
            Assert.Equal(main.testResults[0].name, rows.Items[0].SubItems[0].Text);
            Assert.Equal(main.testResults[0].compressRatio_file.ToString("0.00"), rows.Items[0].SubItems[4].Text);
            Assert.Contains(main.testResultDir, Field<Label>(results, "label_dir").Text);
            results.Dispose();
            main.Close();
        }
    }
}
