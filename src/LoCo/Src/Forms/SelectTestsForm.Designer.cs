using System.Windows.Forms;

namespace LoCo.Src.Forms
{
    partial class SelectTestsForm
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
            this.checkedListBox_tests = new System.Windows.Forms.CheckedListBox();
            this.button_run = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // checkedListBox_tests
            // 
            this.checkedListBox_tests.CheckOnClick = true;
            this.checkedListBox_tests.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkedListBox_tests.Location = new System.Drawing.Point(0, 0);
            this.checkedListBox_tests.Name = "checkedListBox_tests";
            this.checkedListBox_tests.Size = new System.Drawing.Size(384, 418);
            this.checkedListBox_tests.TabIndex = 0;
            // 
            // button_run
            // 
            this.button_run.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.button_run.Location = new System.Drawing.Point(0, 418);
            this.button_run.Name = "button_run";
            this.button_run.Size = new System.Drawing.Size(384, 30);
            this.button_run.TabIndex = 1;
            this.button_run.Text = "Run selected tests";
            this.button_run.Click += new System.EventHandler(this.OnRunClick);
            // 
            // SelectTestsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(384, 448);
            this.Controls.Add(this.checkedListBox_tests);
            this.Controls.Add(this.button_run);
            this.Name = "SelectTestsForm";
            this.Text = "Select tests";
            this.ResumeLayout(false);

        }

        #endregion

        private CheckedListBox checkedListBox_tests;
        private Button button_run;
    }
}
