/*
 * Hands the chosen zip path and a wildcard over the folder shown in the status label to a batch
 * file next to the executable, once the WinZip command-line tool is found. Both file watchers are
 * paused while the batch runs and blocks the form, then the second grid is refreshed. Dispose
 * releases the form's components.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Resources;
using System.IO;
using System.Management;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Windows.Forms;
using CD_Library;


namespace TurboBrowser
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        private void toolStripMenuItem9_Click(object sender, EventArgs e)
        {
            if (File.Exists(@"C:\Program Files\WinZip\WZZIP.EXE") == false)
            {
                MessageBox.Show(@"Missing C:\Program Files\WinZip\WZZIP.EXE!", "WinZip Command Line Support Add-On Required", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Text after the last backslash becomes the default zip name, e.g. "C:\Data\Logs"
            // gives "Logs".
            string sFolderName = toolStripStatusLabel2.Text.Substring(toolStripStatusLabel2.Text.LastIndexOf(@"\") + 1);

            // A three-character path such as "C:\" is a drive root, so it is refused.
            if (toolStripStatusLabel2.Text.Length == 3)
            {
                MessageBox.Show("Zipping the entire drive is not recommended!", "WARNING!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            saveFileDialog1.Title = "Zip file name?";
            saveFileDialog1.Filter = "Zip (*.zip)|*.zip";
            saveFileDialog1.FileName = sFolderName;
            saveFileDialog1.InitialDirectory = toolStripStatusLabel2.Text;
            saveFileDialog1.RestoreDirectory = true;

            if (saveFileDialog1.ShowDialog() == DialogResult.OK)
            {
                string sBatchFile = Application.StartupPath + @"\zip_all_folders.bat";

                Process cmd = new Process();
                cmd.StartInfo.FileName = sBatchFile;
                // Each argument is quoted so paths with spaces stay whole, e.g. "D:\out.zip"
                // "C:\Data\*.*".
                cmd.StartInfo.Arguments = '"' + saveFileDialog1.FileName + '"' + " " + '"' + toolStripStatusLabel2.Text + @"\*.*" + '"';
                cmd.StartInfo.WindowStyle = ProcessWindowStyle.Normal;
                cmd.EnableRaisingEvents = true;

                try
                {
                    // Watchers stay off while the batch runs so its file changes raise no events;
                    // both exit paths turn them back on.
                    fwatcher1.EnableRaisingEvents = false;
                    fwatcher2.EnableRaisingEvents = false;

                    toolStripStatusLabel.Text = "BUSY: Zipping " + sLowerPaneFolder + "...";
                    Cursor = Cursors.WaitCursor;

                    cmd.Start();
                    // Blocks the UI thread until the batch ends, so PopulateGridView2 sees the
                    // finished zip.
                    cmd.WaitForExit();
                    cmd.Close();

                    fwatcher1.EnableRaisingEvents = true;
                    fwatcher2.EnableRaisingEvents = true;

                    PopulateGridView2();

                    Cursor = Cursors.Default;
                }
                catch (Exception ex)
                {
                    // The caption shows the batch path, and watchers and cursor are restored as on
                    // success.
                    MessageBox.Show(ex.Message, sBatchFile, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    fwatcher1.EnableRaisingEvents = true;
                    fwatcher2.EnableRaisingEvents = true;
                    Cursor = Cursors.Default;
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Components are released only on an explicit Dispose call, not from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
