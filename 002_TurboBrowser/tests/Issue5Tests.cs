using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CD_Library;
using Microsoft.Win32;
using Xunit;

namespace TurboBrowser.Tests
{
    [Collection("TB")]
    public class Issue5Tests
    {
        static readonly string Home = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
        static readonly string Cfg = TBFixture.Cfg;

        // A folder under the run's temp folder holding the named files ("sub/x" makes a sub-folder).
        static string Dir(string name, params string[] files)
        {
            string dir = Path.Combine(TBFixture.Temp, name);
            Directory.CreateDirectory(dir);
            foreach (string f in files)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(dir, f)));
                File.WriteAllText(Path.Combine(dir, f), "x");
            }
            return dir;
        }

        static Hashtable defaults;

        // The settings the program's own first run saves, with both panes on the given folders, no saved tree
        // positions and the given extra key/value pairs.
        static void Seed(string upper, string lower, params string[] kv)
        {
            if (defaults == null)
            {
                TBFixture.Clean();
                TB.UI(() => TB.Start().Close());
                frmCDLIBMain.CFGFile_IO(Cfg, defaults = new Hashtable(), "read");
            }
            Hashtable h = (Hashtable)defaults.Clone();
            h["Upper Pane Folder"] = upper;
            h["Lower Pane Folder"] = lower;
            for (int i = 0; i < kv.Length; i += 2)
                h[kv[i]] = kv[i + 1];
            frmCDLIBMain.CFGFile_IO(Cfg, h, "write");
            File.Delete(Path.Combine(TBFixture.Temp, "Nodes1.txt"));
            File.Delete(Path.Combine(TBFixture.Temp, "Nodes2.txt"));
        }

        static T C<T>(frmMain f, string name) { return TB.Get<T>(f, name); }

        // Expands the tree down to path, as a user opening each level does, and returns its node.
        static TreeNode Open(TreeView tv, string path)
        {
            string[] parts = path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            TreeNode node = tv.Nodes.Cast<TreeNode>().First(n => n.Text == "/" + parts[0]);
            foreach (string part in parts.Skip(1))
            {
                node.Expand();
                node = node.Nodes.Cast<TreeNode>().First(n => n.Text == part);
            }
            return node;
        }

        static void Click(TreeView tv, TreeNode node)
        {
            TB.Raise(tv, "OnNodeMouseClick", new TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0));
            TB.Pump();
        }

        static string[] Column(DataGridView g, int col)
        {
            return Enumerable.Range(0, g.RowCount).Select(r => Convert.ToString(g[col, r].Value)).ToArray();
        }

        static void Menu(frmMain f, string item)
        {
            C<ToolStripItem>(f, item).PerformClick();
            TB.Pump();
        }

        [Fact]
        public void Start_FirstRun_ShowsTrialNoticeAndListsTheHomeFolderInBothPanes()
        {
            Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\111bt.reg", false);
            TBFixture.Clean();
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Assert.Contains("Turbo Browser 1.11|30 days remained.", TB.Modals);
                Assert.Equal("?", Registry.CurrentUser.OpenSubKey(@"SOFTWARE\111bt.reg").GetValue("DR"));
                int nFiles = Directory.GetFiles(Home, "*.*").Length;
                Assert.Equal(Home, C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text);
                Assert.Equal(Home, C<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text);
                Assert.Equal(nFiles, C<DataGridView>(f, "dataGridView1").RowCount);
                Assert.Equal(nFiles, C<DataGridView>(f, "dataGridView2").RowCount);
                f.Close();
            });
        }

        [Fact]
        public void Browse_AFolderClickedInEachTreeIsListedAndANewFileAppearsUnasked()
        {
            string up = Dir("browse/up", "a.txt"), low = Dir("browse/low", "b.dat", "c.dat");
            Seed(TBFixture.Temp, TBFixture.Temp);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TreeView tv1 = C<TreeView>(f, "treeView1"), tv2 = C<TreeView>(f, "treeView2");
                DataGridView g1 = C<DataGridView>(f, "dataGridView1"), g2 = C<DataGridView>(f, "dataGridView2");
                Click(tv1, Open(tv1, up));
                Click(tv2, Open(tv2, low));
                Assert.Equal(up, C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text.Replace('\\', '/'));
                Assert.Equal(low, C<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text.Replace('\\', '/'));
                Assert.Equal(new[] { "a.txt" }, Column(g1, 1));
                Assert.IsType<Bitmap>(g1[0, 0].Value);
                Assert.Equal("1 bytes", g1[2, 0].Value);
                Assert.Equal(File.GetLastWriteTime(Path.Combine(up, "a.txt")).ToString(), g1[3, 0].Value);
                Assert.Equal(".txt {File}", g1[4, 0].Value);
                Assert.StartsWith("1 files", C<ToolStripStatusLabel>(f, "toolStripStatusLabel3").Text);
                Assert.Equal(2, g2.RowCount);
                Assert.StartsWith("2 files", C<ToolStripStatusLabel>(f, "toolStripStatusLabel4").Text);

                File.WriteAllText(Path.Combine(up, "new.txt"), "x");
                File.WriteAllText(Path.Combine(low, "new.txt"), "x");
                TB.Pump(3000);
                Assert.Contains("new.txt", Column(g1, 1));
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
                File.WriteAllText(Path.Combine(dir, names[i]), new string('x', new[] { 3, 1, 2 }[i]));
                File.SetLastWriteTime(Path.Combine(dir, names[i]), new DateTime(2020, 1, new[] { 1, 3, 2 }[i]));
            }
            Seed(dir, dir);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                DataGridView g1 = C<DataGridView>(f, "dataGridView1"), g2 = C<DataGridView>(f, "dataGridView2");
                Menu(f, "nameToolStripMenuItem1");
                Assert.Equal(new[] { "a.txt", "B.log", "c.dat" }, Column(g1, 1));
                Menu(f, "descendingToolStripMenuItem1");
                Assert.Equal(new[] { "c.dat", "B.log", "a.txt" }, Column(g1, 1));
                Menu(f, "ascendingToolStripMenuItem1");
                Menu(f, "sizeToolStripMenuItem1");
                Assert.Equal(new[] { "B.log", "c.dat", "a.txt" }, Column(g1, 1));
                Menu(f, "dateToolStripMenuItem1");
                Assert.Equal(new[] { "a.txt", "c.dat", "B.log" }, Column(g1, 1));
                Menu(f, "typeToolStripMenuItem1");
                Assert.Equal(new[] { "c.dat", "B.log", "a.txt" }, Column(g1, 1));

                // A header click is refused while "No Sorting" is on, then toggles the order of that column.
                MouseEventArgs click = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
                TB.Raise(g2, "OnColumnHeaderMouseClick", new DataGridViewCellMouseEventArgs(2, -1, 0, 0, click));
                TB.Pump();
                Assert.Contains(TB.Modals, m => m.StartsWith("SORTING|"));
                Menu(f, "nameToolStripMenuItem2");
                TB.Raise(g2, "OnColumnHeaderMouseClick", new DataGridViewCellMouseEventArgs(2, -1, 0, 0, click));
                TB.Pump();
                Assert.Equal(new[] { "a.txt", "c.dat", "B.log" }, Column(g2, 1));
                f.Close();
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
                Assert.False(C<SplitContainer>(f, "splitContainer3").Visible);
                Menu(f, "onToolStripMenuItem");
                Assert.True(C<SplitContainer>(f, "splitContainer3").Visible);
                Assert.Equal(nRoots, tv1.Nodes.Count);

                Menu(f, "showFileSizeInBytesToolStripMenuItem");
                Assert.Equal("1", g1[2, 0].Value);
                Assert.Equal("1", C<DataGridView>(f, "dataGridView2")[2, 0].Value);

                ToolStripTextBox threshold = C<ToolStripTextBox>(f, "toolStripTextBox1");
                threshold.Text = "1";
                TB.Raise(threshold, "OnKeyDown", new KeyEventArgs(Keys.Return));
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
            Seed(dir, dir, "Show Files In Tree View", "True");
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                string shown = null;
                TB.OnModal = m => { if (m is frmDisplayImage) shown = ((frmDisplayImage)m).label1.Text; };
                Menu(f, "useBuiltInImageViewerToolStripMenuItem");
                DataGridView g1 = C<DataGridView>(f, "dataGridView1");
                int row = Array.IndexOf(Column(g1, 1), "pic.png");
                g1.ClearSelection();
                g1.Rows[row].Selected = true;
                TB.Raise(g1, "OnCellDoubleClick", new DataGridViewCellEventArgs(1, row));
                TB.Pump();
                Assert.StartsWith(C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text + "\\pic.png [4 x 3]", shown);

                TreeView tv1 = C<TreeView>(f, "treeView1");
                TreeNode note = Open(tv1, Path.Combine(dir, "note.txt"));
                Assert.Equal("File", note.Tag);
                Click(tv1, note);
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
                Click(tv1, Open(tv1, dir));
                Click(tv2, Open(tv2, dir));
                Directory.CreateDirectory(Path.Combine(dir, "added"));
                Menu(f, "toolStripButton4");
                Assert.Equal("added", tv1.SelectedNode.Nodes[0].Text);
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
                TB.OnModal = m =>
                {
                    if (m.Text == "Color") C<ColorDialog>(f, "colorDialog1").Color = Color.FromArgb(255, 1, 2, 3);
                    if (m.Text == "Font") C<FontDialog>(f, "fontDialog1").Font = new Font(FontFamily.GenericSerif, 14);
                };
                Menu(f, "upperPaneBackgroundColorToolStripMenuItem");
                Menu(f, "toolStripMenuItem42");
                TB.OnModal = null;
                Menu(f, "toolStripMenuItem40");   // grid lines, left as they were
                Assert.Equal(Color.FromArgb(255, 1, 2, 3), g1.DefaultCellStyle.BackColor);
                Assert.Equal(Color.FromArgb(255, 1, 2, 3), C<TreeView>(f, "treeView1").BackColor);
                Assert.Equal(14, g1.ColumnHeadersDefaultCellStyle.Font.Size);
                Assert.Equal(lines, g1.GridColor);
                f.Close();
            });
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                DataGridView g1 = C<DataGridView>(f, "dataGridView1");
                Assert.Equal(Color.FromArgb(255, 1, 2, 3).ToArgb(), g1.DefaultCellStyle.BackColor.ToArgb());
                Assert.Equal(14, g1.ColumnHeadersDefaultCellStyle.Font.Size);
                Assert.NotEqual(14, g1.Font.Size);
                Assert.Equal(lines.ToArgb(), g1.GridColor.ToArgb());
                f.Close();
            });
        }

        [Fact]
        public void StatusLabels_CopyThePanePathAndCancelTheListing()
        {
            string dir = Dir("status", "a.txt");
            Seed(dir, dir);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Menu(f, "toolStripStatusLabel2");
                Assert.Equal(dir, Clipboard.GetText());
                Menu(f, "toolStripStatusLabel");
                Menu(f, "toolStripMenuItem78");
                Assert.Equal(0, C<DataGridView>(f, "dataGridView1").RowCount);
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
            Assert.Equal(20, File.ReadAllLines(Path.Combine(TBFixture.Temp, "Nodes1.txt")).Length);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TreeView tv1 = C<TreeView>(f, "treeView1");
                Assert.Equal(path1, C<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text);
                Assert.Equal(path2, C<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text);
                Assert.Equal("two", tv1.SelectedNode.Text);
                Assert.True(tv1.SelectedNode.Parent.IsExpanded);
                Assert.Equal(new[] { "a.txt" }, Column(C<DataGridView>(f, "dataGridView1"), 1));
                Assert.Equal(new[] { "b.txt" }, Column(C<DataGridView>(f, "dataGridView2"), 1));
                Assert.Equal(222, C<SplitContainer>(f, "splitContainer2").SplitterDistance);
                f.Close();
            });
        }
    }
}
