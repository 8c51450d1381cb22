/*
 * Runs the folder and file commands for the two panes: drive details, folder sizes, removing,
 * emptying and creating folders, copying a folder from one pane into the other, renaming and
 * creating files, and making desktop shortcuts. Everything with "1" or "Upper" works on the upper
 * pane and takes its folder path from toolStripStatusLabel1.Text; the "2" or "Lower" twins use
 * toolStripStatusLabel2.Text. The copy commands share nFc, nNumFiles and sFolderSize with the
 * recursive CopyDirectory, which drives the progress bar, and they leave bNoDelete false only
 * after a copy that returned success. The FileSystemWatcher handlers either write the latest
 * change into toolStripLabel2, whose Tag the right-click handler reads back, or reload a pane's
 * grid unless bOnce1 or bOnce2 is set. After a removal, RefreshBrowser rebuilds both panes and
 * stops early when bQuit is set.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Diagnostics;
using IWshRuntimeLibrary;
using System.Security.Principal;
using System.Timers;



namespace TurboBrowser
{
	public partial class frmMain : System.Windows.Forms.Form
	{
		void getFolderSizeToolStripMenuItem1_Click(object sender, EventArgs e)
		{
			// A path of exactly three characters is taken as a drive root such as "C:\", so
			// Substring(0, 2) gives "C:" for DriveInfo; any longer path gets a non-recursive
			// folder size instead.
			if (toolStripStatusLabel2.Text.Length == 3)
			{
				string sDrive = toolStripStatusLabel2.Text.Substring(0, 2);
				DriveInfo d = new DriveInfo(sDrive);
				// TotalSize and the other DriveInfo properties throw when the drive is not ready,
				// for example an empty card reader, and the catch turns that into a warning box.
				try
				{
					string s = "Total Size = " + sGetFileSize(d.TotalSize) + "\r";
					s += "Available = " + sGetFileSize(d.TotalFreeSpace) + "\r";
					s += "Format = " + d.DriveFormat + "\r";
					s += "Type = " + d.DriveType + "\r";
					MessageBox.Show(s, "Drive " + sDrive, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, string.Format("Drive {0} error!", d), MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}

			}
			else
			{
				GetFolderSize(toolStripStatusLabel2.Text, false);
			}
		}

		/// <summary>
		/// Recursive size of the upper pane's folder; the handler below does the same for the lower
		/// pane.
		/// </summary>
		void getFolderSizetoolStripStatusLabel1TexttrueToolStripMenuItem_Click(object sender, EventArgs e)
		{
			GetFolderSize(toolStripStatusLabel1.Text, true);
		}

		void getFolderSizeIncludingAllSubFoldersToolStripMenuItem_Click(object sender, EventArgs e)
		{
			GetFolderSize(toolStripStatusLabel2.Text, true);
		}

		/// <summary>
		/// Removes the upper pane's folder with its whole subtree, moves the pane up one level,
		/// saves the saved tree position and reloads both panes.
		/// </summary>
		private void DeleteUpperFolder()
		{
			this.Cursor = Cursors.WaitCursor;
			this.Text = "BUSY: Removing " + toolStripStatusLabel1.Text + "...";
			Application.DoEvents();

			Flash(1);

			Process pr = new Process();
			pr.EnableRaisingEvents = false;

			// For "D:\Old Stuff" this builds /c RD "D:\Old Stuff" /q /s: the quotes keep names
			// with spaces in one argument, /s removes the whole subtree and /q skips the
			// confirmation prompt.
			string sArg0 = "/c RD " + '"' + toolStripStatusLabel1.Text + '"' + " /q /s";
			try
			{
				if (toolStripStatusLabel1.Text.IndexOf('%') >= 0)
				{
					// the command shell would expand parts of such a name
					Directory.Delete(toolStripStatusLabel1.Text, true);
				}
				else
				{
					pr.StartInfo.FileName = "cmd.exe";
					pr.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
					pr.StartInfo.Arguments = sArg0;

					pr.Start();
					// Blocks until cmd ends, so the pane state below is only rebuilt after the
					// removal has run; a failed removal goes to the error message below.
					pr.WaitForExit();
					// A non-zero exit code from cmd is the only sign of a failed RD; throwing here
					// skips the pane update and goes to the error box.
					if (pr.ExitCode != 0)
						throw new IOException(toolStripStatusLabel1.Text + " could not be removed.");
					pr.Close();
				}

				// Moves the upper pane one level up and clears every deeper level; with
				// nCurrentLevel1 at 3 and nNumLevels at 10 it becomes 2 and entries 3 to 9 of
				// arNodes1 become -1.
				nCurrentLevel1 = nCurrentLevel1 - 1;
				for (int i = nCurrentLevel1 + 1; i < nNumLevels; i++)
					arNodes1[i] = -1;
				sUpperPaneFolder = sParentNode1;
				GetDesktopUpperFolder();
				try
				{
					// FileMode.Create truncates any earlier file, so after this block it holds
					// exactly one line per arNodes1 entry, in level order.
					FileStream fs = new FileStream(sNodes1FileName, FileMode.Create);
					using (StreamWriter sw = new StreamWriter(fs))
					{
						for (int i = 0; i <= arNodes1.GetLength(0) - 1; i++)
							sw.WriteLine(arNodes1[i].ToString());
						sw.Flush();
						sw.Close();
						fs.Close();
					}
				}
				catch (Exception ex)
				{
					// A failed save of the tree position is only reported; the removal has already
					// happened and the refresh below still runs.
					MessageBox.Show(ex.Message, "ERROR SAVING TREEVIEW1", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}

				// Settings are saved before the refresh, so they are written even when a restart
				// ends this instance.
				SaveSettings();
				RefreshBrowser();
				// A restart on the way (a tree position gone after a move) ends this instance.
				if (bQuit) return;

				this.Text = sProgramName;

				Flash(0);

				this.Cursor = Cursors.Default;
			}
			catch (Exception ex)
			{
				// Reached when cmd fails, Directory.Delete throws or a later step throws; the
				// title, flash state and cursor are restored so the form does not stay in its busy
				// state.
				MessageBox.Show(ex.Message, "UPPER FOLDER REMOVING ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
				this.Text = sProgramName;
				Flash(0);
				this.Cursor = Cursors.Default;
			}
		}

		void removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem_Click(object sender, EventArgs e)
		{
			DeleteUpperFolder();
		}

		/// <summary>
		/// Lower-pane twin of DeleteUpperFolder, using nCurrentLevel2, arNodes2 and
		/// sNodes2FileName; unlike the upper version it finishes with Restart() instead of
		/// resetting the title, flash state and cursor.
		/// </summary>
		private void DeleteLowerFolder()
		{
			this.Cursor = Cursors.WaitCursor;
			this.Text = "BUSY: Removing " + toolStripStatusLabel2.Text + "...";
			Application.DoEvents();

			Flash(1);

			Process pr = new Process();
			pr.EnableRaisingEvents = false;

			string sArg0 = "/c RD " + '"' + toolStripStatusLabel2.Text + '"' + " /q /s";
			try
			{
				if (toolStripStatusLabel2.Text.IndexOf('%') >= 0)
				{
					// the command shell would expand parts of such a name
					Directory.Delete(toolStripStatusLabel2.Text, true);
				}
				else
				{
					pr.StartInfo.FileName = "cmd.exe";
					pr.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
					pr.StartInfo.Arguments = sArg0;

					pr.Start();
					pr.WaitForExit();
					if (pr.ExitCode != 0)
						throw new IOException(toolStripStatusLabel2.Text + " could not be removed.");
					pr.Close();
				}

				nCurrentLevel2 = nCurrentLevel2 - 1;
				for (int i = nCurrentLevel2 + 1; i < nNumLevels; i++)
					arNodes2[i] = -1;
				sLowerPaneFolder = sParentNode2;
				GetDesktopLowerFolder();
				try
				{
					FileStream fs = new FileStream(sNodes2FileName, FileMode.Create);
					using (StreamWriter sw = new StreamWriter(fs))
					{
						for (int i = 0; i <= arNodes2.GetLength(0) - 1; i++)
							sw.WriteLine(arNodes2[i].ToString());
						sw.Flush();
						sw.Close();
						fs.Close();
					}
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, "ERROR SAVING TREEVIEW2", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}

				SaveSettings();
				RefreshBrowser();
				// A restart on the way (a tree position gone after a move) ends this instance.
				if (bQuit) return;
				Restart();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "LOWER FOLDER REMOVING ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
				this.Text = sProgramName;
				Flash(0);
				this.Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// Each tree is reloaded before its grid, upper pane first; a bQuit check after each tree
		/// refresh keeps the later steps from running on an instance that is ending.
		/// </summary>
		private void RefreshBrowser()
		{
			RefreshTreeView1();
			// As in SetUpTree: a restored tree position that no longer exists restarts the program.
			if (bQuit) return;
			PopulateGridView1();
			RefreshTreeView2();
			if (bQuit) return;
			PopulateGridView2();
		}

		void removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem1_Click(object sender, EventArgs e)
		{
			DeleteLowerFolder();
		}

		void toolStripMenuItem1_Click(object sender, EventArgs e)
		{
			SaveSettings();
			CopyUpperFolderToLower(true);
		}

		/// <summary>
		/// Copies the upper pane's folder, as a new sub-folder of the same name, into the lower
		/// pane's folder, then rebuilds the lower tree and grid; bRecursive decides whether
		/// sub-folders are copied too.
		/// </summary>
		private void CopyUpperFolderToLower(bool bRecursive)
		{
			// Both pane watchers are switched off first, so the many file events of the copy do
			// not trigger grid reloads while it runs.
			fwatcher1.EnableRaisingEvents = false; // disable monitoring
			fwatcher2.EnableRaisingEvents = false; // disable monitoring

			this.Cursor = Cursors.WaitCursor;
			this.Text = "BUSY: Copying to " + toolStripStatusLabel2.Text + "...";
			Application.DoEvents();

			// get the folder size/file count to look for readonly files/folders
			DirectoryInfo dir = new DirectoryInfo(toolStripStatusLabel1.Text);
			// The size walk runs before copying because nNumFiles becomes the progress bar's
			// maximum, and sFolderSize and nNumFolders feed the status line.
			sFolderSize = sGetFileSize(lCalculateDirectorySize(dir, true));
			toolStripStatusLabel.Text = String.Format("{0} [{1} file(s) in {2} folder(s)]", sFolderSize, nNumFiles.ToString("#,###"), nNumFolders.ToString("#,###"));
			Application.DoEvents();

			string sSourceFolder = toolStripStatusLabel1.Text;
			// Takes the last path part as the new folder name: source "D:\Data\Photos" with target
			// "E:\Backup" gives "E:\Backup\Photos", and with target "E:\" gives "E:\Photos". A
			// drive-root source such as "D:\" yields an empty name, so the copy goes straight into
			// the target folder.
			string sFolderName = sSourceFolder.Substring(sSourceFolder.LastIndexOf(@"\") + 1);
			string sTargetFolder = toolStripStatusLabel2.Text;
			string sDestFolder = null;
			if (sTargetFolder.EndsWith(@"\") == true)
				sDestFolder = sTargetFolder + sFolderName;
			else
				sDestFolder = sTargetFolder + @"\" + sFolderName;

			System.Diagnostics.Stopwatch sw = new System.Diagnostics.Stopwatch();
			// The stopwatch only runs when elapsed time is shown; otherwise it is never started
			// and is not read below.
			if (bShowElapsedTime == true)
			{
				sw.Reset();
				sw.Start();
			}
			bNoDelete = true; // a move deletes the source only after a complete copy
			// Yes passes overwrite true to FileInfo.CopyTo, so files already at the destination
			// are replaced; No passes false, and then the first existing destination file makes
			// CopyTo throw, which stops copying at that folder level.
			DialogResult dr = MessageBox.Show("Overwrite read-only files?", "WARNING!", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
			if (dr != DialogResult.Cancel)
			{
				try
				{
					// show the progress bar
					toolStripProgressBar2.Visible = true;
					toolStripProgressBar2.Maximum = nNumFiles;
					// nFc counts copied files across every level of the recursive CopyDirectory
					// calls and is the progress bar's value, so it must start at zero.
					nFc = 0;
					if (dr == DialogResult.Yes)
						bNoDelete = !CopyDirectory(toolStripStatusLabel1.Text, sDestFolder, true, bRecursive);
					if (dr == DialogResult.No)
						bNoDelete = !CopyDirectory(toolStripStatusLabel1.Text, sDestFolder, false, bRecursive);

					Flash(1);
					nFc = 0;
					toolStripProgressBar2.Visible = false;

					// Only the lower pane is rebuilt, since only its folder gained content.
					CloneTreeView(treeView1, treeView2);
					ExpandNode2();
					PopulateGridView2();
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, "COPY TO LOWER FOLDER ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			this.Text = sProgramName;

			Flash(0);

			this.Cursor = Cursors.Default;

			if (bShowElapsedTime == true)
			{
				// Milliseconds to seconds: 2500 ms gives 2.5 second(s).
				string sOut = "Copy operation took " + (sw.ElapsedMilliseconds * .001) + " second(s)";
				MessageBox.Show(sOut, "FOLDER COPY", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		/// <summary>
		/// Copies the files of SourcePath into DestinationPath, creating it when needed, and then
		/// each sub-folder by calling itself when bRecursive is true. It returns false only when
		/// this level throws, after a warning box; the results of the nested calls are not checked,
		/// so a failure in a sub-folder shows its own box while the caller goes on and returns
		/// true. A source folder that does not exist copies nothing and returns true.
		/// </summary>
		private bool CopyDirectory(string SourcePath, string DestinationPath, bool overwriteexisting, bool bRecursive) 
		{
			try
			{
				// Both paths get a trailing backslash so file and folder names can be appended
				// directly; "D:\Data" becomes "D:\Data\" and "E:\" stays as it is.
				SourcePath = SourcePath.EndsWith(@"\") ? SourcePath : SourcePath + @"\";
				DestinationPath = DestinationPath.EndsWith(@"\") ? DestinationPath : DestinationPath + @"\";
 
				if (Directory.Exists(SourcePath)) 
				{
					if (Directory.Exists(DestinationPath) == false) 
					{
						Directory.CreateDirectory(DestinationPath);
					}
 
					FileInfo fileinfo;
					foreach (string s in Directory.GetFiles(SourcePath))
					{
						fileinfo = new FileInfo(s);
						fileinfo.CopyTo(DestinationPath + fileinfo.Name, overwriteexisting);
						nFc++;
						// Shows the running count against the total from the earlier size walk,
						// for example "Copying file 12 of 340", along with the file's name and
						// byte length.
						toolStripStatusLabel.Text = String.Format("Total folder size = {0} : Copying file {1} of {2} [{3} ("
							+ fileinfo.Length.ToString("#,###") + " bytes)]...",
							sFolderSize,
							nFc.ToString("#,###"), 
							nNumFiles.ToString("#,###"),
							fileinfo.Name);
						// DoEvents keeps the form painting and lets a cancel click set bCancel
						// between files; it is checked after every file.
						Application.DoEvents();
						toolStripProgressBar2.Value = nFc;

						if (bCancel == true)
							Restart();
					}

					if (bRecursive == true)
					{
						DirectoryInfo dirinfo;
						foreach (string s in Directory.GetDirectories(SourcePath))
						{
							dirinfo = new DirectoryInfo(s);
							// Each sub-folder is recreated under the destination with the same
							// name and copied with the same overwrite choice.
							CopyDirectory(s, DestinationPath + dirinfo.Name, overwriteexisting, true);
						}
					}
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return false;
			}
			return true;
		}

		/// <summary>
		/// Lower-to-upper twin of CopyUpperFolderToLower. Here the CopyDirectory calls sit outside
		/// the try, and the upper tree is cleared and rebuilt through fe.CreateTree instead of
		/// being cloned.
		/// </summary>
		private void CopyLowerFolderToUpper(bool bRecursive)
		{
			fwatcher1.EnableRaisingEvents = false; // disable monitoring
			fwatcher2.EnableRaisingEvents = false; // disable monitoring

			this.Cursor = Cursors.WaitCursor;
			this.Text = "BUSY: Copying to " + toolStripStatusLabel1.Text + "...";
			Application.DoEvents();

			// get the folder size/file count to look for readonly files/folders
			DirectoryInfo dir = new DirectoryInfo(toolStripStatusLabel2.Text);
			sFolderSize = sGetFileSize(lCalculateDirectorySize(dir, true));
			toolStripStatusLabel.Text = String.Format("{0} [{1} file(s) in {2} folder(s)]", sFolderSize, nNumFiles.ToString("#,###"), nNumFolders.ToString("#,###"));
			Application.DoEvents();

			string sSourceFolder = toolStripStatusLabel2.Text;
			string sFolderName = sSourceFolder.Substring(sSourceFolder.LastIndexOf(@"\") + 1);
			string sTargetFolder = toolStripStatusLabel1.Text;
			string sDestFolder = null;
			if (sTargetFolder.EndsWith(@"\") == true)
				sDestFolder = sTargetFolder + sFolderName;
			else
				sDestFolder = sTargetFolder + @"\" + sFolderName;

			System.Diagnostics.Stopwatch sw = new System.Diagnostics.Stopwatch();
			if (bShowElapsedTime == true)
			{
				sw.Reset();
				sw.Start();
			}
			bNoDelete = true; // a move deletes the source only after a complete copy
			DialogResult dr = MessageBox.Show("Overwrite read-only files?", "WARNING!", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
			if (dr != DialogResult.Cancel)
			{
				// show the progress bar
				toolStripProgressBar2.Visible = true;
				toolStripProgressBar2.Maximum = nNumFiles;
				nFc = 0;
				if (dr == DialogResult.Yes)
					bNoDelete = !CopyDirectory(toolStripStatusLabel2.Text, sDestFolder, true, bRecursive);
				if (dr == DialogResult.No)
					bNoDelete = !CopyDirectory(toolStripStatusLabel2.Text, sDestFolder, false, bRecursive);

				try
				{
					Flash(1);
					nFc = 0;
					toolStripProgressBar2.Visible = false;
					// The nodes are cleared first so CreateTree does not add a second set of nodes
					// to the existing tree.
					treeView1.Nodes.Clear();

					fe.CreateTree(treeView1);

					ExpandNode1();
					PopulateGridView1();
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, "COPY TO UPPER FOLDER ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			this.Text = sProgramName;
			Flash(0);
			this.Cursor = Cursors.Default;
			if (bShowElapsedTime == true)
			{
				string sOut = "Copy operation took " + (sw.ElapsedMilliseconds * .001) + " second(s)";
				MessageBox.Show(sOut, "FOLDER COPY", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		void toolStripMenuItem7_Click(object sender, EventArgs e)
		{
			SaveSettings();
			CopyLowerFolderToUpper(true);
		}

		/// <summary>
		/// Watcher handler for created items, active only while toolStripMenuItem60 is checked;
		/// OnDeleted and OnRenamed below follow the same pattern under items 61 and 62.
		/// </summary>
		private void OnCreated(object source, FileSystemEventArgs e)
		{
			if (toolStripMenuItem60.Checked)
			{
				// FileSystemWatcher can raise its events on a worker thread; BeginInvoke then
				// posts the label update to the UI thread without blocking the watcher.
				if (this.splitContainer1.InvokeRequired == true)
				{
					this.BeginInvoke(new MethodInvoker(delegate
						{
							// The Tag keeps the full path wrapped in double quotes;
							// toolStripLabel2_MouseDown strips the first and last characters to
							// get the bare path back.
							toolStripLabel2.Tag = @"""" + e.FullPath + @"""";
							// The text is the quoted path, the change type such as [Created], and
							// the current time as hours, minutes, seconds and AM/PM, then
							// month/day/year.
							toolStripLabel2.Text = @"""" + e.FullPath + @"""" + " [" + e.ChangeType + "] at " + System.DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
						}));
				}
				else
				{
					toolStripLabel2.Tag = @"""" + e.FullPath + @"""";
					toolStripLabel2.Text = @"""" + e.FullPath + @"""" + " [" + e.ChangeType + "] at " + System.DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
				}
			}
		}

		/// <summary>
		/// Reloads the upper grid on each watcher event unless bOnce1 is set; the other numbered
		/// handlers do the same for their pane with bOnce1 or bOnce2.
		/// </summary>
		private void OnCreated1(object source, FileSystemEventArgs e)
		{
			if(bOnce1==false)
				PopulateGridView1();
		}

		private void OnCreated2(object source, FileSystemEventArgs e)
		{
			if (bOnce2 == false)
			{
				PopulateGridView2();
			}
		}

		private void OnDeleted(object source, FileSystemEventArgs e)
		{
			if (toolStripMenuItem61.Checked)
			{
				if (this.splitContainer1.InvokeRequired == true)
				{
					this.BeginInvoke(new MethodInvoker(delegate
						{
							toolStripLabel2.Tag = @"""" + e.FullPath + @"""";
							toolStripLabel2.Text = @"""" + e.FullPath + @"""" + " [" + e.ChangeType + "] at " + System.DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
						}));
				}
				else
				{
					toolStripLabel2.Tag = @"""" + e.FullPath + @"""";
					toolStripLabel2.Text = @"""" + e.FullPath + @"""" + " [" + e.ChangeType + "] at " + System.DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
				}
			}
		}

		private void OnDeleted1(object source, FileSystemEventArgs e)
		{
			if (bOnce1 == false)
				PopulateGridView1();
		}

		private void OnDeleted2(object source, FileSystemEventArgs e)
		{
			if (bOnce2 == false)
			{
				PopulateGridView2();
			}
		}

		private void OnChanged(object source, FileSystemEventArgs e)
		{
		}

		private void OnRenamed(object source, RenamedEventArgs e)
		{
			if (toolStripMenuItem62.Checked)
			{
				if (this.splitContainer1.InvokeRequired == true)
				{
					this.BeginInvoke(new MethodInvoker(delegate
					{
						// The Tag gets the new full path, so a right-click shows details for the
						// file under its new name, while the text shows old and new names only.
						toolStripLabel2.Tag = @"""" + e.FullPath + @"""";
						toolStripLabel2.Text = @""""
							+ e.OldName + @""""
							+ " renamed to "
							+ @""""
							+ e.Name + @"""" + " at " + System.DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
					}));
				}
				else
				{
					toolStripLabel2.Tag = @"""" + e.FullPath + @"""";
					toolStripLabel2.Text = @""""
						+ e.OldName + @""""
						+ " renamed to "
						+ @""""
						+ e.Name + @"""" + " at " + System.DateTime.Now.ToString("h:mm:ss tt on MM/dd/yyyy");
				}
			}
		}

		private void OnRenamed1(object source, RenamedEventArgs e)
		{
			if (bOnce1 == false)
				PopulateGridView1();
		}

		private void OnRenamed2(object source, RenamedEventArgs e)
		{
			if (bOnce2 == false)
			{
				PopulateGridView2();
			}
		}

		private void OnChanged1(object source, FileSystemEventArgs e)
		{
			if (bOnce1 == false)
				PopulateGridView1();
		}

		private void OnChanged2(object source, FileSystemEventArgs e)
		{
			if (bOnce2 == false)
			{
				PopulateGridView2();
			}
		}

		private void toolStripLabel2_Click(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// A right-click on the change label shows details of the last reported item, using the
		/// path kept in the Tag.
		/// </summary>
		private void toolStripLabel2_MouseDown(object sender, MouseEventArgs e)
		{
			if (toolStripLabel2.Tag != null)
			{
				if (e.Button == MouseButtons.Right)
				{
					// If our label is showing DELETED, we don't need to show file info.
					if (toolStripLabel2.Text.IndexOf("[Deleted]") == -1)
					{
						string s = toolStripLabel2.Tag.ToString();
						// Strips the closing quote, then the opening one: "\"C:\\a.txt\"" becomes
						// "C:\\a.txt".
						s = s.Substring(0, s.Length - 1);
						s = s.Substring(1, s.Length - 1);
						MessageBox.Show(sGetFileInfo(s), s, MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
				}
			}
		}

		/// <summary>
		/// Lets the user pick the folder to watch, starting the dialog at the saved "Monitored
		/// Folder" when there is one, and on OK stores the choice back into hshCFGItems and points
		/// fwatcher at it.
		/// </summary>
		private void toolStripMenuItem20_Click(object sender, EventArgs e)
		{
			if (hshCFGItems["Monitored Folder"] != null)
				folderBrowserDialog1.SelectedPath = hshCFGItems["Monitored Folder"].ToString();
			folderBrowserDialog1.Description = "Select folder to monitor...";
			DialogResult ret = folderBrowserDialog1.ShowDialog();
			if (ret == DialogResult.OK)
			{
				toolStripLabel2.Text = folderBrowserDialog1.SelectedPath;
				toolStripLabel2.ToolTipText = "Folder to monitor: " + folderBrowserDialog1.SelectedPath;
				hshCFGItems["Monitored Folder"] = folderBrowserDialog1.SelectedPath;
				fwatcher.Path = hshCFGItems["Monitored Folder"].ToString();
			}
		}

		private void toolStripMenuItem24_Click(object sender, EventArgs e)
		{
		}

		private void toolStripMenuItem25_Click(object sender, EventArgs e)
		{
		}

		private void toolStripMenuItem26_Click(object sender, EventArgs e)
		{
		}

		private void toolStripMenuItem23_Click(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Empties the upper pane's folder by removing it and creating it again under the same
		/// path.
		/// </summary>
		private void toolStripMenuItem10_Click(object sender, EventArgs e)
		{
			// The path is read before the removal, which moves the upper pane to the parent
			// folder.
			string sCurFolder = toolStripStatusLabel1.Text;
			DeleteUpperFolder();
			try
			{
				Directory.CreateDirectory(sCurFolder);
				RefreshTreeView1();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "ERROR (toolStripMenuItem10_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Lower-pane version: removes the folder and recreates it under the path read first.
		/// </summary>
		private void toolStripMenuItem11_Click(object sender, EventArgs e)
		{
			string sCurFolder = toolStripStatusLabel2.Text;
			DeleteLowerFolder();
			try
			{
				Directory.CreateDirectory(sCurFolder);
				RefreshTreeView2();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "ERROR (toolStripMenuItem11_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Opens the selected upper-grid file through LaunchObject with "Notepad"; the next handler
		/// passes the file itself instead.
		/// </summary>
		private void toolStripMenuItem12_Click(object sender, EventArgs e)
		{
			string saFn = null;
			// SelectedRows[0] throws when no row is selected.
			string sSelFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();

			// if your're in the root folder...
			if (dataGridView1[2, 0].Value == null)
			{
				saFn = sSelFileName;
			}
			else
			{
				saFn = toolStripStatusLabel1.Text + @"\" + sSelFileName;
			}
			LaunchObject("Notepad", saFn, false);
		}

		private void toolStripMenuItem13_Click(object sender, EventArgs e)
		{
			string saFn = null;
			string sSelFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();

			// if your're in the root folder...
			if (dataGridView1[2, 0].Value == null)
			{
				saFn = sSelFileName;
			}
			else
			{
				saFn = toolStripStatusLabel1.Text + @"\" + sSelFileName;
			}
			LaunchObject(saFn, null, false);
		}

		private void toolStripMenuItem21_Click(object sender, EventArgs e)
		{
			string saFn = null;
			string sSelFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();

			// if your're in the root folder...
			if (dataGridView2[2, 0].Value == null)
			{
				saFn = sSelFileName;
			}
			else
			{
				saFn = toolStripStatusLabel2.Text + @"\" + sSelFileName;
			}
			LaunchObject("Notepad", saFn, false);
		}

		private void toolStripMenuItem22_Click(object sender, EventArgs e)
		{
			string saFn = null;
			string sSelFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();

			// if your're in the root folder...
			if (dataGridView2[2, 0].Value == null)
			{
				saFn = sSelFileName;
			}
			else
			{
				saFn = toolStripStatusLabel2.Text + @"\" + sSelFileName;
			}
			LaunchObject(saFn, null, false);
		}

		/// <summary>
		/// Creates a desktop shortcut to the selected upper-grid file; the root check here looks at
		/// the trailing backslash of the folder path, so "C:\" plus "a.exe" gives "C:\a.exe" with
		/// no doubled separator.
		/// </summary>
		private void toolStripMenuItem14_Click(object sender, EventArgs e)
		{
			string saFn = null;
			string sSelFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();

			// if your're in the root folder...
			if (toolStripStatusLabel1.Text.EndsWith(@"\") == true)
			{
				saFn = toolStripStatusLabel1.Text + sSelFileName;
			}
			else
			{
				saFn = toolStripStatusLabel1.Text + @"\" + sSelFileName;
			}
			CreateDesktopShortcut(saFn);
		}

		private void toolStripMenuItem15_Click(object sender, EventArgs e)
		{
			string saFn = null;
			string sSelFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();

			// if your're in the root folder...
			if (toolStripStatusLabel2.Text.EndsWith(@"\") == true)
			{
				saFn = toolStripStatusLabel2.Text + sSelFileName;
			}
			else
			{
				saFn = toolStripStatusLabel2.Text + @"\" + sSelFileName;
			}
			CreateDesktopShortcut(saFn);
		}

		/// <summary>
		/// Creates a .lnk on the current user's desktop for saFn, named by the user, with saFn's
		/// folder as the working directory.
		/// </summary>
		private void CreateDesktopShortcut(string saFn)
		{
			// get the program name...
			int nLastSlash = saFn.LastIndexOf(@"\");
			// For "C:\Tools\app.exe" the suggested name is "Shortcut to app.exe"; an empty or
			// cancelled answer makes no shortcut.
			string sPgmName = "Shortcut to " + saFn.Substring(nLastSlash + 1);
			string saHotName = InputBox("Shortcut name?", sPgmName);
			if (saHotName != null && saHotName != "")
				sPgmName = saHotName;
			else
				return;

			// make the path name
			string saPath = saFn.Substring(0, nLastSlash);

			// get the current logged-in user name
			string sWhoAmi = WindowsIdentity.GetCurrent().Name;
			int nInd = sWhoAmi.IndexOf(@"\");
			if (nInd > 0)
				sWhoAmi = sWhoAmi.Substring(nInd + 1);

			WshShell = new WshShellClass();
			// The .lnk goes straight into the desktop folder; a shortcut with the same file name
			// already there is overwritten by Save.
			IWshShortcut Shortcut = (IWshShortcut)WshShell.CreateShortcut(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), sPgmName + ".lnk"));
			Shortcut.TargetPath = saFn;
			Shortcut.Description = sPgmName;
			Shortcut.WorkingDirectory = saPath;
			Shortcut.Save();
		}

		/// <summary>
		/// Renames the selected upper-grid file; the old and new full paths are kept in the form
		/// fields sOldFileName, sFullOldFileName and sFullNewFileName.
		/// </summary>
		private void toolStripMenuItem16_Click(object sender, EventArgs e)
		{
			sOldFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();

			// if your're in the root folder...
			if (dataGridView1[2, 0].Value == null)
			{
				sFullOldFileName = sOldFileName;
			}
			else
			{
				if (toolStripStatusLabel1.Text.EndsWith(@"\") == true)
					sFullOldFileName = toolStripStatusLabel1.Text + sOldFileName;
				else
					sFullOldFileName = toolStripStatusLabel1.Text + @"\" + sOldFileName;
			}
			// The old name is offered as the default; an empty or cancelled answer leaves the file
			// untouched.
			string saHotName = InputBox("New file name?", sOldFileName);
			if (saHotName == null || saHotName == "")
				return;
			else
			{
				// if your're in the root folder...
				if (dataGridView1[2, 0].Value == null)
				{
					sFullNewFileName = saHotName;
				}
				else
				{
					if (toolStripStatusLabel1.Text.EndsWith(@"\") == true)
						sFullNewFileName = toolStripStatusLabel1.Text + saHotName;
					else
						sFullNewFileName = toolStripStatusLabel1.Text + @"\" + saHotName;
				}
			}
			try
			{
				// rename the file
				System.IO.File.Move(sFullOldFileName, sFullNewFileName);
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Error Renaming File!", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			// The grid is reloaded whether or not the rename worked.
			PopulateGridView1();
		}

		private void toolStripMenuItem17_Click(object sender, EventArgs e)
		{
			sOldFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();

			// if your're in the root folder...
			if (dataGridView2[2, 0].Value == null)
			{
				sFullOldFileName = sOldFileName;
			}
			else
			{
				if(toolStripStatusLabel2.Text.EndsWith(@"\") == true)
					sFullOldFileName = toolStripStatusLabel2.Text + sOldFileName;
				else
					sFullOldFileName = toolStripStatusLabel2.Text + @"\" + sOldFileName;
			}
			string saHotName = InputBox("New file name?", sOldFileName);
			if (saHotName == null || saHotName == "")
				return;
			else
			{
				// if your're in the root folder...
				if (dataGridView2[2, 0].Value == null)
				{
					sFullNewFileName = saHotName;
				}
				else
				{
					if (toolStripStatusLabel2.Text.EndsWith(@"\") == true)
						sFullNewFileName = toolStripStatusLabel2.Text + saHotName;
					else
						sFullNewFileName = toolStripStatusLabel2.Text + @"\" + saHotName;
				}
			}
			try
			{
				// rename the file
				System.IO.File.Move(sFullOldFileName, sFullNewFileName);
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Error Renaming File!", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			PopulateGridView2();
		}

		/// <summary>
		/// Asks for confirmation before NamingFilesUsingDTS1 renames the upper pane's files; the
		/// next handler does the same for the lower pane.
		/// </summary>
		private void toolStripMenuItem4_Click(object sender, EventArgs e)
		{
			// This action is NOT reversible!
			if (MessageBox.Show("This action is not reversible. Are you sure?", "WARNING!", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
			{
				NamingFilesUsingDTS1();
			}
		}

		private void toolStripMenuItem6_Click(object sender, EventArgs e)
		{
			// This action is NOT reversible!
			if (MessageBox.Show("This action is not reversible. Are you sure?", "WARNING!", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
			{
				NamingFilesUsingDTS2();
			}

		}

		/// <summary>
		/// Creates a sub-folder in the upper pane's folder and then calls Restart; the next handler
		/// does the same for the lower pane.
		/// </summary>
		private void toolStripMenuItem18_Click(object sender, EventArgs e)
		{
			string sFolder = InputBox("Folder name:", "");
			if (sFolder == null || sFolder == "")
				return;

			string saPath = toolStripStatusLabel1.Text + @"\" + sFolder;
			try
			{
				Directory.CreateDirectory(saPath);
				Restart();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "ERROR (toolStripMenuItem18_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void toolStripMenuItem19_Click(object sender, EventArgs e)
		{
			string sFolder = InputBox("Folder name:", "");
			if (sFolder == null || sFolder == "")
				return;

			string saPath = toolStripStatusLabel2.Text + @"\" + sFolder;
			try
			{
				Directory.CreateDirectory(saPath);
				Restart();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "ERROR (toolStripMenuItem19_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Creates a file in the upper pane's folder; File.Create truncates an existing file of
		/// that name to zero bytes, and the stream is closed at once so nothing keeps the new file
		/// open.
		/// </summary>
		private void toolStripMenuItem27_Click(object sender, EventArgs e)
		{
			string sFile = InputBox("File name:", "");
			if (sFile == null || sFile == "")
				return;

			string saPath = toolStripStatusLabel1.Text + @"\" + sFile;
			try
			{
				FileStream fs = System.IO.File.Create(saPath);
				fs.Flush();
				fs.Close();
				PopulateGridView1();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "ERROR (toolStripMenuItem27_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Lower-pane twin of the handler above, reloading the lower grid after the file is
		/// created.
		/// </summary>
		private void toolStripMenuItem28_Click(object sender, EventArgs e)
		{
			string sFile = InputBox("File name:", "");
			if (sFile == null || sFile == "")
				return;

			string saPath = toolStripStatusLabel2.Text + @"\" + sFile;
			try
			{
				FileStream fs = System.IO.File.Create(saPath);
				fs.Flush();
				fs.Close();
				PopulateGridView2();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "ERROR (toolStripMenuItem28_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}
	}
}
