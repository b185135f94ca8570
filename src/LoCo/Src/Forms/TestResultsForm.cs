using LoCo.Src.Debug;
using LoCo.Src.FileManagement.Help;
using System.Collections.Generic;
using System.Windows.Forms;

namespace LoCo.Src.Forms
{
    /// <summary>
    /// Lists the results of the last test run, one row a test, and the folder of its files.
    /// </summary>
    public partial class TestResultsForm : Form
    {
        public TestResultsForm(List<Tests> testResults, string testResultDir)
        {
            Log.Add("Creating TestResultsForm", Log.MSG_TYPE.message);
            InitializeComponent();
            label_dir.Text = "Folder: " + testResultDir;

            foreach (Tests test in testResults)
            {
                listView_results.Items.Add(new ListViewItem(new string[] {
                    test.name,
                    test.time_save.ToString(),
                    test.time_load.ToString(),
                    test.compressRatio_data.ToString("0.00"),
                    test.compressRatio_file.ToString("0.00"),
                    test.spaceSavings.ToString("0.00") }));
            }
        }
    }
}
