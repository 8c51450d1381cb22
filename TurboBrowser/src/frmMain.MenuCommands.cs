/*
 * Menu, toolbar and status-bar handlers for a two-pane file browser form, where each pane pairs a
 * tree, a grid and a status label whose text is the pane's current folder. Most handlers come in
 * upper and lower twins that differ only in which of these controls they touch, and they build
 * full paths by joining that label text to a grid file name. Shortcuts are written through the
 * Windows Script Host, and drives are mapped or dropped by running net.exe and waiting for it.
 * Colour and font choices are kept as strings in fields and mirrored into hshCFGItems. Refreshing
 * saves settings first, and because the lower tree is cloned from the upper one, the upper tree is
 * rebuilt before the lower.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using Microsoft.VisualBasic;
using IWshRuntimeLibrary;

namespace TurboBrowser
{
  public partial class frmMain : Form
  {
    /// <summary>
    /// Puts a .lnk in the upper pane's folder that points at a file the user picks, then
    /// repopulates the upper grid so the new link shows. Cancelling the file dialog ends the
    /// handler before anything is written, and so does an empty or null shortcut name.
    /// </summary>
    private void toolStripMenuItem29_Click(object sender, EventArgs e)
    {
      String sFileName = null;
      // Initialize control properties appropriately.
      openFileDialog1.Title = "Location of the item?";
      openFileDialog1.Filter =
                             "All files (*.*)|*.*";
      openFileDialog1.FileName = null;
      openFileDialog1.FilterIndex = 0;
      // RestoreDirectory puts the process's current directory back once the dialog closes, so
      // browsing here does not move relative paths such as the zip list file.
      openFileDialog1.RestoreDirectory = true;
      if (openFileDialog1.ShowDialog() == DialogResult.OK)
      {
        sFileName = openFileDialog1.FileName;
      }
      else
      {
        return;
      }
      // The name is taken after the last directory separator. For "C:\Tools\app.exe", nBS is 8, the default
      // link name is "Shortcut to app.exe" and the working directory is "C:\Tools". For a file at
      // a drive root, the working directory becomes "C:" with no backslash.
      int nBS = sFileName.LastIndexOf(Path.DirectorySeparatorChar);
      String sShortcut = "Shortcut to " + sFileName.Substring(nBS + 1);
      // The proposed name comes without an extension, because ".lnk" is appended when the link
      // path is built below.
      String sLinkName = InputBox("Shortcut name?", sShortcut);
      if ((sLinkName != null) && (sLinkName != ""))
      {
        sShortcut = sLinkName;
      }
      else
      {
        return;
      }
      String sWorkingDir = sFileName.Substring(0, nBS);
      // The description is just the target's file name, with no folder part.
      String sDescriptuon = sFileName.Substring(nBS+1);
      // WshShell is a form field, and it gets a fresh shell object on each call.
      WshShell = new WshShellClass();
      IWshRuntimeLibrary.IWshShortcut wshShorcut;
      // A separator is added only when the label lacks one, so "C:\" gives "C:\Name.lnk" and
      // "C:\Docs" gives "C:\Docs\Name.lnk".
      if (toolStripStatusLabel1.Text.EndsWith("\\"))
      {
        wshShorcut = (IWshShortcut)WshShell.CreateShortcut(toolStripStatusLabel1.Text + sShortcut + ".lnk");
      }
      else
      {
        wshShorcut = (IWshShortcut)WshShell.CreateShortcut(toolStripStatusLabel1.Text + "\\" +
                                                           sShortcut + ".lnk");
      }
      // Trgetpath points to the file or folder to which the shortcut points.
      wshShorcut.TargetPath = sFileName;
      // The shortcut is created using this information.
      wshShorcut.Description = sDescriptuon;
      // WorkingDirectory is where your shortcut will begin your proram from. 
      wshShorcut.WorkingDirectory = sWorkingDir;
      // We need to call this to save the shortcut.
      wshShorcut.Save();
      PopulateGridView1();
    }

    /// <summary>
    /// The lower-pane twin of the shortcut handler above: it writes the link into
    /// toolStripStatusLabel2's folder and refreshes the lower grid.
    /// </summary>
    private void toolStripMenuItem30_Click(object sender, EventArgs e)
    {
      String sFileName = null;
      // Initialize control properties appropriately.
      openFileDialog1.Title = "Location of the item?";
      openFileDialog1.Filter =
                             "All files (*.*)|*.*";
      openFileDialog1.FileName = null;
      openFileDialog1.FilterIndex = 0;
      openFileDialog1.RestoreDirectory = true;
      if (openFileDialog1.ShowDialog() == DialogResult.OK)
      {
        sFileName = openFileDialog1.FileName;
      }
      else
      {
        return;
      }
      // Same split as the upper handler, so "D:\Bin\tool.exe" offers "Shortcut to tool.exe" and
      // the working directory "D:\Bin".
      int nBS = sFileName.LastIndexOf(Path.DirectorySeparatorChar);
      String sShortcut = "Shortcut to " + sFileName.Substring(nBS + 1);
      String sLinkName = InputBox("Shortcut name?", sShortcut);
      if ((sLinkName != null) && (sLinkName != ""))
      {
        sShortcut = sLinkName;
      }
      else
      {
        return;
      }
      String sWorkingDir = sFileName.Substring(0, nBS);
      String sDescriptuon = sFileName.Substring(nBS+1);
      WshShell = new WshShellClass();
      IWshRuntimeLibrary.IWshShortcut wshShorcut;
      // The link path follows the same separator rule, this time on the lower label.
      if (toolStripStatusLabel2.Text.EndsWith("\\"))
      {
        wshShorcut = (IWshShortcut)WshShell.CreateShortcut(toolStripStatusLabel2.Text + sShortcut + ".lnk");
      }
      else
      {
        wshShorcut = (IWshShortcut)WshShell.CreateShortcut(toolStripStatusLabel2.Text + "\\" +
                                                           sShortcut + ".lnk");
      }
      // Trgetpath points to the file or folder to which the shortcut points.
      wshShorcut.TargetPath = sFileName;
      // The shortcut is created using this information.
      wshShorcut.Description = sDescriptuon;
      // WorkingDirectory is where your shortcut will begin your proram from. 
      wshShorcut.WorkingDirectory = sWorkingDir;
      // We need to call this to save the shortcut.
      wshShorcut.Save();
      PopulateGridView2();
    }

    /// <summary>
    /// Clicking the lower status label copies its folder path to the clipboard.
    /// </summary>
    private void toolStripStatusLabel2_Click(object sender, EventArgs e)
    {
      Clipboard.SetText(toolStripStatusLabel2.Text);
    }

    /// <summary>
    /// The upper label works the same way for the upper pane's folder.
    /// </summary>
    private void toolStripStatusLabel1_Click(object sender, EventArgs e)
    {
      Clipboard.SetText(toolStripStatusLabel1.Text);
    }

    /// <summary>
    /// Copies the upper pane's selection to the lower folder, then deletes the originals. Whether
    /// the delete runs depends on bNoDelete as it stands once CopyToLowerFolder has returned.
    /// </summary>
    private void toolStripMenuItem31_Click(object sender, EventArgs e)
    {
      CopyToLowerFolder();
      if (!bNoDelete)
      {
        DeleteSelecteFiles1();
      }
    }

    /// <summary>
    /// The mirror move, from the lower pane into the upper folder, with the same bNoDelete gate.
    /// </summary>
    private void toolStripMenuItem32_Click(object sender, EventArgs e)
    {
      CopyToUpperFolder();
      if (!bNoDelete)
      {
        DeleteSelecteFiles2();
      }
    }

    /// <summary>
    /// Rebuilds the upper tree from scratch through fe, expands it again, and then resets the label
    /// from sUpperPaneFolder rather than from the selected node.
    /// </summary>
    private void RefreshTreeView1()
    {
      SaveSettings();
      treeView1.Nodes.Clear();
      fe.CreateTree(treeView1);
      ExpandNode1();
      toolStripStatusLabel1.Text = sUpperPaneFolder;
    }
    /// <summary>
    /// The lower tree is never built from the file system directly; it copies treeView1's current
    /// nodes. It is therefore only as fresh as the upper tree, which is why callers rebuild the
    /// upper tree first.
    /// </summary>
    private void RefreshTreeView2()
    {
      SaveSettings();
      CloneTreeView(treeView1, treeView2);
      ExpandNode2();
      toolStripStatusLabel2.Text = sLowerPaneFolder;
    }
    private void toolStripMenuItem33_Click(object sender, EventArgs e)
    {
      RefreshTreeView1();
    }

    private void toolStripMenuItem34_Click(object sender, EventArgs e)
    {
      RefreshTreeView2();
    }

    /// <summary>
    /// Opens the first selected upper-grid row in a program the user picks from frmOpenWith. Only
    /// that first selected row is used.
    /// </summary>
    private void toolStripMenuItem35_Click(object sender, EventArgs e)
    {
      String sFileName=null;
      // If column 2 of row 0 is empty, the grid is taken to hold full paths, so the name cell is
      // used as it is. Otherwise the name is joined to the label folder, giving "C:\Docs" +
      // "a.txt" = "C:\Docs\a.txt".
      if (dataGridView1[2, 0].Value == null)
      {
        sFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
      }
      else if (toolStripStatusLabel1.Text.EndsWith("\\"))
      {
        sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
      }
      else
      {
        sFileName = toolStripStatusLabel1.Text + "\\" +
                    dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
      }
      frmOpenWith frmnew = new frmOpenWith();
      frmnew.sFileName = sFileName;
      frmnew.ShowDialog();
      // LaunchObject runs only when the dialog was not cancelled; it gets the chosen program and
      // the file path.
      if (!frmnew.bCancel)
      {
        LaunchObject(frmnew.sProgramName, sFileName, false);
      }
    }

    /// <summary>
    /// The lower-grid twin of Open With, with the same rule for full paths versus folder-relative
    /// names.
    /// </summary>
    private void toolStripMenuItem36_Click(object sender, EventArgs e)
    {
       String sFileName = null;
       if (dataGridView2[2, 0].Value == null)
       {
         sFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
       }
       else if (toolStripStatusLabel2.Text.EndsWith("\\"))
       {
         sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
       }
       else
       {
         sFileName = toolStripStatusLabel2.Text + "\\" +
                     dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
       }
       frmOpenWith frmnew = new frmOpenWith();
       frmnew.sFileName = sFileName;
       frmnew.ShowDialog();
       if (!frmnew.bCancel)
       {
         LaunchObject(frmnew.sProgramName, sFileName, false);
       }
    }
    /// <summary>
    /// Each time the form is activated, a minimized window is restored and TopMost is cleared, so
    /// the form does not stay above other windows.
    /// </summary>
    private void frmMain_Activated(object sender, EventArgs e)
    {
      if (this.WindowState == FormWindowState.Minimized)
      {
        this.WindowState = FormWindowState.Normal;
      }
      this.TopMost = false;
    }

    /// <summary>
    /// Maps a drive with "net use" after frmMapNetworkDrive returns its drive, path and persistence
    /// choice. Cancelling returns before net.exe is started.
    /// </summary>
    private void mapNetworkDriveToolStripMenuItem_Click(object sender, EventArgs e)
    {
      frmMapNetworkDrive frmnew = new frmMapNetworkDrive();
      frmnew.ShowDialog();
      if (frmnew.bCancel)
      {
        return;
      }
      String sMappedDrive = frmnew.sMappedDrive;
      String sMappedPath = frmnew.sMappedPath;
      bool bPersistent = frmnew.bPersistent;
      System.Diagnostics.Process nProc = new System.Diagnostics.Process();
      // Given no folder, net.exe is located through the normal executable search path.
      nProc.StartInfo.FileName = "net.exe";
      // Any double quotes are stripped from the path so it cannot close the quoted argument early,
      // and a null path becomes an empty quoted string. For example, drive "Z:" and path
      // \\srv\share give: use Z: "\\srv\share" /PERSISTENT:YES /Y. Off Windows the argument string is
      // parsed the shell's way, where a backslash escapes the next, so each backslash is doubled there.
      String sArgs = "use " + sMappedDrive + " \"" + (sMappedPath ?? "").Replace("\"", "").Replace("\\", Path.DirectorySeparatorChar == '\\' ? "\\" : "\\\\") + "\"";
      if (bPersistent)
      {
        sArgs += " /PERSISTENT:YES";
      }
      // /Y answers yes to any prompt net.exe raises, since its window is hidden and no one could
      // reply.
      sArgs += " /Y";
      nProc.StartInfo.Arguments = sArgs;
      nProc.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
      try
      {
        nProc.Start();
        // WaitForExit blocks the UI thread until net.exe ends, so the trees are refreshed only
        // after the mapping attempt is over. The exit code is not read, so the refresh happens
        // whether or not the mapping took.
        nProc.WaitForExit();
        // Upper then lower, because the lower tree is cloned from the upper one.
        RefreshTreeView1();
        RefreshTreeView2();
      }
      catch (System.Exception ex)
      {
        // Only exceptions from starting or waiting on the process reach this box, for example when
        // net.exe cannot be started.
        MessageBox.Show(ex.Message, "NETWORK DRIVE MAPPING ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }
    /// <summary>
    /// The drive is the label's first two characters, so "Z:\Data" disconnects "Z:". A label
    /// shorter than two characters makes Substring throw before any process starts.
    /// </summary>
    private void disconnectToolStripMenuItem_Click(object sender, EventArgs e)
    {
      DisconnectMappedDrive(toolStripStatusLabel1.Text.Substring(0, 2));
    }

    private void disconnectToolStripMenuItem1_Click(object sender, EventArgs e)
    {
      DisconnectMappedDrive(toolStripStatusLabel2.Text.Substring(0, 2));
    }
    /// <summary>
    /// Runs "net use &lt;drive&gt; /DELETE /Y" hidden and waits for it to end. Unlike mapping, it
    /// does not refresh the trees afterwards.
    /// </summary>
    private void DisconnectMappedDrive(String sMapDrive)
    {
      System.Diagnostics.Process nProc = new System.Diagnostics.Process();
      nProc.StartInfo.FileName = "net.exe";
      String sArgs = "use " + sMapDrive + " /DELETE /Y";
      nProc.StartInfo.Arguments = sArgs;
      nProc.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
      try
      {
        nProc.Start();
        nProc.WaitForExit();
      }
      catch (System.Exception ex)
      {
        MessageBox.Show(ex.Message, "PROBLEM DISCONNECTING NETWORK DRIVE!", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }
    /// <summary>
    /// sUPBackColor holds an ARGB value as a decimal string, so opaque white is "-1".
    /// Convert.ToInt32 throws on text that is not a number.
    /// </summary>
    private void upperPaneBackgroundColorToolStripMenuItem_Click(object sender, EventArgs e)
    {
      colorDialog1.Color = Color.FromArgb(Convert.ToInt32(sUPBackColor));
      // The dialog result is ignored. On Cancel, Color keeps the value set just above, so the same
      // colour is applied and stored again.
      colorDialog1.ShowDialog();
      dataGridView1.DefaultCellStyle.BackColor = colorDialog1.Color;
      // The tree follows the grid, so both halves of the pane share one background.
      treeView1.BackColor = dataGridView1.DefaultCellStyle.BackColor;
      sUPBackColor = Convert.ToString(dataGridView1.DefaultCellStyle.BackColor.ToArgb());
      hshCFGItems["Upper Pane Background Color"] = sUPBackColor;
    }

    /// <summary>
    /// The lower-pane twin, stored under "Lower Pane Background Color".
    /// </summary>
    private void toolStripMenuItem37_Click(object sender, EventArgs e)
    {
      colorDialog1.Color = Color.FromArgb(Convert.ToInt32(sLPBackColor));
      colorDialog1.ShowDialog();
      dataGridView2.DefaultCellStyle.BackColor = colorDialog1.Color;
      treeView2.BackColor = dataGridView2.DefaultCellStyle.BackColor;
      sLPBackColor = Convert.ToString(dataGridView2.DefaultCellStyle.BackColor.ToArgb());
      hshCFGItems["Lower Pane Background Color"] = sLPBackColor;
    }

    /// <summary>
    /// The style string is parsed by FontStyle's type converter, which reads enum names such as
    /// "Bold, Italic". That is the same text FontStyle.ToString writes back below, so the value
    /// round-trips. Fields, controls and config change only on OK.
    /// </summary>
    private void toolStripMenuItem38_Click(object sender, EventArgs e)
    {
      fontDialog1.ShowColor = true;
      TypeConverter convfs = TypeDescriptor.GetConverter(typeof (FontStyle)); 
      UPFontStyle = (FontStyle) convfs.ConvertFromString(sUPFontstyle);
      fontDialog1.Color = Color.FromArgb(Convert.ToInt32(sUPFontColor));
      fontDialog1.Font = new Font(sUPFontName, fUPFontSize, UPFontStyle, GraphicsUnit.Point);
      if (fontDialog1.ShowDialog() == DialogResult.OK)
      {
        sUPFontName = fontDialog1.Font.Name;
        fUPFontSize = fontDialog1.Font.Size;
        UPFontStyle = fontDialog1.Font.Style;
        sUPFontColor = Convert.ToString(fontDialog1.Color.ToArgb());
        // The colour goes through its string form and back, so the grid shows exactly the value
        // that will be saved.
        dataGridView1.DefaultCellStyle.ForeColor = Color.FromArgb(Convert.ToInt32(sUPFontColor));
        dataGridView1.Font = new Font(sUPFontName, fUPFontSize, UPFontStyle, GraphicsUnit.Point);
        // SetRowFont runs after the grid font is replaced, and the tree then copies the grid's
        // font and text colour.
        SetRowFont(dataGridView1);
        treeView1.Font = dataGridView1.Font;
        treeView1.ForeColor = dataGridView1.DefaultCellStyle.ForeColor;
        hshCFGItems["Upper Pane Font Name"] = sUPFontName;
        // The size is written with the current culture, so 9.75 is stored as "9.75" or "9,75"
        // depending on the locale.
        hshCFGItems["Upper Pane Font Size"] = fUPFontSize.ToString();
        hshCFGItems["Upper Pane Font Style"] = UPFontStyle.ToString();
        hshCFGItems["Upper Pane Font Color"] = sUPFontColor;
      }
    }

    /// <summary>
    /// The lower-pane twin of the font handler, with the same parse, OK-only update and storage.
    /// </summary>
    private void toolStripMenuItem39_Click(object sender, EventArgs e)
    {
      fontDialog1.ShowColor = true;
      TypeConverter convfs = TypeDescriptor.GetConverter(typeof(FontStyle));
      LPFontStyle = (FontStyle)convfs.ConvertFromString(sLPFontstyle);
      fontDialog1.Color = Color.FromArgb(Convert.ToInt32(sLPFontColor));
      fontDialog1.Font = new Font(sLPFontName, fLPFontSize, LPFontStyle, GraphicsUnit.Point);
      if (fontDialog1.ShowDialog() == DialogResult.OK)
      {
        sLPFontName = fontDialog1.Font.Name;
        fLPFontSize = fontDialog1.Font.Size;
        LPFontStyle = fontDialog1.Font.Style;
        sLPFontColor = Convert.ToString(fontDialog1.Color.ToArgb());
        dataGridView2.DefaultCellStyle.ForeColor = Color.FromArgb(Convert.ToInt32(sLPFontColor));
        dataGridView2.Font = new Font(sLPFontName, fLPFontSize, LPFontStyle, GraphicsUnit.Point);
        SetRowFont(dataGridView2);
        treeView2.Font = dataGridView2.Font;
        treeView2.ForeColor = dataGridView2.DefaultCellStyle.ForeColor;
        hshCFGItems["Lower Pane Font Name"] = sLPFontName;
        hshCFGItems["Lower Pane Font Size"] = fLPFontSize.ToString();
        hshCFGItems["Lower Pane Font Style"] = LPFontStyle.ToString();
        hshCFGItems["Lower Pane Font Color"] = sLPFontColor;
      }
    }

    /// <summary>
    /// The upper grid-line colour follows the same pattern as the background: an ARGB decimal
    /// string, a dialog result that is ignored, and a write-back to hshCFGItems.
    /// </summary>
    private void toolStripMenuItem40_Click(object sender, EventArgs e)
    {
      colorDialog1.Color = Color.FromArgb(Convert.ToInt32(sUPGridLineColor));
      colorDialog1.ShowDialog();
      dataGridView1.GridColor = colorDialog1.Color;
      sUPGridLineColor = Convert.ToString(dataGridView1.GridColor.ToArgb());
      hshCFGItems["Upper Pane Grid Line Color"] = sUPGridLineColor;
    }

    /// <summary>
    /// The lower grid-line colour, saved under "Lower Pane Grid Line Color".
    /// </summary>
    private void toolStripMenuItem41_Click(object sender, EventArgs e)
    {
      colorDialog1.Color = Color.FromArgb(Convert.ToInt32(sLPGridLineColor));
      colorDialog1.ShowDialog();
      dataGridView2.GridColor = colorDialog1.Color;
      sLPGridLineColor = Convert.ToString(dataGridView2.GridColor.ToArgb());
      hshCFGItems["Lower Pane Grid Line Color"] = sLPGridLineColor;
    }

    /// <summary>
    /// The column-header font for the upper grid. Unlike the row font, it leaves the tree alone and
    /// does not call SetRowFont.
    /// </summary>
    private void toolStripMenuItem42_Click(object sender, EventArgs e)
    {
      fontDialog1.ShowColor = true;
      TypeConverter convfs = TypeDescriptor.GetConverter(typeof(FontStyle));
      UPCHFontStyle = (FontStyle)convfs.ConvertFromString(sUPCHFontstyle);
      fontDialog1.Color = Color.FromArgb(Convert.ToInt32(sUPCHFontColor));
      fontDialog1.Font = new Font(sUPCHFontName, fUPCHFontSize, UPCHFontStyle, GraphicsUnit.Point);
      if (fontDialog1.ShowDialog() == DialogResult.OK)
      {
        sUPCHFontName = fontDialog1.Font.Name;
        fUPCHFontSize = fontDialog1.Font.Size;
        UPCHFontStyle = fontDialog1.Font.Style;
        sUPCHFontColor = Convert.ToString(fontDialog1.Color.ToArgb());
        dataGridView1.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(Convert.ToInt32(sUPCHFontColor));
        dataGridView1.ColumnHeadersDefaultCellStyle.Font = new Font(sUPCHFontName, fUPCHFontSize, UPCHFontStyle, GraphicsUnit.Point);

        hshCFGItems["Upper Pane Column Headers Font Name"] = sUPCHFontName;
        hshCFGItems["Upper Pane Column Headers Font Size"] = fUPCHFontSize.ToString();
        hshCFGItems["Upper Pane Column Headers Font Style"] = UPCHFontStyle.ToString();
        hshCFGItems["Upper Pane Column Headers Font Color"] = sUPCHFontColor;
      }
    }

    /// <summary>
    /// The column-header font for the lower grid, handled the same way.
    /// </summary>
    private void toolStripMenuItem43_Click(object sender, EventArgs e)
    {
      fontDialog1.ShowColor = true;
      TypeConverter convfs = TypeDescriptor.GetConverter(typeof(FontStyle));
      LPCHFontStyle = (FontStyle)convfs.ConvertFromString(sLPCHFontstyle);
      fontDialog1.Color = Color.FromArgb(Convert.ToInt32(sLPCHFontColor));
      fontDialog1.Font = new Font(sLPCHFontName, fLPCHFontSize, LPCHFontStyle, GraphicsUnit.Point);
      if (fontDialog1.ShowDialog() == DialogResult.OK)
      {
        sLPCHFontName = fontDialog1.Font.Name;
        fLPCHFontSize = fontDialog1.Font.Size;
        LPCHFontStyle = fontDialog1.Font.Style;
        sLPCHFontColor = Convert.ToString(fontDialog1.Color.ToArgb());
        dataGridView2.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(Convert.ToInt32(sLPCHFontColor));
        dataGridView2.ColumnHeadersDefaultCellStyle.Font = new Font(sLPCHFontName, fLPCHFontSize, LPCHFontStyle, GraphicsUnit.Point);
        hshCFGItems["Lower Pane Column Headers Font Name"] = sLPCHFontName;
        hshCFGItems["Lower Pane Column Headers Font Size"] = fLPCHFontSize.ToString();
        hshCFGItems["Lower Pane Column Headers Font Style"] = LPCHFontStyle.ToString();
        hshCFGItems["Lower Pane Column Headers Font Color"] = sLPCHFontColor;
      }
    }

    /// <summary>
    /// The upper header background: it is set even when the dialog is cancelled, which re-applies
    /// the current value.
    /// </summary>
    private void toolStripMenuItem44_Click(object sender, EventArgs e)
    {
      colorDialog1.Color = Color.FromArgb(Convert.ToInt32(sUPCHBackColor));
      colorDialog1.ShowDialog();
      dataGridView1.ColumnHeadersDefaultCellStyle.BackColor = colorDialog1.Color;
      sUPCHBackColor = Convert.ToString(dataGridView1.ColumnHeadersDefaultCellStyle.BackColor.ToArgb());
      hshCFGItems["Upper Pane Column Headers Background Color"] = sUPCHBackColor;
    }

    /// <summary>
    /// The lower header background, with the same cancel behaviour.
    /// </summary>
    private void toolStripMenuItem45_Click(object sender, EventArgs e)
    {
      colorDialog1.Color = Color.FromArgb(Convert.ToInt32(sLPCHBackColor));
      colorDialog1.ShowDialog();
      dataGridView2.ColumnHeadersDefaultCellStyle.BackColor = colorDialog1.Color;
      sLPCHBackColor = Convert.ToString(dataGridView2.ColumnHeadersDefaultCellStyle.BackColor.ToArgb());
      hshCFGItems["Lower Pane Column Headers Background Color"] = sLPCHBackColor;
    }
    /// <summary>
    /// Runs on every repaint. Both assignments just set fixed values, so repeated paints leave
    /// bLoading false and TopMost off.
    /// </summary>
    private void frmMain_Paint(object sender, PaintEventArgs e)
    {
      bLoading = false;
      this.TopMost = false;
    }

    private void toolStripMenuItem46_Click(object sender, EventArgs e)
    {
      RenameFolder(toolStripStatusLabel1.Text, 1);
    }
    private void toolStripMenuItem47_Click(object sender, EventArgs e)
    {
      RenameFolder(toolStripStatusLabel2.Text, 2);
    }
    /// <summary>
    /// Renames the pane's current folder in place, within its parent. "C:\Data\Old" splits into
    /// parent "C:\Data" and name "Old", and the answer "New" gives "C:\Data\New". For "C:\Old" the
    /// parent "C:" gets a backslash, giving "C:\New".
    /// </summary>
    private void RenameFolder(String sFolderName, int nFolderNum)
    {
      int nBS = sFolderName.LastIndexOf("\\");
      // A path without any backslash makes nBS -1, so Substring throws here, outside the try
      // block.
      String sParentDir = sFolderName.Substring(0, nBS);
      String sFldrName = sFolderName.Substring(nBS + 1);
      String sRnmdDir = InputBox("Rename " + '"' + sFldrName + '"' + " to?", sFldrName);
      // An empty or null answer leaves the folder as it was.
      if ((sRnmdDir == null) || (sRnmdDir == ""))
      {
        return;
      }
      if (!sParentDir.EndsWith("\\"))
      {
        sParentDir += "\\";
      }
      String sNewFolderName = sParentDir + sRnmdDir;
      try
      {
        // Errors from Directory.Move, such as a name already in use, are reported in the message
        // box, and neither tree is refreshed.
        Directory.Move(sFolderName, sNewFolderName);
        if (nFolderNum == 1)
        {
          RefreshTreeView1();
        }
        else
        {
          // The lower tree is cloned from the upper one, so that is rebuilt first.
          RefreshTreeView1();
          RefreshTreeView2();
        }
      }
      catch (System.Exception ex)
      {
        MessageBox.Show(ex.Message, "Error Renaming Folder!", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }
    /// <summary>
    /// Moves the whole upper folder into the lower pane. Settings are saved before the copy starts.
    /// </summary>
    private void toolStripMenuItem48_Click(object sender, EventArgs e)
    {
      SaveSettings();
      // The upper folder is copied to the lower pane first, and the delete runs only after a complete copy.
      CopyUpperFolderToLower(true);
      if (!bNoDelete) DeleteUpperFolder();
    }

    /// <summary>
    /// The reverse move, from the lower folder into the upper pane.
    /// </summary>
    private void toolStripMenuItem49_Click(object sender, EventArgs e)
    {
      SaveSettings();
      // The lower folder is copied to the upper pane first, and the delete runs only after a complete copy.
      CopyLowerFolderToUpper(true);
      if (!bNoDelete) DeleteLowerFolder();
    }
    private void toolStripButton3_Click(object sender, EventArgs e)
    {
      Close();
    }

    private void exitToolStripMenuItem1_Click(object sender, EventArgs e)
    {
      Close();
    }
    /// <summary>
    /// A URL used as FileName starts only through shell execution, which opens the registered
    /// browser. If that is unavailable, Start throws and the error box is shown.
    /// </summary>
    private void toolStripMenuItem52_Click(object sender, EventArgs e)
    {
      System.Diagnostics.Process nProc = new System.Diagnostics.Process();
      nProc.StartInfo.FileName = "http://www.browser-vendor.example/turbobrowser.html";
      nProc.EnableRaisingEvents = true;
      try
      {
        nProc.Start();
      }
      catch (System.Exception ex)
      {
        MessageBox.Show(ex.Message, "ERROR ACCESSING WEB SITE", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }

    private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
    {
      frmAbout frmnew = new frmAbout();
      // When unregistered with nNumDaysLeft at 12, the text reads "Trial Version [12 days left]".
      frmnew.sRegister = bRegister ? "Registered Version" : "Trial Version [" + nNumDaysLeft.ToString() + " days left]";
      frmnew.sVersion = "Version " + sVersion;
      frmnew.ShowDialog();
    }

    private void toolStripTextBox1_KeyDown(object sender, KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Return)
      {
        // Non-numeric text is ignored and the threshold kept. For 5000 the tooltip reads "5,000".
        // For 0, the "#,###" format yields an empty number.
        int nThreshold;
        if (!int.TryParse(toolStripTextBox1.Text, out nThreshold))
          return;
        lNumFilesToShow = nThreshold;
        toolStripTextBox1.ToolTipText = String.Format("Turbo mode threshold = {0} files", lNumFilesToShow.ToString("#,###"));
        // The raw text is stored, for example "5000" rather than the "5,000" shown in the tooltip.
        hshCFGItems["Turbo Mode Threshold"] = toolStripTextBox1.Text;
      }
    }

    private void toolStripMenuItem51_Click(object sender, EventArgs e)
    {
      System.Diagnostics.Process nProc = new System.Diagnostics.Process();
      // Both the viewer and the help file are looked for in the application's startup folder.
      nProc.StartInfo.FileName = Application.StartupPath + "\\WinHLP32.exe";
      nProc.StartInfo.Arguments = Path.Combine(Application.StartupPath, "TURBOBROWSER.HLP");
      nProc.EnableRaisingEvents = true;
      try
      {
        nProc.Start();
      }
      catch (System.Exception ex)
      {
        MessageBox.Show(ex.Message, "ERROR LAUNCHING TURBOBROWSER.HLP", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }

    private void exitToolStripMenuItem1_Click_1(object sender, EventArgs e)
    {
      Close();
    }

    /// <summary>
    /// Registers the copy when the entered code equals REGCODE exactly, which is a case-sensitive
    /// comparison. An empty or null entry changes nothing.
    /// </summary>
    private void toolStripMenuItem53_Click(object sender, EventArgs e)
    {
      String sRegCode = InputBox("Enter registration code for " + '"' + sProgramName + " " + sVersion + '"', "");
      if (sRegCode == null || sRegCode == "")
      {
        return;
      }
      if (sRegCode == REGCODE)
      {
        // SaveRegFile runs before bRegister is set, so the registration is written out before the
        // session treats itself as registered.
        SaveRegFile();
        bRegister = true;
        MessageBox.Show("Thank you for purchasing " + '"' + sProgramName + '"', "REGISTERED COPY ACTIVATED", MessageBoxButtons.OK, MessageBoxIcon.Information);
      }
      else
      {
        MessageBox.Show("Invalid registration code!", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        // A wrong code clears bRegister even if an earlier entry in this session had set it.
        bRegister = false;
      }
    }

    private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
    {

    }

    private void toolStripButton4_Click(object sender, EventArgs e)
    {
      RefreshBrowser();
    }

    /// <summary>
    /// Opens the thumbnail window on the active pane's folder. It is refused only when unregistered
    /// with nNumDaysLeft below 0, so a day count of 0 still gets in.
    /// </summary>
    private void toolStripButton5_Click(object sender, EventArgs e)
    {
      if (!bRegister && nNumDaysLeft < 0)
      {
        MessageBox.Show("Sorry! Image browser is only available in the registered version of Turbo Browser.", "Turbo Browser", MessageBoxButtons.OK,
                      MessageBoxIcon.Warning);
        return;
      }
      // Both pane watchers are paused while the modal window is open, and they are resumed
      // afterwards however the window was closed.
      fwatcher1.EnableRaisingEvents = false;
      fwatcher2.EnableRaisingEvents = false;
      frmDisplayThumbnails frmnew = new frmDisplayThumbnails();
      // nActivePane 1 means the upper pane, and any other value uses the lower pane.
      if (nActivePane == 1)
      {
        frmnew.sImageFolder = toolStripStatusLabel1.Text;
        frmnew.sFileSpec = hshCFGItems["File Spec 1"].ToString();
      }
      else
      {
        frmnew.sImageFolder = toolStripStatusLabel2.Text;
        frmnew.sFileSpec = hshCFGItems["File Spec 2"].ToString();
      }
      // Convert.ToInt32 turns a null entry into 0 but throws on text that is not a number.
      frmnew.nTbnImgSizeIdx = Convert.ToInt32(hshCFGItems["Thumbnail Image Size Index"]);
      frmnew.nLeft = Convert.ToInt32(hshCFGItems["Thumbnail Window Left"]);
      frmnew.nTop = Convert.ToInt32(hshCFGItems["Thumbnail Window Top"]);
      frmnew.nWidth = Convert.ToInt32(hshCFGItems["Thumbnail Window Width"]);
      frmnew.nHeight = Convert.ToInt32(hshCFGItems["Thumbnail Window Height"]);
      frmnew.ShowDialog();
      // The window's final position, size and thumbnail size index are written back, so the next
      // opening starts from them.
      hshCFGItems["Thumbnail Window Left"] = frmnew.nLeft.ToString();
      hshCFGItems["Thumbnail Window Top"] = frmnew.nTop.ToString();
      hshCFGItems["Thumbnail Window Width"] = frmnew.nWidth.ToString();
      hshCFGItems["Thumbnail Window Height"] = frmnew.nHeight.ToString();
      hshCFGItems["Thumbnail Image Size Index"] = frmnew.nTbnImgSizeIdx.ToString();
      fwatcher1.EnableRaisingEvents = true;
      fwatcher2.EnableRaisingEvents = true;
    }

    /// <summary>
    /// Stores the item's Checked state as "True" or "False", copies it into
    /// bDisableFolderMonitoring, and then applies it.
    /// </summary>
    private void disableFolderMonitoringToolStripMenuItem_Click(object sender, EventArgs e)
    {
      hshCFGItems["Disable Folder Monitoring"] = disableFolderMonitoringToolStripMenuItem.Checked.ToString();
      bDisableFolderMonitoring = disableFolderMonitoringToolStripMenuItem.Checked;
      FolderMonitoring();
    }
    
    private void FolderMonitoring()
    {
      // With monitoring disabled the label is cleared and the watcher stopped.
      if (bDisableFolderMonitoring)
      {
        toolStripLabel2.Text = null;
        fwatcher.EnableRaisingEvents = false;
        return;
      }
      // The existence check comes first because FileSystemWatcher.Path rejects a directory that
      // does not exist.
      if (Directory.Exists(hshCFGItems["Monitored Folder"].ToString()))
      {
        toolStripLabel2.Text = "Folder to monitor: " + hshCFGItems["Monitored Folder"].ToString();
        fwatcher.Path = hshCFGItems["Monitored Folder"].ToString();
        fwatcher.EnableRaisingEvents = true;
      }
      else
      {
        toolStripLabel2.Text = null;
        fwatcher.EnableRaisingEvents = false;
        MessageBox.Show('"' + hshCFGItems["Monitored Folder"].ToString() + '"' + " not exists!", "MONITORED FOLDER ERROR!", 
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
        // The fallback folder is only stored here. The watcher stays off until FolderMonitoring
        // runs again and picks up the new value.
        hshCFGItems["Monitored Folder"] = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
      }
      // File and folder names, last write and creation time are watched. Attribute and size
      // changes on their own are not in this set.
      fwatcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName |
                              NotifyFilters.LastWrite | NotifyFilters.CreationTime;

      // Add event handlers, once: a handler added earlier is removed first.
      fwatcher.Changed -= new FileSystemEventHandler(OnChanged);
      fwatcher.Created -= new FileSystemEventHandler(OnCreated);
      fwatcher.Deleted -= new FileSystemEventHandler(OnDeleted);
      fwatcher.Renamed -= new RenamedEventHandler(OnRenamed);
      // Removing a delegate that was never added does nothing, so the first call is fine. Later
      // calls keep one subscription of each handler instead of piling them up.
      fwatcher.Changed += new FileSystemEventHandler(OnChanged);
      fwatcher.Created += new FileSystemEventHandler(OnCreated);
      fwatcher.Deleted += new FileSystemEventHandler(OnDeleted);
      fwatcher.Renamed += new RenamedEventHandler(OnRenamed);
    }

    private void toolStripMenuItem60_Click(object sender, EventArgs e)
    {
      // The create, delete and rename alert switches are each stored as "True" or "False" under
      // their own key.
      hshCFGItems["Folder Monitoring File Create Alert"] = toolStripMenuItem60.Checked.ToString();
    }

    private void toolStripMenuItem61_Click(object sender, EventArgs e)
    {
      hshCFGItems["Folder Monitoring File Delete Alert"] = toolStripMenuItem61.Checked.ToString();
    }

    private void toolStripMenuItem62_Click(object sender, EventArgs e)
    {
      hshCFGItems["Folder Monitoring File Rename Alert"] = toolStripMenuItem62.Checked.ToString();
    }
    /// <summary>
    /// Writes the full path of each selected row, one per line, to zipfiles.lst in the current
    /// working directory. It then asks for an archive name and passes that name to zip.bat from the
    /// startup folder.
    /// </summary>
    private void ZipFiles(String sFolder, DataGridView dgv, bool bNewFile)
    {
      // The zipper is looked for only at this fixed path.
      if (!System.IO.File.Exists("C:\\Program Files\\WinZip\\WZZIP.EXE"))
      {
        MessageBox.Show("Missing C:\\Program Files\\WinZip\\WZZIP.EXE!", "WinZip Command Line Support Add-On Required", 
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
        return;
      }
      String sListFile = "zipfiles.lst";
      String sSourceFile = null;
      String sTarget = null;
      String sSelFileName = null;
      // FileMode.Create truncates any list left by an earlier run, so the file holds only this
      // selection.
      using (FileStream fs = new FileStream(sListFile, FileMode.Create))
      {
        StreamWriter sw = new StreamWriter(fs);
        for (int iter = 0; iter < dgv.SelectedRows.Count; iter++)
        {
          sSelFileName = dgv.SelectedRows[iter].Cells["File Name"].Value.ToString();
          // "report.v2.txt" gives "report.v2". A name without a dot leaves sTarget as an earlier
          // row set it, or null, so the default archive name comes from the last selected name
          // that has a dot.
          if (sSelFileName.IndexOf(".") > -1)
          {
            sTarget = sSelFileName.Substring(0, sSelFileName.LastIndexOf("."));
          }
          if (sFolder.EndsWith("\\"))
          {
            sSourceFile = sFolder + sSelFileName;
          }
          else
          {
            sSourceFile = sFolder + "\\" + sSelFileName;
          }
          sw.WriteLine(sSourceFile);
        }
        // The writer is flushed and closed before the stream, so every line is on disk before
        // zip.bat is launched.
        sw.Flush();
        sw.Close();
        fs.Close();
      }
      String saveName = null;
      // Initialize the SaveFileDialog to specify the zip file name.
      saveFileDialog1.Title = "Zip file name?";
      saveFileDialog1.Filter = "Zip (*.zip)|*.zip";
      saveFileDialog1.FileName = sTarget;
      saveFileDialog1.InitialDirectory = sFolder;
      saveFileDialog1.RestoreDirectory = true;
      // Determine whether the user selected a file name from the saveFileDialog.

      if (saveFileDialog1.ShowDialog() == DialogResult.OK)
      {
        saveName = saveFileDialog1.FileName;
      }
      else
      {
        // Cancelling the save dialog returns, and the caller still refreshes.
        return;
      }
      // With bNewFile set, an existing archive of that name is deleted first, so a fresh one is
      // built. Otherwise the existing file is left in place.
      if (bNewFile && System.IO.File.Exists(saveName))
      {
        System.IO.File.Delete(saveName);
      }
      LaunchObject(Application.StartupPath + "\\zip.bat", saveFileDialog1.FileName, true);
    }

    /// <summary>
    /// Builds a new archive from the upper pane's selection, saving settings first.
    /// </summary>
    private void toolStripMenuItem63_Click(object sender, EventArgs e)
    {
      SaveSettings();
      ZipFiles(toolStripStatusLabel1.Text, dataGridView1, true);
    }

    /// <summary>
    /// Zips the upper selection without deleting an existing archive of the chosen name, then
    /// refreshes the browser.
    /// </summary>
    private void toolStripMenuItem64_Click(object sender, EventArgs e)
    {
      SaveSettings();
      ZipFiles(toolStripStatusLabel1.Text, dataGridView1, false);
      // A cancel click left in bCancel is reset here, so the next fill runs.
      if (bCancel)
      {
        bCancel = false;
        return;
      }
      RefreshBrowser();
    }
  }
}
