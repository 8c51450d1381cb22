/*
 * Sets up the main window of a two-pane file browser, in which each pane has a folder tree and a
 * file grid. The constructor wires drag-and-drop handlers for both grids and events for two file
 * system watchers, and it subscribes to drive arrival and removal, which rebuild the upper tree
 * and clone it into the lower one. The Load handler works in a fixed order. It reads or records a
 * first-run date in the current user's registry and checks that the program folder is writable. It
 * then fills the shared settings table from defaults or the config file and applies that table to
 * fonts, colors, menu checks and window geometry. Last, it builds the trees, points the watchers
 * at the folders shown in the status labels, and starts a one-shot timer that brings the window to
 * the front.
 */
using System;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.FileIO;
using CD_Library;
using Microsoft.Win32;
using System.Runtime.InteropServices;

namespace TurboBrowser
{
	public partial class frmMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// Shell file-info structure kept for the life of the form.
		/// </summary>
		SHFILEINFO shinfo = new SHFILEINFO();
		string sProgramName = "Turbo Browser";
		string sVersion = "1.11";

		/// <summary>
		/// Of the three watchers, only fwatcher1 and fwatcher2 get filters, handlers and paths in
		/// this code; fwatcher1 serves the upper pane and fwatcher2 the lower.
		/// </summary>
		FileSystemWatcher fwatcher = new FileSystemWatcher();
		FileSystemWatcher fwatcher1 = new FileSystemWatcher();
		FileSystemWatcher fwatcher2 = new FileSystemWatcher();

		/// <summary>
		/// Builds the drive and folder tree into treeView1 when a drive arrives or is removed.
		/// </summary>
		FileExplorer fe = new FileExplorer();

		ArrayList Files1 = new ArrayList();
		ArrayList Files2 = new ArrayList();

		/// <summary>
		/// Settings table keyed by the plain-text names used in TurboBrowser.cfg; values are stored
		/// as strings and converted where they are read.
		/// </summary>
		Hashtable hshCFGItems = new Hashtable();
		/// <summary>
		/// Settings, node lists and the write test all live in the program's startup folder, so
		/// that folder must be writable.
		/// </summary>
		string sCFGFileName = Application.StartupPath + @"\TurboBrowser.cfg";

		string sNodes1FileName = Application.StartupPath + @"\Nodes1.txt";
		string sNodes2FileName = Application.StartupPath + @"\Nodes2.txt";

		/// <summary>
		/// Starts true while the form is being set up.
		/// </summary>
		bool bLoading = true;

		/// <summary>
		/// -1 means no grid row is in edit.
		/// </summary>
		int rowInEdit = -1;

		/// <summary>
		/// Replaced during Load by the table that the registered-file-type lookup fills.
		/// </summary>
		Hashtable hshFileType = new Hashtable();
		Hashtable hshAssociatedIcons = new Hashtable();

		Microsoft.Win32.RegistryKey regKey = Registry.CurrentUser;

		bool bCreateG1COnce = true;
		bool bCreateG2COnce = true;

		/// <summary>
		/// Twenty slots per pane, each starting at -1.
		/// </summary>
		int[] arNodes1 = {-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1};
		int[] arNodes2 = {-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1};

		/// <summary>
		/// Only wiring happens here; settings, fonts and watcher paths are applied later in
		/// frmMain_Load, after the config is read.
		/// </summary>
		public frmMain()
		{
			InitializeComponent();

			fileType = new RegisteredFileType();

			// Drive arrival, removal and removal-query notifications come from this detector; the
			// removal query is subscribed but its handler does nothing.
			driveDetector = new Dolinay.DriveDetector();
			driveDetector.DeviceArrived += new Dolinay.DriveDetectorEventHandler(OnDriveArrived);
			driveDetector.DeviceRemoved += new Dolinay.DriveDetectorEventHandler(OnDriveRemoved);
			driveDetector.QueryRemove += new Dolinay.DriveDetectorEventHandler(OnQueryRemove);

			dataGridView1.AllowDrop = true;
			dataGridView2.AllowDrop = true;

			dataGridView1.GiveFeedback += new GiveFeedbackEventHandler(dataGridView1_GiveFeedback);
			dataGridView2.GiveFeedback += new GiveFeedbackEventHandler(dataGridView2_GiveFeedback);

			dataGridView1.DragEnter += new DragEventHandler(dataGridView1_DragEnter);
			dataGridView2.DragEnter += new DragEventHandler(dataGridView2_DragEnter);

			dataGridView1.MouseDown += new MouseEventHandler(dataGridView1_MouseDown);
			dataGridView2.MouseDown += new MouseEventHandler(dataGridView2_MouseDown);

			dataGridView1.DragDrop += new DragEventHandler(dataGridView1_DragDrop);
			dataGridView2.DragDrop += new DragEventHandler(dataGridView2_DragDrop);

			// Both watchers report file and folder names, last-write and creation-time changes,
			// but they raise no events until Load sets a path and turns EnableRaisingEvents on.
			fwatcher1.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite | NotifyFilters.CreationTime;

			fwatcher1.Changed += new FileSystemEventHandler(OnChanged1);
			fwatcher1.Created += new FileSystemEventHandler(OnCreated1);
			fwatcher1.Deleted += new FileSystemEventHandler(OnDeleted1);
			fwatcher1.Renamed += new RenamedEventHandler(OnRenamed1);

			fwatcher2.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite | NotifyFilters.CreationTime;

			fwatcher2.Changed += new FileSystemEventHandler(OnChanged2);
			fwatcher2.Created += new FileSystemEventHandler(OnCreated2);
			fwatcher2.Deleted += new FileSystemEventHandler(OnDeleted2);
			fwatcher2.Renamed += new RenamedEventHandler(OnRenamed2);
		}

		/// <summary>
		/// The tree is cleared and rebuilt rather than patched, so a new drive letter shows up. The
		/// lower tree is cloned from the freshly built upper tree, which is why the upper tree must
		/// be built first.
		/// </summary>
		void OnDriveArrived(object sender, Dolinay.DriveDetectorEventArgs e)
		{
			
			treeView1.Nodes.Clear ();
			fe.CreateTree (treeView1);
			ExpandNode1 ();
			CloneTreeView (treeView1, treeView2);
			ExpandNode2 ();
		}

		/// <summary>
		/// Same rebuild as on arrival, so a removed drive disappears from both trees.
		/// </summary>
		void OnDriveRemoved(object sender, Dolinay.DriveDetectorEventArgs e)
		{			
			treeView1.Nodes.Clear ();
			fe.CreateTree (treeView1);
			ExpandNode1 ();
			CloneTreeView (treeView1, treeView2);
			ExpandNode2 ();
		}

		void OnQueryRemove(object sender, Dolinay.DriveDetectorEventArgs e)
		{
		}

		
		/// <summary>
		/// Enabled only at the very end of frmMain_Load, so this fires once the message loop is
		/// running and the window exists. It disables and disposes its own timer, so it runs at
		/// most once.
		/// </summary>
		private void timerBringToFront_Tick(object sender, System.EventArgs e)
		{
			// Stop the timer.
			timerBringToFront.Enabled = false;
			Activate();
			TopMost = true;
			BringToFront();
			// Topmost only for the bring-to-front; other windows may cover it again afterwards.
			TopMost = false;
			// Dispose the timer.
			timerBringToFront.Dispose();
		}

		/// <summary>
		/// The order matters here. The settings table must be filled before any control reads from
		/// it, and SetUpTree must run before the watchers are pointed at the folder paths shown in
		/// the status labels.
		/// </summary>
		private void frmMain_Load(object sender, System.EventArgs e)
		{
			// Instantiate the timer.
			this.timerBringToFront = new System.Windows.Forms.Timer();
			// Set the Interval to 1 millisecond.
			timerBringToFront.Interval = 1;
			// A 1 ms interval with the timer left off; it is switched on as the last step of this
			// method.
			timerBringToFront.Tick += new System.EventHandler(timerBringToFront_Tick);
			timerBringToFront.Enabled = false;

			// Opens the key for writing; on the first run it does not exist yet and the null
			// branch creates it.
			regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"SOFTWARE\\111bt.reg", true);

			if(regKey== null)
			{
				// First run: the current time is stored as the first-run value and "?" as the
				// second value. sFirstRun is only assigned from the key in the else branch.
				regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\111bt.reg");
				regKey.SetValue("FR", DateTime.Now.ToString());
				regKey.SetValue("DR", "?");
				regKey.Close ();
			}
			else
			{
				// An existing key must hold both values; GetValue returns null for a missing name,
				// and ToString on that throws.
				sFirstRun = regKey.GetValue("FR").ToString  ();
				sRegDate = regKey.GetValue("DR").ToString();
				regKey.Close ();
			}

			// Probes write access by creating and deleting a small file in the startup folder,
			// since settings and node lists are saved there.
			try		
			{
				String sTestFile = Application.StartupPath + @"\test.dat";
				using (FileStream fout = new FileStream (sTestFile, FileMode.Create))
				{
					StreamWriter sOut = new StreamWriter(fout);
					sOut.WriteLine ("test write");
					sOut.Flush ();
					sOut.Close ();
					fout.Close ();
					System.IO.File.Delete (sTestFile);
				}
			}
			catch
			{
				MessageBox.Show("This user's account does not have write access to the folder " + '"' + Application.StartupPath + '"' + ".\r\r" + "Please contact your system administrator to request write access to this folder.", "ERROR!");
				Close();
			}

			// Days left are 30 minus whole days since the first run. For example, a first run 10
			// days ago gives d.Days = 10, so nNumDaysLeft = 20 and bRegister stays false. Any
			// second value other than "?" sets bRegister to true.
			if(sFirstRun == null)
			{
				nNumDaysLeft = 30;
			}
			else if(sRegDate == "?")
			  {
				DateTime d1 = Convert.ToDateTime(sFirstRun);
				DateTime d2 = DateTime.Now;
				TimeSpan d = d2 - d1;
				nNumDaysLeft = 30 - d.Days;
				if(d.Days <= 30)
				  bRegister = false;
			  }
			  else
				 bRegister = true;

			// Defaults are used only when TurboBrowser.cfg is missing; otherwise every value comes
			// from the file. Keys absent from both, such as "Enable Folder Drag Drop", read as
			// null, and Convert.ToBoolean(null) gives false.
			if(!System.IO.File.Exists(sCFGFileName))
			{
				hshCFGItems["Main Left"] = "50";
                hshCFGItems["Main Top"] = "50";
                hshCFGItems["Main Width"] = "800";
                hshCFGItems["Main Height"] = "600";
                // Both panes start at the user's profile folder.
                hshCFGItems["Upper Pane Folder"] = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                hshCFGItems["Lower Pane Folder"] = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                hshCFGItems["File Spec 1"] = "*.*";
                hshCFGItems["File Spec 2"] = "*.*";
                hshCFGItems["Upper Folder Sort Order"] = "1";
                hshCFGItems["Lower Folder Sort Order"] = "1";
                hshCFGItems["Upper Folder Sort Method"] = "-1";
                hshCFGItems["Lower Folder Sort Method"] = "-1";
                hshCFGItems["Split Pane"] = "true";
                hshCFGItems["Rename Method"] = "0";
                hshCFGItems["Upper Pane Left Pane Width"] = "300";
                hshCFGItems["Lower Pane Left Pane Width"] = "300";
                // The threshold is read later into lNumFilesToShow and shown in the toolbar text
                // box.
                hshCFGItems["Turbo Mode Threshold"] = "1000";
				hshCFGItems["Monitored Folder"] = Application.StartupPath;
				hshCFGItems["Disable Folder Monitoring"] = "true";
				hshCFGItems["Move Deleted Files To Recycle Bin"] = "true";
				hshCFGItems["Recycle Bin Delete Confirmation"] = "true";
				hshCFGItems["Rename Method"] = "1";
				hshCFGItems["Upper Pane Height"] = "236";
				hshCFGItems["Upper Pane Foreground Color"] = "-16777216";
                hshCFGItems["Upper Pane Background Color"] = "-70146";
                hshCFGItems["Upper Pane Font Name"] = "Arial";
                hshCFGItems["Upper Pane Font Size"] = "9";
                hshCFGItems["Upper Pane Font Style"] = "Regular";
                hshCFGItems["Upper Pane Font Color"] = "-16777216";
                hshCFGItems["Upper Pane Grid Line Color"] = "-4144960";
                hshCFGItems["Lower Pane Foreground Color"] = "-16777216";
                hshCFGItems["Lower Pane Background Color"] = "-917768";
                hshCFGItems["Lower Pane Font Name"] = "Arial";
                hshCFGItems["Lower Pane Font Size"] = "9";
                hshCFGItems["Lower Pane Font Style"] = "Regular";
                hshCFGItems["Lower Pane Font Color"] = "-16777216";
                hshCFGItems["Lower Pane Grid Line Color"] = "-4144960";
                hshCFGItems["Upper Pane Column Headers Font Name"] = "Arial";
                hshCFGItems["Upper Pane Column Headers Font Size"] = "8";
                hshCFGItems["Upper Pane Column Headers Font Style"] = "Regular";
                hshCFGItems["Upper Pane Column Headers Font Color"] = "-16777088";
                hshCFGItems["Upper Pane Column Headers Background Color"] = "-2171430";
                hshCFGItems["Lower Pane Column Headers Font Name"] = "Arial";
                hshCFGItems["Lower Pane Column Headers Font Size"] = "8";
                hshCFGItems["Lower Pane Column Headers Font Style"] = "Regular";
                hshCFGItems["Lower Pane Column Headers Font Color"] = "-16777088";
                hshCFGItems["Lower Pane Column Headers Background Color"] = "-2171430";
                hshCFGItems["Thumbnail Window Left"] = "50";
                hshCFGItems["Thumbnail Window Top"] = "50";
                hshCFGItems["Thumbnail Window Width"] = "800";
                hshCFGItems["Thumbnail Window Height"] = "600";
                hshCFGItems["Thumbnail Image Size Index"] = "5";
                hshCFGItems["Upper Pane Column 1 width"] = "20";
                hshCFGItems["Upper Pane Column 2 width"] = "230";
                hshCFGItems["Upper Pane Column 3 width"] = "70";
                hshCFGItems["Upper Pane Column 4 width"] = "145";
                hshCFGItems["Upper Pane Column 5 width"] = "150";
                hshCFGItems["Lower Pane Column 1 width"] = "20";
                hshCFGItems["Lower Pane Column 2 width"] = "230";
                hshCFGItems["Lower Pane Column 3 width"] = "70";
                hshCFGItems["Lower Pane Column 4 width"] = "145";
                hshCFGItems["Lower Pane Column 5 width"] = "150";
                hshCFGItems["Optical Drive To Eject"] = "D:";

				// The days-left warning appears only on a start without a config file.
				MessageBox.Show(nNumDaysLeft.ToString() + " days remained.",sProgramName + " " + sVersion,MessageBoxButtons.OK,MessageBoxIcon.Warning ,MessageBoxDefaultButton.Button1);
			}
			else
			{
				// The shared library reads the file into the same table, so keys keep their exact
				// text.
				frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "read");
			}

			// The config must contain "Optical Drive To Eject"; the value is appended as is to
			// both tooltips.
			EjectDrive.ToolTipText = "Eject drive " + hshCFGItems["Optical Drive To Eject"].ToString();
			CloseDrive.ToolTipText = "Close drive " + hshCFGItems["Optical Drive To Eject"].ToString();

			// A false or missing value leaves the menu check as the designer set it, and the flag
			// copies whatever the menu shows.
			if(Convert.ToBoolean(hshCFGItems["Move Deleted Files To Recycle Bin"]) == true)
				moveDeletedFilesToTheRecycleBinToolStripMenuItem.Checked = true;
			bUserRecycleBin = moveDeletedFilesToTheRecycleBinToolStripMenuItem.Checked;

			if(Convert.ToBoolean(hshCFGItems["Recycle Bin Delete Confirmation"]) == true)
				displayDeleteConfirmationDialogToolStripMenuItem.Checked = true;
			bRecycleBinDelConfirm = displayDeleteConfirmationDialogToolStripMenuItem.Checked;

			if(Convert.ToBoolean(hshCFGItems["Enable Folder Drag Drop"]) == true)
				allowFolderDragDropToolStripMenuItem.Checked = true;
			bEnableFolderDragDrop = allowFolderDragDropToolStripMenuItem.Checked;

			if(Convert.ToBoolean(hshCFGItems["Show Elapsed Time Afer Copying"]) == true)
				showElapsedTimeAfterCopyingFilesToolStripMenuItem.Checked = true;
			bShowElapsedTime = showElapsedTimeAfterCopyingFilesToolStripMenuItem.Checked;

			// Set the grid's column heading defaults
			dataGridView1.EnableHeadersVisualStyles = false;
			dataGridView2.EnableHeadersVisualStyles = false;

			// Upper pane Formats
			sUPFontColor = hshCFGItems["Upper Pane Font Color"].ToString();
			// Font sizes go through Convert.ToSingle, so a value that is not a number throws here
			// and stops the load.
			sUPFontName = hshCFGItems["Upper Pane Font Name"].ToString();
			fUPFontSize = Convert.ToSingle (hshCFGItems["Upper Pane Font Size"]);
			sUPFontstyle = hshCFGItems["Upper Pane Font Style"].ToString();

			sUPBackColor = hshCFGItems["Upper Pane Background Color"].ToString();
			sUPGridLineColor = hshCFGItems["Upper Pane Grid Line Color"].ToString();

			sUPCHFontColor = hshCFGItems["Upper Pane Column Headers Font Color"].ToString();
			sUPCHFontName = hshCFGItems["Upper Pane Column Headers Font Name"].ToString();
			fUPCHFontSize = Convert.ToSingle (hshCFGItems["Upper Pane Column Headers Font Size"]);
			sUPCHFontstyle = hshCFGItems["Upper Pane Column Headers Font Style"].ToString();
			sUPCHBackColor = hshCFGItems["Upper Pane Column Headers Background Color"].ToString();
			// These keys have no defaults, so with a new config they read as false.
			bShowFileSizeInBytes = Convert.ToBoolean(hshCFGItems["Show File Size In Bytes"]);
			bDisableFolderMonitoring  = Convert.ToBoolean(hshCFGItems["Disable Folder Monitoring"]);
			disableFolderMonitoringToolStripMenuItem.Checked = bDisableFolderMonitoring;
			noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.Checked = Convert.ToBoolean(hshCFGItems["Rename Files With No Dash Between YYYYMMDDAndHHMMSS"]);
			showFileSizeInBytesToolStripMenuItem.Checked = bShowFileSizeInBytes; 

			// Colors are stored as signed 32-bit ARGB integers in text form and turned back with
			// Color.FromArgb.
			dataGridView1.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32 (sUPCHBackColor));
			dataGridView1.GridColor = System.Drawing.Color.FromArgb(Convert.ToInt32 (sUPGridLineColor));
			// Set the grid's body defaults
			dataGridView1.DefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb (Convert.ToInt32 (sUPFontColor));
			dataGridView1.DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32 (sUPBackColor));

			//FontConverter  UP Pane Body
			System.ComponentModel.TypeConverter UPConverter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(FontStyle));
			// FontStyle text such as "Regular" is parsed by the type converter; the same converter
			// also parses the header style below.
			UPFontStyle = (System.Drawing.FontStyle) UPConverter.ConvertFromString(sUPFontstyle);
			dataGridView1.Font = new Font(sUPFontName, fUPFontSize, UPFontStyle, System.Drawing.GraphicsUnit.Point);	
			// Rows then get the grid font that was just built.
			SetRowFont(dataGridView1);

			// FontConverter Colum Headers
			dataGridView1.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(Convert.ToInt32(sUPCHFontColor));
			dataGridView1.ColumnHeadersDefaultCellStyle.Font =  new Font(sUPCHFontName, fUPCHFontSize, (System.Drawing.FontStyle) UPConverter.ConvertFromString(sUPCHFontstyle), System.Drawing.GraphicsUnit.Point);

			//Set the Upper Pane TreeView defaults
			treeView1.Font = dataGridView1.Font;
			treeView1.ForeColor = dataGridView1.DefaultCellStyle.ForeColor;
			treeView1.BackColor = dataGridView1.DefaultCellStyle.BackColor;
			
			// Tree drag-and-drop handlers are attached here only when the option was on at load,
			// so toggling it takes effect on the next start.
			if(bEnableFolderDragDrop == true)
			{
				treeView1.AllowDrop = true;
				treeView2.AllowDrop = true;

				treeView1.GiveFeedback += new GiveFeedbackEventHandler(treeView1_GiveFeedback);
				treeView2.GiveFeedback += new GiveFeedbackEventHandler(treeView2_GiveFeedback);
						
				treeView1.DragEnter += new DragEventHandler(treeView1_DragEnter);
				treeView2.DragEnter += new DragEventHandler(treeView2_DragEnter);
 
				treeView1.MouseDown += new MouseEventHandler(treeView1_MouseDown);
				treeView2.MouseDown += new MouseEventHandler(treeView2_MouseDown);

				treeView1.DragDrop += new DragEventHandler(treeView1_DragDrop);
				treeView2.DragDrop += new DragEventHandler(treeView2_DragDrop);
			}

			// Lower pane Formats
			sLPFontColor = hshCFGItems["Lower Pane Font Color"].ToString();
			sLPFontName = hshCFGItems["Lower Pane Font Name"].ToString();
			fLPFontSize = Convert.ToSingle (hshCFGItems["Lower Pane Font Size"]);
			sLPFontstyle = hshCFGItems["Lower Pane Font Style"].ToString();
			sLPBackColor = hshCFGItems["Lower Pane Background Color"].ToString();
			sLPGridLineColor = hshCFGItems["Lower Pane Grid Line Color"].ToString();

			sLPCHFontColor = hshCFGItems["Lower Pane Column Headers Font Color"].ToString();
			sLPCHFontName = hshCFGItems["Lower Pane Column Headers Font Name"].ToString();
			fLPCHFontSize = Convert.ToSingle (hshCFGItems["Lower Pane Column Headers Font Size"]);
			sLPCHFontstyle = hshCFGItems["Lower Pane Column Headers Font Style"].ToString();
			sLPCHBackColor = hshCFGItems["Lower Pane Column Headers Background Color"].ToString();

			// Just in case the Lower Pane Column Headers Background Color in the TurboBrowser.cfg file is empty
			hshCFGItems["Lower Pane Column Headers Background Color"] = sLPCHBackColor; 
			
			// Set the grid's column heading defaults
			dataGridView2.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32 (sLPCHBackColor));
			dataGridView2.GridColor = System.Drawing.Color.FromArgb(Convert.ToInt32 (sLPGridLineColor));

			// Set the grid's body defaults
			dataGridView2.DefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb (Convert.ToInt32 (sLPFontColor));
			dataGridView2.DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32 (sLPBackColor));

			//FontConverter  LP Body
			System.ComponentModel.TypeConverter LPConverter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(FontStyle));
			LPFontStyle = (System.Drawing.FontStyle) LPConverter.ConvertFromString(sLPFontstyle);
			dataGridView2.Font = new Font(sLPFontName, fLPFontSize, LPFontStyle, System.Drawing.GraphicsUnit.Point);	
			SetRowFont(dataGridView2);

			// FontConverter Colum Headers
			dataGridView2.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(Convert.ToInt32(sLPCHFontColor));
			dataGridView2.ColumnHeadersDefaultCellStyle.Font =  new Font(sLPCHFontName, fLPCHFontSize, (System.Drawing.FontStyle) LPConverter.ConvertFromString(sLPCHFontstyle), System.Drawing.GraphicsUnit.Point);

			//Set the Lower Pane TreeView defaults
			treeView2.Font = dataGridView2.Font;
			treeView2.ForeColor = dataGridView2.DefaultCellStyle.ForeColor;
			treeView2.BackColor = dataGridView2.DefaultCellStyle.BackColor;

			// Convert.ToInt32 must get an integer string; "1000" gives 1000.
			lNumFilesToShow = Convert.ToInt32(hshCFGItems["Turbo Mode Threshold"]);

			useBuiltInImageViewerToolStripMenuItem.Checked = Convert.ToBoolean (hshCFGItems["Use Built-In Image Viewer"]) == true;
			bUseBuiltInImgView = useBuiltInImageViewerToolStripMenuItem.Checked;

			toolStripTextBox1.Text = lNumFilesToShow.ToString();
			// The "#,###" format groups thousands: 1000 becomes "1,000". A threshold of 0 renders
			// as an empty string.
			toolStripTextBox1.ToolTipText = String.Format ("Turbo mode threshold = {0} files", lNumFilesToShow.ToString ("#,###"));

			// Fills the icon list and the file-type table from the registered file types.
			icons = fileType.GetFileTypeAndIcon ();
			hshFileType = fileType.hshFType;

			// Geometry goes through Convert.ToInt16, so each value must lie between -32768 and
			// 32767, or the conversion throws.
			this.Left = (int)Convert.ToInt16(hshCFGItems["Main Left"]);
			this.Top = (int)Convert.ToInt16(hshCFGItems["Main Top"]);
			this.Width = (int)Convert.ToInt16(hshCFGItems["Main Width"]);
			this.Height = (int)Convert.ToInt16(hshCFGItems["Main Height"]);
			// Each pane folder is read first and then handed to its GetDesktop routine.
			sUpperPaneFolder = hshCFGItems["Upper Pane Folder"].ToString();
			GetDesktopUpperFolder();
			sLowerPaneFolder = hshCFGItems["Lower Pane Folder"].ToString();
			GetDesktopLowerFolder();

			showFilesInTreeViewToolStripMenuItem.Checked = Convert.ToBoolean (hshCFGItems["Show Files In Tree View"]) == true;
			bShowFilesInTreeView = showFilesInTreeViewToolStripMenuItem.Checked;

			cboFileSpec1.Text = hshCFGItems["File Spec 1"].ToString();
			cboFileSpec2.Text = hshCFGItems["File Spec 2"].ToString();

			onToolStripMenuItem.Checked = Convert.ToBoolean(hshCFGItems["Split Pane"]) == true;
			// Split-pane On and Off are always checked opposite to each other.
			offToolStripMenuItem.Checked = (Convert.ToBoolean(hshCFGItems["Split Pane"]) == true) ? false : true;

			// Only "1" means ascending; any other value checks descending.
			ascendingToolStripMenuItem1.Checked = (hshCFGItems["Upper Folder Sort Order"].ToString() == "1") ? true : false;
			descendingToolStripMenuItem1.Checked = (hshCFGItems["Upper Folder Sort Order"].ToString() == "1") ? false : true;

			ascendingToolStripMenuItem2.Checked = (hshCFGItems["Lower Folder Sort Order"].ToString() == "1") ? true : false;
			descendingToolStripMenuItem2.Checked = (hshCFGItems["Lower Folder Sort Order"].ToString() == "1") ? false : true;

			string sUPMethod = hshCFGItems["Upper Folder Sort Method"].ToString();
			// "0" to "3" pick name, size, date or type; any other value, including the default
			// "-1", checks No Sorting.
			switch(sUPMethod)
			{
				case "0":
					nameToolStripMenuItem1.Checked = true;
					break;
				case "1":
					sizeToolStripMenuItem1.Checked = true;
					break;
				case "2":
					dateToolStripMenuItem1.Checked = true;
					break;
				case "3":
					typeToolStripMenuItem1.Checked = true;
					break;
				default:
					noSortingToolStripMenuItem1.Checked = true;
					break;
			}

			string sLPMethod = hshCFGItems["Lower Folder Sort Method"].ToString();
			switch(sLPMethod)
			{
				case "0":
					nameToolStripMenuItem2.Checked = true;
					break;
				case "1":
					sizeToolStripMenuItem2.Checked = true;
					break;
				case "2":
					dateToolStripMenuItem2.Checked = true;
					break;
				case "3":
					typeToolStripMenuItem2.Checked = true;
					break;
				default:
					noSortingToolStripMenuItem2.Checked = true;
					break;
			}

			// Builds both trees and sets the status-label paths that the watchers use below; bQuit
			// is checked right after it.
			SetUpTree ();

			if(bQuit == true)
			{
				Application.Exit ();
				return;
			}

			string sRenameMethod = hshCFGItems["Rename Method"].ToString();
			// Values outside "0" to "2" leave every rename-method item unchecked.
			switch(sRenameMethod)
			{
				case "0":
					renameFilesUsingDateTimeCreatedToolStripMenuItem.Checked = true;
					break;
				case "1":
					renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Checked = true;
					break;
				case "2":
					renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Checked = true;
					break;
			}

			dataGridView1.AllowDrop = true;
			dataGridView2.AllowDrop = true;

			if(Convert.ToBoolean(hshCFGItems["Folder Monitoring File Create Alert"]) == true)
				toolStripMenuItem60.Checked = true;

			if(Convert.ToBoolean(hshCFGItems["Folder Monitoring File Delete Alert"]) == true)
				toolStripMenuItem61.Checked = true;

			if(Convert.ToBoolean(hshCFGItems["Folder Monitoring File Rename Alert"]) == true)
				toolStripMenuItem62.Checked = true;

			if(hshCFGItems["Monitored Folder"] != null)
				toolStripLabel2.ToolTipText = "Folder to monitor: " + hshCFGItems["Monitored Folder"].ToString();

			// Called before the pane watchers get their paths; it runs after "Monitored Folder"
			// has been applied to the tooltip.
			FolderMonitoring();

			try
			{
				// The upper watcher follows whatever folder the first status label shows after
				// SetUpTree.
				fwatcher1.Path = Path.GetFullPath(toolStripStatusLabel1.Text);
				fwatcher1.EnableRaisingEvents = true;
			}
			catch (Exception ex)
			{
				// Only a message starting with "Error reading" leads to a reset. The saved upper
				// folder goes back to the home folder and Nodes1.txt is deleted before the process exits, so
				// the next start, which reads "Upper Pane Folder" during load, does not try the
				// same folder again. Any other error is shown, and loading goes on with this
				// watcher off.
				if(ex.Message.StartsWith ("Error reading"))
				{
					Restart ();
					hshCFGItems["Upper Pane Folder"] = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
					frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
					System.IO.File.Delete (sNodes1FileName);
					Environment.Exit (0);
				}
				MessageBox.Show(ex.Message, "UPPER PANE FOLDER ERROR!", MessageBoxButtons.OK,MessageBoxIcon.Stop );
			}

			try
			{
				fwatcher2.Path = Path.GetFullPath(toolStripStatusLabel2.Text);
				fwatcher2.EnableRaisingEvents = true;
			}
			catch (Exception ex)
			{
				// The lower-pane reset mirrors the upper one, but it clears "Lower Pane Folder"
				// and Nodes2.txt.
				if(ex.Message.StartsWith ("Error reading"))
				{
					Restart ();
					hshCFGItems["Lower Pane Folder"] = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
					frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
					System.IO.File.Delete (sNodes2FileName);
					Environment.Exit (0);
				}
			MessageBox.Show(ex.Message, "LOWER PANE FOLDER ERROR!", MessageBoxButtons.OK,MessageBoxIcon.Stop );
			}

			try
			{
				// All three splitter positions are set together. If any value fails to convert or
				// is refused by its splitter, the catch resets the window to 1024 by 768 and skips
				// the positions still left to set.
				splitContainer1.SplitterDistance = Convert.ToInt16(hshCFGItems["Upper Pane Height"]);
				splitContainer2.SplitterDistance = Convert.ToInt16(hshCFGItems["Upper Pane Left Pane Width"]);
				splitContainer3.SplitterDistance = Convert.ToInt16(hshCFGItems["Lower Pane Left Pane Width"]);
			}
			catch
			{
				Size = new Size(1024,768);
			}

			// Arms the one-shot bring-to-front timer after every other setup step.
			timerBringToFront.Enabled = true;
		}

		ArrayList arlFolders1 = new ArrayList();
		ArrayList arlFolders2 = new ArrayList();

		bool bUserRecycleBin = true;
		ArrayList arlDragCells = new ArrayList();

		/// <summary>
		/// Which pane is active; it starts at 1.
		/// </summary>
		short nActivePane = 1;

		/// <summary>
		/// A file path in the Windows system folder, separate from the registry key used in Load.
		/// </summary>
		string sRegFile = Environment.GetFolderPath(Environment.SpecialFolder.System).ToString() + @"\111bt.reg";
		/// <summary>
		/// Style values start with these and are overwritten in Load from the settings table.
		/// </summary>
		string sUPBackColor = "-2171430";
		string sLPBackColor = "-2171430";
		string sUPFontName = "Arial";
		string sLPFontName = "Arial";
		float fUPFontSize = 10;
		float fLPFontSize = 10;
		string sUPFontstyle = "Regular";
		string sLPFontstyle = "Regular";
		string sUPFontColor = "-16777088";
		string sLPFontColor = "-16777088";
		string sUPGridLineColor = "-4144960";
		string sLPGridLineColor = "-4144960";
		string sUPCHFontName = "Arial";
		string sLPCHFontName = "Arial";
		float fUPCHFontSize = 10;
		float fLPCHFontSize = 10;
		string sUPCHFontstyle = "Regular";
		string sLPCHFontstyle = "Regular";
		string sUPCHFontColor = "-16777088";
		string sLPCHFontColor = "-16777088";
		string sUPCHBackColor = "-2171430";
		string sLPCHBackColor = "-2171430";
		bool bRecycleBinDelConfirm = true;

		ArrayList arlBokmarks = new ArrayList();

		/// <summary>
		/// One instance of the nested size comparer kept for reuse.
		/// </summary>
		System.Collections.IComparer sizeComparer = new TurboBrowser.frmMain.SizeComparer();

	}
}
