/*
 * A dialog that collects a drive letter, a folder and a reconnect flag. The caller reads
 * sMappedDrive, sMappedPath and bPersistent after the form closes, and should rely on them only
 * when bCancel is false.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TurboBrowser
{
    public class frmMapNetworkDrive : Form
    {
        /// <summary>
        /// Cancel, the Esc key and the close box all leave this true; only btnOK_Click clears it.
        /// </summary>
        public bool bCancel = true;
        public string sMappedDrive;
        public string sMappedPath;
        public bool bPersistent;

        private Label label1;
        private Label label2;
        private ComboBox cboDrive;
        private TextBox txtPath;
        private CheckBox chkPersistent;
        private Button btnOK;
        private Button btnCancel;

        public frmMapNetworkDrive()
        {
            InitializeComponent();
            for (char c = 'D'; c <= 'Z'; c++)
                cboDrive.Items.Add(c + ":");
            // The loop adds D: through Z:, which is 23 items, so index 22 preselects Z:.
            cboDrive.SelectedIndex = cboDrive.Items.Count - 1;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            sMappedDrive = cboDrive.Text;
            sMappedPath = txtPath.Text;
            bPersistent = chkPersistent.Checked;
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
            this.label2 = new Label();
            this.cboDrive = new ComboBox();
            this.txtPath = new TextBox();
            this.chkPersistent = new CheckBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            this.label1.Location = new Point(12, 15);
            this.label1.Size = new Size(60, 20);
            this.label1.Text = "Drive:";
            this.cboDrive.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboDrive.Location = new Point(78, 12);
            this.cboDrive.Name = "cboDrive";
            this.cboDrive.Size = new Size(60, 21);
            this.label2.Location = new Point(12, 44);
            this.label2.Size = new Size(60, 20);
            this.label2.Text = "Folder:";
            this.txtPath.Location = new Point(78, 41);
            this.txtPath.Name = "txtPath";
            this.txtPath.Size = new Size(260, 20);
            this.chkPersistent.Location = new Point(78, 68);
            this.chkPersistent.Name = "chkPersistent";
            this.chkPersistent.Size = new Size(200, 20);
            this.chkPersistent.Text = "Reconnect at logon";
            this.btnOK.Location = new Point(200, 98);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(66, 25);
            this.btnOK.Text = "OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.Location = new Point(272, 98);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(66, 25);
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(350, 135);
            this.Controls.AddRange(new Control[] { this.label1, this.cboDrive, this.label2, this.txtPath, this.chkPersistent, this.btnOK, this.btnCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMapNetworkDrive";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Map Network Drive";
            this.ResumeLayout(false);
        }
    }
}
