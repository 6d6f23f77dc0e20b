/*
 * A fixed-size dialog centred on its owner and kept out of the taskbar. The constructor fills the
 * label once InitializeComponent has created it, and Enter or OK returns DialogResult.OK.
 */
using System;
using System.Windows.Forms;

namespace SID_STAR
{
    /// <summary>
    /// Shows the program's name and version; OK closes it.
    /// </summary>
    public class AboutBox : Form
    {
        private System.Windows.Forms.Label label;
        private System.Windows.Forms.Button okButton;

        public AboutBox()
        {
            InitializeComponent();
            label.Text = Application.ProductName + "\nVersion " + Application.ProductVersion;
        }

        private void InitializeComponent()
        {
            this.label = new System.Windows.Forms.Label();
            this.okButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label
            // 
            this.label.Location = new System.Drawing.Point(12, 12);
            this.label.Name = "label";
            this.label.Size = new System.Drawing.Size(200, 40);
            this.label.TabIndex = 0;
            // 
            // okButton
            // 
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.Location = new System.Drawing.Point(137, 60);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 1;
            this.okButton.Text = "OK";
            // 
            // AboutBox
            // 
            this.AcceptButton = this.okButton;
            this.ClientSize = new System.Drawing.Size(224, 95);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.label);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AboutBox";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "About";
            this.ResumeLayout(false);
        }
    }
}
