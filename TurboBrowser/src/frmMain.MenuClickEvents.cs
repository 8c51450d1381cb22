/*
 * Handles the menu, toolbar and key events of a two-pane file browser: the upper pane uses
 * dataGridView1, treeView1 and toolStripStatusLabel1, and the lower pane uses dataGridView2,
 * treeView2 and toolStripStatusLabel2. Each pane's status label holds that pane's current folder,
 * and most handlers read the target folder or drive from it. Option toggles write their new state
 * into hshCFGItems as strings and mirror it in a bool or int field, and sort changes then
 * repopulate the matching grid. Long operations such as replicating, zipping and formatting
 * disable both file watchers, show a wait cursor and BUSY text, and block the UI thread until they
 * finish. Shell tools, control panel applets and batch files beside the executable are started as
 * separate processes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Management;
using System.Diagnostics;
using System.Reflection;
using System.Text.RegularExpressions;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        #region Menu Click Events

        private void toolStripMenuItem65_Click(object sender, EventArgs e)
        {
            // Settings are saved before zipping; toolStripMenuItem66_Click does the same but
            // passes false and then refreshes both panes.
            SaveSettings();
            ZipFiles(toolStripStatusLabel2.Text, dataGridView2, true);
        }

        private void toolStripMenuItem66_Click(object sender, EventArgs e)
        {
            SaveSettings();
            ZipFiles(toolStripStatusLabel2.Text, dataGridView2, false);
            // Unlike toolStripMenuItem65_Click, this adds to an existing zip and refreshes after zipping.
            RefreshBrowser();
        }

        private void toolStripMenuItem67_Click(object sender, EventArgs e) // Change File Icon
        {
            // Builds the full path of the selected upper-pane file by joining the folder in
            // toolStripStatusLabel1 with the File Name cell. A backslash is added only when
            // needed, so "C:\" + "a.exe" gives "C:\a.exe" and "C:\Tools" + "a.exe" gives
            // "C:\Tools\a.exe". When column 2 of the first row is empty, the File Name cell is
            // used as it stands.
            string sFileName = null;
            if (dataGridView1[2, 0].Value == null)
            {
                sFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else if (toolStripStatusLabel1.Text.EndsWith(@"\"))
            {
                sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else
            {
                sFileName = toolStripStatusLabel1.Text + @"\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
            }

            // bCancel is preset to true so that closing the dialog without a change leaves it set.
            // The grid is repopulated only if the dialog cleared it.
            IconExtractorApp.Form1 dlg = new IconExtractorApp.Form1();
            dlg.bRegister = bRegister;
            dlg.sDLLEXEName = sFileName;
            dlg.bCancel = true;
            dlg.ShowDialog();
            if (!dlg.bCancel)
            {
                PopulateGridView1();
            }
        }

        private void toolStripMenuItem68_Click(object sender, EventArgs e) // Change File Icon
        {
            // Lower-pane twin of toolStripMenuItem67_Click: same path building from
            // toolStripStatusLabel2 and dataGridView2, and the same dialog handshake through
            // bCancel.
            string sFileName = null;
            if (dataGridView2[2, 0].Value == null)
            {
                sFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else if (toolStripStatusLabel2.Text.EndsWith(@"\"))
            {
                sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            }
            else
            {
                sFileName = toolStripStatusLabel2.Text + @"\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
            }

            // As in the upper-pane handler, only a dialog that sets bCancel to false triggers
            // PopulateGridView2.
            IconExtractorApp.Form1 dlg = new IconExtractorApp.Form1();
            dlg.bRegister = bRegister;
            dlg.sDLLEXEName = sFileName;
            dlg.bCancel = true;
            dlg.ShowDialog();
            if (!dlg.bCancel)
            {
                PopulateGridView2();
            }
        }

        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            // SHEmptyRecycleBin with a null root path empties the bins of all drives. When the
            // user wants confirmation, only the sound is suppressed so the shell still asks.
            // Otherwise SHERB_NOCONFIRMATION empties them without a prompt.
            if (bRecycleBinDelConfirm)
            {
                SHEmptyRecycleBin(IntPtr.Zero, null, RecycleFlags.SHERB_NOSOUND);
            }
            else
            {
                SHEmptyRecycleBin(IntPtr.Zero, null, RecycleFlags.SHERB_NOCONFIRMATION);
            }
        }

        private void moveDeletedFilesToTheRecycleBinToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Keeps the stored string ("True"/"False") and bUserRecycleBin in step with the menu
            // item's check state.
            hshCFGItems["Move Deleted Files To Recycle Bin"] = moveDeletedFilesToTheRecycleBinToolStripMenuItem.Checked.ToString();
            bUserRecycleBin = moveDeletedFilesToTheRecycleBinToolStripMenuItem.Checked;
        }

        private void toolStripButton2_Click(object sender, EventArgs e)
        {
            // Like MyComputer.bat, the batch file is looked up beside the program.
            LaunchObject(Application.StartupPath + @"\Recyclebin.bat", null, true);
        }

        private void toolStripButton6_Click(object sender, EventArgs e)
        {
            // Runs MyComputer.bat from the program's own folder through LaunchObject.
            LaunchObject(Application.StartupPath + @"\MyComputer.bat", null, true);
        }

        private void toolStripButton7_Click(object sender, EventArgs e)
        {
            // Opens the shell's "find" verb rooted at the active pane's folder. nActivePane equal
            // to 1 selects the upper pane, and any other value selects the lower one.
            ShellLib.ShellExecute se = new ShellLib.ShellExecute();
            se.Verb = "find";
            string sDIRName;
            if (nActivePane == 1)
            {
                sDIRName = toolStripStatusLabel1.Text + @"\";
            }
            else
            {
                sDIRName = toolStripStatusLabel2.Text + @"\";
            }
            se.Path = sDIRName;
            // Passing the form's handle makes this window the owner of any UI the shell shows.
            se.OwnerHandle = this.Handle;
            se.Execute();
        }

        private void displayDeleteConfirmationDialogToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Same mirror pattern as the recycle-bin option; toolStripButton1_Click reads
            // bRecycleBinDelConfirm.
            hshCFGItems["Recycle Bin Delete Confirmation"] = displayDeleteConfirmationDialogToolStripMenuItem.Checked.ToString();
            bRecycleBinDelConfirm = displayDeleteConfirmationDialogToolStripMenuItem.Checked;
        }

        private void toolStripButton8_Click(object sender, EventArgs e)
        {
            // The input is split on single spaces. Only the first token becomes the program and
            // only the second becomes its argument, so "notepad a.txt b.txt" runs notepad with
            // "a.txt". An empty or cancelled input returns at once.
            string sPath = InputBox("Program to run? [Program Argument]", null);
            if (sPath == null || sPath == "") return;
            string[] temp = sPath.Split(' ');

            ProcessStartInfo sInfo = new ProcessStartInfo();
            sInfo.FileName = temp[0];
            // The program starts in the Windows directory taken from the windir environment
            // variable, not in either pane's folder.
            sInfo.WorkingDirectory = System.Environment.GetEnvironmentVariable("windir");
            sInfo.Arguments = temp.Length > 1 ? temp[1] : "";

            Process proc = new Process();
            proc.StartInfo = sInfo;

            proc.Start();
        }

        private void toolStripMenuItem69_Click(object sender, EventArgs e)
        {
            // Menu item 69 copies the upper pane's selection and item 70 the lower pane's.
            CopySelectedFiles1();
        }

        private void toolStripMenuItem70_Click(object sender, EventArgs e)
        {
            CopySelectedFiles2();
        }

        private void formatDriveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The first two characters of the folder give the drive, so "E:\Photos" formats "E:".
            // A label shorter than two characters makes Substring throw.
            FormatDrive(toolStripStatusLabel1.Text.Substring(0, 2));
        }

        private void formatDriveToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            FormatDrive(toolStripStatusLabel2.Text.Substring(0, 2));
        }

        private void FormatDrive(string sDrive)
        {
            // Asks for a volume label, and an empty or cancelled answer aborts before anything
            // runs. The label is also a required argument of the command built below.
            string sVolume = InputBox("Volume label for drive " + sDrive + "?", "");
            if (sVolume == null || sVolume == "") return;
            // Keep command separators and quotes out of the command line
            sVolume = Regex.Replace(sVolume, "[&|<>^\"%]", "");

            this.Cursor = Cursors.WaitCursor;
            // Stopwatch is in System.Diagnostics
            Stopwatch t = new Stopwatch();
            // The stopwatch times the whole format, including the wait for cmd.exe to exit.
            t.Reset();
            t.Start();
            toolStripStatusLabel.Text = "BUSY: Formatting drive " + sDrive + "...";
            Process proc = new Process();
            // The command window is hidden, so the user sees only the BUSY text in the status bar
            // while the UI thread blocks.
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            proc.EnableRaisingEvents = false;
            // y=suppress confirmations, v=label
            string sInput = "/c format " + sDrive + " /q /x /y /v:" + sVolume;
            proc.StartInfo.Arguments = sInput;
            proc.StartInfo.FileName = @"CMD.exe";
            proc.Start();
            // WaitForExit blocks the UI thread until format finishes; only then are both panes
            // refreshed and the cursor restored.
            proc.WaitForExit();
            proc.Close();

            RefreshBrowser();
            this.Cursor = Cursors.Default;
            t.Stop();
            // ElapsedMilliseconds is scaled to seconds, so 2500 ms is shown as "Format operation
            // took 2.5 second(s)".
            toolStripStatusLabel.Text = "Format operation took " + 
                0.001 * t.ElapsedMilliseconds + " second(s)";
        }

        private void desktopIconsSettingToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Process proc = new Process();
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            // Opens the desktop-icon settings page of the Display applet through cmd.exe without
            // waiting for it.
            string sInput = @"/c Control desk.cpl,,@Web";
            proc.StartInfo.Arguments = sInput;
            proc.StartInfo.FileName = @"CMD.exe";
            proc.Start();
            proc.Close();
        }

        private void toolStripButton9_Click(object sender, EventArgs e)
        {
            if (nActivePane == 1)
            {
                // Opens a command shell in the active pane's folder through ShellToDOS.
                ShellToDOS(toolStripStatusLabel1.Text);
            }
            else
            {
                ShellToDOS(toolStripStatusLabel2.Text);
            }
        }

        /// <summary>
        /// Runs sCommand as arguments to a hidden cmd.exe and returns immediately. The string must
        /// begin with a cmd switch such as "/c", which makes cmd exit after the command.
        /// </summary>
        private void ExecuteDOSCommand(string sCommand)
        {
            Process proc = new Process();
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            proc.StartInfo.Arguments = sCommand;
            proc.StartInfo.FileName = @"CMD.exe";
            proc.Start();
            // Close releases this Process object's handle without ending the started process, so
            // the applet keeps running.
            proc.Close();
        }

        private void toolStripMenuItem71_Click(object sender, EventArgs e)
        {
            // Each of the following handlers opens a control panel applet through
            // ExecuteDOSCommand; only the applet name differs.
            string sCommand = @"/c Control printers";
            ExecuteDOSCommand(sCommand);
        }

        private void toolStripMenuItem72_Click(object sender, EventArgs e)
        {
            string sCommand = @"/c control sysdm.cpl";
            ExecuteDOSCommand(sCommand);
        }

        private void toolStripMenuItem73_Click(object sender, EventArgs e)
        {
            string sCommand = @"/c control desk.cpl";
            ExecuteDOSCommand(sCommand);
        }

        private void toolStripMenuItem74_Click(object sender, EventArgs e)
        {
            string sCommand = @"/c control inetcpl.cpl";
            ExecuteDOSCommand(sCommand);
        }

        private void toolStripMenuItem75_Click(object sender, EventArgs e)
        {
            string sCommand = @"/c control main.cpl";
            ExecuteDOSCommand(sCommand);
        }

        private void toolStripMenuItem76_Click(object sender, EventArgs e)
        {
            string sCommand = @"/c control mmsys.cpl";
            ExecuteDOSCommand(sCommand);
        }

        private void toolStripMenuItem77_Click(object sender, EventArgs e)
        {
            string sCommand = @"/c control powercfg.cpl";
            ExecuteDOSCommand(sCommand);
        }

        private void toolStripButton10_Click(object sender, EventArgs e)
        {
            // Restarts the program by starting a new copy and exiting this one.
            Restart();
        }

        private void Restart()
        {
            Process app = new Process();
            // Starts a second copy of the running executable before exiting, so for a moment both
            // instances run at once.
            app.StartInfo.FileName = Application.ExecutablePath;
            app.EnableRaisingEvents = true;
            app.Start();
            // Application.Exit closes this instance's forms and ends its message loop once the
            // handler returns.
            Application.Exit();
        }

        private void toolStripMenuItem78_Click(object sender, EventArgs e)
        {
            // Items 78 and 79 just repopulate the upper and lower grid.
            PopulateGridView1();
        }

        private void toolStripMenuItem79_Click(object sender, EventArgs e)
        {
            PopulateGridView2();
        }

        private void toolStripMenuItem80_Click(object sender, EventArgs e)
        {
            // A folder ending in a backslash is a drive root such as "C:\", which has no parent to
            // put the copy in, so replication stops with a warning.
            if (toolStripStatusLabel1.Text.EndsWith(@"\"))
            {
                MessageBox.Show("Replicating an entire drive is not recommended!",
                    "UPPER FOLDER REPLICATION", 
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // Both watchers are disabled so that the many files created by the copy do not raise
            // change events during the operation.
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;
            this.Cursor = Cursors.WaitCursor;
            this.Text = "BUSY: Replicating " + toolStripStatusLabel1.Text + "...";
            // DoEvents lets the new title and cursor paint before the long size scan and copy
            // block the UI thread.
            Application.DoEvents();

            // DirectoryInfo (in this case dir1) is in System.IO
            DirectoryInfo dir1 = new DirectoryInfo(toolStripStatusLabel1.Text);
            // Scans the whole tree to get its size for the status bar, and nNumFiles is then used
            // as the progress bar maximum. With the "#,###" format 12345 shows as "12,345", while
            // 0 shows as an empty string.
            sFolderSize = sGetFileSize(lCalculateDirectorySize(dir1, true));
            toolStripStatusLabel.Text = string.Format("{0} [{1} file(s) in {2} folder(s)]", sFolderSize,
                nNumFiles.ToString("#,###"), nNumFolders.ToString("#,###"));
            Application.DoEvents();
            
            // Splits the folder at its last backslash and names the copy after it, so
            // "D:\Work\Proj" is copied to "D:\Work\Copy of Proj".
            string sSourceFolder = toolStripStatusLabel1.Text.Substring(toolStripStatusLabel1.Text.LastIndexOf(@"\") + 1);
            string sParentFolder = toolStripStatusLabel1.Text.Substring(0, toolStripStatusLabel1.Text.LastIndexOf(@"\"));
            string sDESFolder = sParentFolder + @"\Copy of " + sSourceFolder;

            try
            {
                toolStripProgressBar2.Visible = true;
                toolStripProgressBar2.Maximum = nNumFiles;
                // Copies the folder to the "Copy of" path, saves settings and refreshes both
                // panes. Any exception from these calls lands in the catch below.
                CopyDirectory(toolStripStatusLabel1.Text, sDESFolder, true, true);
                SaveSettings();
                RefreshBrowser();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "REPLICATING UPPER FOLDER ERROR", 
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                // Both watchers are turned back on after a failed copy.
                fwatcher1.EnableRaisingEvents = true;
                fwatcher2.EnableRaisingEvents = true;
            }
            // Title and cursor are restored whether the copy succeeded or failed.
            this.Text = sProgramName;
            this.Cursor = Cursors.Default;

        }

        private void toolStripMenuItem81_Click(object sender, EventArgs e)
        {
            // Lower-pane twin of toolStripMenuItem80_Click, with the same drive-root guard,
            // watcher handling, size scan, "Copy of" naming and error path.
            if (toolStripStatusLabel2.Text.EndsWith(@"\"))
            {
                MessageBox.Show("Replicating an entire drive is not recommended!",
                    "LOWER FOLDER REPLICATION",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            fwatcher1.EnableRaisingEvents = false;
            fwatcher2.EnableRaisingEvents = false;
            this.Cursor = Cursors.WaitCursor;
            this.Text = "BUSY: Replicating " + toolStripStatusLabel2.Text + "...";
            Application.DoEvents();

            // DirectoryInfo (in this case dir2) is in System.IO
            DirectoryInfo dir2 = new DirectoryInfo(toolStripStatusLabel2.Text);
            sFolderSize = sGetFileSize(lCalculateDirectorySize(dir2, true));
            toolStripStatusLabel.Text = string.Format("{0} [{1} file(s) in {2} folder(s)]", sFolderSize,
                nNumFiles.ToString("#,###"), nNumFolders.ToString("#,###"));
            Application.DoEvents();

            // Same split as the upper pane: the copy lands next to the source under "Copy of" plus
            // the source folder's name.
            string sSourceFolder = toolStripStatusLabel2.Text.Substring(toolStripStatusLabel2.Text.LastIndexOf(@"\") + 1);
            string sParentFolder = toolStripStatusLabel2.Text.Substring(0, toolStripStatusLabel2.Text.LastIndexOf(@"\"));
            string sDESFolder = sParentFolder + @"\Copy of " + sSourceFolder;
            try
            {
                toolStripProgressBar2.Visible = true;
                toolStripProgressBar2.Maximum = nNumFiles;
                CopyDirectory(toolStripStatusLabel2.Text, sDESFolder, true, true);
                SaveSettings();
                RefreshBrowser();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "REPLICATING LOWER FOLDER ERROR",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                // As in the upper-pane handler, both watchers are turned back on after a failed
                // copy.
                fwatcher1.EnableRaisingEvents = true;
                fwatcher2.EnableRaisingEvents = true;
            }
            this.Text = sProgramName;
            this.Cursor = Cursors.Default;
        }

        private void ejectDriveToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // The two-character drive prefix of the pane's folder, such as "E:", is passed to the
            // MCI door command.
            Eject(toolStripStatusLabel1.Text.Substring(0, 2));
        }

        private void closeDriveToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Close with a string argument is the static overload below, not Form.Close(), so this
            // sends a door-close command to the drive.
            Close(toolStripStatusLabel1.Text.Substring(0, 2));
        }

        private void ejectDriveToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            Eject(toolStripStatusLabel2.Text.Substring(0, 2));
        }

        private void closeDriveToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            Close(toolStripStatusLabel2.Text.Substring(0, 2));
        }

        /// <summary>
        /// Sends the MCI command string "set cdaudio!E: door open" for the given drive. The empty
        /// return buffer has length 0 and no callback handle is passed.
        /// </summary>
        public static void Eject(string driveLetter)
        {
            string returnString = "";
            mciSendStringA("set cdaudio!" + driveLetter + " door open", returnString, 0, 0);
        }

        /// <summary>
        /// Overloads Form.Close() by taking a drive letter; it sends the matching "door closed" MCI
        /// command and leaves the form open.
        /// </summary>
        public static void Close(string driveLetter)
        {
            string returnString = "";
            mciSendStringA("set cdaudio!" + driveLetter + " door closed", returnString, 0, 0);
        }

        
        #endregion
        #region SortBy UPPER

        private void noSortingToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // nSortType1 is reset to 0 first, so unchecking "No sorting" falls back to sort type
            // 0. Only a checked item gives -1 and unchecks the four other sort items.
            nSortType1 = 0;
            if (noSortingToolStripMenuItem1.Checked)
            {
                nSortType1 = -1;
                nameToolStripMenuItem1.Checked = false; sizeToolStripMenuItem1.Checked = false;
                dateToolStripMenuItem1.Checked = false; typeToolStripMenuItem1.Checked = false;
            }
            // The method is saved and the grid repopulated even when the click left no item
            // checked.
            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void nameToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Sort methods are 0 Name, 1 Size, 2 Date, 3 Type and -1 none. Checking one unchecks
            // the others; unchecking one keeps the previous nSortType1 but still saves and
            // repopulates.
            if (nameToolStripMenuItem1.Checked)
            {
                nSortType1 = 0; // 0=Name
                noSortingToolStripMenuItem1.Checked = false; sizeToolStripMenuItem1.Checked = false;
                dateToolStripMenuItem1.Checked = false; typeToolStripMenuItem1.Checked = false;
            }
            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void sizeToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Same exclusive-check pattern as the name handler, with code 1.
            if (sizeToolStripMenuItem1.Checked)
            {
                nSortType1 = 1; // 1=Size
                noSortingToolStripMenuItem1.Checked = false; nameToolStripMenuItem1.Checked = false;
                dateToolStripMenuItem1.Checked = false; typeToolStripMenuItem1.Checked = false;
            }
            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void dateToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Same exclusive-check pattern as the name handler, with code 2.
            if (dateToolStripMenuItem1.Checked)
            {
                nSortType1 = 2; // 2=Date
                noSortingToolStripMenuItem1.Checked = false; nameToolStripMenuItem1.Checked = false;
                sizeToolStripMenuItem1.Checked = false; typeToolStripMenuItem1.Checked = false;
            }
            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void typeToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Same exclusive-check pattern as the name handler, with code 3.
            if (typeToolStripMenuItem1.Checked)
            {
                nSortType1 = 3; // 3=Type
                noSortingToolStripMenuItem1.Checked = false; nameToolStripMenuItem1.Checked = false;
                sizeToolStripMenuItem1.Checked = false; dateToolStripMenuItem1.Checked = false;
            }
            hshCFGItems["Upper Folder Sort Method"] = nSortType1.ToString();
            PopulateGridView1();
        }

        private void ascendingToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Keeps the two order items opposite each other. The stored order is "1" whatever
            // state the click left.
            descendingToolStripMenuItem1.Checked = !ascendingToolStripMenuItem1.Checked;
            hshCFGItems["Upper Folder Sort Order"] = "1";
            // nSortOrder is the same field the lower-pane order handlers set, while the saved keys
            // differ between panes.
            nSortOrder = 1;
            PopulateGridView1();
        }

        private void descendingToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Mirror of the ascending handler: stores "2" and unchecks ascending when descending
            // is checked.
            ascendingToolStripMenuItem1.Checked = !descendingToolStripMenuItem1.Checked;
            hshCFGItems["Upper Folder Sort Order"] = "2";
            nSortOrder = 2;
            PopulateGridView1();
        }

       #endregion
       #region SortBy Lower
 
        private void noSortingToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Same fallback as the upper pane: unchecking "No sorting" leaves nSortType2 at 0, and
            // checking it sets -1 and clears the other items.
            nSortType2 = 0; // 0=Name
            if (noSortingToolStripMenuItem2.Checked)
            {
                nSortType2 = -1;
                nameToolStripMenuItem2.Checked = false; sizeToolStripMenuItem2.Checked = false;
                dateToolStripMenuItem2.Checked = false; typeToolStripMenuItem2.Checked = false;
            }
            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();
        }

        private void nameToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Lower-pane copy of the exclusive-check pattern. The value is saved under "Lower
            // Folder Sort Method" and the lower grid is repopulated.
            if (nameToolStripMenuItem2.Checked)
            {
                nSortType2 = 0; // 0=Name
                noSortingToolStripMenuItem2.Checked = false; sizeToolStripMenuItem2.Checked = false;
                dateToolStripMenuItem2.Checked = false; typeToolStripMenuItem2.Checked = false;
            }
            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();
        }

        private void sizeToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Same exclusive-check pattern as the name handler, with code 1.
            if (sizeToolStripMenuItem2.Checked)
            {
                nSortType2 = 1; // 1=Size
                noSortingToolStripMenuItem2.Checked = false; nameToolStripMenuItem2.Checked = false;
                dateToolStripMenuItem2.Checked = false; typeToolStripMenuItem2.Checked = false;
            }
            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();
        }

        private void dateToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Same exclusive-check pattern as the name handler, with code 2.
            if (dateToolStripMenuItem2.Checked)
            {
                nSortType2 = 2; // 2=Date
                noSortingToolStripMenuItem2.Checked = false; nameToolStripMenuItem2.Checked = false;
                sizeToolStripMenuItem2.Checked = false; typeToolStripMenuItem2.Checked = false;
            }
            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();
        }

        private void typeToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Same exclusive-check pattern as the name handler, with code 3.
            if (typeToolStripMenuItem2.Checked)
            {
                nSortType2 = 3; // 3=Type
                noSortingToolStripMenuItem2.Checked = false; nameToolStripMenuItem2.Checked = false;
                sizeToolStripMenuItem2.Checked = false; dateToolStripMenuItem2.Checked = false;
            }
            hshCFGItems["Lower Folder Sort Method"] = nSortType2.ToString();
            PopulateGridView2();
        }

        private void ascendingToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Keeps the two lower order items opposite and stores "1" in the lower order key.
            descendingToolStripMenuItem2.Checked = !ascendingToolStripMenuItem2.Checked;
            hshCFGItems["Lower Folder Sort Order"] = "1";
            nSortOrder = 1;
            PopulateGridView2();
        }

        private void descendingToolStripMenuItem2_Click(object sender, EventArgs e)
        {
            // Stores "2" in the lower order key and sets the shared nSortOrder field to 2.
            ascendingToolStripMenuItem2.Checked = !descendingToolStripMenuItem2.Checked;
            hshCFGItems["Lower Folder Sort Order"] = "2";
            nSortOrder = 2;
            PopulateGridView2();
        }
        #endregion

        private void EjectDrive_Click(object sender, EventArgs e)
        {
            // While no drive is stored under this key, the user is told to choose one from the
            // Options menu. The stored value is what driveToEjectToolStripMenuItem_Click saved.
            if (hshCFGItems["Optical Drive To Eject"] == null)
            {
                MessageBox.Show(
                    "Please first select the default optical drive to eject then click the"+
                     " Set Default Optical Drive To Eject & Close under the Options menu.",
                     "Set Default Optical Drive To Eject", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                Eject(hshCFGItems["Optical Drive To Eject"].ToString());
            }
        }

        private void CloseDrive_Click(object sender, EventArgs e)
        {
            // Shares the "Optical Drive To Eject" key with the eject button, so both buttons act
            // on the same drive.
            if (hshCFGItems["Optical Drive To Eject"] == null)
            {
                MessageBox.Show(
                    "Please first select the default optical drive to close then click the" +
                    " Set Default Optical Drive To Eject & Close under the Options menu.",
                    "Set Default Optical Drive To Eject", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                Close(hshCFGItems["Optical Drive To Eject"].ToString());
            }
        }

        private void dataGridView1_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Any grid data error is swallowed, bQuit is set and the whole application exits.
            e.ThrowException = false;
            bQuit = true;
            Application.Exit();
        }

        private void dataGridView2_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            e.ThrowException = false;
            bQuit = true;
            Application.Exit();
        }

        private void dataGridView1_KeyDown(object sender, KeyEventArgs e)
        {
            // Delete removes the selected upper files. Pressing Shift sets bShift, a flag shared
            // by both grids and both trees.
            if (e.KeyCode == Keys.Delete)
            {
                DeleteSelecteFiles1();
            }
            if (e.KeyCode == Keys.ShiftKey)
            {
                bShift = true;
            }
        }

        private void dataGridView1_KeyUp(object sender, KeyEventArgs e)
        {
            // Any key release clears bShift, not only Shift, so releasing another key while Shift
            // is held also clears it.
            bShift = false;
        }

        private void dataGridView2_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                // Delete removes the selected lower-pane files; Shift tracking matches the upper
                // grid.
                DeleteSelecteFiles2();
            }
            if (e.KeyCode == Keys.ShiftKey)
            {
                bShift = true;
            }
        }

        private void dataGridView2_KeyUp(object sender, KeyEventArgs e)
        {
            bShift = false;
        }

        private void treeView1_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                // In a tree, Delete removes the selected upper folder rather than files.
                DeleteUpperFolder();
            }
            if (e.KeyCode == Keys.ShiftKey)
            {
                bShift = true;
            }
        }

        private void treeView1_KeyUp(object sender, KeyEventArgs e)
        {
            bShift = false;
        }

        private void treeView2_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                // In the lower tree, Delete removes the selected lower folder.
                DeleteLowerFolder();
            }
            if (e.KeyCode == Keys.ShiftKey)
            {
                bShift = true;
            }
        }

        private void treeView2_KeyUp(object sender, KeyEventArgs e)
        {
            bShift = false;
        }

        private void allowFolderDragDropToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Stores and mirrors the drag-drop option, then restarts at once so the new instance
            // starts with it.
            hshCFGItems["Enable Folder Drag Drop"] = allowFolderDragDropToolStripMenuItem.Checked.ToString();
            bEnableFolderDragDrop = allowFolderDragDropToolStripMenuItem.Checked;
            Restart();
        }

        private void toolStripButton11_Click(object sender, EventArgs e)
        {
            // Opens the icon dialog with no target file, and its result is not checked.
            IconExtractorApp.Form1 dlg = new IconExtractorApp.Form1();
            dlg.bRegister = bRegister;
            dlg.bCancel = true;
            dlg.ShowDialog();
        }

        private void driveToEjectToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // A cancelled dialog leaves the stored drive unchanged.
            frmOpticalDrives driveDlg = new frmOpticalDrives();
            driveDlg.ShowDialog();

            if (driveDlg.bCancel)
            {
                return;
            }

            // Stores the chosen drive and shows it in the eject and close tooltips, such as "Eject
            // drive E:".
            hshCFGItems["Optical Drive To Eject"] = driveDlg.sMappedDrive;
            EjectDrive.ToolTipText = "Eject drive " + hshCFGItems["Optical Drive To Eject"];
            CloseDrive.ToolTipText = "Close drive " + hshCFGItems["Optical Drive To Eject"];
        }

        private void toolStripButton12_Click(object sender, EventArgs e)
        {
            // Bookmarks live in Bookmarks\bookmark.txt beside the program, one line per entry in
            // the form "index|upper folder|lower folder". The list is rebuilt from that file on
            // each click.
            string sBookMarkCfgFile = Application.StartupPath + @"\Bookmarks\bookmark.txt";
            string sMsg = "";
            int n = 0;
            arlBokmarks.Clear();

            // Populate bookmarks array
            if (File.Exists(sBookMarkCfgFile))
            {
                using (TextReader txtrdr = new StreamReader(sBookMarkCfgFile))
                {
                    string sStr = null;
                    string[] arr = null;
                    while ((sStr = txtrdr.ReadLine()) != null)
                    {
                        arr = sStr.Split('|');
                        // Fields 1 and 2 are kept and the index is dropped, so the line
                        // "0|C:\A|D:\B" becomes "C:\A|D:\B". This lets Contains compare entries
                        // without their index.
                        arlBokmarks.Add(arr[1] + "|" + arr[2]);
                        n++;
                    }
                    txtrdr.Close();
                }
            }
            // Add new entry to bookmarks list
            sMsg = string.Format("{0}|{1}", toolStripStatusLabel1.Text, toolStripStatusLabel2.Text);
            // A pair of folders that is already bookmarked only updates the status text.
            if (!arlBokmarks.Contains(sMsg))
            {
                arlBokmarks.Add(sMsg);
                n = 0;
                // Save arryBookmarks to file
                using (FileStream fs = new FileStream(sBookMarkCfgFile, FileMode.Create))
                {
                    StreamWriter m_streamWriter = new StreamWriter(fs);
                    foreach (string item in arlBokmarks)
                    {
                        m_streamWriter.WriteLine(n.ToString() + "|" + item);
                        n++;
                    }
                    m_streamWriter.Flush(); m_streamWriter.Close(); fs.Close();
                }
                // Save CFG file for this bookmark
                string sSaveCFGFileName = sCFGFileName;
                string sSaveNodes1FileName = sNodes1FileName;
                string sSaveNodes2FileName = sNodes2FileName;
                // After the write loop n equals the entry count, so n-- gives the new entry's
                // index. With three existing lines the new one is 3, and its settings go to
                // TurboBrowser.3, Nodes1.3 and Nodes2.3.
                n--;
                sCFGFileName = Application.StartupPath + @"\Bookmarks\TurboBrowser." + n.ToString();
                sNodes1FileName = Application.StartupPath + @"\Bookmarks\Nodes1." + n.ToString();
                sNodes2FileName = Application.StartupPath + @"\Bookmarks\Nodes2." + n.ToString();
                // SaveSettings writes to whatever names the three fields hold, so they are pointed
                // at the bookmark files for this call and restored right after.
                SaveSettings();
                sCFGFileName = sSaveCFGFileName;
                sNodes1FileName = sSaveNodes1FileName;
                sNodes2FileName = sSaveNodes2FileName;
                toolStripStatusLabel.Text = "These folders have been bookmarked.";
            }
            else
            {
                toolStripStatusLabel.Text = "These folders have already been bookmarked!";
            }
        }

        private void toolStripButton13_Click(object sender, EventArgs e)
        {
            frmBookmarks dlg = new frmBookmarks();
            dlg.ShowDialog();
            // Going to a bookmark started a new instance and set bQuit. The dialog's Application.Exit ran inside
            // its modal loop: under Mono that closes the main form but leaves the main loop waiting, so this
            // instance ends here.
            if (bQuit) Environment.Exit(0);
        }

        // ProcessDirectory1 collects the files in dir that match sFileSpec, sorted by size
        private void ProcessDirectory1(DirectoryInfo dir, string sFileSpec)
        {
            // Process the list of files found in the directory. 
            FileSystemInfo[] fileEntries = dir.GetFileSystemInfos(sFileSpec);
            // The array is sized to every entry, directories included, so slots for directories
            // stay null at the end. nNumFiles1 must be zero before the call, because ProcessFile1
            // writes at that index.
            fileEntries1 = new string[fileEntries.Length];
            Array.Sort(fileEntries, sizeComparer); // Sort by size
            foreach (FileSystemInfo fsi in fileEntries)
            {
                if (!(fsi is DirectoryInfo))
                {
                    ProcessFile1(fsi as FileInfo); 
                }
            }
        }

        /// <summary>
        /// Lower-pane copy of ProcessDirectory1: fills fileEntries2 in size order and counts into
        /// nNumFiles2.
        /// </summary>
        private void ProcessDirectory2(DirectoryInfo dir, string sFileSpec)
        {
            // Process the list of files found in the directory. 
            FileSystemInfo[] fileEntries = dir.GetFileSystemInfos(sFileSpec);
            fileEntries2 = new string[fileEntries.Length];
            Array.Sort(fileEntries, sizeComparer);// Sort by size
            foreach (FileSystemInfo fsi in fileEntries)
            {
                if (!(fsi is DirectoryInfo))
                {
                    ProcessFile2(fsi as FileInfo);
                }
            }
        }

        private void ProcessFile1(FileInfo f) 
        {
            // Appends the full path at the next free slot and advances the counter, which
            // afterwards holds the number of files stored.
            fileEntries1[nNumFiles1] = f.FullName;
            nNumFiles1++;
        }

        private void ProcessFile2(FileInfo f) 
        {
            // Same as ProcessFile1 for the lower pane's array and counter.
            fileEntries2[nNumFiles2] = f.FullName;
            nNumFiles2++;
        }

        private void showElapsedTimeAfterCopyingFilesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Stores the elapsed-time option and mirrors it in bShowElapsedTime.
            hshCFGItems["Show Elapsed Time Afer Copying"] = showElapsedTimeAfterCopyingFilesToolStripMenuItem.Checked.ToString();
            bShowElapsedTime = showElapsedTimeAfterCopyingFilesToolStripMenuItem.Checked;
        }

        private void toolStripStatusLabel_Click(object sender, EventArgs e)
        {
            // Sets bCancel, which the running fill or copy reads.
            bCancel = true;
        }

        private void toolStripMenuItem8_Click(object sender, EventArgs e)  // Zip upper pane
        {
            // Check for WinZip Command Line Support for WinZip 10.0 SR-1
            // Add-On requirements;
            // http://support.winzip.com/WINZIPCOMMAND/
            if (!File.Exists(@"C:\Program Files\WinZip\WZZIP.EXE"))
            {
                // Zipping needs the command-line tool at this fixed path; without it the user is
                // warned and nothing runs.
                MessageBox.Show(@"Missing C:\Program Files\WinZip\WZZIP.EXE!", 
                    "WinZip Command Line Support Add-On Required",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // The last path segment becomes the default zip name, so "C:\Docs\Letters" suggests
            // "Letters".
            string sFileName = toolStripStatusLabel1.Text.Substring(toolStripStatusLabel1.Text.LastIndexOf(@"\") + 1);

            // A three-character folder such as "C:\" is a drive root, which is refused.
            if (toolStripStatusLabel1.Text.Length == 3)
            {
                MessageBox.Show("Zipping the entire drive is not recommended!", "WARNING!",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            saveFileDialog1.Title = "Zip file name?"; 
            saveFileDialog1.Filter = "Zip (*.zip)|*.zip";
            saveFileDialog1.FileName = sFileName;
            // The save dialog opens in the folder being zipped, and RestoreDirectory puts the
            // process's current directory back afterwards.
            saveFileDialog1.InitialDirectory = toolStripStatusLabel1.Text;
            saveFileDialog1.RestoreDirectory = true;
            if (saveFileDialog1.ShowDialog() == DialogResult.OK)
            {
                // zip_all_folders.bat beside the program does the zipping. Both arguments are
                // quoted so that paths with spaces stay single arguments.
                string sBatchFile = Application.StartupPath + @"\zip_all_folders.bat";
                Process proc = new Process();
                proc.StartInfo.FileName = sBatchFile;
                // ArgumentCount=2 [0=bath file name (never shown), 1=zip file name, 2=folder(s) to zip]
                // E.g. zip_all_folders C:\U.Kit.2008.v5.zip C:\U.Kit.2008.v5\*.*
                proc.StartInfo.Arguments = '\"' + saveFileDialog1.FileName + '\"' + " " + 
                    '\"' + toolStripStatusLabel1.Text + @"\*.*" + '\"';
                proc.StartInfo.WindowStyle = ProcessWindowStyle.Normal;
                proc.EnableRaisingEvents = true;
                try
                {
                    // Watchers are off while the archive is written, so its creation does not
                    // raise change events during the zip.
                    fwatcher1.EnableRaisingEvents = false;
                    fwatcher2.EnableRaisingEvents = false;
                    toolStripStatusLabel.Text = "BUSY: Zipping " + sUpperPaneFolder + "...";
                    this.Cursor = Cursors.WaitCursor;
                    proc.Start();
                    // Blocks until the batch file exits, after which the watchers are turned back
                    // on and the upper grid shows the new zip.
                    proc.WaitForExit();
                    proc.Close();
                    fwatcher1.EnableRaisingEvents = true;
                    fwatcher2.EnableRaisingEvents = true;
                    PopulateGridView1();
                    this.Cursor = Cursors.Default;
                }
                catch (Exception ex)
                {
                    // The error box is titled with the batch file's path. Watchers and cursor are
                    // restored here too, so a failed start does not leave them off.
                    MessageBox.Show(ex.Message, sBatchFile, 
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    fwatcher1.EnableRaisingEvents = true;
                    fwatcher2.EnableRaisingEvents = true;
                    this.Cursor = Cursors.Default;
                }
            }
        }
    }
}
