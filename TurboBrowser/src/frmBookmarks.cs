/*
 * Lists saved folder bookmarks from Bookmarks\bookmark.txt and restores a chosen one by swapping
 * the live TurboBrowser.cfg, Nodes1.txt and Nodes2.txt for that bookmark's numbered copies. The
 * selection handler records the row in nSelectIdx and calls LoadFolders, as does OK when a row is
 * selected. LoadFolders then launches a fresh copy of the executable and exits this one after
 * setting frmMain.bQuit. Cancel clears that flag, and Clear All Bookmarks empties the Bookmarks
 * folder.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Media;
using System.Windows.Forms;

namespace TurboBrowser
{
    public class frmBookmarks : Form
    {
        /// <summary>
        /// Holds the most recently added row while loading; the initial instance is replaced by the
        /// first line read.
        /// </summary>
        ListViewItem lvItem = new ListViewItem();
        /// <summary>
        /// Written only by the selection handler, so OK reaches LoadFolders only after it has been
        /// set.
        /// </summary>
        int nSelectIdx;
        /// <summary>
        /// These three paths are rebuilt from nSelectIdx on every LoadFolders call.
        /// </summary>
        string sCFGFileName;
        string sNodes1FileName;
        string sNodes2FileName;

        private IContainer components = null;
        private Button btnCancel;
        private Button btnOK;
        public ListView listView1;
        private Button btnClearAllBookmarks;
        
        public frmBookmarks()
        {
            InitializeComponent();
        }

        public bool bQuit { get; private set; }

        private void frmBookmarks_Load(object sender, EventArgs e)
        {
            // The three widths total 730 pixels against a 620-pixel list, so the last column runs
            // past the visible area.
            listView1.Columns.Add("#", 30, HorizontalAlignment.Center);
            listView1.Columns.Add("Upper Pane Folder", 350, HorizontalAlignment.Left);
            listView1.Columns.Add("Lower Pane Folder", 350, HorizontalAlignment.Left);
            listView1.View = View.Details;

            int nIdx = 0;
            string sBookmarksFile = Application.StartupPath + "\\Bookmarks\\bookmark.txt";

            if (File.Exists(sBookmarksFile))
            {
                using (TextReader tr = new StreamReader(sBookmarksFile))
                {
                    string line = null;
                    string[] words = null;
                    while ((line = tr.ReadLine()) != null)
                    {
                        // Each line must hold at least three '|'-separated fields: number, upper
                        // pane folder, lower pane folder.
                        words = line.Split('|');
                        // Rows are added in file order, so a row's position matches the numbered
                        // bookmark files rather than the number shown in its first column.
                        lvItem = listView1.Items.Add(words[0], nIdx);
                        lvItem.SubItems.Add(words[1]);
                        lvItem.SubItems.Add(words[2]);
                        nIdx += 1;
                    }
                    tr.Close();
                }
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Resets the flag that LoadFolders sets to true just before exiting the application.
            frmMain.bQuit = false;
            Close();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // With no row selected there is nothing to restore, and OK only closes.
            if (listView1.SelectedIndices.Count > 0)
                LoadFolders();
            else
                Close();
        }

        private void LoadFolders()
        {
            // Files are chosen by list row, which counts from 0 in bookmark.txt line order. Row 2,
            // for example, restores Bookmarks\TurboBrowser.2, Nodes1.2 and Nodes2.2.
            sCFGFileName = Application.StartupPath + "\\Bookmarks\\TurboBrowser." + nSelectIdx.ToString();
            sNodes1FileName = Application.StartupPath + "\\Bookmarks\\Nodes1." + nSelectIdx.ToString();
            sNodes2FileName = Application.StartupPath + "\\Bookmarks\\Nodes2." + nSelectIdx.ToString();

            try
            {
                // A missing bookmark file ends the restore before the live files are touched.
                foreach (string sFile in new[] { sCFGFileName, sNodes1FileName, sNodes2FileName })
                    if (!File.Exists(sFile))
                        throw new FileNotFoundException("Could not find file '" + sFile + "'.");
                // File.Copy below does not overwrite, so the live files are removed first.
                // File.Delete does not throw when a file is absent.
                File.Delete(Application.StartupPath + "\\TurboBrowser.cfg");
                File.Delete(Application.StartupPath + "\\Nodes1.txt");
                File.Delete(Application.StartupPath + "\\Nodes2.txt");

                File.Copy(sCFGFileName, Application.StartupPath + "\\TurboBrowser.cfg");
                File.Copy(sNodes1FileName, Application.StartupPath + "\\Nodes1.txt");
                File.Copy(sNodes2FileName, Application.StartupPath + "\\Nodes2.txt");

                // The new instance starts only after all three copies succeed, so it finds the
                // restored files in place.
                System.Diagnostics.Process process = new System.Diagnostics.Process();
                // Launches a second process of this same program, which reads the freshly copied
                // files on startup.
                process.StartInfo.FileName = Application.ExecutablePath;
                process.Start();
                // The flag is set before Application.Exit, so it already reads true while the
                // forms shut down.
                frmMain.bQuit = true;
                Application.Exit();
            }
            catch (Exception err)
            {
                // Nothing is rolled back here: if a copy fails after the deletes, the live files
                // stay as the completed steps left them.
                MessageBox.Show(err.Message, "ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            // The dialog closes whether the restore succeeded or failed.
            Close();
        }

        private void listView1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Selecting a row restores that bookmark at once; OK does the same for the last
            // selected row.
            nSelectIdx = listView1.SelectedIndices[0];
            LoadFolders();
        }

        private void btnClearAllBookmarks_Click(object sender, EventArgs e)
        {
            try
            {
                // This removes every file in Bookmarks, including bookmark.txt, but leaves
                // subfolders alone. A missing folder throws and is reported below.
                string[] files = Directory.GetFiles(Application.StartupPath + "\\Bookmarks\\", "*.*");
                foreach (string f in files)
                {
                    File.Delete(f);
                }
            }
            catch (Exception err)
            {
                MessageBox.Show(err.Message, "ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            // Closes whether or not every delete succeeded.
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            // Only components created by the designer container are disposed here; the controls
            // are disposed by the base Form.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the list and three buttons and wires the Load, selection and click handlers; the
        /// columns are added later in frmBookmarks_Load.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmBookmarks));
            this.listView1 = new ListView();
            this.btnCancel = new Button();
            this.btnOK = new Button();
            this.btnClearAllBookmarks = new Button();
            this.SuspendLayout();
            // 
            // listView1
            // 
            this.listView1.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
                | AnchorStyles.Left)
                | AnchorStyles.Right)));
            this.listView1.FullRowSelect = true;
            this.listView1.Location = new Point(-2, 0);
            this.listView1.Name = "listView1";
            this.listView1.Size = new Size(620, 269);
            this.listView1.TabIndex = 0;
            this.listView1.UseCompatibleStateImageBehavior = false;
            this.listView1.SelectedIndexChanged += new EventHandler(this.listView1_SelectedIndexChanged);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnCancel.Location = new Point(467, 277);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(66, 25);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnOK.Location = new Point(540, 277);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(66, 25);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            // 
            // btnClearAllBookmarks
            // 
            this.btnClearAllBookmarks.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.btnClearAllBookmarks.Location = new Point(12, 277);
            this.btnClearAllBookmarks.Name = "btnClearAllBookmarks";
            this.btnClearAllBookmarks.Size = new Size(126, 25);
            this.btnClearAllBookmarks.TabIndex = 5;
            this.btnClearAllBookmarks.Text = "Clear All Bookmarks";
            this.btnClearAllBookmarks.UseVisualStyleBackColor = true;
            this.btnClearAllBookmarks.Click += new EventHandler(this.btnClearAllBookmarks_Click);
            // 
            // frmBookmarks
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(617, 311);
            this.Controls.Add(this.btnClearAllBookmarks);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.listView1);
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmBookmarks";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Folder Bookmarks";
            this.Load += new EventHandler(this.frmBookmarks_Load);
            this.ResumeLayout(false);
        }
    }
}
