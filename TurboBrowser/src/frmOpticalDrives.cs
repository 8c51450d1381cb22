/*
 * A dialog that lists the machine's CD-ROM drives in an editable combo box. It hands back the
 * chosen or typed text in sMappedDrive, and bCancel becomes false only after OK.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace TurboBrowser
{
    public class frmOpticalDrives : Form
    {
        public bool bCancel = true;
        public string sMappedDrive;

        private Label label1;
        private ComboBox cboDrive;
        private Button btnOK;
        private Button btnCancel;

        public frmOpticalDrives()
        {
            InitializeComponent();
            // The machine's CD-ROM drives, "D:\" listed as "D:"; another drive can be typed in.
            foreach (DriveInfo d in DriveInfo.GetDrives())
                if (d.DriveType == DriveType.CDRom)
                    cboDrive.Items.Add(d.Name.TrimEnd('\\'));
            // With no CD-ROM drive the list stays empty and nothing is selected, so OK returns
            // whatever was typed, which may be an empty string.
            if (cboDrive.Items.Count > 0)
                cboDrive.SelectedIndex = 0;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            sMappedDrive = cboDrive.Text;
            bCancel = false;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void InitializeComponent()
        {
            this.label1 = new Label();
            this.cboDrive = new ComboBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            this.label1.Location = new Point(12, 15);
            this.label1.Size = new Size(130, 20);
            this.label1.Text = "Optical drive to eject:";
            this.cboDrive.Location = new Point(148, 12);
            this.cboDrive.Name = "cboDrive";
            this.cboDrive.Size = new Size(120, 21);
            this.btnOK.Location = new Point(130, 45);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(66, 25);
            this.btnOK.Text = "OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.Location = new Point(202, 45);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(66, 25);
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(280, 80);
            this.Controls.AddRange(new Control[] { this.label1, this.cboDrive, this.btnOK, this.btnCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmOpticalDrives";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Optical Drives";
            this.ResumeLayout(false);
        }
    }
}
