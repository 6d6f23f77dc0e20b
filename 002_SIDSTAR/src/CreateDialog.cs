/*
 * A fixed dialog whose text box upper-cases what is typed and stops at four characters. Enter or
 * OK returns DialogResult.OK, Escape or Cancel returns Cancel, and the public field can still be
 * read once the dialog has closed.
 */
using System;
using System.Windows.Forms;

namespace SID_STAR
{
    /// <summary>
    /// Asks for the ICAO code of a new airport; Form1 reads icao after OK.
    /// </summary>
    public class CreateDialog : Form
    {
        private System.Windows.Forms.Label label;
        public System.Windows.Forms.TextBox icao;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Button cancelButton;

        public CreateDialog()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.label = new System.Windows.Forms.Label();
            this.icao = new System.Windows.Forms.TextBox();
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label
            // 
            this.label.AutoSize = true;
            this.label.Location = new System.Drawing.Point(12, 15);
            this.label.Name = "label";
            this.label.TabIndex = 0;
            this.label.Text = "ICAO code";
            // 
            // icao
            // 
            this.icao.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.icao.Location = new System.Drawing.Point(80, 12);
            this.icao.MaxLength = 4;
            this.icao.Name = "icao";
            this.icao.Size = new System.Drawing.Size(85, 20);
            this.icao.TabIndex = 1;
            this.icao.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // okButton
            // 
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.Location = new System.Drawing.Point(12, 45);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 2;
            this.okButton.Text = "OK";
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(93, 45);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 3;
            this.cancelButton.Text = "Cancel";
            // 
            // CreateDialog
            // 
            this.AcceptButton = this.okButton;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(180, 80);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.icao);
            this.Controls.Add(this.label);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CreateDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Create airport";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
