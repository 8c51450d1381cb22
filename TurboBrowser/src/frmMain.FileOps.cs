using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic.FileIO;

namespace TurboBrowser
{
	public partial class frmMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// Writes the bitmap as a one-image cursor file with the IconInfo hot spot, so the cursor is
		/// made without Windows calls: 32-bit colour rows, then a 1-bit mask where 1 is transparent,
		/// both bottom-up. The size is rounded up to whole 32-pixel words, as Mono's reader needs.
		/// </summary>
		static Cursor CreateCursor(Bitmap bmp, int xHotSpot, int yHotSpot)
		{
			IconInfo tmp = new IconInfo();
			tmp.fIcon = false;
			tmp.xHotspot = xHotSpot;
			tmp.yHotspot = yHotSpot;

			int w = (bmp.Width + 31) / 32 * 32, h = (bmp.Height + 31) / 32 * 32;
			MemoryStream ms = new MemoryStream();
			BinaryWriter bw = new BinaryWriter(ms);
			// File header (type 1 icon, 2 cursor), the entry with the hot spot, the bitmap header.
			bw.Write((short)0); bw.Write((short)(tmp.fIcon ? 1 : 2)); bw.Write((short)1);
			bw.Write((byte)w); bw.Write((byte)h); bw.Write((short)0);
			bw.Write((short)tmp.xHotspot); bw.Write((short)tmp.yHotspot);
			bw.Write(40 + w * h * 4 + w * h / 8); bw.Write(22);
			bw.Write(40); bw.Write(w); bw.Write(h * 2); bw.Write((short)1); bw.Write((short)32);
			bw.Write(0); bw.Write(w * h * 4 + w * h / 8); bw.Write(0); bw.Write(0); bw.Write(0); bw.Write(0);
			byte[] abMask = new byte[w * h / 8];
			for (int y = h - 1; y >= 0; y--)
				for (int x = 0; x < w; x++)
				{
					Color c = (x < bmp.Width && y < bmp.Height) ? bmp.GetPixel(x, y) : Color.Transparent;
					bw.Write(c.ToArgb());
					if (c.A == 0)
						abMask[((h - 1 - y) * w + x) / 8] |= (byte)(0x80 >> (x % 8));
				}
			bw.Write(abMask);
			ms.Position = 0;
			return new Cursor(ms);
		}

		/// <summary>
		/// Full paths of the grid's selected files, taken before any of them changes. In turbo mode
		/// the name cell already holds the full path, which Path.Combine keeps as it is.
		/// </summary>
		private string[] asSelectedFiles(DataGridView dgv, string sFolder)
		{
			string[] asFiles = new string[dgv.SelectedRows.Count];
			for (int i = 0; i < asFiles.Length; i++)
				asFiles[i] = Path.Combine(sFolder, dgv.SelectedRows[i].Cells["File Name"].Value.ToString());
			return asFiles;
		}

		/// <summary>
		/// Copies the grid's selected files into sTo. Returns false when any file was not copied: an
		/// error, a file kept on No, or Cancel.
		/// </summary>
		private bool CopyFiles(DataGridView dgv, string sFrom, string sTo)
		{
			bool bDone = true;
			try
			{
				foreach (string sSource in asSelectedFiles(dgv, sFrom))
				{
					string sTarget = Path.Combine(sTo, Path.GetFileName(sSource));
					if (File.Exists(sTarget))
					{
						DialogResult dr = MessageBox.Show("Overwrite " + sTarget + "?", "WARNING!", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
						if (dr == DialogResult.Cancel)
							return false;
						if (dr == DialogResult.No)
						{
							bDone = false;
							continue;
						}
					}
					File.Copy(sSource, sTarget, true);
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "COPY FILES ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}
			return bDone;
		}

		// bNoDelete tells a move (menu or Shift+drop) not to delete the sources.
		void CopyToLowerFolder()
		{
			bNoDelete = !CopyFiles(dataGridView1, toolStripStatusLabel1.Text, toolStripStatusLabel2.Text);
			PopulateGridView2();
		}

		void CopyToUpperFolder()
		{
			bNoDelete = !CopyFiles(dataGridView2, toolStripStatusLabel2.Text, toolStripStatusLabel1.Text);
			PopulateGridView1();
		}

		void CopySelectedFiles1()
		{
			CopyToLowerFolder();
		}

		void CopySelectedFiles2()
		{
			CopyToUpperFolder();
		}

		/// <summary>
		/// Deletes the grid's selected files, to the Recycle Bin when that option is ticked.
		/// </summary>
		private void DeleteFiles(DataGridView dgv, string sFolder)
		{
			try
			{
				foreach (string sFile in asSelectedFiles(dgv, sFolder))
					FileSystem.DeleteFile(sFile, UIOption.OnlyErrorDialogs,
						bUserRecycleBin ? RecycleOption.SendToRecycleBin : RecycleOption.DeletePermanently);
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "DELETE FILES ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		void DeleteSelecteFiles1()
		{
			DeleteFiles(dataGridView1, toolStripStatusLabel1.Text);
			PopulateGridView1();
		}

		void DeleteSelecteFiles2()
		{
			DeleteFiles(dataGridView2, toolStripStatusLabel2.Text);
			PopulateGridView2();
		}

		/// <summary>
		/// Renames the grid's selected files to YYYYMMDD-HHMMSS (YYYYMMDDHHMMSS with the no-dash
		/// option) plus their extension, from the time "Rename Method" names: 0 created, 1 last
		/// modified, 2 last accessed.
		/// </summary>
		private void NamingFilesUsingDTS(DataGridView dgv, string sFolder)
		{
			string sFormat = noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.Checked ? "yyyyMMddHHmmss" : "yyyyMMdd-HHmmss";
			foreach (string sFile in asSelectedFiles(dgv, sFolder))
			{
				DateTime dt;
				switch (hshCFGItems["Rename Method"].ToString())
				{
					case "0":
						dt = File.GetCreationTime(sFile);
						break;
					case "2":
						dt = File.GetLastAccessTime(sFile);
						break;
					default:
						dt = File.GetLastWriteTime(sFile);
						break;
				}
				try
				{
					File.Move(sFile, Path.Combine(Path.GetDirectoryName(sFile), dt.ToString(sFormat) + Path.GetExtension(sFile)));
				}
				catch (Exception ex)
				{
					MessageBox.Show(ex.Message, "Error Renaming File!", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}

		void NamingFilesUsingDTS1()
		{
			NamingFilesUsingDTS(dataGridView1, toolStripStatusLabel1.Text);
			PopulateGridView1();
		}

		void NamingFilesUsingDTS2()
		{
			NamingFilesUsingDTS(dataGridView2, toolStripStatusLabel2.Text);
			PopulateGridView2();
		}
	}
}
