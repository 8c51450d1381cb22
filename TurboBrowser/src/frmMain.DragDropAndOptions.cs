/*
 * Handles frmMain's mouse and drag-and-drop wiring, file launching, file and folder details, and
 * several menu options. Each of the two panes has a tree and a grid. A mouse-down on any of the
 * four controls sets nActivePane and nQuadrantNum: 1 is the upper tree, 2 the upper grid, 3 the
 * lower grid and 4 the lower tree. The drop handlers read nQuadrantNum to choose which copy to
 * run, and whether Shift turns it into a move. Drag_Enter stores the dragged string in
 * sDragDropString and builds a text cursor that the GiveFeedback handlers keep showing during a
 * copy. Menu handlers write settings as strings into hshCFGItems, and folder sizing adds into the
 * shared nNumFiles and nNumFolders counters.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;
using System.Runtime.InteropServices;

using System.Security.AccessControl;
using System.Security.Principal;


using System.Media;

using System.Drawing.Drawing2D;


using System.ComponentModel;


namespace TurboBrowser
{
	public partial class frmMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// Builds the multi-line details text for one file or drive root, one "Label: value" entry
		/// per line, joined with "\r". Exceptions from the file times or the bitmap reach the
		/// caller; only the ACL and owner lookup is caught.
		/// </summary>
		private string sGetFileInfo(string sFn)
		{
			// A drive root such as "C:\" becomes "C:" here, so FileInfo and CFileInfo get a path
			// without the trailing separator.
			if(sFn.EndsWith(@"\"))
				sFn = sFn.Substring(0,(sFn.Length-1)); // strip off x:\ cases

			string sStr = null;

			FileInfo oFile = new FileInfo(sFn);

			// CFileInfo supplies the descriptive properties below; each is appended only when it
			// is non-empty, so a file with none of them set gets just the dates, size and owner
			// lines.
			CFileInfo oCFileInfo = new CFileInfo(sFn);

			sStr = "Creation Date: " + oFile.CreationTime.ToString() + "\r";
			// Last-modified text comes from sGetLastWriteTime rather than from oFile, while
			// creation and access times are read straight from FileInfo.
			sStr += "Last Modified: " + sGetLastWriteTime(sFn) + "\r";
			sStr += "Last Accessed: " + oFile.LastAccessTime.ToString() + "\r";
			// The "#,###" format prints nothing for zero, so an empty file shows "Size:  bytes";
			// 1234567 shows "1,234,567".
			// A folder or drive root has no file length and shows as empty too.
			sStr += "Size: " + (oFile.Exists ? oFile.Length : 0).ToString("#,###") + " bytes\r";

			if( oCFileInfo.FileAuthor != "")
				sStr += "Author: " + oCFileInfo.FileAuthor + "\r";

			if( oCFileInfo.FileComment != "")
				sStr += "Comment: " + oCFileInfo.FileComment + "\r";

			if( oCFileInfo.FileSubject != "")
				sStr += "Subject: " + oCFileInfo.FileSubject + "\r";

			if( oCFileInfo.FileTitle != "")
				sStr += "Title: " + oCFileInfo.FileTitle + "\r";

			if( oCFileInfo.FileType != "")
				sStr += "Type: " + oCFileInfo.FileType + "\r";

			// A version of zero counts as "no version" and is skipped, just as an empty string is
			// for the text properties.
			if( oCFileInfo.FileVersion != 0)
				sStr += "Version: " + oCFileInfo.FileVersion + "\r";

			if( oCFileInfo.FileCategory != "")
				sStr += "Category: " + oCFileInfo.FileCategory + "\r";

			// The extension test lowercases the name, so "PHOTO.JPG" matches while ".jpeg" or
			// ".tif" do not; only these four extensions get the image lines.
			if( sFn.ToLower().EndsWith(".jpg")      ||
				sFn.ToLower().EndsWith(".bmp")      ||
				sFn.ToLower().EndsWith(".gif")      ||
				sFn.ToLower().EndsWith(".png")      )
			{
				// The bitmap is loaded only to read its size, pixel format and DPI, and it is
				// disposed right after so the file is not kept open.
				Bitmap oBitmap = new Bitmap(sFn);

				sStr += "Image Dimension: " + oBitmap.PhysicalDimension + "\r";
				sStr += "Image PixelFormat: " + oBitmap.PixelFormat + "\r";
				sStr += "Image HorizontalResolution: " + oBitmap.HorizontalResolution + "\r";
				sStr += "Image VerticalResolution: " + oBitmap.VerticalResolution + "\r";
				oBitmap.Dispose();
			}

			// GetAccessControl throws where ACLs are unsupported, and GetOwner with NTAccount when
			// the owner SID can't be mapped to an account name; the owner line is then left out.
			try
			{
				FileSecurity oSec = oFile.GetAccessControl();
				IdentityReference oCreator = oSec.GetOwner(typeof(NTAccount));
				sStr += "Identity Reference: " + oCreator.Value + "\r";
			}
			catch{}

			return sStr;
		}

		/// <summary>
		/// Hovering over the grid refreshes its status label, for example "12 file(s) [3
		/// selected]", from the current row and selection counts.
		/// </summary>
		private void dataGridView1_MouseHover(object sender, System.EventArgs e)
		{
			dataGridView1.Cursor = Cursors.Default;
			toolStripStatusLabel3.Text = String.Format("{0} file(s) [{1} selected]", dataGridView1.Rows.Count, dataGridView1.SelectedRows.Count);
		}

		/// <summary>
		/// Same as the upper grid's hover handler, but writes the lower grid's counts into
		/// toolStripStatusLabel4.
		/// </summary>
		private void dataGridView2_MouseHover(object sender, System.EventArgs e)
		{
			dataGridView2.Cursor = Cursors.Default;
			toolStripStatusLabel4.Text = String.Format("{0} file(s) [{1} selected]", dataGridView2.Rows.Count, dataGridView2.SelectedRows.Count);
		}

		/// <summary>
		/// Builds the full path of the double-clicked entry and hands it to LaunchObject. If column
		/// 1 of row 0 is empty, the path is taken from sDragDropString, the last string a drag
		/// brought into any pane.
		/// </summary>
		private void dataGridView1_CellDoubleClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			string sFn = null;

			if(dataGridView1[1,0].Value.ToString() == "")
				sFn = sDragDropString;
			else
			{
				// When column 2 of row 0 has a value, the "File Name" cell holds a bare name, so
				// it is joined to the folder shown in toolStripStatusLabel1. Otherwise the cell
				// already holds a usable path and is used as it stands.
				if(dataGridView1[2,0].Value != null) // note blank folders will always be row[0]
				{
					if(dataGridView1.SelectedRows[0].Cells["File Name"].Value == null)
						return;
					
					// The separator is added only when the folder text lacks one, so "C:\" plus
					// "a.txt" gives "C:\a.txt" and "C:\Docs" plus "a.txt" gives "C:\Docs\a.txt".
					if(toolStripStatusLabel1.Text.EndsWith("\\") )

						sFn = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
					else
						sFn = toolStripStatusLabel1.Text + @"\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
				}
				else
					sFn = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
			}

			LaunchObject(sFn, null, false);
		}

		/// <summary>
		/// Mirror of the upper grid's double-click handler, using dataGridView2 and
		/// toolStripStatusLabel2 for the folder.
		/// </summary>
		private void dataGridView2_CellDoubleClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			string sFn = null;

			if(dataGridView2[1,0].Value.ToString() == "")
				sFn = sDragDropString;
			else
			{
				if(dataGridView2[2,0].Value != null) // note blank folders will always be row[0]
				{
					if(dataGridView2.SelectedRows[0].Cells["File Name"].Value == null)
						return;

					if(toolStripStatusLabel2.Text.EndsWith("\\"))
						sFn = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
					else
						sFn = toolStripStatusLabel2.Text + @"\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
					
				}
				else
					sFn = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
			}

			LaunchObject(sFn, null, false);
		}

		/// <summary>
		/// Opens a path in one of two ways. When the built-in viewer flag is on, the four image
		/// extensions are shown in a modal frmDisplayImage and the method returns. Every other case
		/// starts a Process with sFn as its file name. Errors from either route are shown in a
		/// message box and not rethrown.
		/// </summary>
		public static void LaunchObject(string sFn, string sArg, bool bHidden)
		{
			if(bUseBuiltInImgView)
			{
				if(     sFn.ToLower().EndsWith(".jpg")      ||
						sFn.ToLower().EndsWith(".bmp")      ||
						sFn.ToLower().EndsWith(".gif")      ||
						sFn.ToLower().EndsWith(".png")      )
				{
					FileInfo oFile = new FileInfo(sFn);
					frmDisplayImage frmDisplayImage1 = new frmDisplayImage();
					try
					{
						Bitmap oBitmap = new Bitmap(oFile.FullName);
						frmDisplayImage1.pictureBox1.Image = oBitmap;
						// The caption reads as path, pixel size, formatted file size and creation
						// date, for example "C:\a.png [800 x 600] (1.2 MB) {date}", where the size
						// text comes from sGetFileSize.
						frmDisplayImage1.label1.Text = sFn          +" [" +
							oBitmap.Width.ToString() + " x "        +
							oBitmap.Height.ToString() + "] ("       +
							sGetFileSize(oFile.Length) + ") {"      +
							oFile.CreationTime.ToShortDateString() + "}";
						frmDisplayImage1.pictureBox1.SizeMode = PictureBoxSizeMode.CenterImage;
						// The viewer is sized to the primary monitor and kept on top, and
						// ShowDialog blocks until it closes; only then are the bitmap and form
						// disposed.
						frmDisplayImage1.Size = SystemInformation.PrimaryMonitorSize;
						frmDisplayImage1.TopMost = true;
						frmDisplayImage1.ShowDialog();
						oBitmap.Dispose();
						frmDisplayImage1.Dispose();
					}
					catch(System.Exception exc)
					{
						MessageBox.Show( exc.Message, "ERROR (LaunchObject)",
							MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
					return;
				}
			}

			Process oProcess = new Process();

			oProcess.StartInfo.FileName = sFn;

			// The argument is wrapped in double quotes, so a single argument that contains spaces
			// reaches the program as one argument.
			if(sArg != null)
				oProcess.StartInfo.Arguments = '"' + sArg + '"';

			if(bHidden)
				oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
			else
				oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal;

			oProcess.EnableRaisingEvents = true;

			try
			{
				oProcess.Start();
			}
			catch(Exception exc)
			{
				MessageBox.Show( exc.Message, sFn,
					MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}	
		}

		/// <summary>
		/// Stores the checked state as the string "True" or "False" under its configuration key,
		/// and mirrors it into the static flag that LaunchObject reads.
		/// </summary>
		private void useBuiltInImageViewerToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			hshCFGItems["Use Built-In Image Viewer"] = useBuiltInImageViewerToolStripMenuItem.Checked.ToString();
			bUseBuiltInImgView = useBuiltInImageViewerToolStripMenuItem.Checked;
		}

		/// <summary>
		/// Turning default cursors off during a copy keeps the text cursor made in Drag_Enter
		/// showing. For the grids this happens only when exactly one row is selected; with several
		/// rows selected the standard drag cursors stay.
		/// </summary>
		private void dataGridView1_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e)
		{
			if(dataGridView1.SelectedRows.Count == 1)
				e.UseDefaultCursors = (e.Effect != DragDropEffects.Copy);
		}

		private void dataGridView2_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e)
		{
			if(dataGridView2.SelectedRows.Count == 1)
				e.UseDefaultCursors = (e.Effect != DragDropEffects.Copy);
		}
		
		private void treeView1_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e)
		{
			e.UseDefaultCursors = (e.Effect != DragDropEffects.Copy);
		}

		private void treeView2_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e)
		{
			e.UseDefaultCursors = (e.Effect != DragDropEffects.Copy);
		}

		//-------------------------------------------------------------
		// MouseDown events to initiate drag-and-drop
		//-------------------------------------------------------------
		private void dataGridView1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			nActivePane = 1;
			nQuadrantNum = 2;

			if (e.Button == MouseButtons.Left && e.Clicks == 1)	// single-click only!
			{
				DataGridView.HitTestInfo hit = dataGridView1.HitTest(e.X, e.Y);

				// Dragging starts only when the press lands on a real cell and at least one row is
				// selected; a press on a header has a negative row or column index and does
				// nothing.
				if(hit.RowIndex >= 0 && hit.RowIndex >= 0 && hit.ColumnIndex >= 0 && dataGridView1.SelectedRows.Count > 0)
				{
					// arlDragCells is cleared and refilled with the name of every selected row. If
					// any selected row has no name, the method returns without starting a drag.
					arlDragCells.Clear();
						
					for(int i=0; i < dataGridView1.SelectedRows.Count; i++)
					{			
						if(dataGridView1.SelectedRows[i].Cells["File Name"].Value == null)
							return;

						arlDragCells.Add(dataGridView1.SelectedRows[i].Cells["File Name"].Value.ToString());
					}
						
					// Only the first selected name travels as the drag data; the complete
					// selection stays in arlDragCells. DoDragDrop runs its own loop until the drop
					// or cancel, so the target's drop handler has already run by the time this
					// call returns.
					dataGridView1.DoDragDrop(dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString(), DragDropEffects.Copy);

					// The start point and the MouseMove and MouseUp hooks feed the 4-pixel
					// movement check in dataGridView1_MouseMove, which removes both hooks again.
					_OrigMousePoint = e.Location;
					dataGridView1.MouseMove += new MouseEventHandler(dataGridView1_MouseMove);
					dataGridView1.MouseUp += new MouseEventHandler(dataGridView1_MouseUp);
				}
			}
		}
		/// <summary>
		/// Mirror of the upper grid's mouse-down for the lower grid: it sets pane 2 and quadrant 3
		/// and fills the same shared arlDragCells list.
		/// </summary>
		private void dataGridView2_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			nActivePane = 2;
			nQuadrantNum = 3;

			if (e.Button == MouseButtons.Left && e.Clicks == 1)	// single-click only!
			{
				DataGridView.HitTestInfo hit = dataGridView2.HitTest(e.X, e.Y);

				if(hit.RowIndex >= 0 && hit.RowIndex >= 0 && hit.ColumnIndex >= 0 && dataGridView2.SelectedRows.Count > 0)
				{
					arlDragCells.Clear();
						
					for(int i=0; i < dataGridView2.SelectedRows.Count; i++)
					{			
						if(dataGridView2.SelectedRows[i].Cells["File Name"].Value == null)
							return;

						arlDragCells.Add(dataGridView2.SelectedRows[i].Cells["File Name"].Value.ToString());
					}
						
					dataGridView2.DoDragDrop(dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString(), DragDropEffects.Copy);

					_OrigMousePoint = e.Location;
					dataGridView2.MouseMove += new MouseEventHandler(dataGridView2_MouseMove);
					dataGridView2.MouseUp += new MouseEventHandler(dataGridView2_MouseUp);
				}
			}
		}

		/// <summary>
		/// The tree drags the folder path shown in toolStripStatusLabel1, and only when
		/// bEnableFolderDragDrop is set; otherwise a click just records pane 1 and quadrant 1.
		/// </summary>
		private void treeView1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			nActivePane = 1;
			nQuadrantNum = 1;

			if(e.Button == MouseButtons.Left && e.Clicks == 1) // single-click only!
			{
				if(bEnableFolderDragDrop)
					treeView1.DoDragDrop(toolStripStatusLabel1.Text, DragDropEffects.Copy);

				_OrigMousePoint = e.Location;
				treeView1.MouseUp += new MouseEventHandler(treeView1_MouseUp);
			}
		}
		/// <summary>
		/// Mirror of the upper tree's mouse-down for the lower tree, dragging
		/// toolStripStatusLabel2's folder and also hooking MouseMove so node tooltips update.
		/// </summary>
		private void treeView2_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			nActivePane = 2;
			nQuadrantNum = 4;

			if(e.Button == MouseButtons.Left && e.Clicks == 1) // single-click only!
			{
				if(bEnableFolderDragDrop)
					treeView2.DoDragDrop(toolStripStatusLabel2.Text, DragDropEffects.Copy);
				_OrigMousePoint = e.Location;
				treeView2.MouseMove += new MouseEventHandler(treeView2_MouseMove);
				treeView2.MouseUp += new MouseEventHandler(treeView2_MouseUp);
			}
		}

		//-------------------------------------------------------------

		//-------------------------------------------------------------
		// DragEnter events
		//-------------------------------------------------------------
		private void Drag_Enter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Only string data is accepted, which covers the file names and folder paths these
			// panes drag; any other data format gets no drop effect.
			if(!e.Data.GetDataPresent(typeof(string)))// Handle string data only!
				e.Effect = DragDropEffects.None; // Reject unwanted data!
			else
			{
				e.Effect = DragDropEffects.Copy;

				string sStr = e.Data.GetData(typeof(string)) as string;
				// sDragDropString keeps the entered string so the double-click handlers can fall
				// back to it.
				sDragDropString = sStr;
				
				Font font = new Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold);

				// measure text and create a Bitmap of the right size
				SizeF sizeF;
				// A 1x1 bitmap supplies a Graphics object only so the text can be measured before
				// the real cursor bitmap is sized.
				using (Bitmap tmpImg = new Bitmap(1, 1)) // throwaway dummy bitmap
				using (Graphics g = Graphics.FromImage(tmpImg))
					sizeF = g.MeasureString(sStr, font);

				// Width and height are rounded up so the text is not clipped; a measured 123.4 x
				// 16.2 gives a 124 x 17 bitmap.
				Bitmap cursorBmp = new Bitmap((int) Math.Ceiling(sizeF.Width),
											  (int) Math.Ceiling(sizeF.Height));
				using (Graphics g = Graphics.FromImage (cursorBmp))
					g.DrawString(sStr, font, Brushes.Black, 0, 0);

				// The hotspot is the top-left corner (0,0), so the pointer tip sits at the start
				// of the text. The bitmap and font are disposed once CreateCursor has built the
				// cursor from them.
				Cursor.Current = CreateCursor(cursorBmp, 0, 0);
				cursorBmp.Dispose();
				font.Dispose();
			}	
		}

		private void dataGridView1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			Drag_Enter(sender, e);
		}
		private void dataGridView2_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			Drag_Enter(sender, e);
		}
		private void treeView1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			Drag_Enter(sender, e);
		}
		private void treeView2_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			Drag_Enter(sender, e);
		}
		private void treeview1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			Drag_Enter(sender, e);
		}


		//-------------------------------------------------------------

		//-------------------------------------------------------------
		// DragDrop events
		//-------------------------------------------------------------
		private void dataGridView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// This grid takes files from dataGridView2 (3) or a folder from treeView2 (4); drags
			// starting in its own pane do nothing. Holding Shift deletes the source after the
			// copy, turning it into a move, and bNoDelete blocks that delete after an incomplete copy.
			if(nQuadrantNum == 3)
			{
				CopyToUpperFolder();
			
				if(bShift && !bNoDelete)
					DeleteSelecteFiles2(); // always pane2 here
			}

			if(nQuadrantNum == 4)
			{
				CopyLowerFolderToUpper(true); // recurse into subfolders
				if(bShift && !bNoDelete) // from lower to upper
					DeleteLowerFolder(); // always pane2 here

			}

			
		}

		/// <summary>
		/// Mirror of the upper grid's drop: files dragged from the upper grid (quadrant 2) are
		/// copied down, and a folder from the upper tree (quadrant 1) is copied down with its
		/// subfolders. Shift deletes the source unless bNoDelete is set.
		/// </summary>
		private void dataGridView2_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			if(nQuadrantNum == 2)
			{
				CopyToLowerFolder();
			
				if(bShift && !bNoDelete)
					DeleteSelecteFiles1(); // always pane1 here
			}

			if(nQuadrantNum == 1)
			{
				CopyUpperFolderToLower(true); // recurse into subfolders
				if(bShift && !bNoDelete) // from upper to lower 
					DeleteUpperFolder();

			}
		}

		/// <summary>
		/// A tree accepts only a folder dragged from the opposite tree; files dragged from either
		/// grid are ignored here.
		/// </summary>
		private void treeView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			if(nQuadrantNum == 4)
			{
				CopyLowerFolderToUpper(true);
				if(bShift && !bNoDelete)
					DeleteLowerFolder();
			}
			
		}

		private void treeView2_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			if(nQuadrantNum == 1)
			{
				CopyUpperFolderToLower(true);
				if(bShift && !bNoDelete)
					DeleteUpperFolder();
			}
		}
		//-------------------------------------------------------------

		//-------------------------------------------------------------
		// MouseMove events
		//-------------------------------------------------------------
		private void dataGridView1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (Math.Abs(e.X - _OrigMousePoint.X) < 4 && Math.Abs(e.Y - _OrigMousePoint.Y) < 4 && e.Button == MouseButtons.Left)	// to stop problems with click+drop
				return;

			// Removing a newly built delegate works because delegates compare equal when they have
			// the same target and method.
			dataGridView1.MouseMove -= new MouseEventHandler(dataGridView1_MouseMove);
			dataGridView1.MouseUp -= new MouseEventHandler(dataGridView1_MouseUp);
		}

		private void dataGridView2_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (Math.Abs(e.X - _OrigMousePoint.X) < 4 && Math.Abs(e.Y - _OrigMousePoint.Y) < 4 && e.Button == MouseButtons.Left)	// to stop problems with click+drop
				return;

			dataGridView2.MouseMove -= new MouseEventHandler(dataGridView2_MouseMove);
			dataGridView2.MouseUp -= new MouseEventHandler(dataGridView2_MouseUp);
		}
		//-------------------------------------------------------------

		//-------------------------------------------------------------
		// MouseUp events
		//-------------------------------------------------------------
		private void dataGridView1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			dataGridView1.MouseMove -= new MouseEventHandler(dataGridView1_MouseMove);
			dataGridView1.MouseUp -= new MouseEventHandler(dataGridView1_MouseUp);
		}

		private void dataGridView2_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			dataGridView2.MouseMove -= new MouseEventHandler(dataGridView2_MouseMove);
			dataGridView2.MouseUp -= new MouseEventHandler(dataGridView2_MouseUp);
		}

		/// <summary>
		/// Also removes a MouseMove hook; removing a handler that was never added leaves the event
		/// unchanged.
		/// </summary>
		private void treeView1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			treeView1.MouseMove -= new MouseEventHandler(treeView1_MouseMove);
			treeView1.MouseUp -= new MouseEventHandler(treeView1_MouseUp);
		}

		private void treeView2_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			treeView2.MouseMove -= new MouseEventHandler(treeView2_MouseMove);
			treeView2.MouseUp -= new MouseEventHandler(treeView2_MouseUp);
		}

		//-------------------------------------------------------------

		//-------------------------------------------------------------
		// split-pane, CFG items
		//-------------------------------------------------------------
		private void onToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			hshCFGItems["Split Pane"] = onToolStripMenuItem.Checked.ToString();
			offToolStripMenuItem.Checked = false;

			SetUpTree();
		}

		private void offToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			// The stored value is the negation of "Off"'s checked state, so both menu items write
			// the same "Split Pane" key with the same meaning.
			hshCFGItems["Split Pane"] = (offToolStripMenuItem.Checked == false).ToString();
			onToolStripMenuItem.Checked = false;

			SetUpTree();
		}
		//-------------------------------------------------------------


		//-------------------------------------------------------------
		// REGISTRATION
		//-------------------------------------------------------------
		private void toolStripEnterRegCode_Click(object sender, System.EventArgs e)
		{		
			// InputBox is treated as cancelled when it returns null or an empty string, and
			// nothing changes in that case.
			string sStr = InputBox("Enter registration code for " + sProgramName + " " + sVersion, "" );

			if(sStr == null || sStr == "")
				return;

			// Only an exact, case-sensitive match with REGCODE saves the registration and sets
			// bRegister; any other input clears bRegister.
			if(sStr == REGCODE)
			{
				SaveRegFile();

				bRegister = true;

				MessageBox.Show("Thank you for purchasing " + '"' + sProgramName + '"',
					"REGISTERED COPY ACTIVATED",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			else
			{
				MessageBox.Show( "Invalid registration code!", "WARNING",
					MessageBoxButtons.OK, MessageBoxIcon.Warning);

				bRegister = false;
			}
		}
		private void contentsToolStripMenuItem_Click(object sender, System.EventArgs e) // launch help
		{
			Process oHelpProcess = new Process();

			// Starts WinHLP32 with the help file name given relative to the working directory; a
			// failure to start is reported in a message box.
			oHelpProcess.StartInfo.FileName = "WinHLP32.exe"; 
			oHelpProcess.StartInfo.Arguments = "TurboBrowser.HLP";
			oHelpProcess.EnableRaisingEvents = true;

			try
			{
				oHelpProcess.Start();
			}
			catch(Exception exc)
			{
				MessageBox.Show( exc.Message, "ERROR LAUNCHING TurboBrowser.HLP",
							MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}	
		}

		private void SaveRegFile()
		{
			// Opens the key writable (second argument true) and stores the current local time, as
			// text, in the "DR" value.
			regKey = Registry.CurrentUser.OpenSubKey(("SOFTWARE\\\\111bt.reg"), true);
				regKey.SetValue("DR", DateTime.Now.ToString());
			regKey.Close();
		}

		private void GetRegInfo()
		{
			// 2 lines are hard-coded: the 1st-line T or F (for 1st-run); the 2nd-line last save/update date
			using(TextReader tr = new StreamReader(sRegFile))
			{
				// ReadLine returns null when the file has fewer lines, so a one-line file leaves
				// sRegDate null.
				sFirstRun = tr.ReadLine();
				sRegDate = tr.ReadLine();

				tr.Close();
				tr.Dispose();
			}
		}

		//-------------------------------------------------------------
		// TOOL-BAR LABEL SHORTCUTS = SET DATE/TIME
		//-------------------------------------------------------------
		private void SetFileDT()
		{
			frmSetFileDateTime oForm = new frmSetFileDateTime();

			if(nQuadrantNum == 2)
			{
				// At least one row must be selected, since SelectedRows[0] is read directly.
				if(toolStripStatusLabel1.Text.EndsWith(@"\"))
					oForm.sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
				else
					oForm.sFileName = toolStripStatusLabel1.Text + @"\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
				oForm.ShowDialog();
	
				if(!oForm.bCancel)
					PopulateGridView1();
			}
			else
			{
				if(toolStripStatusLabel2.Text.EndsWith(@"\"))
					oForm.sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
				else
					oForm.sFileName = toolStripStatusLabel2.Text + @"\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();


				oForm.ShowDialog();

				if(!oForm.bCancel)
					PopulateGridView2();
			}
		}

		//-------------------------------------------------------------
		// renameFilesBasedOnDateTimeToolStripMenuItem_Click
		//-------------------------------------------------------------
		private void renameFilesBasedOnDateTimeToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Same dialog as SetFileDT, but always for the upper grid's first selected file,
		/// refreshing the upper grid unless the dialog was cancelled.
		/// </summary>
		private void toolStripMenuItem3_Click(object sender, System.EventArgs e)
		{
			frmSetFileDateTime oForm = new frmSetFileDateTime();
			if(toolStripStatusLabel1.Text.EndsWith(@"\"))
				oForm.sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
			else
				oForm.sFileName = toolStripStatusLabel1.Text + @"\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();

			oForm.ShowDialog();
	
			if(!oForm.bCancel)
				PopulateGridView1();
		}

		/// <summary>
		/// Lower-grid version of the set-date/time menu item, with the same need for a selected
		/// row.
		/// </summary>
		private void toolStripMenuItem5_Click(object sender, System.EventArgs e)
		{
			frmSetFileDateTime oForm = new frmSetFileDateTime();

			if(toolStripStatusLabel2.Text.EndsWith(@"\"))
				oForm.sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
			else
				oForm.sFileName = toolStripStatusLabel2.Text + @"\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
			oForm.ShowDialog();

			if(!oForm.bCancel)
				PopulateGridView2();
		}

		/// <summary>
		/// Shows the Tag of the node under the pointer as the tree's tooltip. The tip is reset only
		/// when the tag differs from the current text, so moving within one node leaves it alone.
		/// An empty spot or an untagged node clears it.
		/// </summary>
		private void treeView1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			TreeNode node = treeView1.GetNodeAt(e.X, e.Y); // get node where the mouse is

			if( node != null)
			{
				if(node.Tag != null)
				{
					if(node.Tag.ToString() != toolTip1.GetToolTip(treeView1))
						toolTip1.SetToolTip(this.treeView1, node.Tag.ToString());
				}
				else
					toolTip1.SetToolTip(this.treeView1, "");
			}
			else
				toolTip1.SetToolTip(this.treeView1, "");
		}
		private void treeView2_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			TreeNode node = treeView2.GetNodeAt(e.X, e.Y); // get node where the mouse is

			if( node != null)
			{
				if(node.Tag != null)
				{
					if(node.Tag.ToString() != toolTip1.GetToolTip(treeView2))
						toolTip1.SetToolTip(this.treeView2, node.Tag.ToString());
				}
				else
					toolTip1.SetToolTip(this.treeView2, "");
			}
			else
				toolTip1.SetToolTip(this.treeView2, "");
		}
		//-------------------------------------------------------------


		//-------------------------------------------------------------
		// CFG items
		//-------------------------------------------------------------
		private void renameFilesUsingDateTimeCreatedToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			hshCFGItems["Rename Method"] = "0"; // 0=Date/Time CREATED is DEFAULT
			renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked =
				!renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked;

			renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked =
				!renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked;
		}

		/// <summary>
		/// Same pattern with method "1"; the other two items take the opposite of this item's
		/// checked state.
		/// </summary>
		private void renameFilesUsingDateTimeLastModifiedToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			hshCFGItems["Rename Method"] = "1"; // Date/Time LAST MODIFIED
			renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked =
				!renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked;

			renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked =
				!renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked;
		}

		/// <summary>
		/// Same pattern with method "2" for last-accessed time.
		/// </summary>
		private void renameFilesUsingDateTimeLastAccessedToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			hshCFGItems["Rename Method"] = "2"; // Date/Time LAST ACCESSED
			renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked =
				!renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked;

			renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked =
				!renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked;
		}

		private void noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			// Stores this option's checked state as "True" or "False" under its configuration key.
			hshCFGItems["Rename Files With No Dash Between YYYYMMDDAndHHMMSS"] = noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.Checked.ToString();
		}

		/// <summary>
		/// Adds up file lengths, descending into subfolders when asked. Each file found adds to
		/// nNumFiles, and each subfolder adds to nNumFolders after its recursive call returns. The
		/// callers must reset both counters first.
		/// </summary>
		long lCalculateDirectorySize(DirectoryInfo directory, bool includeSubdirectories)
		{
			long totalSize = 0;
			try
			{
				//gets the size of all files in the directory
				FileInfo[] files = directory.GetFiles();
				foreach (FileInfo file in files)
				{
					totalSize += file.Length;
					nNumFiles++;
				}

				//get the size of all files in all subdirectories. 
				if (includeSubdirectories)
				{
					DirectoryInfo[] dirArr = directory.GetDirectories();
					toolStripStatusLabel.Text = "BUSY: Calculating directory size for " + directory + "...";
					// DoEvents lets the status text repaint and a cancel click register between
					// folders; when bCancel is set, Restart is called before the subfolders are
					// summed.
					Application.DoEvents();

					if(bCancel)
						Restart();

					foreach (DirectoryInfo subDirectory in dirArr)
					{
						totalSize += lCalculateDirectorySize(subDirectory, true);
						nNumFolders++;
					}
				}
			}

			catch (Exception exc)
			{
				// Errors whose message ends in "is denied." are skipped silently. That folder's
				// partial total is returned, so the overall size leaves out unreadable folders.
				if(exc.Message.EndsWith("is denied.") == false)
					MessageBox.Show(exc.Message, "ERROR! (lCalculateDirectorySize)",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}

			return totalSize;
		}

		//-------------------------------------------------------------
		private void GetFolderSize(string sFolder, bool bRecursive)
		{
			// Resets the shared counters, then times and runs the size walk and reports the size,
			// file count and, for a recursive walk, folder count.
			this.Cursor = Cursors.WaitCursor;

			Stopwatch oStopwatch = new Stopwatch();
			oStopwatch.Reset();
			oStopwatch.Start();

			nNumFiles = 0;
			nNumFolders = 0;
			toolStripProgressBar2.Visible = true;

			toolStripStatusLabel.Text = "BUSY: Calculating directory size for " + sFolder + "...";

			DirectoryInfo oFolder = new DirectoryInfo(sFolder);

			string sStr = sGetFileSize(lCalculateDirectorySize(oFolder, bRecursive));

			oStopwatch.Stop();

			string sMsg = null;
  
			sMsg = "Files size = " + sStr + "\r";
			// The "#,###" format prints nothing for zero, so an empty folder shows "Number of
			// files = ", and the folder line is skipped entirely when no subfolders were counted.
			sMsg += "Number of files = " + nNumFiles.ToString("#,###") + "\r";

			if(bRecursive)
			{
				if(nNumFolders > 0)
					sMsg += "Number of folders = " + nNumFolders.ToString("#,###") + "\r";

				MessageBox.Show(sMsg, "RECURSIVE FOLDER SIZE", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			else
				MessageBox.Show(sMsg, "FOLDER SIZE", MessageBoxButtons.OK, MessageBoxIcon.Information);

			Application.DoEvents();

			toolStripProgressBar2.Visible = false;
			this.Cursor = Cursors.Default;

		}

		private void openCommandWindowHereToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			ShellToDOS(toolStripStatusLabel1.Text);
		}

		private void openCommandWindowHereToolStripMenuItem1_Click(object sender, System.EventArgs e)
		{
			ShellToDOS(toolStripStatusLabel2.Text);
		}

		private void ShellToDOS(string sPath)
		{
			Process oProc = new Process();
			oProc.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal;
			oProc.EnableRaisingEvents = false;

            // "/k" keeps the command window open after it runs, "/d" lets cd change drive as well,
            // and the quotes keep paths with spaces as one argument.
            string sArgs = "/k cd /d \"" + sPath + "\"";
			oProc.StartInfo.Arguments = sArgs;
            oProc.StartInfo.FileName = "CMD.exe";
			oProc.Start();
			// Close releases only this Process object's handle; the command window keeps running.
			oProc.Close();
		}

		private void getFolderSizeToolStripMenuItem_Click(object sender, System.EventArgs e)
		{

			// A three-character path such as "C:\" is taken as a drive root. Substring(0,2) gives
			// "C:" for DriveInfo, and drive totals are shown instead of a folder walk.
			if(toolStripStatusLabel1.Text.Length == 3)
			{
				string sStr = toolStripStatusLabel1.Text.Substring(0,2);
				DriveInfo oDrive = new DriveInfo(sStr); // x:

				try
				{
					// Reading the sizes or format of a drive that is not ready throws; the catch
					// shows the message with the drive name in the title.
					string sMsg = "Total Size = " + sGetFileSize(oDrive.TotalSize) + "\r";
					sMsg += "Available = " + sGetFileSize(oDrive.TotalFreeSpace) + "\r";
					sMsg += "Format = " + oDrive.DriveFormat + "\r";
					sMsg += "Type = " + oDrive.DriveType + "\r";
					
					MessageBox.Show(sMsg, "Drive " + sStr,
						MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				catch(System.Exception exc)
				{
					MessageBox.Show(exc.Message, String.Format("Drive {0} error!", oDrive),
						MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
			}
			else
				GetFolderSize(toolStripStatusLabel1.Text, false);
		}
		//-------------------------------------------------------------

		//-------------------------------------------------------------
	}
}
