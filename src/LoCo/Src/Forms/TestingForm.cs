using LoCo.Src.Debug;
using LoCo.Src.FileManagement.Help;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

namespace LoCo.Src.Forms
{
    /// <summary>
    /// Runs the tests one after another on a worker thread and shows their progress. DHT and
    /// QuantizationTables are static, so two tests never run at once.
    /// </summary>
    public partial class TestingForm : Form
    {
        private List<Tests> tests;
        private string testResultDir;

        public TestingForm(List<Tests> tests, string testResultDir)
        {
            Log.Add("Creating TestingForm", Log.MSG_TYPE.message);
            InitializeComponent();
            this.tests = tests;
            this.testResultDir = testResultDir;

            progressBar.Maximum = tests.Sum(test => test.algorithm.GetMaxProgressPoints());
            foreach (Tests test in tests)
                test.progressForm = this;
        }

        private void OnShown(object sender, EventArgs e)
        {
            Thread worker = new Thread(RunTests);
            worker.IsBackground = true;
            worker.Start();
        }

        private void RunTests()
        {
            foreach (Tests test in tests)
            {
                Log.Add("Testing - running test: " + test.name, Log.MSG_TYPE.message);
                try
                {
                    test.RunTest();
                }
                catch (Exception ex)
                {
                    Log.Add("Testing - test failed: " + test.name + " " + ex.ToString(), Log.MSG_TYPE.error);
                }
            }
            Invoke(new Action(Finish));
        }

        /// <summary>
        /// Adds points to the progress bar; called by the tests from the worker thread.
        /// </summary>
        public void RaiseProgress(int points)
        {
            if (InvokeRequired)
            {
                Invoke(new Action<int>(RaiseProgress), points);
                return;
            }
            progressBar.Value = Math.Min(progressBar.Maximum, progressBar.Value + points);
        }

        /// <summary>
        /// Hands the results and their folder to the main window and closes.
        /// </summary>
        private void Finish()
        {
            Log.Add("Testing - all tests finished", Log.MSG_TYPE.message);
            MainForm mainForm = Application.OpenForms.OfType<MainForm>().First();
            mainForm.SetTestResults(tests);
            mainForm.testResultDir = testResultDir;
            mainForm.EnableTestResults();
            Close();
        }
    }
}
