/*
 * A three-button fixed dialog with no AcceptButton, so only Escape is mapped, to Cancel. Each
 * button closes the dialog through its DialogResult, and the public label starts empty, with a
 * 300×90 area for the caller's text.
 */
using System;
using System.Windows.Forms;

namespace SID_STAR
{
    /// <summary>
    /// Asks what to do with an imported airport that already exists: ADD gives Yes, CLEAN gives
    /// Ignore and CANCEL gives Cancel. Form1 fills description.
    /// </summary>
    public class ImportDialog : Form
    {
        public System.Windows.Forms.Label description;
        private System.Windows.Forms.Button addButton;
        private System.Windows.Forms.Button cleanButton;
        private System.Windows.Forms.Button cancelButton;

        public ImportDialog()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.description = new System.Windows.Forms.Label();
            this.addButton = new System.Windows.Forms.Button();
            this.cleanButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // description
            // 
            this.description.Location = new System.Drawing.Point(12, 12);
            this.description.Name = "description";
            this.description.Size = new System.Drawing.Size(300, 90);
            this.description.TabIndex = 0;
            // 
            // addButton
            // 
            this.addButton.DialogResult = System.Windows.Forms.DialogResult.Yes;
            this.addButton.Location = new System.Drawing.Point(12, 110);
            this.addButton.Name = "addButton";
            this.addButton.Size = new System.Drawing.Size(75, 23);
            this.addButton.TabIndex = 1;
            this.addButton.Text = "ADD";
            // 
            // cleanButton
            // 
            this.cleanButton.DialogResult = System.Windows.Forms.DialogResult.Ignore;
            this.cleanButton.Location = new System.Drawing.Point(124, 110);
            this.cleanButton.Name = "cleanButton";
            this.cleanButton.Size = new System.Drawing.Size(75, 23);
            this.cleanButton.TabIndex = 2;
            this.cleanButton.Text = "CLEAN";
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(237, 110);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 3;
            this.cancelButton.Text = "CANCEL";
            // 
            // ImportDialog
            // 
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(324, 145);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.cleanButton);
            this.Controls.Add(this.addButton);
            this.Controls.Add(this.description);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ImportDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Import procedures";
            this.ResumeLayout(false);
        }
    }
}
