/*
 * Loads the lower file grid from the folder shown in the lower status label, serves both
 * virtual-mode grids their cell values, handles column-header sorting, saves settings and tree
 * state on close, and reacts to clicks, expansion and collapse in both tree views. A tree click
 * writes its folder path into a status label and the matching folder field, then asks for a grid
 * fill; PopulateGridView2 sorts the paths into fileEntries2, turns them into Files2 entries and
 * sets RowCount, after which dataGridView2_CellValueNeeded reads Files2 row by row. Fills share
 * the flags bRecursiveCall, bCancel and bQuit with the progress-bar and exit handlers. Clicks,
 * expands and collapses call RecordNodes1 or RecordNodes2, which split the path with
 * sParseFolders1 or sParseFolders2 and store the node index for that depth in arNodes1 or
 * arNodes2. SaveSettings writes those arrays and the config table when the form closes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Diagnostics;
using System.Runtime.InteropServices; // for DLLImport
using System.IO;
using System.Security;
using System.Security.Principal;
using System.Management;
using Microsoft.VisualBasic;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        // GRID 2 BUILD AND LOAD
        private void PopulateGridView2()
        {
            // bRecursiveCall is set inside the queued body while a fill runs and is cleared when
            // the fill ends or is canceled. A request made while it is set is dropped, not queued.
            if (bRecursiveCall)
            {
                return;
            }

            // BeginInvoke posts the body to the form's message queue, so this method returns at
            // once and the fill runs later on the UI thread.
            this.BeginInvoke( (MethodInvoker) (() =>
            {
                // A fill queued before a restart does not run in the instance that is ending.
                if (bQuit) return;

                // Method 1 makes ProcessDirectory2 sort while it collects; 0, 2 and 3 enumerate
                // first and sort in the switch further down.
                nSortType2 = Convert.ToInt32(hshCFGItems["Lower Folder Sort Method"]);

                bRecursiveCall = true;
                // ProcessDirectory2 counts found paths into nNumFiles2, and the array is trimmed
                // to that count afterward, so the count must start from zero for each fill.
                nNumFiles2 = 0;

                try
                {
                    // sLowerPaneFolder is used as the enumeration root right after this call.
                    GetDesktopLowerFolder();

                    if (nSortType2 == 1)
                    {
                        // nSortOrder is 1 for ascending and 2 for descending. The header-click
                        // handlers also write this shared field.
                        nSortOrder = (ascendingToolStripMenuItem2.Checked) ? 1 : 2;

                        ProcessDirectory2(new DirectoryInfo(sLowerPaneFolder), hshCFGItems["File Spec 2"].ToString());
                        // Array.Resize trims fileEntries2 to the nNumFiles2 paths
                        // ProcessDirectory2 counted, so Length equals the number of paths found.
                        Array.Resize(ref fileEntries2, nNumFiles2);
                    }
                    else
                    {
                        // Directory.GetFiles returns full paths matching the pattern in this
                        // folder only, not its subfolders.
                        fileEntries2 = Directory.GetFiles(sLowerPaneFolder, hshCFGItems["File Spec 2"].ToString());
                    }

                }
                catch (Exception e)
                {
                    // "The device is not ready"
                    // "The network name cannot be found"
                    if (!e.Message.ToLower().StartsWith("the device is not ready"))
                    {
                        // A three-character folder is a drive root such as "Z:\". If its network
                        // name is gone, the user is warned before that drive is disconnected.
                        if (sLowerPaneFolder.Length == 3
                            && e.Message.StartsWith("The network name cannot be found"))
                        {
                            MessageBox.Show(e.Message + "\r\r" + sLowerPaneFolder
                               + " will be disconnected.", "WARNING!",
                               MessageBoxButtons.OK, MessageBoxIcon.Warning);

                            DisconnectMappedDrive(sLowerPaneFolder);
                        }
						else
						{
						    // The comparison above is case-insensitive, so "device is not ready"
						    // errors skip every branch in this block and the fill continues with
						    // whatever fileEntries2 holds.
						    MessageBox.Show(e.Message, "ERROR!",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }


                        // The first two characters of the lower label are the drive, e.g. "Z:"
                        // from "Z:\Data".
                        if (e.Message.StartsWith("The network path was not found."))
                        {
                            DisconnectMappedDrive(toolStripStatusLabel2.Text.Substring(0, 2));
                        }


                        // Any other enumeration error ends the program. bQuit makes fills that are
                        // already queued and later cell requests exit early.
                        bQuit = true;
                        Application.Exit();
                        return;
                    }
                }

                this.Cursor = Cursors.WaitCursor;
                // The rows are cleared before the cancel check, so a canceled fill leaves the grid
                // empty.
                dataGridView2.Rows.Clear();

                // bCancel is set by clicking the progress bar. Both flags are cleared here so that
                // the next fill can run.
                if (bCancel)
                {
                    bCancel = bRecursiveCall = false;
                    this.Cursor = Cursors.Default;
                    return;
                }

                // The stopwatch times the rest of the fill for the two status messages at the end.
                Stopwatch sw = new Stopwatch();
                sw.Reset();
                sw.Start();
                // An empty lower label means no folder is chosen. The fill stops and the grid
                // stays empty.
                if (toolStripStatusLabel2.Text == null
                    || toolStripStatusLabel2.Text == "")
                {
                    this.Cursor = Cursors.Default;
                    bRecursiveCall = false;
                    return;
                }

                // From here on the label text is the folder, and GetDesktopLowerFolder and the
                // sort method are refreshed to match it.
                sLowerPaneFolder = toolStripStatusLabel2.Text;
                GetDesktopLowerFolder();
                nSortType2 = Convert.ToInt32(hshCFGItems["Lower Folder Sort Method"]);
                // If the folder does not exist, the block is skipped and only the short status at
                // the bottom is updated, leaving the grid cleared.
                if (Directory.Exists(sLowerPaneFolder))
                {
                    toolStripProgressBar2.Visible = true;
                    toolStripStatusLabel.Text = "BUSY: Getting directory info for " + sLowerPaneFolder + "...";
                    // DoEvents lets the status text paint. It also lets queued clicks run, such as
                    // the progress-bar click that sets bCancel.
                    Application.DoEvents();

                    // fileEntries2 holds path strings, and FileComparer orders them: 0 by name, 2
                    // by last write time, 3 by type. The ascending menu check picks which comparer
                    // each case uses. Any other value keeps the enumeration order.
                    switch (nSortType2)
                    {
                        case 0:
                            if (ascendingToolStripMenuItem2.Checked)
                            {
                                IComparer myFileCompare = new FileComparer(FileComparer.CompareBy.aName);
                                Array.Sort(fileEntries2, myFileCompare);
                            }
                            else
                            {
                                IComparer myFileCompare = new FileComparer(FileComparer.CompareBy.dName);
                                Array.Sort(fileEntries2, myFileCompare);
                            }
                            break;
                        case 1:     // sorted in ProcessDirectory2
                            break;
                        case 2:
                            if (ascendingToolStripMenuItem2.Checked)
                            {
                                IComparer myFileCompare = new FileComparer(FileComparer.CompareBy.aLastWriteTime);
                                Array.Sort(fileEntries2, myFileCompare);
                            }
                            else
                            {
                                IComparer myFileCompare = new FileComparer(FileComparer.CompareBy.dLastWriteTime);
                                Array.Sort(fileEntries2, myFileCompare);
                            }
                            break;
                        case 3:
                            if (ascendingToolStripMenuItem2.Checked)
                            {
                                IComparer myFileCompare = new FileComparer(FileComparer.CompareBy.aType);
                                Array.Sort(fileEntries2, myFileCompare);
                            }
                            else
                            {
                                IComparer myFileCompare = new FileComparer(FileComparer.CompareBy.dType);
                                Array.Sort(fileEntries2, myFileCompare);
                            }
                            break;
                    }

                    // PROPERTIES OF G2C
                    if (bCreateG2COnce)
                    {
                        // In virtual mode the grid stores no cell values; it raises
                        // CellValueNeeded for each cell it shows, and that handler answers from
                        // Files2.
                        dataGridView2.VirtualMode = true;
                        dataGridView2.AllowUserToAddRows = false;
                        dataGridView2.AllowUserToResizeColumns = true;
                        dataGridView2.RowHeadersVisible = false;

                        dataGridView2.CellValueNeeded
                                 += new System.Windows.Forms.DataGridViewCellValueEventHandler(dataGridView2_CellValueNeeded);
                        dataGridView2.CellClick
                                 += new System.Windows.Forms.DataGridViewCellEventHandler(dataGridView2_CellClicked);
                        dataGridView2.ColumnHeaderMouseClick
                                 += new System.Windows.Forms.DataGridViewCellMouseEventHandler(dataGridView2_ColumnHeaderMouseClick);

                        // Create image column 
                        DataGridViewImageColumn imgColumn = new DataGridViewImageColumn();
                        // The image column gets no Name, so the empty-string case in
                        // CellValueNeeded serves it the icon.
                        dataGridView2.Columns.Add(imgColumn);

                        // Create text columns for the file details.
                        DataGridViewTextBoxColumn col1 = new DataGridViewTextBoxColumn();
                        col1.HeaderText = "File Name";
                        col1.Name = "File Name";
                        DataGridViewTextBoxColumn col2 = new DataGridViewTextBoxColumn();
                        col2.HeaderText = "Size";
                        col2.Name = "Size";
                        DataGridViewTextBoxColumn col3 = new DataGridViewTextBoxColumn();
                        col3.HeaderText = "Last Modified";
                        col3.Name = "Last Modified";
                        DataGridViewTextBoxColumn col4 = new DataGridViewTextBoxColumn();
                        col4.HeaderText = "Type";
                        col4.Name = "Type";

                        // The column order fixes the indices used elsewhere: 0 is the icon, and 1
                        // to 4 are name, size, date and type. The header-click switch depends on
                        // these indices.
                        dataGridView2.Columns.Add(col1);
                        dataGridView2.Columns.Add(col2);
                        dataGridView2.Columns.Add(col3);
                        dataGridView2.Columns.Add(col4);

                        // Set user column widths
                        dataGridView2.Columns[0].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 1 width"]);
                        // Config keys numbered 1 to 5 map to column indices 0 to 4. SaveSettings
                        // writes the same keys back, so the widths carry over to the next run.
                        dataGridView2.Columns[1].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 2 width"]);
                        dataGridView2.Columns[2].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 3 width"]);
                        dataGridView2.Columns[3].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 4 width"]);
                        dataGridView2.Columns[4].Width = Convert.ToInt16(hshCFGItems["Lower Pane Column 5 width"]);


                        // Cleared so that later fills reuse the grid as already built.
                        bCreateG2COnce = false;
                    }

                    // nNumFilesInFolder counts every path found, but the detailed branch skips entries that
                    // are gone or have no icon. RowCount can therefore exceed Files2.Count, and
                    // CellValueNeeded leaves those extra rows blank.
                    int nNumFilesInFolder = fileEntries2.Length;

                    Show();

                    toolStripStatusLabel.Text = "BUSY: Building file list for " + sLowerPaneFolder
                        + " [" + nNumFilesInFolder.ToString("#,###") + " items] (Click progress bar to abort)";
                    Application.DoEvents();
                    toolStripProgressBar2.Visible = true;
                    // The progress maximum is the number of paths found, although the detailed
                    // branch advances only for files that get an entry.
                    toolStripProgressBar2.Maximum = fileEntries2.Length;
                    NumFiles = 0;
                    // Files2 is rebuilt from scratch each fill. Row i of the grid shows Files2[i].
                    Files2.Clear();

                    // Above lNumFilesToShow paths, each entry keeps only the full path with no
                    // icon, size, date or type, so large folders load without reading each file.
                    if (fileEntries2.Length > lNumFilesToShow)
                    {
                        foreach (string fileName in fileEntries2)
                        {
                            // In this branch the name column shows the full path, while the
                            // detailed branch below shows only fi.Name.
                            Files2.Add(new Files(null, fileName, null, null, null));
                            toolStripProgressBar2.Value = NumFiles;
                            Application.DoEvents();
                            if (bCancel)
                            {
                                bCancel = bRecursiveCall = false;
                                toolStripStatusLabel.Text = "Operation canceled!";
                                toolStripProgressBar2.Visible = false;
                                this.Cursor = Cursors.Default;
                                return;
                            }
                            NumFiles++;
                        }
                    }
                    else
                    {
                        // "*.*" is kept in the filter list so that the user can return to all
                        // files after picking one extension.
                        if (!cboFileSpec2.Items.Contains("*.*"))
                        {
                            cboFileSpec2.Items.Add("*.*");
                        }

                        string sFileType = null;
                        foreach (string fileName in fileEntries2)
                        {
                            // Paths deleted since enumeration are skipped and get no entry.
                            if (File.Exists(fileName))
                            {
                                FileInfo fi = new FileInfo(fileName);
                                // hshFileType maps an extension to a description. For example,
                                // ".txt" mapped to "Text Document" gives ".txt {Text Document}".
                                sFileType = hshFileType[fi.Extension] == null ? null : fi.Extension + " {" + hshFileType[fi.Extension].ToString() + "}";
                                if (sFileType == null)
                                {
                                    // Without a mapping, an extension ending in "exe" is labeled
                                    // {Application} and any other is labeled {File}. A file with
                                    // no extension gets " {File}".
                                    sFileType = (fi.Extension.ToLower().EndsWith("exe"))
                                                   ? fi.Extension + " {Application}" : fi.Extension + " {File}";
                                }

                                // SHGetFileInfo with SHGFI_ICON | SHGFI_SMALLICON puts a
                                // small-icon handle in the shared shinfo field, which is reused
                                // for every file.
                                SHGetFileInfo(fileName, 0, ref shinfo,
                               (uint)Marshal.SizeOf(shinfo),
                                 SHGFI_ICON |
                                 SHGFI_SMALLICON);

                                // A file with no icon handle gets no entry, and NumFiles does not
                                // advance for it.
                                if (shinfo.hIcon != IntPtr.Zero)
                                {
                                    // The icon gets its own copy, so the shell's handle is destroyed.
                                    Icon iconForFile = (Icon)Icon.FromHandle(shinfo.hIcon).Clone();
                                    DestroyIcon(shinfo.hIcon);
                                    // bShowFileSizeInBytes shows the raw byte count, e.g.
                                    // "1048576". Otherwise sGetFileSize formats the length.
                                    if (bShowFileSizeInBytes)
                                    {
                                        Files2.Add(new Files(iconForFile, fi.Name, fi.Length.ToString(),
                                                 sGetLastWriteTime(fileName), sFileType));
                                    }
                                    else if (File.Exists(fileName))
                                    {
                                        Files2.Add(new Files(iconForFile, fi.Name, sGetFileSize( fi.Length),
                                         sGetLastWriteTime(fileName), sFileType));
                                    }
                                    else
                                    {
                                        // catch if all files disappeared from list
                                        RefreshBrowser();
                                        this.Cursor = Cursors.Default;
                                        bRecursiveCall = false;
                                        return;
                                    }

                                    // Each new extension is added to the filter list once,
                                    // lower-cased, so "Report.PDF" adds "*.pdf". Files without an
                                    // extension add nothing.
                                    if (!cboFileSpec2.Items.Contains("*" +
                                        fi.Extension.ToLower()) && fi.Extension != "")
                                    {
                                        cboFileSpec2.Items.Add("*" + fi.Extension.ToLower());
                                    }

                                    // The value is only advanced while it is below Maximum.
                                    if (toolStripProgressBar2.Value < toolStripProgressBar2.Maximum)
                                    {
                                        toolStripProgressBar2.Value = NumFiles;
                                    }

                                    // DoEvents repaints the progress and lets a click on the
                                    // progress bar set bCancel, which is checked right after.
                                    Application.DoEvents();
                                    if (bCancel)
                                    {
                                        bCancel = bRecursiveCall = false;
                                        toolStripProgressBar2.Visible = false;
                                        this.Cursor = Cursors.Default;
                                        return;
                                    }
                                    // NumFiles counts only files that got an entry, so it can end
                                    // below fileEntries2.Length.
                                    NumFiles++;
                                }
                            }
                        }
                    }

                    try
                    {
                        // Setting RowCount makes the grid request values for the visible cells
                        // through dataGridView2_CellValueNeeded.
                        dataGridView2.RowCount = nNumFilesInFolder;
                    }
                    catch (Exception e)
                    {
                        Restart();
                    }

                    toolStripProgressBar2.Visible = false;
                    sw.Stop();

                    // The "#,##0" format prints 1234 as "1,234" and 0 as "0".
                    // The milliseconds are scaled to seconds, e.g. 1234 ms gives 1.234.
                    toolStripStatusLabel.Text = nNumFilesInFolder.ToString("#,##0") + " file(s) loaded in lower grid in "
                    + (.001 * sw.ElapsedMilliseconds) + " second(s)";
                }
                // Sorted keeps the filter list in alphabetical order, including the extensions
                // added during this fill.
                cboFileSpec2.Sorted = true;
                // "#,###" followed by literal text turns 1234 rows into "1,234 files [". For
                // example, with 500 ms elapsed the label reads "1,234 files [0.5]". Zero rows gets
                // "no file", because "#,###" would print nothing for 0.
                toolStripStatusLabel4.Text = dataGridView2.Rows.Count < 1 ? "no file"
                    : dataGridView2.Rows.Count.ToString("#,### files [") + (.001 * sw.ElapsedMilliseconds) + "]";

                this.Cursor = Cursors.Default;
                bRecursiveCall = false;
                try
                {
                    // Folder watching on the lower pane resumes only after the list is loaded. Any
                    // exception from enabling it is swallowed.
                    fwatcher2.EnableRaisingEvents = true;
                }
                catch
                {
                }

            } ));

            // The fill has only been queued at this point. Callers cannot rely on Files2 being
            // loaded when this method returns.
            return;
        }
        // END GRID2 BUILD AND LOAD

        private void dataGridView1_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // While "No Sorting" is checked, header clicks change nothing.
            if (noSortingToolStripMenuItem1.Checked)
            {
                MessageBox.Show("Please uncheck the " + '"' + "No Sorting" + '"' + " option to sort columns.",
                                "SORTING", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Each header click flips the order, even when a different column is clicked, so a
            // click on a new column sorts it opposite to the last order.
            ascendingToolStripMenuItem1.Checked = !ascendingToolStripMenuItem1.Checked;
            descendingToolStripMenuItem1.Checked = !ascendingToolStripMenuItem1.Checked;
            nSortOrder = (ascendingToolStripMenuItem1.Checked) ? 1 : 2;
            // The order is stored as "1" or "2" in the config table, which SaveSettings writes
            // out.
            hshCFGItems["Upper Folder Sort Order"] = nSortOrder.ToString();

            // Index 0 is the icon column. Clicking it flips the order but triggers no sort item.
            switch (e.ColumnIndex)
            {
                case 1:
                    // PerformClick raises the menu item's Click event as if the user had chosen
                    // it, and the item is then checked.
                    nameToolStripMenuItem1.PerformClick();
                    nameToolStripMenuItem1.Checked = true;
                    break;
                case 2:
                    sizeToolStripMenuItem1.PerformClick();
                    sizeToolStripMenuItem1.Checked = true;
                    break;
                case 3:
                    dateToolStripMenuItem1.PerformClick();
                    dateToolStripMenuItem1.Checked = true;
                    break;
                case 4:
                    typeToolStripMenuItem1.PerformClick();
                    typeToolStripMenuItem1.Checked = true;
                    break;
            }
        }

        private void dataGridView2_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (noSortingToolStripMenuItem2.Checked)
            {
                MessageBox.Show("Please uncheck the " + '"' + "No Sorting" + '"' + " option to sort columns.",
                                "SORTING", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // toggle the sort order on each column heading click
            ascendingToolStripMenuItem2.Checked = !ascendingToolStripMenuItem2.Checked;
            descendingToolStripMenuItem2.Checked = !ascendingToolStripMenuItem2.Checked;
            nSortOrder = (ascendingToolStripMenuItem2.Checked) ? 1 : 2;
            // The lower pane uses its own config key, so the two panes keep separate orders.
            hshCFGItems["Lower Folder Sort Order"] = nSortOrder.ToString();

            switch (e.ColumnIndex)
            {
                case 1:
                    nameToolStripMenuItem2.PerformClick();
                    nameToolStripMenuItem2.Checked = true;
                    break;
                case 2:
                    sizeToolStripMenuItem2.PerformClick();
                    sizeToolStripMenuItem2.Checked = true;
                    break;
                case 3:
                    dateToolStripMenuItem2.PerformClick();
                    dateToolStripMenuItem2.Checked = true;
                    break;
                case 4:
                    typeToolStripMenuItem2.PerformClick();
                    typeToolStripMenuItem2.Checked = true;
                    break;
            }
        }

        /// <summary>
        /// Serves upper-grid cells from Files1. The lower-grid handler below does the same from
        /// Files2.
        /// </summary>
        private void dataGridView1_CellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            if (bQuit)
            {
                // Execution continues after this call, so the rest of the handler still runs for
                // this cell.
                Application.Exit();
            }

            // Rows beyond Files1 are left blank. RowCount can exceed the list when entries were
            // skipped while loading.
            if (e.RowIndex >= Files1.Count)
            {
                return;
            }
            Files f = null;

            // The row being edited shows FileInEdit instead of its stored entry. rowInEdit is
            // shared by both grids.
            if (e.RowIndex == rowInEdit)
            {
                f = FileInEdit;
            }
            else
            {
                f = (Files)Files1[e.RowIndex];
            }

            // Cells are matched by column Name. The unnamed image column gets a new bitmap of the
            // icon on each request, or null when the entry has no icon.
            switch (dataGridView1.Columns[e.ColumnIndex].Name)
            {
                case "":
                    e.Value = (f.MyIcon == null) ? null : f.MyIcon.ToBitmap();
                    break;
                case "File Name":
                    e.Value = f.FileName;
                    break;
                case "Size":
                    e.Value = f.FileSize;
                    break;
                case "Last Modified":
                    e.Value = f.LastModified;
                    break;
                case "Type":
                    e.Value = f.FileType;
                    break;
            }
        }

        /// <summary>
        /// Must stay in step with the column names set in PopulateGridView2, because it dispatches
        /// on those names.
        /// </summary>
        private void dataGridView2_CellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            if (bQuit)
            {
                Application.Exit();
            }

            Files f = null;
            // Rows past Files2 are the entries skipped during loading, so their cells stay blank.
            if (e.RowIndex >= Files2.Count)
            {
                return;
            }

            if (e.RowIndex == rowInEdit)
            {
                f = FileInEdit;
            }
            else
            {
                f = (Files)Files2[e.RowIndex];
            }

            switch (dataGridView2.Columns[e.ColumnIndex].Name)
            {
                case "":
                    e.Value = (f.MyIcon == null) ? null : f.MyIcon.ToBitmap();
                    break;
                case "File Name":
                    e.Value = f.FileName;
                    break;
                case "Size":
                    e.Value = f.FileSize;
                    break;
                case "Last Modified":
                    e.Value = f.LastModified;
                    break;
                case "Type":
                    e.Value = f.FileType;
                    break;
            }
        }

        /// <summary>
        /// Keeps the last clicked cell of the upper grid. A header click yields row -1.
        /// </summary>
        private void dataGridView1_CellClicked(object sender, DataGridViewCellEventArgs e)
        {
            nCurrentRow1 = e.RowIndex;
            nCurrentColumn1 = e.ColumnIndex;
        }
        private void dataGridView2_CellClicked(object sender, DataGridViewCellEventArgs e)
        {
            // Keeps the last clicked cell of the lower grid for other handlers to read.
            nCurrentRow2 = e.RowIndex;
            nCurrentColumn2 = e.ColumnIndex;
        }

        private void toolStripProgressBar2_Click(object sender, EventArgs e)
        {
            // Aborting restarts the whole program. A new instance is launched, and this one exits
            // through FormClosing, which calls SaveSettings.
            bCancel = true;
            Process Proc = new Process();
            Proc.StartInfo.FileName = Application.ExecutablePath;
            Proc.EnableRaisingEvents = true;
            Proc.Start();							// new instance
            Application.Exit();					    // terminate present instance
        }

        private void SetActivePaneColor()
        {
            // Colors are stored as decimal ARGB integers in strings. For example, "-16777216" is
            // 0xFF000000, opaque black.
            treeView1.BackColor =
             Color.FromArgb(Convert.ToInt32(sUPBackColor));

            dataGridView1.BackgroundColor =
             Color.FromArgb(Convert.ToInt32(sUPBackColor));

            dataGridView1.GridColor =
                Color.FromArgb(Convert.ToInt32(sUPGridLineColor));

            // The lower tree and grid take their own colors, independent of the upper pane's.
            treeView2.BackColor =
             Color.FromArgb(Convert.ToInt32(sLPBackColor));

            dataGridView2.BackgroundColor =
             Color.FromArgb(Convert.ToInt32(sLPBackColor));

            dataGridView2.GridColor =
                Color.FromArgb(Convert.ToInt32(sLPGridLineColor));
        }

        private void SaveSettings()
        {
            // Saving is skipped once the program is quitting or before the upper grid has columns,
            // because the column widths read below would not exist.
            if (bQuit || dataGridView1.Columns.Count == 0)
            {
                // Mono raises FormClosing again from Application.Exit: exit only once.
                if (!bExiting) { bExiting = true; Application.Exit(); }
                return;
            }

            // Window bounds, splitter positions and filter text are stored as strings in the
            // config table.
            hshCFGItems["Main Left"] = this.Left.ToString();
            hshCFGItems["Main Top"] = this.Top.ToString();
            hshCFGItems["Main Width"] = this.Width.ToString();
            hshCFGItems["Main Height"] = this.Height.ToString();
            hshCFGItems["Show Files In Tree View"] = showFilesInTreeViewToolStripMenuItem.Checked.ToString();
            hshCFGItems["File Spec 1"] = cboFileSpec1.Text;
            hshCFGItems["File Spec 2"] = cboFileSpec2.Text;
            hshCFGItems["Upper Pane Height"] = splitContainer1.SplitterDistance.ToString();
            hshCFGItems["Upper Pane Left Pane Width"] = splitContainer2.SplitterDistance.ToString();
            hshCFGItems["Lower Pane Left Pane Width"] = splitContainer3.SplitterDistance.ToString();
            hshCFGItems["Upper Pane Column 1 width"] = dataGridView1.Columns[0].Width.ToString();
            hshCFGItems["Upper Pane Column 2 width"] = dataGridView1.Columns[1].Width.ToString();
            hshCFGItems["Upper Pane Column 3 width"] = dataGridView1.Columns[2].Width.ToString();
            hshCFGItems["Upper Pane Column 4 width"] = dataGridView1.Columns[3].Width.ToString();
            hshCFGItems["Upper Pane Column 5 width"] = dataGridView1.Columns[4].Width.ToString();
            // The lower grid gets columns only on its first fill, so its widths are saved only
            // after that.
            if (dataGridView2.Columns.Count > 0)
            {
                hshCFGItems["Lower Pane Column 1 width"] = dataGridView2.Columns[0].Width.ToString();
                hshCFGItems["Lower Pane Column 2 width"] = dataGridView2.Columns[1].Width.ToString();
                hshCFGItems["Lower Pane Column 3 width"] = dataGridView2.Columns[2].Width.ToString();
                hshCFGItems["Lower Pane Column 4 width"] = dataGridView2.Columns[3].Width.ToString();
                hshCFGItems["Lower Pane Column 5 width"] = dataGridView2.Columns[4].Width.ToString();
            }

            // The whole table goes to the config file through the library's routine in "write"
            // mode.
            CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");

            // Save treeView1 expand/collapse status
            try
            {
                // FileMode.Create replaces the old file. Each line is one depth's node index, with
                // -1 for depths below the recorded one.
                using (FileStream fs = new FileStream(sNodes1FileName, FileMode.Create))
                {
                    using (StreamWriter writer = new StreamWriter(fs))
                    {
                        for (int i = 0; i <= arNodes1.GetLength(0) - 1; i++)
                        {
                            writer.WriteLine(arNodes1[i].ToString());
                        }
                        writer.Flush();
                        writer.Close();
                        fs.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "ERROR SAVING TREEVIEW1", MessageBoxButtons.OK,
                               MessageBoxIcon.Error);
            }

            // Save treeView2 expand/collapse status
            try
            {
                // The lower tree's state goes to its own file in the same one-index-per-line form.
                using (FileStream fs = new FileStream(sNodes2FileName, FileMode.Create))
                {
                    using (StreamWriter writer = new StreamWriter(fs))
                    {
                        for (int i = 0; i <= arNodes2.GetLength(0) - 1; i++)
                        {
                            writer.WriteLine(arNodes2[i].ToString());
                        }
                        writer.Flush();
                        writer.Close();
                        fs.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "ERROR SAVING TREEVIEW2", MessageBoxButtons.OK,
                               MessageBoxIcon.Error);
            }
        }

        private void frmMain_FormClosing(object sender,
                                  System.Windows.Forms.FormClosingEventArgs e)
        {
            // Closing the form by any route, including Application.Exit, saves settings here.
            SaveSettings();
        }

        private void exitToolStripMenuItemExit_Click(object sender, EventArgs e)
        {
            // Close raises FormClosing, so settings are saved through frmMain_FormClosing.
            Close();
        }
        
        private void treeView1_BeforeExpand(Object sender, TreeViewCancelEventArgs e) 
        {
            // A first child with empty text marks a node whose children are not yet loaded. It is
            // handed to fe.EnumerateDirectory before the node opens.
            if (e.Node.Nodes[0].Text == "")
            {
                fe.EnumerateDirectory(e.Node);
            }
        }
        
        private void treeView2_BeforeExpand(Object sender, TreeViewCancelEventArgs e) 
        {
            // The lower tree uses the same placeholder check as the upper one.
            if (e.Node.Nodes[0].Text == "")
            {
                fe.EnumerateDirectory(e.Node);
            }
        }

        private void treeView1_NodeMouseClick(Object sender,
                                              TreeNodeMouseClickEventArgs e)
        {
            nActivePane = 1;      // upper pane
            // Nodes tagged "File" appear when files are shown in the tree. Clicking one launches
            // it instead of loading a folder.
            if (e.Node.Tag.ToString() == "File")
            {
                LaunchObject(e.Node.FullPath, null, false);
                return;
            }

            bOnce1 = true;

            // by adding drive as a node
            // the node.FullPath == C:\node.text
            if (e.Node.Parent != null)
            {
                // A drive's child builds its path from the parent's FullPath, which already ends
                // in a backslash. For example, "C:\" plus "Windows" gives "C:\\Windows", which the
                // Replace below prunes.
                toolStripStatusLabel1.Text = e.Node.Parent.FullPath + '\\' + e.Node.Text;
            }
            else
            {
                toolStripStatusLabel1.Text = (e.Node.Text);
            }
            
            toolStripStatusLabel1.Text = toolStripStatusLabel1.Text.Replace(":\\\\",":\\"); // prune out C:\\ to C:\
            // A length of 3 means a drive root such as "C:\", so the menu offers drive info
            // instead of a folder size.
            if (toolStripStatusLabel1.Text.Length == 3)
            {
                getFolderSizeToolStripMenuItem.Text = "Get Drive Info";
            }
            else
            {
                getFolderSizeToolStripMenuItem.Text = "Get Folder Size";
            }
            sUpperPaneFolder = toolStripStatusLabel1.Text;
            GetDesktopUpperFolder();
            

            if (e.Node.Parent != null)
            {
                // sParentNode1 is only updated for nodes that have a parent. A root click keeps
                // the previous value.
                sParentNode1 = e.Node.Parent.FullPath;
            }

            // record posiiton and status for subsequent refresh of this node
            RecordNodes1(e.Node.FullPath, e.Node.Index);

            // Display new label upper
            GetDesktopUpperFolder();

            // RecordNodes1 above stores this node's index for its depth before the grid is
            // reloaded.
            this.Cursor = Cursors.WaitCursor;
            this.Text = "BUSY: Accessing " + sUpperPaneFolder + "...";
            Application.DoEvents();        // show the direct label prior to further procedure
            
            Flash(1);
            // The title and cursor set just above stay in place until the end of this handler.
            PopulateGridView1();

            // The tree path, not the label path, is saved as the upper pane folder.
            hshCFGItems["Upper Pane Folder"] = e.Node.FullPath;

            // This call appends to arlFolders1 and nNumFolders1 without clearing them first.
            sParseFolders1(e.Node.FullPath);
            try
            {
                if (e.Node.FullPath.StartsWith("Desktop"))   // system portion of filepath not in items
                {
                    string strUserName = WindowsIdentity.GetCurrent().Name;
                    int nIndex = strUserName.IndexOf("\\");
                    if (nIndex > 0)
                    {
                        strUserName = strUserName.Substring(nIndex + 1);
                    }

                    WshShell = new
                           IWshRuntimeLibrary.WshShellClass();
                    fwatcher1.Path = @"C:\Documents and Settings\" + strUserName
                                            + @"\" + e.Node.FullPath;
                }
                else
                {
                    // Other node paths are resolved to a full path for the watcher.
                    fwatcher1.Path = Path.GetFullPath(e.Node.FullPath);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message,"ERROR",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Error);
                // After an error the program exits if it is quitting. Otherwise the upper tree is
                // rebuilt.
                if (bQuit)
                {
                    Application.Exit();
                    return;
                }
                RefreshTreeView1();
            }

            // The busy title and wait cursor are undone only here, at the end of the handler.
            bOnce1 = false;
            this.Text = sProgramName;
            Flash(0);
            this.Cursor = Cursors.Default;
        }

        private void treeView1_NodeMouseDoubleClick(Object sender,
                                    TreeNodeMouseClickEventArgs e)
        {

        }

        private void treeView2_NodeMouseDoubleClick(Object sender,
                                    TreeNodeMouseClickEventArgs e)
        {
        }

        private void treeView2_NodeMouseClick(Object sender,
                                              TreeNodeMouseClickEventArgs e)
        {
            // Mirrors the upper-tree click handler, but for the lower pane's label, fields, grid
            // and watcher.
            nActivePane = 2;
            if (e.Node.Tag.ToString() == "File")
            {
                LaunchObject(e.Node.FullPath, null, false);
                return;
            }
            bOnce2 = true;

            // by adding drive as a node
            // the node.FullPath == C:\node.text
            if (e.Node.Parent != null)
            {
                // As in the upper tree, a drive child gives "C:\\Folder", which the Replace below
                // prunes to "C:\Folder".
                toolStripStatusLabel2.Text = e.Node.Parent.FullPath + '\\' + e.Node.Text;
            }
            else
            {
                toolStripStatusLabel2.Text = (e.Node.Text);
            }

            // as in upper pane, get rid of an extraneous \\
            toolStripStatusLabel2.Text = toolStripStatusLabel2.Text.Replace(":\\\\", ":\\");
            // A three-character path is a drive root such as "D:\".
            if (toolStripStatusLabel2.Text.Length == 3)
            {
                getFolderSizeToolStripMenuItem1.Text = "Get Drive Info";
            }
            else
            {
                getFolderSizeToolStripMenuItem1.Text = "Get Folder Size";
            }

            sLowerPaneFolder = toolStripStatusLabel2.Text;
            GetDesktopLowerFolder();

            if (e.Node.Parent != null)
            {
                sParentNode2 = e.Node.Parent.FullPath;
            }

            // record posiiton and status for subsequent refresh of this node
            RecordNodes2(e.Node.FullPath, e.Node.Index);

            // Display new label lower
            GetDesktopLowerFolder();

            this.Cursor = Cursors.WaitCursor;
            this.Text = "BUSY: Accessing " + sLowerPaneFolder + "...";
            Application.DoEvents();        // show the direct label prior to further procedure
            Flash(1);
            // PopulateGridView2 only queues the fill, so the code below runs before the lower grid
            // is loaded.
            PopulateGridView2();

            // The config, folder parsing and watcher path are updated only when the node has a
            // full path.
            if (e.Node.FullPath != null)
            {
                hshCFGItems["Lower Pane Folder"] = e.Node.FullPath;

                sParseFolders2(e.Node.FullPath);
                try
                {
                    if (e.Node.FullPath.StartsWith("Desktop"))   // system portion of filepath not in items
                    {
                        string strUserName = WindowsIdentity.GetCurrent().Name;
                        int nIndex = strUserName.IndexOf("\\");
                        if (nIndex > 0)
                        {
                            strUserName = strUserName.Substring(nIndex + 1);
                        }

                        WshShell = new
                               IWshRuntimeLibrary.WshShellClass();
                        // A Desktop node is placed under the current user's profile folder, as in
                        // the upper tree.
                        fwatcher2.Path = @"C:\Documents and Settings\" + strUserName
                                                + @"\" + e.Node.FullPath;
                    }
                    else
                    {
                        fwatcher2.Path = Path.GetFullPath(e.Node.FullPath);
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "ERROR",
                                     MessageBoxButtons.OK,
                                     MessageBoxIcon.Error);
                    if (bQuit)
                    {
                        Application.Exit();
                        return;
                    }
                    // If the watcher path cannot be set and the program is not quitting, the lower
                    // tree is rebuilt.
                    RefreshTreeView2();
                }
            }

            bOnce2 = false;
            this.Text = sProgramName;
            Flash(0);
            this.Cursor = Cursors.Default;
        }

        private void treeView1_AfterExpand(Object sender,
                                              TreeViewEventArgs e)
        {
            // Expanding or collapsing records the node just as a click does, so the saved tree
            // state follows the last node touched.
            RecordNodes1(e.Node.FullPath, e.Node.Index);
        }
        
        private void treeView2_AfterExpand(Object sender,
                                              TreeViewEventArgs e)
        {
            RecordNodes2(e.Node.FullPath, e.Node.Index);
        }

        private void treeView1_AfterCollapse(Object sender,
                                              TreeViewEventArgs e)
        {
            RecordNodes1(e.Node.FullPath, e.Node.Index);
        }
        
        private void treeView2_AfterCollapse(Object sender,
                                              TreeViewEventArgs e)
        {
            RecordNodes2(e.Node.FullPath, e.Node.Index);
        }

        /// <summary>
        /// Stores nIdx at the node's depth and resets every deeper slot to -1. For
        /// "C:\\Windows\System32", the parse gives three pieces, so the depth is 2: arNodes1[2] =
        /// nIdx and slots 3 to nNumLevels-1 become -1.
        /// </summary>
        private void RecordNodes1(string sFPath, int nIdx)
        {
            arlFolders1.Clear();
            sParseFolders1(sFPath);        // sets arlFolders1
            // An empty path, or one nested nNumLevels or more deep, records nothing, which keeps
            // the index inside arNodes1.
            if (arlFolders1.Count == 0 || arlFolders1.Count - 1 >= nNumLevels)
            {
                return;
            }
            arNodes1[arlFolders1.Count - 1] = nIdx;
            // build field for reset to current if/else expanded or not expanded
            nCurrentLevel1 = arlFolders1.Count - 1;
            for (int i = nCurrentLevel1 + 1; i < nNumLevels; i++)
            {
                arNodes1[i] = -1;
            }
        }

        /// <summary>
        /// Same as RecordNodes1, but for the lower tree's arrays and level.
        /// </summary>
        private void RecordNodes2(string sFPath, int nIdx)
        {
            arlFolders2.Clear();
            sParseFolders2(sFPath);        // sets arlFolders2
            if (arlFolders2.Count == 0 || arlFolders2.Count - 1 >= nNumLevels)
            {
                return;
            }
            arNodes2[arlFolders2.Count - 1] = nIdx;
            // build field for reset to current if/else expanded or not expanded
            nCurrentLevel2 = arlFolders2.Count - 1;
            for (int i = nCurrentLevel2 + 1; i < nNumLevels; i++)
            {
                arNodes2[i] = -1;
            }
        }

        /// <summary>
        /// Splits a tree path at backslashes into arlFolders1. While nNumFolders1 is 0, the first
        /// backslash stays in the piece ("C:\") and the next character, the doubled separator of a
        /// drive path, is stepped over. Once nNumFolders1 is nonzero, trailing backslashes are
        /// trimmed and an empty piece from a doubled backslash is dropped. Either way
        /// "C:\\Windows\System32" yields three pieces.
        /// </summary>
        private void sParseFolders1(string sFolder)
        {
            string sTemp = null;

            int i;
            for (i = 0; i < sFolder.Length; i++)
            {
                sTemp = sTemp + sFolder.Substring(i, 1);
                if (sFolder.Substring(i, 1) == @"\")
                {
                    if (nNumFolders1 != 0)      // root folders1 doesn't have \.
                    {
                        sTemp = sTemp.Substring(0, sTemp.Length - 1);
                    }
                    else
                    {
                        i++;                     // step over the \ for root folders1
                    }
                    if (sTemp != "")             // protect against 2 bcksl in a row
                    {
                        arlFolders1.Add(sTemp);  // arlFolders1 is array list
                        nNumFolders1++;         // number of foldernames in the filespecs entry
                    }
                    sTemp = null;
                }
            }
            if (sTemp != null)                 // for last folder if no backslash at end
            {
                arlFolders1.Add(sTemp);
                nNumFolders1++;
            }
        }
        /// <summary>
        /// Same split as sParseFolders1, but with its own counter and list, so the two trees'
        /// parses do not affect each other.
        /// </summary>
        private void sParseFolders2(string sFolder)
        {
            string sTemp = null;

            int i;
            for (i = 0; i < sFolder.Length; i++)
            {
                sTemp = sTemp + sFolder.Substring(i, 1);
                if (sFolder.Substring(i, 1) == @"\")
                {
                    if (nNumFolders2 != 0)      // root folders2 doesn't have \.
                    {
                        sTemp = sTemp.Substring(0, sTemp.Length - 1);
                    }
                    else
                    {
                        i++;                     // step over the \ for root folders2
                    }
                    if (sTemp != "")             // protect against 2 bcksl in a row
                    {
                        arlFolders2.Add(sTemp);  // arlFolders2 is array list
                        nNumFolders2++;         // number of foldernames in the filespecs entry
                    }
                    sTemp = null;
                }
            }
            if (sTemp != null)                 // for last folder if no backslash at end
            {
                arlFolders2.Add(sTemp);
                nNumFolders2++;
            }
        }

        private void showFilesInTreeViewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // This key gets a bool, while SaveSettings later stores the menu state as a string
            // under the same key.
            hshCFGItems["Show Files In Tree View"] = showFilesInTreeViewToolStripMenuItem.Checked;
            bShowFilesInTreeView = showFilesInTreeViewToolStripMenuItem.Checked;

            // Relaunch program in new process
            Process Proc = new Process();
            // A new instance is started and this one exits. Application.Exit raises FormClosing,
            // whose handler calls SaveSettings.
            Proc.StartInfo.FileName = Application.ExecutablePath;
            Proc.EnableRaisingEvents = true;
            Proc.Start();							// new instance
            Application.Exit();					    // terminate present instance
        }
    }
}
