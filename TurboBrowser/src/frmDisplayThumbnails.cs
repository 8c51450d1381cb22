/*
 * Shows thumbnails of the images in one folder that match a file spec. The caller fills the public
 * fields before showing the form. Load applies the bounds and sets the size index, and that
 * selection change rebuilds every thumbnail at the chosen size. A double-click passes the item's
 * path to frmMain.LaunchObject, and closing copies the window bounds back into the fields for the
 * caller.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace TurboBrowser
{
    public class frmDisplayThumbnails : Form
    {
        public string sImageFolder;
        public string sFileSpec;
        /// <summary>
        /// nTbnImgSizeIdx must be 0 to 8, a valid index into nTbnImgSizes, or setting SelectedIndex
        /// in Load throws.
        /// </summary>
        public int nTbnImgSizeIdx, nLeft, nTop, nWidth, nHeight;

        // Thumbnail edge in pixels for each nTbnImgSizeIdx (the first-run default 5 gives 128).
        public static readonly int[] nTbnImgSizes = { 32, 48, 64, 80, 96, 128, 160, 192, 256 };

        public ListView listView1;
        private ImageList imageList1;
        private ComboBox cboSize;

        public frmDisplayThumbnails()
        {
            InitializeComponent();
            foreach (int n in nTbnImgSizes)
                cboSize.Items.Add(n + " x " + n);
        }

        private void frmDisplayThumbnails_Load(object sender, EventArgs e)
        {
            SetBounds(nLeft, nTop, nWidth, nHeight);
            Text = "Image Browser - " + sImageFolder + " (" + sFileSpec + ")";
            // Fires cboSize_SelectedIndexChanged, which shows the thumbnails.
            cboSize.SelectedIndex = nTbnImgSizeIdx;
        }

        private void cboSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            nTbnImgSizeIdx = cboSize.SelectedIndex;
            int n = nTbnImgSizes[nTbnImgSizeIdx];
            listView1.Items.Clear();
            imageList1.Images.Clear();
            imageList1.ImageSize = new Size(n, n);
            foreach (FileInfo oFile in new DirectoryInfo(sImageFolder).GetFiles(sFileSpec))
            {
                // Only .jpg, .bmp, .gif and .png files get a thumbnail; lowercasing the extension
                // lets .JPG count too.
                string sExt = oFile.Extension.ToLower();
                if (sExt != ".jpg" && sExt != ".bmp" && sExt != ".gif" && sExt != ".png")
                    continue;
                // The image is scaled to fit the square, keeping its aspect, and the file is released at once.
                Bitmap oThumb = new Bitmap(n, n);
                using (Image oImage = Image.FromFile(oFile.FullName))
                using (Graphics g = Graphics.FromImage(oThumb))
                {
                    // Worked example for n = 128 and a 640x480 image: f = min(0.2, 0.267) = 0.2,
                    // so the image is drawn 128x96 at (0, 16).
                    float f = Math.Min((float)n / oImage.Width, (float)n / oImage.Height);
                    int w = (int)(oImage.Width * f), h = (int)(oImage.Height * f);
                    g.DrawImage(oImage, (n - w) / 2, (n - h) / 2, w, h);
                }
                imageList1.Images.Add(oThumb);
                // The item's image index is the thumbnail just added, and its Tag holds the full
                // path that a double-click launches.
                listView1.Items.Add(oFile.Name, imageList1.Images.Count - 1).Tag = oFile.FullName;
            }
        }

        private void listView1_DoubleClick(object sender, EventArgs e)
        {
            if (listView1.SelectedItems.Count > 0)
                frmMain.LaunchObject(listView1.SelectedItems[0].Tag.ToString(), null, false);
        }

        private void frmDisplayThumbnails_FormClosing(object sender, FormClosingEventArgs e)
        {
            nLeft = Left;
            nTop = Top;
            nWidth = Width;
            nHeight = Height;
        }

        private void InitializeComponent()
        {
            this.listView1 = new ListView();
            this.imageList1 = new ImageList();
            this.cboSize = new ComboBox();
            this.SuspendLayout();
            this.imageList1.ColorDepth = ColorDepth.Depth32Bit;
            this.listView1.Dock = DockStyle.Fill;
            this.listView1.LargeImageList = this.imageList1;
            this.listView1.Name = "listView1";
            this.listView1.DoubleClick += new EventHandler(this.listView1_DoubleClick);
            this.cboSize.Dock = DockStyle.Top;
            this.cboSize.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboSize.Name = "cboSize";
            this.cboSize.SelectedIndexChanged += new EventHandler(this.cboSize_SelectedIndexChanged);
            this.Controls.Add(this.listView1);
            this.Controls.Add(this.cboSize);
            this.Name = "frmDisplayThumbnails";
            this.StartPosition = FormStartPosition.Manual;
            this.Text = "Image Browser";
            this.FormClosing += new FormClosingEventHandler(this.frmDisplayThumbnails_FormClosing);
            this.Load += new EventHandler(this.frmDisplayThumbnails_Load);
            this.ResumeLayout(false);
        }
    }
}
