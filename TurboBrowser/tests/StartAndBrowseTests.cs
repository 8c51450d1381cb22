/*
 * Drives the TurboBrowser main window end to end and checks its sorting, settings and tree helpers
 * directly. Most UI tests first write the settings file with TB.Seed, outside TB.UI, because Seed
 * may itself start the window once to capture the defaults. They then start the form with
 * TB.Start, work menus, tree clicks and grid events through the TB helpers, and check grid cells
 * and status labels. Settings saved by Close are read back with frmCDLIBMain.CFGFile_IO. The last
 * four tests call CFGFile_IO, FileComparer, the private SizeComparer, RecordNodes1/ExpandNode1 and
 * FileExplorer without starting the window, reaching private members through reflection.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CD_Library;
using Microsoft.Win32;
using Xunit;
using static TurboBrowser.Tests.TB;

namespace TurboBrowser.Tests
{
    /// <summary>
    /// Joins the TB collection, so the tests share one TBFixture and run one after another. This
    /// matters because TB.Modals, TB.OnModal, the registry and frmMain's static fields are shared
    /// between them.
    /// </summary>
    [Collection("TB")]
    public class StartAndBrowseTests
    {
        /// <summary>
        /// The user profile folder, which the first run lists in both panes because no settings
        /// file exists yet.
        /// </summary>
        static readonly string Home = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
        /// <summary>
        /// The run's settings file, where TB.Start points sCFGFileName; tests read it back after
        /// Close to check what was saved.
        /// </summary>
        static readonly string Cfg = TBFixture.Cfg;

        [Fact]
        public void Start_FirstRun_ShowsTrialNoticeAndListsTheHomeFolderInBothPanes()
        {
            // Removing the registry key and the settings files makes this a first run; the false
            // argument keeps DeleteSubKeyTree from throwing when the key is already absent.
            Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\111bt.reg", false);
            TBFixture.Clean();
            // Two uniquely named files make sure the home listing has at least two rows and cannot
            // collide with existing files; the finally block removes them even when an assertion
            // fails.
            string[] files = { Path.Combine(Home, "tbstart-" + Guid.NewGuid() + ".txt"), Path.Combine(Home, "tbstart-" + Guid.NewGuid() + ".dat") };
            foreach (string file in files) File.WriteAllText(file, "x");
            try
            {
                TB.UI(() =>
                {
                    frmMain f = TB.Start();
                    // The trial notice is caught by TB.UI's closer, which records each modal as
                    // "caption|text" before ending it with OK.
                    Assert.Contains("Turbo Browser 1.11|30 days remained.", TB.Modals);
                    Assert.Equal("?", Registry.CurrentUser.OpenSubKey(@"SOFTWARE\111bt.reg").GetValue("DR"));
                    // Counted after Start, so it includes the two files written above; rows are
                    // compared with this file count only, so folders in the profile add no rows.
                    int nFiles = Directory.GetFiles(Home, "*.*").Length;
                    Assert.Equal(Home, C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text);
                    Assert.Equal(Home, C<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text);
                    Assert.Equal(nFiles, C<DataGridView>(f, "dataGridView1").RowCount);
                    Assert.Equal(nFiles, C<DataGridView>(f, "dataGridView2").RowCount);
                    Assert.False(f.TopMost);
                    f.Close();
                });
            }
            finally
            {
                foreach (string file in files) File.Delete(file);
            }
        }

        [Fact]
        public void Browse_AFolderClickedInEachTreeIsListedAndANewFileAppearsUnasked()
        {
            // Two sibling folders under the run's temp folder, one with one file and one with two,
            // so each pane's row count tells the panes apart.
            string up = Dir("browse/up", "a.txt"), low = Dir("browse/low", "b.dat", "c.dat");
            // Both panes start at the temp root, so each tree must be expanded down to its folder
            // before the click lists it.
            Seed(TBFixture.Temp, TBFixture.Temp);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TreeView tv1 = C<TreeView>(f, "treeView1"), tv2 = C<TreeView>(f, "treeView2");
                DataGridView g1 = C<DataGridView>(f, "dataGridView1"), g2 = C<DataGridView>(f, "dataGridView2");
                Click(tv1, Open(tv1, up));
                Click(tv2, Open(tv2, low));
                // The label is compared after turning backslashes into slashes, so the test passes
                // whichever separator the label uses.
                Assert.Equal(up, C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text.Replace('\\', '/'));
                Assert.Equal(low, C<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text.Replace('\\', '/'));
                // Column 1 holds names; the next lines check the other columns of row 0: icon
                // bitmap (0), size text (2), last write time in the current culture's format (3)
                // and extension with kind (4).
                Assert.Equal(new[] { "a.txt" }, Column(g1, 1));
                Assert.IsType<Bitmap>(g1[0, 0].Value);
                Assert.Equal("1 bytes", g1[2, 0].Value);
                Assert.Equal(File.GetLastWriteTime(Path.Combine(up, "a.txt")).ToString(), g1[3, 0].Value);
                Assert.Equal(".txt {File}", g1[4, 0].Value);
                Assert.StartsWith("1 files", C<ToolStripStatusLabel>(f, "toolStripStatusLabel3").Text);
                Assert.Equal(2, g2.RowCount);
                Assert.StartsWith("2 files", C<ToolStripStatusLabel>(f, "toolStripStatusLabel4").Text);

                // One pane at a time: both fills share one busy flag, so a change seen during the other's fill is dropped.
                File.WriteAllText(Path.Combine(up, "new.txt"), "x");
                // The three-second pump gives the folder watcher and the upper pane's refill time
                // to finish before the lower folder is touched.
                TB.Pump(3000);
                Assert.Contains("new.txt", Column(g1, 1));
                File.WriteAllText(Path.Combine(low, "new.txt"), "x");
                TB.Pump(3000);
                // Two seeded files plus new.txt give 3 rows, which only holds if the lower pane
                // refilled without a prompt.
                Assert.Equal(3, g2.RowCount);
                f.Close();
            });
        }

        [Fact]
        public void Sort_MenusAndColumnHeadersOrderByNameSizeDateAndType()
        {
            string dir = Dir("sort");
            string[] names = { "a.txt", "B.log", "c.dat" };
            for (int i = 0; i < 3; i++)
            {
                // Sizes 3, 1, 2 and dates day 1, 3, 2 are chosen so that name, size, date and type
                // orders all differ: by size B.log(1) c.dat(2) a.txt(3); by date a.txt c.dat
                // B.log; by type .dat .log .txt.
                File.WriteAllText(Path.Combine(dir, names[i]), new string('x', new[] { 3, 1, 2 }[i]));
                File.SetLastWriteTime(Path.Combine(dir, names[i]), new DateTime(2020, 1, new[] { 1, 3, 2 }[i]));
            }
            Seed(dir, dir);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                DataGridView g1 = C<DataGridView>(f, "dataGridView1"), g2 = C<DataGridView>(f, "dataGridView2");
                Menu(f, "nameToolStripMenuItem1");
                // a.txt, B.log, c.dat is this order only if name sorting ignores case; an ordinal
                // sort would put B.log first.
                Assert.Equal(new[] { "a.txt", "B.log", "c.dat" }, Column(g1, 1));
                Menu(f, "descendingToolStripMenuItem1");
                Assert.Equal(new[] { "c.dat", "B.log", "a.txt" }, Column(g1, 1));
                // Ascending is switched back on so the size, date and type checks below read in
                // rising order.
                Menu(f, "ascendingToolStripMenuItem1");
                Menu(f, "sizeToolStripMenuItem1");
                Assert.Equal(new[] { "B.log", "c.dat", "a.txt" }, Column(g1, 1));
                Menu(f, "dateToolStripMenuItem1");
                Assert.Equal(new[] { "a.txt", "c.dat", "B.log" }, Column(g1, 1));
                Menu(f, "typeToolStripMenuItem1");
                Assert.Equal(new[] { "c.dat", "B.log", "a.txt" }, Column(g1, 1));

                // A header click is refused while "No Sorting" is on, then toggles the order of that column.
                MouseEventArgs click = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
                // Column 2 is the size column; the lower pane has had no sort method chosen from
                // its menu yet, and the refusal shows as a modal whose caption starts with
                // SORTING.
                TB.Raise(g2, "OnColumnHeaderMouseClick", new DataGridViewCellMouseEventArgs(2, -1, 0, 0, click));
                TB.Pump();
                Assert.Contains(TB.Modals, m => m.StartsWith("SORTING|"));
                Menu(f, "nameToolStripMenuItem2");
                TB.Raise(g2, "OnColumnHeaderMouseClick", new DataGridViewCellMouseEventArgs(2, -1, 0, 0, click));
                TB.Pump();
                // a.txt(3), c.dat(2), B.log(1) is largest first, so one header click on size after
                // the name menu gives size order, descending.
                Assert.Equal(new[] { "a.txt", "c.dat", "B.log" }, Column(g2, 1));
                f.Close();
                // Close writes the settings file, so reading it after f.Close shows what a later
                // start would restore.
                Hashtable h = new Hashtable();
                frmCDLIBMain.CFGFile_IO(Cfg, h, "read");
                Assert.Equal("3", h["Upper Folder Sort Method"]);
                Assert.Equal("1", h["Lower Folder Sort Method"]);
                Assert.Equal("2", h["Lower Folder Sort Order"]);
            });
        }

        [Fact]
        public void Options_SplitPaneTurboThresholdAndSizeInBytes()
        {
            string dir = Dir("options", "a.txt", "b.txt");
            Seed(dir, dir);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TreeView tv1 = C<TreeView>(f, "treeView1");
                DataGridView g1 = C<DataGridView>(f, "dataGridView1");
                int nRoots = tv1.Nodes.Count;
                Menu(f, "offToolStripMenuItem");
                // Turning the split off hides the lower container; turning it back on must show it
                // again without rebuilding the upper tree's roots.
                Assert.False(C<SplitContainer>(f, "splitContainer3").Visible);
                Menu(f, "onToolStripMenuItem");
                Assert.True(C<SplitContainer>(f, "splitContainer3").Visible);
                Assert.Equal(nRoots, tv1.Nodes.Count);

                Menu(f, "showFileSizeInBytesToolStripMenuItem");
                // With sizes in bytes, a one-byte file shows a bare "1" in both panes instead of
                // "1 bytes".
                Assert.Equal("1", g1[2, 0].Value);
                Assert.Equal("1", C<DataGridView>(f, "dataGridView2")[2, 0].Value);

                ToolStripTextBox threshold = C<ToolStripTextBox>(f, "toolStripTextBox1");
                // A threshold of 1 is confirmed with Enter; the later "many" plus Enter must leave
                // the saved threshold at "1", as checked below.
                threshold.Text = "1";
                TB.Raise(threshold, "OnKeyDown", new KeyEventArgs(Keys.Return));
                threshold.Text = "many";
                TB.Raise(threshold, "OnKeyDown", new KeyEventArgs(Keys.Return));
                // With two files against a threshold of 1, the refill lists names as full paths
                // and leaves the size column empty.
                Menu(f, "toolStripMenuItem78");
                Assert.Contains(Path.Combine(dir, "a.txt"), Column(g1, 1).Select(n => n.Replace('\\', '/')));
                Assert.Null(g1[2, 0].Value);
                f.Close();
                Hashtable h = new Hashtable();
                frmCDLIBMain.CFGFile_IO(Cfg, h, "read");
                Assert.Equal("True", h["Split Pane"]);
                Assert.Equal("True", h["Show File Size In Bytes"]);
                Assert.Equal("1", h["Turbo Mode Threshold"]);
            });
        }

        [Fact]
        public void Open_AnImageShowsInTheViewerAndATextFileNodeReachesTheErrorBoxWithItsPath()
        {
            string dir = Dir("open", "note.txt");
            new Bitmap(4, 3).Save(Path.Combine(dir, "pic.png"), System.Drawing.Imaging.ImageFormat.Png);
            // Files are shown in the tree too, so note.txt gets a tree node of its own below.
            Seed(dir, dir, "Show Files In Tree View", "True");
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                string shown = null;
                // The hook runs just before the closer ends the viewer, so it reads the caption
                // label while the window is still open.
                TB.OnModal = m => { if (m is frmDisplayImage) shown = ((frmDisplayImage)m).label1.Text; };
                Menu(f, "useBuiltInImageViewerToolStripMenuItem");
                DataGridView g1 = C<DataGridView>(f, "dataGridView1");
                int row = Array.IndexOf(Column(g1, 1), "pic.png");
                g1.ClearSelection();
                g1.Rows[row].Selected = true;
                TB.Raise(g1, "OnCellDoubleClick", new DataGridViewCellEventArgs(1, row));
                TB.Pump();
                // The expected text is the pane folder, the file name and the bitmap's width x
                // height, 4 x 3 from the Bitmap saved above.
                Assert.StartsWith(C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text + "\\pic.png [4 x 3]", shown);

                TreeView tv1 = C<TreeView>(f, "treeView1");
                TreeNode note = Open(tv1, Path.Combine(dir, "note.txt"));
                // File nodes carry the tag "File" instead of a path, which is what sends their
                // click down the error path.
                Assert.Equal("File", note.Tag);
                Click(tv1, note);
                // The error box's caption is the node's full path, so the match is on the text
                // before the separator.
                Assert.Contains(TB.Modals, m => m.StartsWith(note.FullPath + "|"));
                f.Close();
            });
        }

        [Fact]
        public void Refresh_TheToolbarButtonShowsANewFolderInBothTrees()
        {
            string dir = Dir("refresh/top", "a.txt");
            Seed(dir, dir);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TreeView tv1 = C<TreeView>(f, "treeView1"), tv2 = C<TreeView>(f, "treeView2");
                // Both trees are opened at dir before the new folder exists, so only a refresh can
                // make it appear.
                Click(tv1, Open(tv1, dir));
                Click(tv2, Open(tv2, dir));
                Directory.CreateDirectory(Path.Combine(dir, "added"));
                Menu(f, "toolStripButton4");
                Assert.Equal("added", tv1.SelectedNode.Nodes[0].Text);
                // After the refresh both trees have the same node selected, so the lower tree
                // follows the upper one.
                Assert.Equal(tv1.SelectedNode.FullPath, tv2.SelectedNode.FullPath);
                Assert.Equal("added", tv2.SelectedNode.Nodes[0].Text);
                Assert.Equal(new[] { "a.txt" }, Column(C<DataGridView>(f, "dataGridView1"), 1));
                f.Close();
            });
        }

        [Fact]
        public void ColoursAndFonts_AreAppliedAtOnceAndAtTheNextStart()
        {
            string dir = Dir("colours", "a.txt");
            Seed(dir, dir);
            Color lines = Color.Empty;
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                DataGridView g1 = C<DataGridView>(f, "dataGridView1");
                lines = g1.GridColor;
                float seeded = 0;
                int nFonts = 0;
                // One hook answers every dialog: a colour dialog gets ARGB 1,2,3, and each font
                // dialog records the size it opened with, then gets 16 the first time and 14 after
                // that.
                TB.OnModal = m =>
                {
                    if (m.Text == "Color") C<ColorDialog>(f, "colorDialog1").Color = Color.FromArgb(255, 1, 2, 3);
                    if (m.Text != "Font") return;
                    seeded = C<FontDialog>(f, "fontDialog1").Font.Size;
                    C<FontDialog>(f, "fontDialog1").Font = new Font(FontFamily.GenericSerif, nFonts++ == 0 ? 16 : 14);
                };
                Menu(f, "upperPaneBackgroundColorToolStripMenuItem");
                Menu(f, "toolStripMenuItem38");   // body font: 16
                Menu(f, "toolStripMenuItem42");   // header font: 14
                // With no hook the closer ends the grid-line colour dialog with OK and leaves it
                // untouched, and the grid colour must stay what it was at start.
                TB.OnModal = null;
                Menu(f, "toolStripMenuItem40");   // grid lines, left as they were
                Assert.Equal(Color.FromArgb(255, 1, 2, 3), g1.DefaultCellStyle.BackColor);
                // The upper pane colour reaches both the grid's cells and the upper tree.
                Assert.Equal(Color.FromArgb(255, 1, 2, 3), C<TreeView>(f, "treeView1").BackColor);
                Assert.Equal(8, seeded);   // the header font, not the body font (9)
                Assert.Equal(14, g1.ColumnHeadersDefaultCellStyle.Font.Size);
                Assert.Equal(16, g1.DefaultCellStyle.Font.Size);
                Assert.Equal(lines, g1.GridColor);
                f.Close();
            });
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                DataGridView g1 = C<DataGridView>(f, "dataGridView1");
                // Colours are compared by ToArgb after a restart because Color equality also
                // compares how the colour was created, not just its ARGB value.
                Assert.Equal(Color.FromArgb(255, 1, 2, 3).ToArgb(), g1.DefaultCellStyle.BackColor.ToArgb());
                Assert.Equal(14, g1.ColumnHeadersDefaultCellStyle.Font.Size);
                Assert.Equal(16, g1.DefaultCellStyle.Font.Size);
                // Rows must be taller than the restored body font, so the larger font is not
                // clipped.
                Assert.True(g1.Rows[0].Height > g1.DefaultCellStyle.Font.Height);   // the rows have room for it
                Assert.Equal(lines.ToArgb(), g1.GridColor.ToArgb());
                f.Close();
            });
        }

        [Fact]
        public void StatusLabels_CopyThePanePathAndCancelOneListing()
        {
            string dir = Dir("status", "a.txt");
            Seed(dir, dir);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                // Clicking the lower path label copies the lower pane's folder to the clipboard;
                // Seed put dir there.
                Menu(f, "toolStripStatusLabel2");
                Assert.Equal(dir, Clipboard.GetText());
                // A cancel stops the next fill only.
                Menu(f, "toolStripStatusLabel");
                Menu(f, "toolStripMenuItem78");
                Assert.Equal(0, C<DataGridView>(f, "dataGridView1").RowCount);
                // A cancelled fill must still put the wait cursor back to the default.
                Assert.Equal(Cursors.Default, f.Cursor);
                Menu(f, "toolStripMenuItem78");
                Assert.Equal(1, C<DataGridView>(f, "dataGridView1").RowCount);
                f.Close();
            });
        }

        [Fact]
        public void Exit_SavesSettingsAndTreePositionsThatTheNextStartRestores()
        {
            string up = Dir("exit/one/two", "a.txt"), low = Dir("exit/three", "b.txt");
            Seed(TBFixture.Temp, TBFixture.Temp);
            string path1 = null, path2 = null;
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TreeView tv1 = C<TreeView>(f, "treeView1"), tv2 = C<TreeView>(f, "treeView2");
                Click(tv1, Open(tv1, up));
                Click(tv2, Open(tv2, low));
                path1 = C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text;
                path2 = C<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text;
                C<SplitContainer>(f, "splitContainer2").SplitterDistance = 222;
                Menu(f, "exitToolStripMenuItemExit");
                Assert.False(f.Visible);
            });
            // The saved tree position file for the upper tree has 20 lines, one per level, with
            // unused levels after the path.
            Assert.Equal(20, File.ReadAllLines(Path.Combine(TBFixture.Temp, "Nodes1.txt")).Length);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TreeView tv1 = C<TreeView>(f, "treeView1");
                Assert.Equal(path1, C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text);
                Assert.Equal(path2, C<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text);
                // The restart selects the deepest folder "two" and leaves its parent expanded, so
                // the path is restored by walking the tree, not only the label.
                Assert.Equal("two", tv1.SelectedNode.Text);
                Assert.True(tv1.SelectedNode.Parent.IsExpanded);
                Assert.Equal(new[] { "a.txt" }, Column(C<DataGridView>(f, "dataGridView1"), 1));
                Assert.Equal(new[] { "b.txt" }, Column(C<DataGridView>(f, "dataGridView2"), 1));
                // Splitter positions are saved on exit too; 222 is an arbitrary value that differs
                // from the default layout.
                Assert.Equal(222, C<SplitContainer>(f, "splitContainer2").SplitterDistance);
                f.Close();
            });
        }
        [Fact]
        public void CFGFile_IO_WritesKeyEqualsValueLinesAndReadsThemBackSplitAtTheFirstEquals()
        {
            string file = Path.Combine(TBFixture.Temp, "io.cfg");
            // The first value holds '=' and ':' to show that reading splits only at the first '=';
            // the bool shows that values are written with ToString.
            Hashtable h = new Hashtable { { "Upper Pane Folder", @"C:\a,b=c: d" }, { "Empty", "" }, { "Show Files In Tree View", true } };
            frmCDLIBMain.CFGFile_IO(file, h, "write");
            Assert.Contains("Empty=", File.ReadAllLines(file));
            Hashtable back = new Hashtable();
            frmCDLIBMain.CFGFile_IO(file, back, "read");
            // Three keys in, three keys out: the empty value still gives a line "Empty=" and reads
            // back as an empty string.
            Assert.Equal(3, back.Count);
            Assert.Equal(@"C:\a,b=c: d", back["Upper Pane Folder"]);
            Assert.Equal("", back["Empty"]);
            Assert.Equal("True", back["Show Files In Tree View"]);
        }

        [Fact]
        public void Comparers_OrderByNameTypeDateAndSizeEitherWay()
        {
            string dir = Dir("compare");
            // Sizes 1, 2, 3 bytes and days 3, 2, 1 make b.TXT the smallest and newest and c.dat
            // the largest and oldest.
            string[] files = new[] { "b.TXT", "A.log", "c.dat" }.Select(n => Path.Combine(dir, n)).ToArray();
            for (int i = 0; i < 3; i++)
            {
                File.WriteAllText(files[i], new string('x', i + 1));
                File.SetLastWriteTime(files[i], new DateTime(2021, 1, 3 - i));
            }
            Func<FileComparer.CompareBy, string[]> sorted = by =>
            {
                string[] a = (string[])files.Clone();
                Array.Sort(a, new FileComparer(by));
                return a.Select(Path.GetFileName).ToArray();
            };
            // Name order puts A.log before b.TXT, so the comparer ignores case.
            Assert.Equal(new[] { "A.log", "b.TXT", "c.dat" }, sorted(FileComparer.CompareBy.aName));
            Assert.Equal(new[] { "c.dat", "b.TXT", "A.log" }, sorted(FileComparer.CompareBy.dName));
            // .dat, .log, .TXT in ascending type order shows extensions are also compared without
            // regard to case.
            Assert.Equal(new[] { "c.dat", "A.log", "b.TXT" }, sorted(FileComparer.CompareBy.aType));
            Assert.Equal(new[] { "b.TXT", "A.log", "c.dat" }, sorted(FileComparer.CompareBy.dType));
            Assert.Equal(new[] { "c.dat", "A.log", "b.TXT" }, sorted(FileComparer.CompareBy.aLastWriteTime));
            Assert.Equal(new[] { "b.TXT", "A.log", "c.dat" }, sorted(FileComparer.CompareBy.dLastWriteTime));

            // SizeComparer is a private nested type of frmMain, so it is created through
            // reflection and used as a plain IComparer.
            IComparer size = (IComparer)Activator.CreateInstance(typeof(frmMain).GetNestedType("SizeComparer", System.Reflection.BindingFlags.NonPublic));
            FileInfo small = new FileInfo(files[0]), big = new FileInfo(files[2]);
            // The size comparer reads its direction from frmMain's static nSortOrder, so the test
            // sets it first: with 1, null sorts first and sizes rise; with 2, sizes fall and null
            // sorts last.
            typeof(frmMain).GetField("nSortOrder", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).SetValue(null, 1);
            Assert.Equal(new object[] { null, small, big }, Sorted(size, big, small, null));
            typeof(frmMain).GetField("nSortOrder", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).SetValue(null, 2);
            Assert.Equal(new object[] { big, small, null }, Sorted(size, small, null, big));
        }

        /// <summary>
        /// Sorts the array in place and returns the same array, so the params order passed in is
        /// the unsorted input.
        /// </summary>
        static object[] Sorted(IComparer c, params object[] a)
        {
            Array.Sort(a, c);
            return a;
        }

        [Fact]
        public void Nodes_RecordKeepsTheIndexAtTheFoldersDepthAndRestoreStopsAtTheFirstUnusedLevel()
        {
            string dir = Dir("nodes/x/y");
            string nodes = Path.Combine(TBFixture.Temp, "Nodes1.txt");
            TB.UI(() =>
            {
                // The form is built but never shown, so Load does not run and only the trees
                // filled here exist.
                frmMain f = new frmMain();
                TreeView tv = C<TreeView>(f, "treeView1");
                FileExplorer fe = C<FileExplorer>(f, "fe");
                fe.CreateTree(tv);
                TreeNode y = Open(tv, dir);
                // For example, /tmp/tbtests-x/nodes/x/y splits into six parts, starting with an
                // empty one, giving 4, which is the Level of node y because the roots are the
                // children of "/".
                int depth = dir.Split('/').Length - 2;
                // Recording index 4 at y's depth writes 4 at that slot and -1 at the next one.
                TB.Call(f, "RecordNodes1", y.FullPath, 4);
                int[] ar = C<int[]>(f, "arNodes1");
                Assert.Equal(new[] { 4, -1 }, ar.Skip(depth).Take(2));
                TB.Call(f, "RecordNodes1", y.Parent.FullPath, 3);
                // Recording the parent writes 3 one level higher and clears the levels after it to
                // -1, so a shorter path drops the deeper record.
                Assert.Equal(new[] { 3, -1, -1 }, C<int[]>(f, "arNodes1").Skip(depth - 1).Take(3));

                // Only the levels before the first -1 are walked, here the root and its child.
                TreeNode tmp = y;
                while (tmp.Level > 1) tmp = tmp.Parent;
                // The trailing 0 after the -1 must be ignored, which checks that restoring stops
                // at the first -1.
                File.WriteAllLines(nodes, new[] { tmp.Parent.Index.ToString(), tmp.Index.ToString(), "-1", "0" });
                string path = tmp.FullPath;
                TB.Set(f, "sNodes1FileName", nodes);
                tv.Nodes.Clear();
                fe.CreateTree(tv);
                TB.Call(f, "ExpandNode1");
                Assert.Equal(path, tv.SelectedNode.FullPath);
                Assert.Equal(path, C<string>(f, "sUpperPaneFolder"));
                // The restored array keeps the -1 that ended the walk.
                Assert.Equal(-1, C<int[]>(f, "arNodes1")[2]);
            });
        }

        [Fact]
        public void FileExplorer_FoldersHaveAnEmptyPlaceholderAndTheirPathAsTagAndFilesTheFileTag()
        {
            string dir = Dir("explorer", "b/f.txt", "a/g.txt", "z.txt");
            TB.UI(() =>
            {
                TreeView tv = new TreeView();
                FileExplorer fe = new FileExplorer();
                fe.CreateTree(tv);
                // Roots are the folders of "/" in ordinal order, each with a single empty
                // placeholder child so it shows as expandable before it is enumerated.
                Assert.Equal(Directory.GetDirectories("/").OrderBy(d => d, StringComparer.Ordinal), tv.Nodes.Cast<TreeNode>().Select(n => n.Text));
                Assert.All(tv.Nodes.Cast<TreeNode>(), n => Assert.Equal(new[] { "" }, n.Nodes.Cast<TreeNode>().Select(c => c.Text)));
                // A root's tag equals its text, the full path, which EnumerateDirectory later
                // lists from.
                Assert.All(tv.Nodes.Cast<TreeNode>(), n => Assert.Equal(n.Text, n.Tag));

                TreeNode node = new TreeNode("explorer") { Tag = dir };
                // bShowFilesInTreeView is a static field that EnumerateDirectory reads, so it is
                // set before each call and affects every frmMain.
                frmMain.bShowFilesInTreeView = false;
                fe.EnumerateDirectory(node);
                Assert.Equal(new[] { "a", "b" }, node.Nodes.Cast<TreeNode>().Select(n => n.Text));
                Assert.Equal(Path.Combine(dir, "a"), node.Nodes[0].Tag);
                Assert.Equal("", node.Nodes[0].Nodes[0].Text);
                // Each enumerated folder gets its own placeholder child, with a non-null tag.
                Assert.NotNull(node.Nodes[0].Nodes[0].Tag);

                // A clone in the other tree keeps the tags, so it enumerates from its own path.
                TreeView tv2 = new TreeView();
                tv2.Nodes.Add((TreeNode)node.Clone());
                frmMain.bShowFilesInTreeView = true;
                fe.EnumerateDirectory(tv2.Nodes[0]);
                Assert.Equal(new[] { "a", "b", "z.txt" }, tv2.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text));
                // With files shown, z.txt follows the folders and carries the tag "File" instead
                // of a path.
                Assert.Equal("File", tv2.Nodes[0].Nodes[2].Tag);
            });
        }
    }
}
