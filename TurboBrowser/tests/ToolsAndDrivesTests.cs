/*
 * UI tests that drive the main form's tools and drive commands by clicking named menu items and
 * toolbar buttons, answering the dialogs they open through TB.OnModal, and checking the status
 * labels, the config hashtable, the files written beside StartupPath and the lines in stubs.log.
 * The constructor copies the shipped helper files next to the program and resets an empty
 * Bookmarks folder and the log, and Dispose removes them again. That way each test sees only its
 * own bookmarks and logged commands. Start opens the form with both panes already listing one test
 * folder.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;
using static TurboBrowser.Tests.TB;

namespace TurboBrowser.Tests
{
    // Bookmarks, image browser, folder monitoring, shortcuts, icon extractor, search, recycle bin, zip; command
    // prompt, run, format, control panel, network and optical drives, registration, about, help.
    [Collection("TB")]
    public class ToolsAndDrivesTests : IDisposable
    {
        /// <summary>
        /// The program reads its helper files and bookmarks from its own startup folder, so the
        /// fixture files are placed here rather than in the test output folder.
        /// </summary>
        static readonly string Beside = Application.StartupPath;
        /// <summary>
        /// Every test reads this log to see which commands and calls were made, so the constructor
        /// deletes it before each test.
        /// </summary>
        static readonly string Log = Path.Combine(TBFixture.Temp, "stubs.log");
        // What the program's folder holds for these jobs, put beside StartupPath for each test and removed after.
        static readonly string[] Shipped = { "Recyclebin.bat", "MyComputer.bat", "WinHLP32.exe" };
        /// <summary>
        /// The text TB.Modals records for the box that every zip command ends in, as a caption and
        /// a message joined by '|'.
        /// </summary>
        const string WinZip = @"WinZip Command Line Support Add-On Required|Missing C:\Program Files\WinZip\WZZIP.EXE!";

        /// <summary>
        /// xUnit builds a new instance for each test, so this runs before every test and Dispose
        /// after it.
        /// </summary>
        public ToolsAndDrivesTests()
        {
            // The helper files are copied from the test output folder, overwriting any copy a
            // previous test left.
            string here = AppDomain.CurrentDomain.BaseDirectory;
            foreach (string s in Shipped)
                File.Copy(Path.Combine(here, s), Path.Combine(Beside, s), true);
            // Deleting and recreating the folder means every test starts with no bookmarks at all.
            if (Directory.Exists(Path.Combine(Beside, "Bookmarks")))
                Directory.Delete(Path.Combine(Beside, "Bookmarks"), true);
            Directory.CreateDirectory(Path.Combine(Beside, "Bookmarks"));
            // File.Delete does not throw when the log is absent, so the first test also starts
            // cleanly.
            File.Delete(Log);
        }

        /// <summary>
        /// Removes what the constructor placed. Directory.Delete is recursive because tests leave
        /// bookmark files inside.
        /// </summary>
        public void Dispose()
        {
            foreach (string s in Shipped)
                File.Delete(Path.Combine(Beside, s));
            Directory.Delete(Path.Combine(Beside, "Bookmarks"), true);
        }

        /// <summary>
        /// Clicks the named item through TB and pumps messages for 500 ms so its handlers and
        /// dialogs can run.
        /// </summary>
        static void Menu(frmMain f, string item) { TB.Menu(f, item, 500); }

        /// <summary>
        /// Status labels are named toolStripStatusLabel plus a suffix; an empty suffix gives the
        /// main label, and "1" or "2" give the numbered ones.
        /// </summary>
        static string Label(frmMain f, string n) { return C<ToolStripStatusLabel>(f, "toolStripStatusLabel" + n).Text; }

        // Starts the program and points both panes at dir as a tree click does (folder, setting, listing).
        static frmMain Start(string dir)
        {
            // The pane folder fields, the config entries and both grids are all set, because some
            // commands read the field, others the config entry and others the grid rows.
            frmMain f = TB.Start();
            Hashtable cfg = C<Hashtable>(f, "hshCFGItems");
            TB.Set(f, "sUpperPaneFolder", dir);
            TB.Set(f, "sLowerPaneFolder", dir);
            cfg["Upper Pane Folder"] = cfg["Lower Pane Folder"] = dir;
            TB.Call(f, "PopulateGridView1");
            // The first grid is given time to fill before the second is populated.
            TB.Pump(500);
            TB.Call(f, "PopulateGridView2");
            TB.Pump();
            return f;
        }

        [Fact]
        public void Bookmarks_AddEachPairOnceNumberedInOrderListThemAndClearAll()
        {
            // Dir creates a test folder and returns its full path; a and b become the two
            // bookmarked pane pairs.
            string a = Dir("bm/a"), b = Dir("bm/b");
            string file = Path.Combine(Beside, "Bookmarks", "bookmark.txt");
            TB.UI(() =>
            {
                frmMain f = Start(a);
                // The first click saves the pair (a, a); the second, with the same panes, is
                // refused and writes no line.
                Menu(f, "toolStripButton12");
                Assert.Equal("These folders have been bookmarked.", Label(f, ""));
                Menu(f, "toolStripButton12");
                Assert.Equal("These folders have already been bookmarked!", Label(f, ""));
                TB.Set(f, "sUpperPaneFolder", b);
                // Only the upper pane moves to b, so the third click saves the new pair (b, a).
                C<Hashtable>(f, "hshCFGItems")["Upper Pane Folder"] = b;
                TB.Call(f, "PopulateGridView1");
                TB.Pump();
                Menu(f, "toolStripButton12");
                // Each line is number|upper|lower, numbered from 0 in the order saved. The refused
                // duplicate took no number, so b's pair is 1.
                Assert.Equal(new[] { "0|" + a + "|" + a, "1|" + b + "|" + a }, File.ReadAllLines(file));
                Hashtable h = new Hashtable();
                // Each bookmark also snapshots the config as TurboBrowser.N; snapshot 1 must hold
                // the upper folder b from the time it was saved.
                CD_Library.frmCDLIBMain.CFGFile_IO(Path.Combine(Beside, "Bookmarks", "TurboBrowser.1"), h, "read");
                Assert.Equal(b, h["Upper Pane Folder"]);
                // The tree snapshot for bookmark 1 is checked only by its line count.
                Assert.Equal(20, File.ReadAllLines(Path.Combine(Beside, "Bookmarks", "Nodes2.1")).Length);

                // Going to a bookmark (a row click) starts a new instance and ends this process, so it is left to a
                // real run here.
                string[] listed = null;
                // The bookmarks dialog is shown modally, so its list is read and cleared from
                // inside the hook before Menu returns.
                TB.OnModal = m =>
                {
                    if (!(m is frmBookmarks)) return;
                    // Subitems 1 and 2 hold the upper and lower folders, so the list shows the
                    // same pairs, in order, without their numbers.
                    listed = ((frmBookmarks)m).listView1.Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text + "|" + i.SubItems[2].Text).ToArray();
                    C<Button>(m, "btnClearAllBookmarks").PerformClick();
                };
                Menu(f, "toolStripButton13");
                Assert.Equal(new[] { a + "|" + a, b + "|" + a }, listed);
                // Clearing all removes the list file and every snapshot, leaving the folder empty.
                Assert.Empty(Directory.GetFiles(Path.Combine(Beside, "Bookmarks")));
                f.Close();

                // OK with no row chosen restores nothing, and a bookmark with a file missing leaves the live files.
                File.WriteAllText(file, "0|" + a + "|" + a);
                // Only the config snapshot for bookmark 0 exists, so restoring it must fail on a
                // missing file.
                File.WriteAllText(Path.Combine(Beside, "Bookmarks", "TurboBrowser.0"), "x");
                // A live config with known text shows whether a failed restore overwrote it.
                string live = Path.Combine(Beside, "TurboBrowser.cfg");
                File.WriteAllText(live, "live");
                frmBookmarks d = new frmBookmarks();
                d.Show();
                // OK with no row selected must add no message box, so the count is taken first.
                int boxes = TB.Modals.Count;
                C<Button>(d, "btnOK").PerformClick();
                TB.Pump(500);
                Assert.Equal(boxes, TB.Modals.Count);
                d = new frmBookmarks();
                d.Show();
                // Selecting the row starts the restore, which reports the missing file and leaves
                // the live config untouched.
                d.listView1.Items[0].Selected = true;
                TB.Pump(500);
                Assert.StartsWith("ERROR!|Could not find file", TB.Modals.Last());
                Assert.Equal("live", File.ReadAllText(live));
                File.Delete(live);
            });
        }

        [Fact]
        public void ImageBrowser_ShowsThePaneImagesInTheIndexedSizeOpensOneAndReportsPlaceAndSizeBack()
        {
            // The folder also holds a text file, which must not be shown among the images.
            string dir = Dir("thumbs", "notes.txt");
            ImageFormat[] formats = { ImageFormat.Jpeg, ImageFormat.Png, ImageFormat.Gif, ImageFormat.Bmp };
            string[] images = { "a.jpg", "b.png", "c.gif", "d.bmp" };
            // Widths are 40, 60, 80 and 100 pixels, so a.jpg is 40 x 30, which the viewer's label
            // reports below.
            for (int i = 0; i < 4; i++)
                new Bitmap(40 + 20 * i, 30).Save(Path.Combine(dir, images[i]), formats[i]);
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                Hashtable cfg = C<Hashtable>(f, "hshCFGItems");
                // Size index 2 must give 64 x 64 thumbnails, as asserted after the browser closes.
                cfg["Thumbnail Image Size Index"] = "2";
                frmDisplayThumbnails thumbs = null;
                string[] shown = null;
                string opened = null;
                Size size = Size.Empty;
                TB.OnModal = m =>
                {
                    if (m is frmDisplayImage)
                        opened = ((frmDisplayImage)m).label1.Text;
                    // Only the first browser window is handled; later modal calls, such as the
                    // image viewer, must not replace it.
                    if (!(m is frmDisplayThumbnails) || thumbs != null) return;
                    thumbs = (frmDisplayThumbnails)m;
                    shown = thumbs.listView1.Items.Cast<ListViewItem>().Select(i => i.Text).OrderBy(n => n).ToArray();
                    size = thumbs.listView1.LargeImageList.ImageSize;
                    // Picking size index 7 and moving the window gives values that closing the
                    // browser must write back to the config.
                    C<ComboBox>(thumbs, "cboSize").SelectedIndex = 7;
                    thumbs.SetBounds(70, 80, 500, 400);
                };
                Menu(f, "toolStripButton5");
                Assert.Equal(images, shown);
                // The browser is closed by now, but its list and image size were copied from
                // inside the hook.
                Assert.Equal(new Size(64, 64), size);
                // A double click opens the image in the built-in viewer; done once the browser has closed, as the
                // closer cannot answer a window opened from inside its own tick.
                frmMain.bUseBuiltInImgView = true;
                thumbs.listView1.Items.Cast<ListViewItem>().First(i => i.Text == "a.jpg").Selected = true;
                TB.Raise(thumbs.listView1, "OnDoubleClick", EventArgs.Empty);
                TB.Pump(500);
                // The viewer setting is static, so it is reset at once to keep it from leaking
                // into other tests.
                frmMain.bUseBuiltInImgView = false;
                Assert.StartsWith(Path.Combine(dir, "a.jpg") + " [40 x 30]", opened);
                // Config values are strings, so index and bounds are compared as text in this key
                // order.
                Assert.Equal(new[] { "7", "70", "80", "500", "400" }, new[] { "Thumbnail Image Size Index", "Thumbnail Window Left",
                    "Thumbnail Window Top", "Thumbnail Window Width", "Thumbnail Window Height" }.Select(k => cfg[k]));
                f.Close();
            });
        }

        [Fact]
        public void FolderMonitoring_ACreatedFileRaisesTheAlertAndARightClickShowsItsDetails()
        {
            string dir = Dir("monitor");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                // The folder to watch comes from this config entry, which is set before monitoring
                // is turned on.
                C<Hashtable>(f, "hshCFGItems")["Monitored Folder"] = dir;
                Menu(f, "toolStripMenuItem20");
                // The menu item's Checked state is set first so that each click below starts from
                // a known state; the first click on the disable item turns monitoring on and
                // toolStripMenuItem60 chooses created-file alerts.
                C<ToolStripMenuItem>(f, "disableFolderMonitoringToolStripMenuItem").Checked = true;
                C<ToolStripMenuItem>(f, "toolStripMenuItem60").Checked = false;
                Menu(f, "disableFolderMonitoringToolStripMenuItem");
                Menu(f, "toolStripMenuItem60");
                ToolStripLabel alert = C<ToolStripLabel>(f, "toolStripLabel2");
                Assert.Equal("Folder to monitor: " + dir, alert.Text);
                File.WriteAllText(Path.Combine(dir, "new.txt"), "abc");
                // The watcher raises events on its own thread; pumping for two seconds lets the
                // alert reach the label.
                TB.Pump(2000);
                Assert.StartsWith("\"" + Path.Combine(dir, "new.txt") + "\" [Created] at ", alert.Text);
                // A right mouse button press on the alert label shows details of the last reported
                // item.
                TB.Raise(alert, "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
                string details = TB.Modals.Last();
                Assert.StartsWith(Path.Combine(dir, "new.txt") + "|Creation Date: ", details);
                // "abc" is written as three bytes, and fields are separated by carriage returns.
                Assert.Contains("\rSize: 3 bytes\r", details);
                // A plain text file has no summary fields, so no author line appears.
                Assert.DoesNotContain("Author: ", details);

                // A compound document dropped into the folder shows its summary fields too.
                Document(Path.Combine(TBFixture.Temp, "plan.doc"), "Ann Lee", "Plan");
                // Built in the temp folder and then moved in, so the watcher reports a finished
                // file and not a half-written one.
                File.Move(Path.Combine(TBFixture.Temp, "plan.doc"), Path.Combine(dir, "plan.doc"));
                TB.Pump(2000);
                TB.Raise(alert, "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
                Assert.StartsWith(Path.Combine(dir, "plan.doc") + "|", TB.Modals.Last());
                Assert.Contains("\rAuthor: Ann Lee\rTitle: Plan\r", TB.Modals.Last());

                // A folder made there has details too; turned off, monitoring reports nothing, and turned on again it
                // handles each event once.
                Directory.CreateDirectory(Path.Combine(dir, "sub"));
                TB.Pump(2000);
                TB.Raise(alert, "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
                Assert.StartsWith(Path.Combine(dir, "sub") + "|Creation Date: ", TB.Modals.Last());
                // This second click on the disable item turns monitoring off, so the new file must
                // leave the label empty.
                Menu(f, "disableFolderMonitoringToolStripMenuItem");
                File.WriteAllText(Path.Combine(dir, "off.txt"), "x");
                TB.Pump(2000);
                Assert.True(string.IsNullOrEmpty(alert.Text));
                // Turning it back on must not hook the Created handler a second time, or every
                // event would be reported twice.
                Menu(f, "disableFolderMonitoringToolStripMenuItem");
                Assert.Single(Get<FileSystemEventHandler>(C<FileSystemWatcher>(f, "fwatcher"), "Created").GetInvocationList());
                f.Close();
            });
        }

        // A compound document whose SummaryInformation property set holds a code page, an author (4) and a title
        // (2), laid out as documented: header, one section, id/offset pairs, then the values.
        static void Document(string file, string author, string title)
        {
            // values gathers the property values and set the whole property set stream; offsets
            // are counted from the start of the section.
            MemoryStream values = new MemoryStream(), set = new MemoryStream();
            BinaryWriter vw = new BinaryWriter(values), w = new BinaryWriter(set);
            int[] ids = { 1, 4, 2 }, offsets = new int[3];
            // The section starts with its size and property count (8 bytes) and three id/offset
            // pairs (24 bytes), so the first value sits at 32.
            offsets[0] = 32;
            // The code page value takes 8 bytes: a 4-byte type, a 2-byte value and 2 bytes of
            // padding.
            vw.Write(2); vw.Write((short)1252); vw.Write((short)0);
            string[] texts = { author, title };
            for (int i = 0; i < 2; i++)
            {
                // With "Ann Lee" the author starts at 32 + 8 = 40, and after its 16-byte entry the
                // title starts at 40 + 16 = 56.
                offsets[i + 1] = 32 + (int)values.Length;
                byte[] text = Encoding.ASCII.GetBytes(texts[i] + "\0");
                // Each string is written as type, byte count with its null, the bytes, then
                // padding to a multiple of 4: "Plan\0" is 5 bytes, padded with 3.
                vw.Write(30); vw.Write(text.Length); vw.Write(text); vw.Write(new byte[(4 - text.Length % 4) % 4]);
            }
            // The header is 28 bytes; with the 16-byte format id and the 4-byte offset that
            // follow, the section begins at 48, the offset written next.
            w.Write((ushort)0xFFFE); w.Write((ushort)0); w.Write(0); w.Write(new byte[16]); w.Write(1);
            w.Write(new Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9").ToByteArray()); w.Write(48);
            // The section size is 32 plus the values, which is 32 + 8 + 16 + 16 = 72 for "Ann Lee"
            // and "Plan".
            w.Write(32 + (int)values.Length); w.Write(3);
            for (int i = 0; i < 3; i++) { w.Write(ids[i]); w.Write(offsets[i]); }
            w.Write(values.ToArray());
            using (OpenMcdf.RootStorage root = OpenMcdf.RootStorage.Create(file))
            using (OpenMcdf.CfbStream stream = root.CreateStream("\u0005SummaryInformation"))
                stream.Write(set.ToArray(), 0, (int)set.Length);
        }

        [Fact]
        public void FolderAlerts_ShowCreateRenameAndDeleteOnlyWhenChosen()
        {
            string dir = Dir("alerts");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                C<Hashtable>(f, "hshCFGItems")["Monitored Folder"] = dir;
                // All three alert kinds are turned off before monitoring starts, so a created file
                // must leave only the start-up text.
                foreach (string item in new[] { "toolStripMenuItem60", "toolStripMenuItem61", "toolStripMenuItem62" })
                    C<ToolStripMenuItem>(f, item).Checked = false;
                C<ToolStripMenuItem>(f, "disableFolderMonitoringToolStripMenuItem").Checked = true;
                Menu(f, "disableFolderMonitoringToolStripMenuItem");
                ToolStripLabel alert = C<ToolStripLabel>(f, "toolStripLabel2");
                File.WriteAllText(Path.Combine(dir, "a.txt"), "x");
                TB.Pump();
                Assert.Equal("Folder to monitor: " + dir, alert.Text);
                // By this test's results, toolStripMenuItem62 chooses rename alerts and
                // toolStripMenuItem61 delete alerts.
                Menu(f, "toolStripMenuItem62");
                // Mono's watcher reports a rename as a delete and a create, so the rename event is raised as Windows does.
                TB.Call(f, "OnRenamed", null, new RenamedEventArgs(WatcherChangeTypes.Renamed, dir, "b.txt", "a.txt"));
                TB.Pump();
                Assert.StartsWith("\"a.txt\" renamed to \"b.txt\" at ", alert.Text);
                Menu(f, "toolStripMenuItem61");
                File.Delete(Path.Combine(dir, "a.txt"));
                TB.Pump();
                Assert.StartsWith("\"" + Path.Combine(dir, "a.txt") + "\" [Deleted] at ", alert.Text);
                // A deleted item has no details to show, so a right click must add no message box.
                int boxes = TB.Modals.Count;
                TB.Raise(alert, "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
                Assert.Equal(boxes, TB.Modals.Count);
                f.Close();
            });
        }

        [Fact]
        public void Shortcuts_InThePaneFolderToAPickedFileAndOnTheUsersDesktop()
        {
            string dir = Dir("links", "tool.txt");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                // Mono's file dialog takes the name typed in its name box when its Open button is clicked.
                FileDialog open = C<OpenFileDialog>(f, "openFileDialog1");
                // Gets private controls of the file dialog by field name, so the hook can type a
                // path and press Open as a user would.
                Func<string, Control> part = name => (Control)typeof(FileDialog).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(open);
                TB.OnModal = m =>
                {
                    // Only the dialog with this title is answered; other modal windows pass
                    // through the hook untouched.
                    if (m.Text != "Location of the item?") return;
                    part("fileNameComboBox").Text = Path.Combine(dir, "tool.txt");
                    ((Button)part("openSaveButton")).PerformClick();
                };
                Menu(f, "toolStripMenuItem30");
                TB.Pump();
                // The shortcut lands in the pane folder, and the lower grid lists it after the
                // refresh.
                Assert.Contains("Shortcut to tool.txt.lnk", Column(C<DataGridView>(f, "dataGridView2")));
                // On this platform the .lnk is written as plain key=value lines, so its target,
                // description and working folder can be read back as text.
                Assert.Equal(new[] { "TargetPath=" + Path.Combine(dir, "tool.txt"), "Description=tool.txt", "WorkingDirectory=" + dir },
                    File.ReadAllLines(Path.Combine(dir, "Shortcut to tool.txt.lnk")));

                // Mono finds the desktop folder through XDG_DESKTOP_DIR.
                string desktop = Dir("desktop");
                // The variable is cleared again straight after the click, so later tests use the
                // real desktop.
                Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktop);
                // A file must be selected in the upper grid, because the desktop shortcut is made
                // for the selection.
                Select(C<DataGridView>(f, "dataGridView1"), "tool.txt");
                Menu(f, "toolStripMenuItem14");
                Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", null);
                Assert.True(File.Exists(Path.Combine(desktop, "Shortcut to tool.txt.lnk")));
                f.Close();
            });
        }

        [Fact]
        public void IconExtractor_GetsTheSelectedFileAndTheGridShowsWhatItSaved()
        {
            string dir = Dir("icons", "tool.exe");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                DataGridView g1 = C<DataGridView>(f, "dataGridView1");
                Select(g1, "tool.exe");
                string handed = null;
                TB.OnModal = m =>
                {
                    // The hook plays the extractor: it records the file handed over, saves an icon
                    // and clears bCancel so the main form refreshes the grid.
                    if (!(m is IconExtractorApp.Form1)) return;
                    handed = ((IconExtractorApp.Form1)m).sDLLEXEName;
                    File.WriteAllText(Path.Combine(dir, "tool.ico"), "x");
                    ((IconExtractorApp.Form1)m).bCancel = false;
                };
                Menu(f, "toolStripMenuItem67");
                TB.Pump();
                // The path is joined with a literal backslash and not Path.Combine, so the test
                // expects that separator on every platform.
                Assert.Equal(dir + "\\tool.exe", handed);
                Assert.Equal(new[] { "tool.exe", "tool.ico" }, Column(g1).OrderBy(n => n));
                f.Close();
            });
        }

        [Fact]
        public void SearchRecycleBinAndMyComputer_ReachTheShellStandIns()
        {
            string dir = Dir("shell");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                // Search, recycle bin twice, with the delete confirmation toggled between, then
                // the two explorer buttons, in that order.
                Menu(f, "toolStripButton7");
                Menu(f, "toolStripButton1");
                Menu(f, "displayDeleteConfirmationDialogToolStripMenuItem");
                Menu(f, "toolStripButton1");
                Menu(f, "toolStripButton2");
                Menu(f, "toolStripButton6");
                // Toggling the confirmation item changes the value passed to SHEmptyRecycleBin
                // from 4 to 1.
                Assert.Equal(new[] { "ShellExecute find " + Label(f, "1") + "\\", "SHEmptyRecycleBin 4", "SHEmptyRecycleBin 1",
                    "explorer.exe ::{645FF040-5081-101B-9F08-00AA002F954E}" }, Logged("explorer.exe ::{645FF040-5081-101B-9F08-00AA002F954E}").Take(4));
                Assert.Contains("explorer.exe ::{20D04FE0-3AEA-1069-A2D8-08002B30309D}", Logged("explorer.exe ::{20D04FE0-3AEA-1069-A2D8-08002B30309D}"));
                // The confirmation toggle is clicked again so the setting is back where it started
                // for later tests.
                Menu(f, "displayDeleteConfirmationDialogToolStripMenuItem");
                f.Close();
            });
        }

        [Fact]
        public void Zip_EveryItemEndsAtTheWinZipMessageAndBothPanesStillRefill()
        {
            string dir = Dir("zip", "a.txt");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                DataGridView g1 = C<DataGridView>(f, "dataGridView1"), g2 = C<DataGridView>(f, "dataGridView2");
                // Four zip items and two more; each one must end at the same WinZip message,
                // counted six times.
                foreach (string item in new[] { "toolStripMenuItem63", "toolStripMenuItem64", "toolStripMenuItem65", "toolStripMenuItem66",
                    "toolStripMenuItem8", "toolStripMenuItem9" })
                    Menu(f, item);
                Assert.Equal(6, TB.Modals.Count(m => m == WinZip));
                // A new file shows up in both grids only if the two refresh items below repopulate
                // their panes.
                File.WriteAllText(Path.Combine(dir, "b.txt"), "x");
                Menu(f, "toolStripMenuItem78");
                Menu(f, "toolStripMenuItem79");
                Assert.Equal(new[] { "a.txt", "b.txt" }, Column(g1).OrderBy(n => n));
                Assert.Equal(new[] { "a.txt", "b.txt" }, Column(g2).OrderBy(n => n));
                f.Close();
            });
        }

        [Fact]
        public void CommandPromptRunFormatAndControlPanel_StartTheCommandsTheyCompute()
        {
            string dir = Dir("cmd");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                Menu(f, "openCommandWindowHereToolStripMenuItem1");
                // Answer supplies the text for the next prompt: the run command here and the
                // volume label for the format below.
                Answer("net.exe view");
                Menu(f, "toolStripButton8");
                Answer("DATA");
                Menu(f, "formatDriveToolStripMenuItem");
                // No answer is given for the control panel item.
                TB.OnModal = null;
                Menu(f, "toolStripMenuItem71");
                // The drive is the first two characters of the folder path, for example "C:" from
                // "C:\Temp\cmd".
                string drive = dir.Substring(0, 2);
                // The format line puts the drive and the answered label into fixed quick, dismount
                // and no-prompt switches.
                Assert.Equal(new[] { "CMD.exe /k cd /d " + Label(f, "2"), "net.exe view", "CMD.exe /c format " + drive + " /q /x /y /v:DATA",
                    "CMD.exe /c Control printers" }, Logged("CMD.exe /c Control printers"));
                f.Close();
            });
        }

        [Fact]
        public void NetworkDrives_MapWithAndWithoutPersistenceAndDisconnectThePaneDrive()
        {
            string dir = Dir("net");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                // Two mappings, the first with the persistent box ticked, which adds
                // /PERSISTENT:YES to the net.exe line.
                foreach (bool persistent in new[] { true, false })
                {
                    TB.OnModal = m =>
                    {
                        if (!(m is frmMapNetworkDrive)) return;
                        C<ComboBox>(m, "cboDrive").SelectedItem = "Y:";
                        C<TextBox>(m, "txtPath").Text = @"\\srv\share";
                        C<CheckBox>(m, "chkPersistent").Checked = persistent;
                        C<Button>(m, "btnOK").PerformClick();
                    };
                    Menu(f, "mapNetworkDriveToolStripMenuItem");
                }
                TB.OnModal = null;
                // With no hook the dialog is not confirmed, so this third mapping must log
                // nothing, as the three expected lines show.
                Menu(f, "mapNetworkDriveToolStripMenuItem");
                // Disconnect uses the drive of the pane folder, not the mapped Y: drive.
                Menu(f, "disconnectToolStripMenuItem");
                Assert.Equal(new[] { @"net.exe use Y: \\srv\share /PERSISTENT:YES /Y", @"net.exe use Y: \\srv\share /Y",
                    "net.exe use " + dir.Substring(0, 2) + " /DELETE /Y" }, Logged("net.exe use " + dir.Substring(0, 2) + " /DELETE /Y"));
                f.Close();
            });
        }

        [Fact]
        public void OpticalDrive_EjectAndCloseTheChosenDriveFromTheToolbarAndThePaneDriveFromItsMenu()
        {
            string dir = Dir("cd");
            TB.UI(() =>
            {
                frmMain f = Start(dir);
                TB.OnModal = m =>
                {
                    if (!(m is frmOpticalDrives)) return;
                    C<ComboBox>(m, "cboDrive").Text = "E:";
                    C<Button>(m, "btnOK").PerformClick();
                };
                // The first call picks E: and confirms; the second has no hook, so it must leave
                // E: in place.
                Menu(f, "driveToEjectToolStripMenuItem");
                TB.OnModal = null;
                Menu(f, "driveToEjectToolStripMenuItem");
                Assert.Equal("E:", C<Hashtable>(f, "hshCFGItems")["Optical Drive To Eject"]);
                // Both toolbar tooltips follow the chosen drive.
                Assert.Equal("Eject drive E:", C<ToolStripButton>(f, "EjectDrive").ToolTipText);
                Assert.Equal("Close drive E:", C<ToolStripButton>(f, "CloseDrive").ToolTipText);
                Menu(f, "EjectDrive");
                Menu(f, "CloseDrive");
                // These two menu items act on the pane's drive instead of the chosen one.
                Menu(f, "ejectDriveToolStripMenuItem2");
                Menu(f, "closeDriveToolStripMenuItem1");
                string pane = dir.Substring(0, 2);
                // The whole log is compared, which holds only because the constructor deleted it
                // before the test.
                Assert.Equal(new[] { "mciSendStringA set cdaudio!E: door open", "mciSendStringA set cdaudio!E: door closed",
                    "mciSendStringA set cdaudio!" + pane + " door open", "mciSendStringA set cdaudio!" + pane + " door closed" }, File.ReadAllLines(Log));
                f.Close();
            });
        }

        [Fact]
        public void DriveChange_RebuildsBothTrees()
        {
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TreeView tv1 = C<TreeView>(f, "treeView1"), tv2 = C<TreeView>(f, "treeView2");
                // The drive roots are captured first, then both trees are spoiled, so only a full
                // rebuild can restore them.
                string[] roots = tv1.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray();
                tv1.Nodes.Add("gone");
                tv2.Nodes.Clear();
                // Drive arrival rebuilds both trees; the stray node is gone and the cleared tree
                // is filled again.
                TB.Call(f, "OnDriveArrived", null, new Dolinay.DriveDetectorEventArgs());
                Assert.Equal(roots, tv1.Nodes.Cast<TreeNode>().Select(n => n.Text));
                Assert.Equal(roots, tv2.Nodes.Cast<TreeNode>().Select(n => n.Text));
                tv2.Nodes.Clear();
                // Drive removal also rebuilds the trees, shown here on the cleared second tree.
                TB.Call(f, "OnDriveRemoved", null, new Dolinay.DriveDetectorEventArgs());
                Assert.Equal(roots, tv2.Nodes.Cast<TreeNode>().Select(n => n.Text));
                f.Close();
            });
        }

        [Fact]
        public void RegistrationAboutAndHelp_AWrongCodeIsRefusedAboutShowsTheTrialAndHelpStartsTheViewer()
        {
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                // Both registration entry points get the same wrong code, so two warnings are
                // expected.
                Answer("ABCD-1234");
                Menu(f, "toolStripEnterRegCode");
                Menu(f, "toolStripMenuItem53");
                Assert.Equal(2, TB.Modals.Count(m => m == "WARNING|Invalid registration code!"));
                // The DR value stays "?" after the refusals, so no registration was stored.
                Assert.Equal("?", Registry.CurrentUser.OpenSubKey(@"SOFTWARE\111bt.reg").GetValue("DR"));
                string about = null;
                TB.OnModal = m => { if (m is frmAbout) about = ((frmAbout)m).sVersion + "|" + ((frmAbout)m).sRegister; };
                Menu(f, "aboutToolStripMenuItem");
                // The day count is read from the form's field, so the test holds for any trial
                // start date.
                Assert.Equal("Version 1.11|Trial Version [" + C<int>(f, "nNumDaysLeft") + " days left]", about);
                Menu(f, "contentsToolStripMenuItem");
                Menu(f, "toolStripMenuItem51");
                // The two help items start the viewer with a bare file name and with a full path
                // beside the program.
                Assert.Equal(new[] { "WinHLP32.exe TurboBrowser.HLP", "WinHLP32.exe " + Path.Combine(Beside, "TURBOBROWSER.HLP") },
                    Logged("WinHLP32.exe " + Path.Combine(Beside, "TURBOBROWSER.HLP")));
                // Reaching the web site fails here, and the error box records it.
                Menu(f, "toolStripMenuItem52");
                Assert.StartsWith("ERROR ACCESSING WEB SITE|", TB.Modals.Last());
                f.Close();
            });
        }

        [Theory]
        [InlineData(10, "Trial Version [20 days left]", false)]
        [InlineData(40, "Trial Version [-10 days left]", true)]
        public void Trial_DaysLeftCountDownFromTheFirstRunAndTheImageBrowserIsRefusedFromDay31(int days, string text, bool refused)
        {
            // The key is deleted and rebuilt so the first-run date FR is exactly the chosen number
            // of days back; false means a missing key is not an error.
            Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\111bt.reg", false);
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\111bt.reg"))
            {
                // The trial counts 30 days from FR: 10 days back leaves 20, and 40 days back
                // leaves -10.
                key.SetValue("FR", DateTime.Now.AddDays(-days).ToString());
                key.SetValue("DR", "?");
            }
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                string about = null;
                TB.OnModal = m => { if (m is frmAbout) about = ((frmAbout)m).sRegister; };
                Menu(f, "aboutToolStripMenuItem");
                Assert.Equal(text, about);
                TB.OnModal = null;
                // Past day 30 the image browser is refused with this message; on day 10 it opens.
                Menu(f, "toolStripButton5");
                Assert.Equal(refused, TB.Modals.Contains("Turbo Browser|Sorry! Image browser is only available in the registered version of Turbo Browser."));
                f.Close();
            });
            // Removes the key so later tests do not inherit this first-run date.
            Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\111bt.reg");
        }
    }
}
