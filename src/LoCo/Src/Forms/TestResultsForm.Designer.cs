using System.Windows.Forms;

namespace LoCo.Src.Forms
{
    partial class TestResultsForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.listView_results = new System.Windows.Forms.ListView();
            this.columnHeader_name = new System.Windows.Forms.ColumnHeader();
            this.columnHeader_save = new System.Windows.Forms.ColumnHeader();
            this.columnHeader_load = new System.Windows.Forms.ColumnHeader();
            this.columnHeader_ratioData = new System.Windows.Forms.ColumnHeader();
            this.columnHeader_ratioFile = new System.Windows.Forms.ColumnHeader();
            this.columnHeader_savings = new System.Windows.Forms.ColumnHeader();
            this.label_dir = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // listView_results
            // 
            this.listView_results.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader_name,
            this.columnHeader_save,
            this.columnHeader_load,
            this.columnHeader_ratioData,
            this.columnHeader_ratioFile,
            this.columnHeader_savings});
            this.listView_results.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listView_results.Location = new System.Drawing.Point(0, 0);
            this.listView_results.Name = "listView_results";
            this.listView_results.Size = new System.Drawing.Size(884, 338);
            this.listView_results.TabIndex = 0;
            this.listView_results.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader_name
            // 
            this.columnHeader_name.Text = "Name";
            this.columnHeader_name.Width = 280;
            // 
            // columnHeader_save
            // 
            this.columnHeader_save.Text = "Save time";
            this.columnHeader_save.Width = 120;
            // 
            // columnHeader_load
            // 
            this.columnHeader_load.Text = "Load time";
            this.columnHeader_load.Width = 120;
            // 
            // columnHeader_ratioData
            // 
            this.columnHeader_ratioData.Text = "Data compression ratio";
            this.columnHeader_ratioData.Width = 150;
            // 
            // columnHeader_ratioFile
            // 
            this.columnHeader_ratioFile.Text = "File compression ratio";
            this.columnHeader_ratioFile.Width = 140;
            // 
            // columnHeader_savings
            // 
            this.columnHeader_savings.Text = "Space savings (%)";
            this.columnHeader_savings.Width = 110;
            // 
            // label_dir
            // 
            this.label_dir.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.label_dir.Location = new System.Drawing.Point(0, 338);
            this.label_dir.Name = "label_dir";
            this.label_dir.Size = new System.Drawing.Size(884, 23);
            this.label_dir.TabIndex = 1;
            // 
            // TestResultsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(884, 361);
            this.Controls.Add(this.listView_results);
            this.Controls.Add(this.label_dir);
            this.Name = "TestResultsForm";
            this.Text = "Test results";
            this.ResumeLayout(false);

        }

        #endregion

        private ListView listView_results;
        private ColumnHeader columnHeader_name;
        private ColumnHeader columnHeader_save;
        private ColumnHeader columnHeader_load;
        private ColumnHeader columnHeader_ratioData;
        private ColumnHeader columnHeader_ratioFile;
        private ColumnHeader columnHeader_savings;
        private Label label_dir;
    }
}
