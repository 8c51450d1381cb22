/*
 * The caller must set sVersion and sRegister before showing this dialog, because Load copies them
 * into the label below the program name; Enter presses OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TurboBrowser
{
    public class frmAbout : Form
    {
        public string sRegister;
        public string sVersion;

        private Label label1;
        private Button btnOK;

        public frmAbout()
        {
            InitializeComponent();
        }

        private void frmAbout_Load(object sender, EventArgs e)
        {
            label1.Text = "Turbo Browser\n" + sVersion + "\n" + sRegister;
        }

        private void InitializeComponent()
        {
            this.label1 = new Label();
            this.btnOK = new Button();
            this.SuspendLayout();
            this.label1.Location = new Point(12, 12);
            this.label1.Name = "label1";
            this.label1.Size = new Size(260, 60);
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Location = new Point(206, 80);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(66, 25);
            this.btnOK.Text = "OK";
            this.AcceptButton = this.btnOK;
            this.ClientSize = new Size(284, 115);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnOK);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmAbout";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "About Turbo Browser";
            this.Load += new EventHandler(this.frmAbout_Load);
            this.ResumeLayout(false);
        }
    }
}
