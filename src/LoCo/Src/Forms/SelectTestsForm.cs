using LoCo.Src.Debug;
using LoCo.Src.FileManagement;
using LoCo.Src.FileManagement.Help;
using LoCo.Src.FileManagement.SaveFormats;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace LoCo.Src.Forms
{
    /// <summary>
    /// Lists the JPEG variants of the main window's save filter; the ticked ones are run as tests.
    /// </summary>
    public partial class SelectTestsForm : Form
    {
        private ImageInformation imageInformation;

        public SelectTestsForm(ImageInformation imageInformation)
        {
            Log.Add("Creating SelectTestsForm", Log.MSG_TYPE.message);
            InitializeComponent();
            this.imageInformation = imageInformation;

            MainForm mainForm = Application.OpenForms.OfType<MainForm>().First();
            foreach (SaveOptions option in mainForm.saveFileOptions)
            {
                if (option.GetType() == typeof(SaveOptions_JPEG))
                    checkedListBox_tests.Items.Add(option);
            }
        }

        private void OnRunClick(object sender, EventArgs e)
        {
            if (checkedListBox_tests.CheckedItems.Count == 0)
            {
                Log.Add("SelectTests - no test selected", Log.MSG_TYPE.message);
                return;
            }

            // The result folder lies beside the Logs folder and is named from the start time the
            // way Log names its files.
            string dir = Path.GetFullPath("Tests " + DateTime.Now.ToString("yyyy-MM-dd_HHmmss"));
            Directory.CreateDirectory(dir);
            Log.Add("SelectTests - test result directory: " + dir, Log.MSG_TYPE.message);

            List<Tests> tests = new List<Tests>();
            foreach (SaveOptions_JPEG option in checkedListBox_tests.CheckedItems)
            {
                Tests test = new Tests(option.GetName(), new SJPG(imageInformation, option.GetPath(), option));
                test.path = dir;
                tests.Add(test);
            }

            TestingForm frm = new TestingForm(tests, dir);
            frm.Show();
            Close();
        }
    }
}
