using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TurboBrowser.Properties;

namespace TurboBrowser
{
	partial class frmMain
	{
		private IContainer components = null;
		private MenuStrip menuStrip1;
		private ToolStrip toolStrip1;
		private StatusStrip statusStrip1, statusStrip2, statusStrip3;
		private ContextMenuStrip contextMenuStrip1, contextMenuStrip2, contextMenuStrip3, contextMenuStrip4;
		private SplitContainer splitContainer1, splitContainer2, splitContainer3;
		private TreeView treeView1, treeView2;
		private DataGridView dataGridView1, dataGridView2;
		private ToolStripStatusLabel toolStripStatusLabel, toolStripStatusLabel1, toolStripStatusLabel2, toolStripStatusLabel3,
			toolStripStatusLabel4;
		private ToolStripProgressBar toolStripProgressBar2;
		private ToolStripLabel toolStripLabel2;
		private ToolStripTextBox toolStripTextBox1;
		private ToolStripComboBox cboFileSpec1, cboFileSpec2;
		private ToolStripButton CloseDrive, EjectDrive, toolStripButton1, toolStripButton2, toolStripButton3, toolStripButton4, toolStripButton5,
			toolStripButton6, toolStripButton7, toolStripButton8, toolStripButton9, toolStripButton10, toolStripButton11, toolStripButton12,
			toolStripButton13;
		private ToolStripMenuItem aboutToolStripMenuItem, allowFolderDragDropToolStripMenuItem, ascendingToolStripMenuItem1,
			ascendingToolStripMenuItem2, closeDriveToolStripMenuItem1, closeDriveToolStripMenuItem2, contentsToolStripMenuItem,
			controlPanelToolStripMenuItem, dateToolStripMenuItem1, dateToolStripMenuItem2, descendingToolStripMenuItem1,
			descendingToolStripMenuItem2, desktopIconsSettingToolStripMenuItem, disableFolderMonitoringToolStripMenuItem,
			disconnectToolStripMenuItem, disconnectToolStripMenuItem1, displayDeleteConfirmationDialogToolStripMenuItem,
			driveToEjectToolStripMenuItem, ejectDriveToolStripMenuItem1, ejectDriveToolStripMenuItem2, exitToolStripMenuItem1,
			exitToolStripMenuItemExit, fileToolStripMenuItem, folderMonitoringToolStripMenuItem, formatDriveToolStripMenuItem,
			formatDriveToolStripMenuItem1, getFolderSizeIncludingAllSubFoldersToolStripMenuItem, getFolderSizeToolStripMenuItem,
			getFolderSizeToolStripMenuItem1, getFolderSizetoolStripStatusLabel1TexttrueToolStripMenuItem, helpToolStripMenuItem,
			lowerPaneToolStripMenuItem, mapNetworkDriveToolStripMenuItem, moveDeletedFilesToTheRecycleBinToolStripMenuItem, nameToolStripMenuItem1,
			nameToolStripMenuItem2, noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem, noSortingToolStripMenuItem1, noSortingToolStripMenuItem2,
			offToolStripMenuItem, onToolStripMenuItem, openCommandWindowHereToolStripMenuItem, openCommandWindowHereToolStripMenuItem1,
			optionsToolStripMenuItem, recycleBinToolStripMenuItem, removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem,
			removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem1, renameFilesBasedOnDateTimeToolStripMenuItem,
			renameFilesUsingDateTimeCreatedToolStripMenuItem, renameFilesUsingDateTimeLastAccessedToolStripMenuItem,
			renameFilesUsingDateTimeLastModifiedToolStripMenuItem, showElapsedTimeAfterCopyingFilesToolStripMenuItem,
			showFilesInTreeViewToolStripMenuItem, showFileSizeInBytesToolStripMenuItem, sizeToolStripMenuItem1, sizeToolStripMenuItem2,
			sortByToolStripMenuItem1, sortByToolStripMenuItem2, splitPaneToolStripMenuItem, toolsToolStripMenuItem, toolStripEnterRegCode,
			toolStripMenuItem1, toolStripMenuItem3, toolStripMenuItem4, toolStripMenuItem5, toolStripMenuItem6, toolStripMenuItem7,
			toolStripMenuItem8, toolStripMenuItem9, toolStripMenuItem10, toolStripMenuItem11, toolStripMenuItem12, toolStripMenuItem13,
			toolStripMenuItem14, toolStripMenuItem15, toolStripMenuItem16, toolStripMenuItem17, toolStripMenuItem18, toolStripMenuItem19,
			toolStripMenuItem20, toolStripMenuItem21, toolStripMenuItem22, toolStripMenuItem23, toolStripMenuItem24, toolStripMenuItem25,
			toolStripMenuItem26, toolStripMenuItem27, toolStripMenuItem28, toolStripMenuItem29, toolStripMenuItem30, toolStripMenuItem31,
			toolStripMenuItem32, toolStripMenuItem33, toolStripMenuItem34, toolStripMenuItem35, toolStripMenuItem36, toolStripMenuItem37,
			toolStripMenuItem38, toolStripMenuItem39, toolStripMenuItem40, toolStripMenuItem41, toolStripMenuItem42, toolStripMenuItem43,
			toolStripMenuItem44, toolStripMenuItem45, toolStripMenuItem46, toolStripMenuItem47, toolStripMenuItem48, toolStripMenuItem49,
			toolStripMenuItem51, toolStripMenuItem52, toolStripMenuItem53, toolStripMenuItem60, toolStripMenuItem61, toolStripMenuItem62,
			toolStripMenuItem63, toolStripMenuItem64, toolStripMenuItem65, toolStripMenuItem66, toolStripMenuItem67, toolStripMenuItem68,
			toolStripMenuItem69, toolStripMenuItem70, toolStripMenuItem71, toolStripMenuItem72, toolStripMenuItem73, toolStripMenuItem74,
			toolStripMenuItem75, toolStripMenuItem76, toolStripMenuItem77, toolStripMenuItem78, toolStripMenuItem79, toolStripMenuItem80,
			toolStripMenuItem81, typeToolStripMenuItem1, typeToolStripMenuItem2, upperPaneBackgroundColorToolStripMenuItem,
			upperPaneToolStripMenuItem, useBuiltInImageViewerToolStripMenuItem;
		private Timer timerBringToFront;
		private ToolTip toolTip1;
		private ColorDialog colorDialog1;
		private FontDialog fontDialog1;
		private FolderBrowserDialog folderBrowserDialog1;
		private OpenFileDialog openFileDialog1;
		private SaveFileDialog saveFileDialog1;

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			components = new Container();
			menuStrip1 = new MenuStrip();
			toolStrip1 = new ToolStrip();
			statusStrip1 = new StatusStrip();
			statusStrip2 = new StatusStrip();
			statusStrip3 = new StatusStrip();
			splitContainer1 = new SplitContainer();
			splitContainer2 = new SplitContainer();
			splitContainer3 = new SplitContainer();
			treeView1 = new TreeView();
			treeView2 = new TreeView();
			dataGridView1 = new DataGridView();
			dataGridView2 = new DataGridView();
			toolStripTextBox1 = new ToolStripTextBox();
			cboFileSpec1 = new ToolStripComboBox();
			cboFileSpec2 = new ToolStripComboBox();
			toolStripStatusLabel = new ToolStripStatusLabel();
			toolStripStatusLabel1 = new ToolStripStatusLabel();
			toolStripStatusLabel2 = new ToolStripStatusLabel();
			toolStripStatusLabel3 = new ToolStripStatusLabel();
			toolStripStatusLabel4 = new ToolStripStatusLabel();
			toolStripLabel2 = new ToolStripLabel();
			toolStripProgressBar2 = new ToolStripProgressBar();
			colorDialog1 = new ColorDialog();
			fontDialog1 = new FontDialog();
			folderBrowserDialog1 = new FolderBrowserDialog();
			openFileDialog1 = new OpenFileDialog();
			saveFileDialog1 = new SaveFileDialog();
			contextMenuStrip1 = new ContextMenuStrip(components);
			contextMenuStrip2 = new ContextMenuStrip(components);
			contextMenuStrip3 = new ContextMenuStrip(components);
			contextMenuStrip4 = new ContextMenuStrip(components);
			toolTip1 = new ToolTip(components);
			timerBringToFront = new Timer(components);
			SuspendLayout();
			// menu items: text, image, click handler (checkable items check on click)
			toolStripMenuItem53 = new ToolStripMenuItem("Enter Registration Code...", Resources.Register);
			toolStripMenuItem53.Click += toolStripMenuItem53_Click;
			exitToolStripMenuItemExit = new ToolStripMenuItem("E&xit", Resources.Exit);
			exitToolStripMenuItemExit.Click += exitToolStripMenuItemExit_Click;
			onToolStripMenuItem = new ToolStripMenuItem("On");
			onToolStripMenuItem.Click += onToolStripMenuItem_Click;
			onToolStripMenuItem.CheckOnClick = true;
			offToolStripMenuItem = new ToolStripMenuItem("Off");
			offToolStripMenuItem.Click += offToolStripMenuItem_Click;
			offToolStripMenuItem.CheckOnClick = true;
			moveDeletedFilesToTheRecycleBinToolStripMenuItem = new ToolStripMenuItem("Move Deleted Files To The Recycle Bin");
			moveDeletedFilesToTheRecycleBinToolStripMenuItem.Click += moveDeletedFilesToTheRecycleBinToolStripMenuItem_Click;
			moveDeletedFilesToTheRecycleBinToolStripMenuItem.CheckOnClick = true;
			displayDeleteConfirmationDialogToolStripMenuItem = new ToolStripMenuItem("Confirm Emptying The Recycle Bin");
			displayDeleteConfirmationDialogToolStripMenuItem.Click += displayDeleteConfirmationDialogToolStripMenuItem_Click;
			displayDeleteConfirmationDialogToolStripMenuItem.CheckOnClick = true;
			renameFilesUsingDateTimeCreatedToolStripMenuItem = new ToolStripMenuItem("Use Date/Time Created");
			renameFilesUsingDateTimeCreatedToolStripMenuItem.Click += renameFilesUsingDateTimeCreatedToolStripMenuItem_Click;
			renameFilesUsingDateTimeCreatedToolStripMenuItem.CheckOnClick = true;
			renameFilesUsingDateTimeLastModifiedToolStripMenuItem = new ToolStripMenuItem("Use Date/Time Last Modified");
			renameFilesUsingDateTimeLastModifiedToolStripMenuItem.Click += renameFilesUsingDateTimeLastModifiedToolStripMenuItem_Click;
			renameFilesUsingDateTimeLastModifiedToolStripMenuItem.CheckOnClick = true;
			renameFilesUsingDateTimeLastAccessedToolStripMenuItem = new ToolStripMenuItem("Use Date/Time Last Accessed");
			renameFilesUsingDateTimeLastAccessedToolStripMenuItem.Click += renameFilesUsingDateTimeLastAccessedToolStripMenuItem_Click;
			renameFilesUsingDateTimeLastAccessedToolStripMenuItem.CheckOnClick = true;
			noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem = new ToolStripMenuItem("No Dash Between YYYYMMDD And HHMMSS");
			noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.Click += noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem_Click;
			noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem.CheckOnClick = true;
			toolStripMenuItem20 = new ToolStripMenuItem("Folder To Monitor...");
			toolStripMenuItem20.Click += toolStripMenuItem20_Click;
			disableFolderMonitoringToolStripMenuItem = new ToolStripMenuItem("Disable Folder Monitoring");
			disableFolderMonitoringToolStripMenuItem.Click += disableFolderMonitoringToolStripMenuItem_Click;
			disableFolderMonitoringToolStripMenuItem.CheckOnClick = true;
			toolStripMenuItem60 = new ToolStripMenuItem("Alert On File Create");
			toolStripMenuItem60.Click += toolStripMenuItem60_Click;
			toolStripMenuItem60.CheckOnClick = true;
			toolStripMenuItem61 = new ToolStripMenuItem("Alert On File Delete");
			toolStripMenuItem61.Click += toolStripMenuItem61_Click;
			toolStripMenuItem61.CheckOnClick = true;
			toolStripMenuItem62 = new ToolStripMenuItem("Alert On File Rename");
			toolStripMenuItem62.Click += toolStripMenuItem62_Click;
			toolStripMenuItem62.CheckOnClick = true;
			upperPaneBackgroundColorToolStripMenuItem = new ToolStripMenuItem("Background Color...");
			upperPaneBackgroundColorToolStripMenuItem.Click += upperPaneBackgroundColorToolStripMenuItem_Click;
			toolStripMenuItem38 = new ToolStripMenuItem("Font...");
			toolStripMenuItem38.Click += toolStripMenuItem38_Click;
			toolStripMenuItem40 = new ToolStripMenuItem("Grid Line Color...");
			toolStripMenuItem40.Click += toolStripMenuItem40_Click;
			toolStripMenuItem42 = new ToolStripMenuItem("Column Headers Font...");
			toolStripMenuItem42.Click += toolStripMenuItem42_Click;
			toolStripMenuItem44 = new ToolStripMenuItem("Column Headers Background Color...");
			toolStripMenuItem44.Click += toolStripMenuItem44_Click;
			toolStripMenuItem37 = new ToolStripMenuItem("Background Color...");
			toolStripMenuItem37.Click += toolStripMenuItem37_Click;
			toolStripMenuItem39 = new ToolStripMenuItem("Font...");
			toolStripMenuItem39.Click += toolStripMenuItem39_Click;
			toolStripMenuItem41 = new ToolStripMenuItem("Grid Line Color...");
			toolStripMenuItem41.Click += toolStripMenuItem41_Click;
			toolStripMenuItem43 = new ToolStripMenuItem("Column Headers Font...");
			toolStripMenuItem43.Click += toolStripMenuItem43_Click;
			toolStripMenuItem45 = new ToolStripMenuItem("Column Headers Background Color...");
			toolStripMenuItem45.Click += toolStripMenuItem45_Click;
			splitPaneToolStripMenuItem = new ToolStripMenuItem("Split Pane");
			showFileSizeInBytesToolStripMenuItem = new ToolStripMenuItem("Show File Size In Bytes");
			showFileSizeInBytesToolStripMenuItem.Click += showFileSizeInBytesToolStripMenuItem_Click;
			showFileSizeInBytesToolStripMenuItem.CheckOnClick = true;
			showFilesInTreeViewToolStripMenuItem = new ToolStripMenuItem("Show Files In Tree View (Restarts)");
			showFilesInTreeViewToolStripMenuItem.Click += showFilesInTreeViewToolStripMenuItem_Click;
			showFilesInTreeViewToolStripMenuItem.CheckOnClick = true;
			useBuiltInImageViewerToolStripMenuItem = new ToolStripMenuItem("Use Built-In Image Viewer");
			useBuiltInImageViewerToolStripMenuItem.Click += useBuiltInImageViewerToolStripMenuItem_Click;
			useBuiltInImageViewerToolStripMenuItem.CheckOnClick = true;
			allowFolderDragDropToolStripMenuItem = new ToolStripMenuItem("Allow Folder Drag && Drop (Restarts)");
			allowFolderDragDropToolStripMenuItem.Click += allowFolderDragDropToolStripMenuItem_Click;
			allowFolderDragDropToolStripMenuItem.CheckOnClick = true;
			showElapsedTimeAfterCopyingFilesToolStripMenuItem = new ToolStripMenuItem("Show Elapsed Time After Copying");
			showElapsedTimeAfterCopyingFilesToolStripMenuItem.Click += showElapsedTimeAfterCopyingFilesToolStripMenuItem_Click;
			showElapsedTimeAfterCopyingFilesToolStripMenuItem.CheckOnClick = true;
			recycleBinToolStripMenuItem = new ToolStripMenuItem("Recycle Bin", Resources.Recyclebin);
			renameFilesBasedOnDateTimeToolStripMenuItem = new ToolStripMenuItem("Rename Files To Date/Time Stamp", Resources.NFUDTS3);
			renameFilesBasedOnDateTimeToolStripMenuItem.Click += renameFilesBasedOnDateTimeToolStripMenuItem_Click;
			folderMonitoringToolStripMenuItem = new ToolStripMenuItem("Folder Monitoring", Resources.FolderToMonitor);
			driveToEjectToolStripMenuItem = new ToolStripMenuItem("Set Default Optical Drive To Eject && Close...", Resources.CD_ROM);
			driveToEjectToolStripMenuItem.Click += driveToEjectToolStripMenuItem_Click;
			upperPaneToolStripMenuItem = new ToolStripMenuItem("Upper Pane Colors && Fonts");
			lowerPaneToolStripMenuItem = new ToolStripMenuItem("Lower Pane Colors && Fonts");
			toolStripMenuItem71 = new ToolStripMenuItem("Printers", Resources.Printers);
			toolStripMenuItem71.Click += toolStripMenuItem71_Click;
			toolStripMenuItem72 = new ToolStripMenuItem("System", Resources.System);
			toolStripMenuItem72.Click += toolStripMenuItem72_Click;
			toolStripMenuItem73 = new ToolStripMenuItem("Display", Resources.Display);
			toolStripMenuItem73.Click += toolStripMenuItem73_Click;
			desktopIconsSettingToolStripMenuItem = new ToolStripMenuItem("Desktop Icons", Resources.DesktopIconSettings);
			desktopIconsSettingToolStripMenuItem.Click += desktopIconsSettingToolStripMenuItem_Click;
			toolStripMenuItem74 = new ToolStripMenuItem("Internet Options", Resources.IE);
			toolStripMenuItem74.Click += toolStripMenuItem74_Click;
			toolStripMenuItem75 = new ToolStripMenuItem("Mouse", Resources.Mouse);
			toolStripMenuItem75.Click += toolStripMenuItem75_Click;
			toolStripMenuItem76 = new ToolStripMenuItem("Sounds", Resources.Sound);
			toolStripMenuItem76.Click += toolStripMenuItem76_Click;
			toolStripMenuItem77 = new ToolStripMenuItem("Power Options", Resources.Power);
			toolStripMenuItem77.Click += toolStripMenuItem77_Click;
			mapNetworkDriveToolStripMenuItem = new ToolStripMenuItem("Map Network Drive...", Resources.NetworkDrivejpg);
			mapNetworkDriveToolStripMenuItem.Click += mapNetworkDriveToolStripMenuItem_Click;
			controlPanelToolStripMenuItem = new ToolStripMenuItem("Control Panel");
			contentsToolStripMenuItem = new ToolStripMenuItem("Contents", Resources.Contents);
			contentsToolStripMenuItem.Click += contentsToolStripMenuItem_Click;
			toolStripMenuItem51 = new ToolStripMenuItem("Help File In Program Folder");
			toolStripMenuItem51.Click += toolStripMenuItem51_Click;
			toolStripMenuItem52 = new ToolStripMenuItem("Turbo Browser Web Site", Resources.IE);
			toolStripMenuItem52.Click += toolStripMenuItem52_Click;
			toolStripEnterRegCode = new ToolStripMenuItem("Register...", Resources.Visa);
			toolStripEnterRegCode.Click += toolStripEnterRegCode_Click;
			aboutToolStripMenuItem = new ToolStripMenuItem("About Turbo Browser...", Resources.TurboBrowser);
			aboutToolStripMenuItem.Click += aboutToolStripMenuItem_Click;
			fileToolStripMenuItem = new ToolStripMenuItem("&File");
			optionsToolStripMenuItem = new ToolStripMenuItem("&Options");
			toolsToolStripMenuItem = new ToolStripMenuItem("&Tools");
			helpToolStripMenuItem = new ToolStripMenuItem("&Help");
			exitToolStripMenuItem1 = new ToolStripMenuItem("E&xit");
			exitToolStripMenuItem1.Click += exitToolStripMenuItem1_Click;
			ejectDriveToolStripMenuItem1 = new ToolStripMenuItem("Eject Drive", Resources.Eject);
			ejectDriveToolStripMenuItem1.Click += ejectDriveToolStripMenuItem1_Click;
			closeDriveToolStripMenuItem1 = new ToolStripMenuItem("Close Drive", Resources.Close);
			closeDriveToolStripMenuItem1.Click += closeDriveToolStripMenuItem1_Click;
			formatDriveToolStripMenuItem = new ToolStripMenuItem("Format Drive...", Resources.Format);
			formatDriveToolStripMenuItem.Click += formatDriveToolStripMenuItem_Click;
			disconnectToolStripMenuItem = new ToolStripMenuItem("Disconnect Network Drive", Resources.NetworkDrivejpg);
			disconnectToolStripMenuItem.Click += disconnectToolStripMenuItem_Click;
			toolStripMenuItem33 = new ToolStripMenuItem("Refresh Folder Tree", Resources.Refresh_Folder);
			toolStripMenuItem33.Click += toolStripMenuItem33_Click;
			toolStripMenuItem18 = new ToolStripMenuItem("New Folder...");
			toolStripMenuItem18.Click += toolStripMenuItem18_Click;
			toolStripMenuItem46 = new ToolStripMenuItem("Rename Folder...", Resources.RenameFile);
			toolStripMenuItem46.Click += toolStripMenuItem46_Click;
			toolStripMenuItem1 = new ToolStripMenuItem("Copy Folder To Lower Pane", Resources.CopyCurrentFolder);
			toolStripMenuItem1.Click += toolStripMenuItem1_Click;
			toolStripMenuItem48 = new ToolStripMenuItem("Move Folder To Lower Pane", Resources.ARROWS);
			toolStripMenuItem48.Click += toolStripMenuItem48_Click;
			toolStripMenuItem80 = new ToolStripMenuItem("Duplicate Folder As \"Copy of ...\"");
			toolStripMenuItem80.Click += toolStripMenuItem80_Click;
			toolStripMenuItem10 = new ToolStripMenuItem("Empty Folder", Resources.Empty);
			toolStripMenuItem10.Click += toolStripMenuItem10_Click;
			removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem = new ToolStripMenuItem("Remove Folder And All Its Sub-Folders", Resources.delete_16x);
			removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem.Click += removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem_Click;
			getFolderSizeToolStripMenuItem = new ToolStripMenuItem("Get Folder Size");
			getFolderSizeToolStripMenuItem.Click += getFolderSizeToolStripMenuItem_Click;
			getFolderSizetoolStripStatusLabel1TexttrueToolStripMenuItem = new ToolStripMenuItem("Get Folder Size Including All Sub-Folders");
			getFolderSizetoolStripStatusLabel1TexttrueToolStripMenuItem.Click += getFolderSizetoolStripStatusLabel1TexttrueToolStripMenuItem_Click;
			toolStripMenuItem8 = new ToolStripMenuItem("Zip Whole Folder...", Resources.AddToNewZipFile);
			toolStripMenuItem8.Click += toolStripMenuItem8_Click;
			openCommandWindowHereToolStripMenuItem = new ToolStripMenuItem("Open Command Window Here", Resources.DOS);
			openCommandWindowHereToolStripMenuItem.Click += openCommandWindowHereToolStripMenuItem_Click;
			toolStripMenuItem23 = new ToolStripMenuItem("Drive", Resources.MyComputer);
			toolStripMenuItem23.Click += toolStripMenuItem23_Click;
			noSortingToolStripMenuItem1 = new ToolStripMenuItem("No Sorting");
			noSortingToolStripMenuItem1.Click += noSortingToolStripMenuItem1_Click;
			noSortingToolStripMenuItem1.CheckOnClick = true;
			nameToolStripMenuItem1 = new ToolStripMenuItem("Name");
			nameToolStripMenuItem1.Click += nameToolStripMenuItem1_Click;
			nameToolStripMenuItem1.CheckOnClick = true;
			sizeToolStripMenuItem1 = new ToolStripMenuItem("Size");
			sizeToolStripMenuItem1.Click += sizeToolStripMenuItem1_Click;
			sizeToolStripMenuItem1.CheckOnClick = true;
			dateToolStripMenuItem1 = new ToolStripMenuItem("Date");
			dateToolStripMenuItem1.Click += dateToolStripMenuItem1_Click;
			dateToolStripMenuItem1.CheckOnClick = true;
			typeToolStripMenuItem1 = new ToolStripMenuItem("Type");
			typeToolStripMenuItem1.Click += typeToolStripMenuItem1_Click;
			typeToolStripMenuItem1.CheckOnClick = true;
			ascendingToolStripMenuItem1 = new ToolStripMenuItem("Ascending");
			ascendingToolStripMenuItem1.Click += ascendingToolStripMenuItem1_Click;
			ascendingToolStripMenuItem1.CheckOnClick = true;
			descendingToolStripMenuItem1 = new ToolStripMenuItem("Descending");
			descendingToolStripMenuItem1.Click += descendingToolStripMenuItem1_Click;
			descendingToolStripMenuItem1.CheckOnClick = true;
			toolStripMenuItem27 = new ToolStripMenuItem("File...", Resources.document);
			toolStripMenuItem27.Click += toolStripMenuItem27_Click;
			toolStripMenuItem29 = new ToolStripMenuItem("Shortcut...");
			toolStripMenuItem29.Click += toolStripMenuItem29_Click;
			toolStripMenuItem13 = new ToolStripMenuItem("Open");
			toolStripMenuItem13.Click += toolStripMenuItem13_Click;
			toolStripMenuItem35 = new ToolStripMenuItem("Open With...");
			toolStripMenuItem35.Click += toolStripMenuItem35_Click;
			toolStripMenuItem12 = new ToolStripMenuItem("Open With Notepad", Resources.NotePad);
			toolStripMenuItem12.Click += toolStripMenuItem12_Click;
			toolStripMenuItem78 = new ToolStripMenuItem("Refresh Files", Resources.Refresh_Files);
			toolStripMenuItem78.Click += toolStripMenuItem78_Click;
			sortByToolStripMenuItem1 = new ToolStripMenuItem("Sort By", Resources.SortBy);
			toolStripMenuItem69 = new ToolStripMenuItem("Copy Selected Files To Lower Pane", Resources.Copy);
			toolStripMenuItem69.Click += toolStripMenuItem69_Click;
			toolStripMenuItem31 = new ToolStripMenuItem("Move Selected Files To Lower Pane", Resources.ARROWS);
			toolStripMenuItem31.Click += toolStripMenuItem31_Click;
			toolStripMenuItem16 = new ToolStripMenuItem("Rename File...", Resources.RenameFile);
			toolStripMenuItem16.Click += toolStripMenuItem16_Click;
			toolStripMenuItem4 = new ToolStripMenuItem("Rename Selected Files To Date/Time Stamp", Resources.NFUDTS3);
			toolStripMenuItem4.Click += toolStripMenuItem4_Click;
			toolStripMenuItem3 = new ToolStripMenuItem("Set File Date/Time...");
			toolStripMenuItem3.Click += toolStripMenuItem3_Click;
			toolStripMenuItem67 = new ToolStripMenuItem("Change File Icon...", Resources.Syringe3);
			toolStripMenuItem67.Click += toolStripMenuItem67_Click;
			toolStripMenuItem24 = new ToolStripMenuItem("New");
			toolStripMenuItem24.Click += toolStripMenuItem24_Click;
			toolStripMenuItem14 = new ToolStripMenuItem("Create Shortcut On Desktop");
			toolStripMenuItem14.Click += toolStripMenuItem14_Click;
			toolStripMenuItem63 = new ToolStripMenuItem("Add To New Zip File...", Resources.AddToNewZipFile);
			toolStripMenuItem63.Click += toolStripMenuItem63_Click;
			toolStripMenuItem64 = new ToolStripMenuItem("Add To Existing Zip File...", Resources.AddToExistingZipFile);
			toolStripMenuItem64.Click += toolStripMenuItem64_Click;
			ejectDriveToolStripMenuItem2 = new ToolStripMenuItem("Eject Drive", Resources.Eject);
			ejectDriveToolStripMenuItem2.Click += ejectDriveToolStripMenuItem2_Click;
			closeDriveToolStripMenuItem2 = new ToolStripMenuItem("Close Drive", Resources.Close);
			closeDriveToolStripMenuItem2.Click += closeDriveToolStripMenuItem2_Click;
			formatDriveToolStripMenuItem1 = new ToolStripMenuItem("Format Drive...", Resources.Format);
			formatDriveToolStripMenuItem1.Click += formatDriveToolStripMenuItem1_Click;
			disconnectToolStripMenuItem1 = new ToolStripMenuItem("Disconnect Network Drive", Resources.NetworkDrivejpg);
			disconnectToolStripMenuItem1.Click += disconnectToolStripMenuItem1_Click;
			toolStripMenuItem34 = new ToolStripMenuItem("Refresh Folder Tree", Resources.Refresh_Folder);
			toolStripMenuItem34.Click += toolStripMenuItem34_Click;
			toolStripMenuItem19 = new ToolStripMenuItem("New Folder...");
			toolStripMenuItem19.Click += toolStripMenuItem19_Click;
			toolStripMenuItem47 = new ToolStripMenuItem("Rename Folder...", Resources.RenameFile);
			toolStripMenuItem47.Click += toolStripMenuItem47_Click;
			toolStripMenuItem7 = new ToolStripMenuItem("Copy Folder To Upper Pane", Resources.CopyCurrentFolder);
			toolStripMenuItem7.Click += toolStripMenuItem7_Click;
			toolStripMenuItem49 = new ToolStripMenuItem("Move Folder To Upper Pane", Resources.ARROWS1);
			toolStripMenuItem49.Click += toolStripMenuItem49_Click;
			toolStripMenuItem81 = new ToolStripMenuItem("Duplicate Folder As \"Copy of ...\"");
			toolStripMenuItem81.Click += toolStripMenuItem81_Click;
			toolStripMenuItem11 = new ToolStripMenuItem("Empty Folder", Resources.Empty);
			toolStripMenuItem11.Click += toolStripMenuItem11_Click;
			removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem1 = new ToolStripMenuItem("Remove Folder And All Its Sub-Folders", Resources.delete_16x);
			removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem1.Click += removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem1_Click;
			getFolderSizeToolStripMenuItem1 = new ToolStripMenuItem("Get Folder Size");
			getFolderSizeToolStripMenuItem1.Click += getFolderSizeToolStripMenuItem1_Click;
			getFolderSizeIncludingAllSubFoldersToolStripMenuItem = new ToolStripMenuItem("Get Folder Size Including All Sub-Folders");
			getFolderSizeIncludingAllSubFoldersToolStripMenuItem.Click += getFolderSizeIncludingAllSubFoldersToolStripMenuItem_Click;
			toolStripMenuItem9 = new ToolStripMenuItem("Zip Whole Folder...", Resources.AddToNewZipFile);
			toolStripMenuItem9.Click += toolStripMenuItem9_Click;
			openCommandWindowHereToolStripMenuItem1 = new ToolStripMenuItem("Open Command Window Here", Resources.DOS);
			openCommandWindowHereToolStripMenuItem1.Click += openCommandWindowHereToolStripMenuItem1_Click;
			toolStripMenuItem26 = new ToolStripMenuItem("Drive", Resources.MyComputer);
			toolStripMenuItem26.Click += toolStripMenuItem26_Click;
			noSortingToolStripMenuItem2 = new ToolStripMenuItem("No Sorting");
			noSortingToolStripMenuItem2.Click += noSortingToolStripMenuItem2_Click;
			noSortingToolStripMenuItem2.CheckOnClick = true;
			nameToolStripMenuItem2 = new ToolStripMenuItem("Name");
			nameToolStripMenuItem2.Click += nameToolStripMenuItem2_Click;
			nameToolStripMenuItem2.CheckOnClick = true;
			sizeToolStripMenuItem2 = new ToolStripMenuItem("Size");
			sizeToolStripMenuItem2.Click += sizeToolStripMenuItem2_Click;
			sizeToolStripMenuItem2.CheckOnClick = true;
			dateToolStripMenuItem2 = new ToolStripMenuItem("Date");
			dateToolStripMenuItem2.Click += dateToolStripMenuItem2_Click;
			dateToolStripMenuItem2.CheckOnClick = true;
			typeToolStripMenuItem2 = new ToolStripMenuItem("Type");
			typeToolStripMenuItem2.Click += typeToolStripMenuItem2_Click;
			typeToolStripMenuItem2.CheckOnClick = true;
			ascendingToolStripMenuItem2 = new ToolStripMenuItem("Ascending");
			ascendingToolStripMenuItem2.Click += ascendingToolStripMenuItem2_Click;
			ascendingToolStripMenuItem2.CheckOnClick = true;
			descendingToolStripMenuItem2 = new ToolStripMenuItem("Descending");
			descendingToolStripMenuItem2.Click += descendingToolStripMenuItem2_Click;
			descendingToolStripMenuItem2.CheckOnClick = true;
			toolStripMenuItem28 = new ToolStripMenuItem("File...", Resources.document);
			toolStripMenuItem28.Click += toolStripMenuItem28_Click;
			toolStripMenuItem30 = new ToolStripMenuItem("Shortcut...");
			toolStripMenuItem30.Click += toolStripMenuItem30_Click;
			toolStripMenuItem22 = new ToolStripMenuItem("Open");
			toolStripMenuItem22.Click += toolStripMenuItem22_Click;
			toolStripMenuItem36 = new ToolStripMenuItem("Open With...");
			toolStripMenuItem36.Click += toolStripMenuItem36_Click;
			toolStripMenuItem21 = new ToolStripMenuItem("Open With Notepad", Resources.NotePad);
			toolStripMenuItem21.Click += toolStripMenuItem21_Click;
			toolStripMenuItem79 = new ToolStripMenuItem("Refresh Files", Resources.Refresh_Files);
			toolStripMenuItem79.Click += toolStripMenuItem79_Click;
			sortByToolStripMenuItem2 = new ToolStripMenuItem("Sort By", Resources.SortBy);
			toolStripMenuItem70 = new ToolStripMenuItem("Copy Selected Files To Upper Pane", Resources.Copy);
			toolStripMenuItem70.Click += toolStripMenuItem70_Click;
			toolStripMenuItem32 = new ToolStripMenuItem("Move Selected Files To Upper Pane", Resources.ARROWS1);
			toolStripMenuItem32.Click += toolStripMenuItem32_Click;
			toolStripMenuItem17 = new ToolStripMenuItem("Rename File...", Resources.RenameFile);
			toolStripMenuItem17.Click += toolStripMenuItem17_Click;
			toolStripMenuItem6 = new ToolStripMenuItem("Rename Selected Files To Date/Time Stamp", Resources.NFUDTS3);
			toolStripMenuItem6.Click += toolStripMenuItem6_Click;
			toolStripMenuItem5 = new ToolStripMenuItem("Set File Date/Time...");
			toolStripMenuItem5.Click += toolStripMenuItem5_Click;
			toolStripMenuItem68 = new ToolStripMenuItem("Change File Icon...", Resources.Syringe3);
			toolStripMenuItem68.Click += toolStripMenuItem68_Click;
			toolStripMenuItem25 = new ToolStripMenuItem("New");
			toolStripMenuItem25.Click += toolStripMenuItem25_Click;
			toolStripMenuItem15 = new ToolStripMenuItem("Create Shortcut On Desktop");
			toolStripMenuItem15.Click += toolStripMenuItem15_Click;
			toolStripMenuItem65 = new ToolStripMenuItem("Add To New Zip File...", Resources.AddToNewZipFile);
			toolStripMenuItem65.Click += toolStripMenuItem65_Click;
			toolStripMenuItem66 = new ToolStripMenuItem("Add To Existing Zip File...", Resources.AddToExistingZipFile);
			toolStripMenuItem66.Click += toolStripMenuItem66_Click;
			// toolbar
			toolStripButton4 = new ToolStripButton("Refresh", Resources.Refresh32);
			toolStripButton4.Click += toolStripButton4_Click;
			toolStripButton10 = new ToolStripButton("Restart", Resources.Reset);
			toolStripButton10.Click += toolStripButton10_Click;
			toolStripButton6 = new ToolStripButton("My Computer", Resources.MyComputer32);
			toolStripButton6.Click += toolStripButton6_Click;
			toolStripButton7 = new ToolStripButton("Search", Resources.Search32);
			toolStripButton7.Click += toolStripButton7_Click;
			toolStripButton8 = new ToolStripButton("Run", Resources.Run32);
			toolStripButton8.Click += toolStripButton8_Click;
			toolStripButton9 = new ToolStripButton("Command Prompt", Resources.DOS2);
			toolStripButton9.Click += toolStripButton9_Click;
			toolStripButton5 = new ToolStripButton("Image Browser", Resources.ImageBrowser);
			toolStripButton5.Click += toolStripButton5_Click;
			toolStripButton11 = new ToolStripButton("Icon Extractor", Resources.Extract32);
			toolStripButton11.Click += toolStripButton11_Click;
			toolStripButton12 = new ToolStripButton("Add Bookmark", Resources.Bookmark);
			toolStripButton12.Click += toolStripButton12_Click;
			toolStripButton13 = new ToolStripButton("Bookmarks", Resources.Bookmark_History);
			toolStripButton13.Click += toolStripButton13_Click;
			toolStripButton2 = new ToolStripButton("Recycle Bin", Resources.Recyclebin32);
			toolStripButton2.Click += toolStripButton2_Click;
			toolStripButton1 = new ToolStripButton("Empty Recycle Bin", Resources.EmptyRecyclebin32);
			toolStripButton1.Click += toolStripButton1_Click;
			EjectDrive = new ToolStripButton("Eject", Resources.Eject32);
			EjectDrive.Click += EjectDrive_Click;
			CloseDrive = new ToolStripButton("Close", Resources.Close32);
			CloseDrive.Click += CloseDrive_Click;
			toolStripButton3 = new ToolStripButton("Exit", Resources.Exit);
			toolStripButton3.Click += toolStripButton3_Click;
			// turbo mode threshold box: Mono sizes it by its text at the first layout
			toolStripTextBox1.TextBox.MinimumSize = new Size(60, 0);
			toolStripTextBox1.KeyDown += toolStripTextBox1_KeyDown;
			cboFileSpec1.ToolTipText = "Upper pane file spec";
			cboFileSpec2.ToolTipText = "Lower pane file spec";
			toolStrip1.ItemClicked += toolStrip1_ItemClicked;
			toolStrip1.Items.AddRange(new ToolStripItem[] { toolStripButton4, toolStripButton10, new ToolStripSeparator(), toolStripButton6, toolStripButton7,
				toolStripButton8, toolStripButton9, new ToolStripSeparator(), toolStripButton5, toolStripButton11,
				toolStripButton12, toolStripButton13, new ToolStripSeparator(), toolStripButton2, toolStripButton1,
				EjectDrive, CloseDrive, new ToolStripSeparator(), toolStripTextBox1, cboFileSpec1, cboFileSpec2,
				new ToolStripSeparator(), toolStripButton3 });
			menuStrip1.Items.AddRange(new ToolStripItem[] { fileToolStripMenuItem, optionsToolStripMenuItem, toolsToolStripMenuItem, helpToolStripMenuItem,
				exitToolStripMenuItem1 });
			fileToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { toolStripMenuItem53, new ToolStripSeparator(), exitToolStripMenuItemExit });
			splitPaneToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { onToolStripMenuItem, offToolStripMenuItem });
			recycleBinToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { moveDeletedFilesToTheRecycleBinToolStripMenuItem, displayDeleteConfirmationDialogToolStripMenuItem });
			renameFilesBasedOnDateTimeToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { renameFilesUsingDateTimeCreatedToolStripMenuItem, renameFilesUsingDateTimeLastModifiedToolStripMenuItem,
				renameFilesUsingDateTimeLastAccessedToolStripMenuItem, new ToolStripSeparator(),
				noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem });
			folderMonitoringToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { toolStripMenuItem20, disableFolderMonitoringToolStripMenuItem, new ToolStripSeparator(), toolStripMenuItem60,
				toolStripMenuItem61, toolStripMenuItem62 });
			upperPaneToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { upperPaneBackgroundColorToolStripMenuItem, toolStripMenuItem38, toolStripMenuItem40, toolStripMenuItem42,
				toolStripMenuItem44 });
			lowerPaneToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { toolStripMenuItem37, toolStripMenuItem39, toolStripMenuItem41, toolStripMenuItem43, toolStripMenuItem45 });
			optionsToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { splitPaneToolStripMenuItem, showFileSizeInBytesToolStripMenuItem, showFilesInTreeViewToolStripMenuItem,
				useBuiltInImageViewerToolStripMenuItem, allowFolderDragDropToolStripMenuItem,
				showElapsedTimeAfterCopyingFilesToolStripMenuItem, new ToolStripSeparator(), recycleBinToolStripMenuItem,
				renameFilesBasedOnDateTimeToolStripMenuItem, folderMonitoringToolStripMenuItem, driveToEjectToolStripMenuItem,
				new ToolStripSeparator(), upperPaneToolStripMenuItem, lowerPaneToolStripMenuItem });
			controlPanelToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { toolStripMenuItem71, toolStripMenuItem72, toolStripMenuItem73, desktopIconsSettingToolStripMenuItem,
				toolStripMenuItem74, toolStripMenuItem75, toolStripMenuItem76, toolStripMenuItem77 });
			toolsToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { mapNetworkDriveToolStripMenuItem, controlPanelToolStripMenuItem });
			helpToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { contentsToolStripMenuItem, toolStripMenuItem51, toolStripMenuItem52, toolStripEnterRegCode,
				new ToolStripSeparator(), aboutToolStripMenuItem });
			toolStripMenuItem23.DropDownItems.AddRange(new ToolStripItem[] { ejectDriveToolStripMenuItem1, closeDriveToolStripMenuItem1, formatDriveToolStripMenuItem,
				disconnectToolStripMenuItem });
			sortByToolStripMenuItem1.DropDownItems.AddRange(new ToolStripItem[] { noSortingToolStripMenuItem1, nameToolStripMenuItem1, sizeToolStripMenuItem1, dateToolStripMenuItem1,
				typeToolStripMenuItem1, new ToolStripSeparator(), ascendingToolStripMenuItem1, descendingToolStripMenuItem1 });
			toolStripMenuItem24.DropDownItems.AddRange(new ToolStripItem[] { toolStripMenuItem27, toolStripMenuItem29 });
			toolStripMenuItem26.DropDownItems.AddRange(new ToolStripItem[] { ejectDriveToolStripMenuItem2, closeDriveToolStripMenuItem2, formatDriveToolStripMenuItem1,
				disconnectToolStripMenuItem1 });
			sortByToolStripMenuItem2.DropDownItems.AddRange(new ToolStripItem[] { noSortingToolStripMenuItem2, nameToolStripMenuItem2, sizeToolStripMenuItem2, dateToolStripMenuItem2,
				typeToolStripMenuItem2, new ToolStripSeparator(), ascendingToolStripMenuItem2, descendingToolStripMenuItem2 });
			toolStripMenuItem25.DropDownItems.AddRange(new ToolStripItem[] { toolStripMenuItem28, toolStripMenuItem30 });
			contextMenuStrip1.Items.AddRange(new ToolStripItem[] { toolStripMenuItem33, new ToolStripSeparator(), toolStripMenuItem18, toolStripMenuItem46, toolStripMenuItem1,
				toolStripMenuItem48, toolStripMenuItem80, toolStripMenuItem10,
				removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem, new ToolStripSeparator(),
				getFolderSizeToolStripMenuItem, getFolderSizetoolStripStatusLabel1TexttrueToolStripMenuItem,
				toolStripMenuItem8, openCommandWindowHereToolStripMenuItem, toolStripMenuItem23 });
			contextMenuStrip2.Items.AddRange(new ToolStripItem[] { toolStripMenuItem13, toolStripMenuItem35, toolStripMenuItem12, toolStripMenuItem78, sortByToolStripMenuItem1,
				new ToolStripSeparator(), toolStripMenuItem69, toolStripMenuItem31, toolStripMenuItem16, toolStripMenuItem4,
				toolStripMenuItem3, toolStripMenuItem67, new ToolStripSeparator(), toolStripMenuItem24, toolStripMenuItem14,
				toolStripMenuItem63, toolStripMenuItem64 });
			contextMenuStrip3.Items.AddRange(new ToolStripItem[] { toolStripMenuItem34, new ToolStripSeparator(), toolStripMenuItem19, toolStripMenuItem47, toolStripMenuItem7,
				toolStripMenuItem49, toolStripMenuItem81, toolStripMenuItem11,
				removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem1, new ToolStripSeparator(),
				getFolderSizeToolStripMenuItem1, getFolderSizeIncludingAllSubFoldersToolStripMenuItem, toolStripMenuItem9,
				openCommandWindowHereToolStripMenuItem1, toolStripMenuItem26 });
			contextMenuStrip4.Items.AddRange(new ToolStripItem[] { toolStripMenuItem22, toolStripMenuItem36, toolStripMenuItem21, toolStripMenuItem79, sortByToolStripMenuItem2,
				new ToolStripSeparator(), toolStripMenuItem70, toolStripMenuItem32, toolStripMenuItem17, toolStripMenuItem6,
				toolStripMenuItem5, toolStripMenuItem68, new ToolStripSeparator(), toolStripMenuItem25, toolStripMenuItem15,
				toolStripMenuItem65, toolStripMenuItem66 });
			// status strips: each pane's folder (click copies it) and file count; general status, folder monitor alerts and progress (click cancels)
			toolStripStatusLabel1.Spring = true;
			toolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft;
			toolStripStatusLabel1.Click += toolStripStatusLabel1_Click;
			toolStripStatusLabel2.Spring = true;
			toolStripStatusLabel2.TextAlign = ContentAlignment.MiddleLeft;
			toolStripStatusLabel2.Click += toolStripStatusLabel2_Click;
			toolStripStatusLabel.Spring = true;
			toolStripStatusLabel.TextAlign = ContentAlignment.MiddleLeft;
			toolStripStatusLabel.Click += toolStripStatusLabel_Click;
			toolStripLabel2.Click += toolStripLabel2_Click;
			toolStripLabel2.MouseDown += toolStripLabel2_MouseDown;
			toolStripProgressBar2.Visible = false;
			toolStripProgressBar2.Click += toolStripProgressBar2_Click;
			statusStrip1.SizingGrip = false;
			statusStrip1.Items.AddRange(new ToolStripItem[] { toolStripStatusLabel1, toolStripStatusLabel3 });
			statusStrip2.SizingGrip = false;
			statusStrip2.Items.AddRange(new ToolStripItem[] { toolStripStatusLabel2, toolStripStatusLabel4 });
			statusStrip3.Items.AddRange(new ToolStripItem[] { toolStripStatusLabel, toolStripLabel2, toolStripProgressBar2 });
			// folder trees
			treeView1.Dock = DockStyle.Fill;
			treeView1.HideSelection = false;
			treeView1.ContextMenuStrip = contextMenuStrip1;
			treeView1.BeforeExpand += treeView1_BeforeExpand;
			treeView1.AfterExpand += treeView1_AfterExpand;
			treeView1.AfterCollapse += treeView1_AfterCollapse;
			treeView1.NodeMouseClick += treeView1_NodeMouseClick;
			treeView1.NodeMouseDoubleClick += treeView1_NodeMouseDoubleClick;
			treeView1.KeyDown += treeView1_KeyDown;
			treeView1.KeyUp += treeView1_KeyUp;
			treeView1.MouseMove += treeView1_MouseMove;
			treeView2.Dock = DockStyle.Fill;
			treeView2.HideSelection = false;
			treeView2.ContextMenuStrip = contextMenuStrip3;
			treeView2.BeforeExpand += treeView2_BeforeExpand;
			treeView2.AfterExpand += treeView2_AfterExpand;
			treeView2.AfterCollapse += treeView2_AfterCollapse;
			treeView2.NodeMouseClick += treeView2_NodeMouseClick;
			treeView2.NodeMouseDoubleClick += treeView2_NodeMouseDoubleClick;
			treeView2.KeyDown += treeView2_KeyDown;
			treeView2.KeyUp += treeView2_KeyUp;
			// file grids (columns, virtual mode and their cell events are set up in code at the first fill)
			dataGridView1.Dock = DockStyle.Fill;
			dataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			dataGridView1.ReadOnly = true;
			dataGridView1.AllowUserToDeleteRows = false;
			dataGridView1.ContextMenuStrip = contextMenuStrip2;
			dataGridView1.CellDoubleClick += dataGridView1_CellDoubleClick;
			dataGridView1.DataError += dataGridView1_DataError;
			dataGridView1.KeyDown += dataGridView1_KeyDown;
			dataGridView1.KeyUp += dataGridView1_KeyUp;
			dataGridView1.MouseHover += dataGridView1_MouseHover;
			dataGridView2.Dock = DockStyle.Fill;
			dataGridView2.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			dataGridView2.ReadOnly = true;
			dataGridView2.AllowUserToDeleteRows = false;
			dataGridView2.ContextMenuStrip = contextMenuStrip4;
			dataGridView2.CellDoubleClick += dataGridView2_CellDoubleClick;
			dataGridView2.DataError += dataGridView2_DataError;
			dataGridView2.KeyDown += dataGridView2_KeyDown;
			dataGridView2.KeyUp += dataGridView2_KeyUp;
			dataGridView2.MouseHover += dataGridView2_MouseHover;
			// upper pane (splitContainer2) above the lower pane (splitContainer3), each tree | grid over its status strip
			splitContainer2.Dock = DockStyle.Fill;
			splitContainer2.Panel1.Controls.Add(treeView1);
			splitContainer2.Panel2.Controls.Add(dataGridView1);
			splitContainer3.Dock = DockStyle.Fill;
			splitContainer3.Panel1.Controls.Add(treeView2);
			splitContainer3.Panel2.Controls.Add(dataGridView2);
			splitContainer1.Dock = DockStyle.Fill;
			splitContainer1.Orientation = Orientation.Horizontal;
			splitContainer1.FixedPanel = FixedPanel.Panel1;
			splitContainer1.Panel1.Controls.Add(splitContainer2);
			splitContainer1.Panel1.Controls.Add(statusStrip1);
			splitContainer1.Panel2.Controls.Add(splitContainer3);
			splitContainer1.Panel2.Controls.Add(statusStrip2);
			// frmMain
			ClientSize = new Size(792, 566);
			Controls.Add(splitContainer1);
			Controls.Add(statusStrip3);
			Controls.Add(toolStrip1);
			Controls.Add(menuStrip1);
			MainMenuStrip = menuStrip1;
			Text = "Turbo Browser";
			Load += frmMain_Load;
			Activated += frmMain_Activated;
			Paint += frmMain_Paint;
			FormClosing += frmMain_FormClosing;
			ResumeLayout(false);
			PerformLayout();
		}

		#endregion
	}
}
