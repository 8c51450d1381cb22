using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace TurboBrowser
{
	public partial class frmMain : System.Windows.Forms.Form
	{
		string sUpperPaneFolder, sLowerPaneFolder;
		// sFirstRun stays null until the registry holds a first-run date.
		string sFirstRun, sRegDate;
		int nNumDaysLeft;
		bool bRegister = false;
		bool bEnableFolderDragDrop, bShowElapsedTime, bShowFileSizeInBytes, bDisableFolderMonitoring;
		FontStyle UPFontStyle, LPFontStyle, UPCHFontStyle, LPCHFontStyle;
		long lNumFilesToShow;
		RegisteredFileType fileType;
		Hashtable icons;
		Dolinay.DriveDetector driveDetector;
		int nSortType1, nSortType2;
		int nNumFiles1, nNumFiles2;
		string[] fileEntries1, fileEntries2;
		bool bRecursiveCall, bCancel;
		int NumFiles;
		Files FileInEdit;
		int nCurrentRow1, nCurrentRow2, nCurrentColumn1, nCurrentColumn2;
		bool bOnce1, bOnce2;
		string sParentNode1, sParentNode2;
		int nCurrentLevel1, nCurrentLevel2, nNumFolders1, nNumFolders2;
		int nNumFiles, nNumFolders, nFc;
		string sFolderSize;
		int nQuadrantNum;
		bool bShift, bNoDelete, bExiting;
		Point _OrigMousePoint;
		string sDragDropString;
		string sOldFileName, sFullOldFileName, sFullNewFileName;
		// No registration code is held here: REGCODE matches no input, so every copy stays in its trial.
		static readonly string REGCODE = null;
		IWshRuntimeLibrary.WshShell WshShell;

		const uint SHGFI_ICON = 0x100, SHGFI_SMALLICON = 0x1;

		[DllImport("shell32.dll")]
		static extern IntPtr SHGetFileInfo(string pszPath, uint dwFileAttributes, ref SHFILEINFO psfi, uint cbSizeFileInfo, uint uFlags);

		[DllImport("shell32.dll", CharSet = CharSet.Unicode)]
		static extern uint SHEmptyRecycleBin(IntPtr hwnd, string pszRootPath, RecycleFlags dwFlags);

		[DllImport("winmm.dll")]
		static extern int mciSendStringA(string lpstrCommand, string lpstrReturnString, int uReturnLength, int hwndCallback);

		[DllImport("user32.dll")]
		static extern bool FlashWindowEx(ref FLASHWINFO pwfi);

		[DllImport("user32.dll")]
		static extern bool DestroyIcon(IntPtr hIcon);

		string InputBox(string sPrompt, string sDefault)
		{
			return Interaction.InputBox(sPrompt, sProgramName, sDefault, -1, -1);
		}

		/// <summary>
		/// 1 flashes the caption and taskbar button until stopped, 0 stops it.
		/// </summary>
		void Flash(int nMode)
		{
			FLASHWINFO fi = new FLASHWINFO();
			fi.cbSize = (uint)Marshal.SizeOf(fi);
			fi.hwnd = Handle;
			fi.dwFlags = (nMode == 1) ? 3 | 4 : 0;   // FLASHW_ALL | FLASHW_TIMER, or FLASHW_STOP
			fi.uCount = uint.MaxValue;
			FlashWindowEx(ref fi);
		}

		/// <summary>
		/// The grid's rows take its font. Mono draws no text in a row too short for its font, so rows get the
		/// height .NET gives its default font: the font's height + 9.
		/// </summary>
		static void SetRowFont(DataGridView dgv)
		{
			dgv.DefaultCellStyle.Font = dgv.Font;
			dgv.RowTemplate.Height = dgv.Font.Height + 9;
		}

		/// <summary>
		/// Example: 512 gives "512 bytes", 1536 gives "1.5 KB".
		/// </summary>
		static string sGetFileSize(long lSize)
		{
			string[] asUnits = { "bytes", "KB", "MB", "GB", "TB" };
			double dSize = lSize;
			int i = 0;
			for (; dSize >= 1024 && i < asUnits.Length - 1; i++)
				dSize /= 1024;
			return dSize.ToString("#,##0.##") + " " + asUnits[i];
		}

		string sGetLastWriteTime(string sFileName)
		{
			return File.GetLastWriteTime(sFileName).ToString();
		}

		private void showFileSizeInBytesToolStripMenuItem_Click(object sender, EventArgs e)
		{
			hshCFGItems["Show File Size In Bytes"] = showFileSizeInBytesToolStripMenuItem.Checked.ToString();
			bShowFileSizeInBytes = showFileSizeInBytesToolStripMenuItem.Checked;
			PopulateGridView1();
			PopulateGridView2();
		}
	}
}
