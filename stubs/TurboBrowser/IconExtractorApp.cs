// Stands in for IconExtractorApp.Form1, the outside icon extractor dialog. It shows the icon of sDLLEXEName (or of
// a file the user opens), saves it as an .ico beside that file and then clears bCancel.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace IconExtractorApp
{
    /// <summary>
    /// The icon comes from Icon.ExtractAssociatedIcon; saving swaps the file's extension for .ico,
    /// overwrites any file there and closes the form, while Close leaves bCancel as the caller set
    /// it.
    /// </summary>
    public class Form1 : Form
    {
        public bool bRegister;
        public string sDLLEXEName;
        public bool bCancel;

        PictureBox pictureBox1 = new PictureBox();
        Button btnOpen = new Button(), btnSave = new Button(), btnClose = new Button();
        OpenFileDialog openFileDialog1 = new OpenFileDialog();
        Icon oIcon;

        public Form1()
        {
            Text = "Icon Extractor";
            ClientSize = new Size(300, 125);
            pictureBox1.SetBounds(12, 12, 64, 64);
            pictureBox1.SizeMode = PictureBoxSizeMode.CenterImage;
            btnOpen.SetBounds(12, 88, 84, 25); btnOpen.Text = "Open...";
            btnSave.SetBounds(108, 88, 84, 25); btnSave.Text = "Save .ico";
            btnClose.SetBounds(204, 88, 84, 25); btnClose.Text = "Close";
            btnOpen.Click += delegate { if (openFileDialog1.ShowDialog() == DialogResult.OK) ShowFileIcon(openFileDialog1.FileName); };
            btnSave.Click += delegate { SaveIcon(); };
            btnClose.Click += delegate { Close(); };
            Controls.AddRange(new Control[] { pictureBox1, btnOpen, btnSave, btnClose });
            Load += delegate { if (sDLLEXEName != null) ShowFileIcon(sDLLEXEName); };
        }

        void ShowFileIcon(string sFileName)
        {
            sDLLEXEName = sFileName;
            oIcon = Icon.ExtractAssociatedIcon(sFileName);
            pictureBox1.Image = oIcon.ToBitmap();
            Text = "Icon Extractor - " + sFileName;
        }

        void SaveIcon()
        {
            using (FileStream fs = new FileStream(Path.ChangeExtension(sDLLEXEName, ".ico"), FileMode.Create))
                oIcon.Save(fs);
            bCancel = false;
            Close();
        }
    }
}
