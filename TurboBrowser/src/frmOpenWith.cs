/*
 * The caller must set sFileName before showing the form, because the Load handler builds the
 * prompt from it. Browse fills the text box from a file dialog filtered to .exe files. OK keeps
 * the dialog open while the box is empty, so an empty program name never reaches the caller.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>
    /// Asks which program opens sFileName; OK returns it in sProgramName. bCancel stays true
    /// unless OK was pressed with a program named.
    /// </summary>
    public class frmOpenWith : Form
    {
        public string sFileName;
        public string sProgramName;
        public bool bCancel = true;

        private Label label1;
        private TextBox txtProgram;
        private Button btnBrowse;
        private Button btnOK;
        private Button btnCancel;
        private OpenFileDialog openFileDialog1;

        public frmOpenWith()
        {
            InitializeComponent();
        }

        private void frmOpenWith_Load(object sender, EventArgs e)
        {
            // With sFileName set to report.txt, the label reads Open "report.txt" with:.
            // AutoEllipsis cuts a long name to fit the 376-pixel width.
            label1.Text = "Open " + '"' + sFileName + '"' + " with:";
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            openFileDialog1.Title = "Program?";
            openFileDialog1.Filter = "Programs (*.exe)|*.exe|All files (*.*)|*.*";
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
                txtProgram.Text = openFileDialog1.FileName;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // An empty box returns without closing and leaves bCancel true; text made only of
            // spaces is still accepted.
            if (txtProgram.Text == "")
                return;
            sProgramName = txtProgram.Text;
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
            this.txtProgram = new TextBox();
            this.btnBrowse = new Button();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.openFileDialog1 = new OpenFileDialog();
            this.label1.AutoEllipsis = true;
            this.label1.Location = new Point(12, 9);
            this.label1.Size = new Size(376, 20);
            this.txtProgram.Location = new Point(12, 34);
            this.txtProgram.Size = new Size(295, 20);
            this.btnBrowse.Location = new Point(313, 32);
            this.btnBrowse.Size = new Size(75, 25);
            this.btnBrowse.Text = "Browse...";
            this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
            this.btnOK.Location = new Point(232, 68);
            this.btnOK.Size = new Size(75, 25);
            this.btnOK.Text = "OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.Location = new Point(313, 68);
            this.btnCancel.Size = new Size(75, 25);
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtProgram);
            this.Controls.Add(this.btnBrowse);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(400, 105);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Open With";
            this.Load += new EventHandler(this.frmOpenWith_Load);
        }
    }
}
