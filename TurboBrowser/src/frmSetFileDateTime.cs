/*
 * The caller sets sFileName before the form is shown. Load then copies the file's three timestamps
 * into pickers that AddPicker builds. OK writes all three back in a fixed order: creation, last
 * write, then last access.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>
    /// Shows sFileName's created, last modified and last accessed date and time; OK applies them.
    /// bCancel stays true unless OK applied them.
    /// </summary>
    public class frmSetFileDateTime : Form
    {
        public string sFileName;
        public bool bCancel = true;

        private DateTimePicker dtpCreated;
        private DateTimePicker dtpModified;
        private DateTimePicker dtpAccessed;
        private Button btnOK;
        private Button btnCancel;

        public frmSetFileDateTime()
        {
            InitializeComponent();
        }

        private void frmSetFileDateTime_Load(object sender, EventArgs e)
        {
            Text = sFileName;
            dtpCreated.Value = File.GetCreationTime(sFileName);
            dtpModified.Value = File.GetLastWriteTime(sFileName);
            dtpAccessed.Value = File.GetLastAccessTime(sFileName);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            try
            {
                // Any failure jumps to the catch and leaves bCancel true. Setters that already ran
                // keep their change: if setting the last access time fails, the new created and
                // modified times stay on the file.
                File.SetCreationTime(sFileName, dtpCreated.Value);
                File.SetLastWriteTime(sFileName, dtpModified.Value);
                File.SetLastAccessTime(sFileName, dtpAccessed.Value);
                bCancel = false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            // The form closes after a failure too, once the message is shown, so the user cannot
            // retry with other values.
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Adds one label and picker pair at row nTop. The label sits 3 pixels lower so it lines up
        /// with the picker's text. The three rows, at 12, 42 and 72, are 30 pixels apart.
        /// </summary>
        private DateTimePicker AddPicker(string sLabel, int nTop)
        {
            Label lbl = new Label();
            lbl.Text = sLabel;
            lbl.Location = new Point(12, nTop + 3);
            lbl.Size = new Size(90, 20);
            DateTimePicker dtp = new DateTimePicker();
            dtp.Format = DateTimePickerFormat.Custom;
            dtp.CustomFormat = "yyyy-MM-dd HH:mm:ss";
            dtp.Location = new Point(105, nTop);
            dtp.Size = new Size(180, 20);
            this.Controls.Add(lbl);
            this.Controls.Add(dtp);
            return dtp;
        }

        private void InitializeComponent()
        {
            this.dtpCreated = AddPicker("Created:", 12);
            this.dtpModified = AddPicker("Last Modified:", 42);
            this.dtpAccessed = AddPicker("Last Accessed:", 72);
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.btnOK.Location = new Point(138, 108);
            this.btnOK.Size = new Size(70, 25);
            this.btnOK.Text = "OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.Location = new Point(215, 108);
            this.btnCancel.Size = new Size(70, 25);
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(300, 145);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Load += new EventHandler(this.frmSetFileDateTime_Load);
        }
    }
}
