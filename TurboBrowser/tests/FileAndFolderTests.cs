/*
 * xUnit tests that drive the main form through its menu items, grid selections and raised key and
 * drag events. They then check the grids, the form's fields and the files on disk. Each test
 * creates its own folders of one-byte files containing x and seeds the two panes with them. Disk
 * checks run after the UI block, once the form has closed or restarted itself.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using static TurboBrowser.Tests.TB;

namespace TurboBrowser.Tests
{
    /// <summary>
    /// Tests in the same xUnit collection do not run in parallel, so these tests never share the
    /// form's static settings at the same moment.
    /// </summary>
    [Collection("TB")]
    public class FileAndFolderTests
    {
        /// <summary>
        /// Clicks the node for path in the named tree view; the tests use this to choose the folder
        /// that a folder command acts on.
        /// </summary>
        static void Click(frmMain f, string tree, string path)
        {
            TreeView tv = C<TreeView>(f, tree);
            TB.Click(tv, Open(tv, path));
        }
        /// <summary>
        /// Grid 1 shows the first folder given to Seed (the upper pane) and grid 2 shows the second
        /// (the lower pane).
        /// </summary>
        static DataGridView G(frmMain f, int n) { return C<DataGridView>(f, "dataGridView" + n); }

        /// <summary>
        /// Only files are listed, so empty folders do not count. As the expected arrays show, a
        /// file sub/b.txt that holds x appears as /sub/b.txt=x, and the list is sorted so that two
        /// trees can be compared for equality.
        /// </summary>
        static string[] Tree(string dir)
        {
            return Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Select(s => s.Substring(dir.Length) + "=" + File.ReadAllText(s)).OrderBy(s => s).ToArray();
        }

        [Fact]
        public void OpenInNotepadAndOpenWith_TheStandInRecordsTheSelectedFileOfEitherPane()
        {
            string up = Dir("t6open/up", "a.txt"), low = Dir("t6open/low", "b.txt");
            new Bitmap(2, 2).Save(Path.Combine(up, "P.BMP"), ImageFormat.Bmp);
            Seed(up, low);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                // An upper-case .BMP is an image for the built-in viewer.
                bool viewer = false;
                TB.OnModal = m => viewer = m is frmDisplayImage;
                frmMain.bUseBuiltInImgView = true;
                // The static flag is switched off straight after the call so it does not stay on
                // for the rest of the run. The assert then shows that the launch opened
                // frmDisplayImage.
                frmMain.LaunchObject(Path.Combine(up, "P.BMP"), null, false);
                frmMain.bUseBuiltInImgView = false;
                Assert.True(viewer);
                // From here every modal dialog gets Notepad typed in and OK pressed, so any Open
                // With prompt names Notepad as the program.
                TB.OnModal = m => { TB.Get<TextBox>(m, "txtProgram").Text = "Notepad"; TB.Get<Button>(m, "btnOK").PerformClick(); };
                Select(G(f, 1), "a.txt");
                Select(G(f, 2), "b.txt");
                // Each of the four menu items acts on the selected file of one pane; the checks
                // below expect each pane's file to have been opened with Notepad twice.
                foreach (string item in new[] { "toolStripMenuItem12", "toolStripMenuItem21", "toolStripMenuItem35", "toolStripMenuItem36" })
                    Menu(f, item);
                Assert.Equal(3, TB.Modals.Count);
                f.Close();
            });
            // A launch is checked by its logged command line, for example Notepad followed by
            // up\a.txt, which must appear exactly twice.
            foreach (string line in new[] { "Notepad " + up + "\\a.txt", "Notepad " + low + "\\b.txt" })
                Assert.Equal(2, Logged(line, 2).Count(l => l == line));
        }

        [Fact]
        public void RenameAFileAndMakeANewEmptyFile_InBothPanes()
        {
            string up = Dir("t6name/up", "a.txt"), low = Dir("t6name/low", "b.txt");
            Seed(up, low);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                // The name queued before each command becomes its result: item 16 renames the
                // upper file, item 17 the lower one, and items 27 and 28 make a new file in each
                // pane.
                Answer("a2.txt");
                Menu(f, "toolStripMenuItem16");
                Answer("b2.txt");
                Menu(f, "toolStripMenuItem17");
                Assert.Equal(new[] { "a2.txt" }, Column(G(f, 1)));
                Assert.Equal(new[] { "b2.txt" }, Column(G(f, 2)));
                Answer("new1.txt");
                Menu(f, "toolStripMenuItem27");
                Answer("new2.txt");
                Menu(f, "toolStripMenuItem28");
                Assert.Contains("new1.txt", Column(G(f, 1)));
                Assert.Contains("new2.txt", Column(G(f, 2)));
                f.Close();
            });
            // This proves a rename and not a copy: a.txt is gone, and only a2.txt and new1.txt
            // remain.
            Assert.Equal(new[] { "a2.txt", "new1.txt" }, Directory.GetFiles(up).Select(Path.GetFileName).OrderBy(s => s));
            Assert.Equal(0, new FileInfo(Path.Combine(low, "new2.txt")).Length);
        }

        [Fact]
        public void RenameToDateTimeStamp_TheSelectedFilesOfEachPaneGetTheirModifiedStamp()
        {
            // keep.txt is never selected, so it must keep its name.
            string up = Dir("t6dts/up", "a.txt", "b.jpg", "keep.txt"), low = Dir("t6dts/low", "c.txt");
            // With the dash format, a modified time of 2020-01-02 03:04:05 becomes
            // 20200102-030405.txt; the extension is kept.
            File.SetLastWriteTime(Path.Combine(up, "a.txt"), new DateTime(2020, 1, 2, 3, 4, 5));
            File.SetLastWriteTime(Path.Combine(up, "b.jpg"), new DateTime(2021, 11, 12, 13, 14, 15));
            File.SetLastWriteTime(Path.Combine(low, "c.txt"), new DateTime(2022, 6, 7, 8, 9, 10));
            Seed(up, low, "Rename Method", "1");
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Select(G(f, 1), "a.txt", "b.jpg");
                Select(G(f, 2), "c.txt");
                // NamingFilesUsingDTS1 renames the upper grid's selection and NamingFilesUsingDTS2
                // the lower one's, as the names in each grid show.
                TB.Call(f, "NamingFilesUsingDTS1");
                TB.Call(f, "NamingFilesUsingDTS2");
                TB.Pump();
                // The names are sorted because grid order is not checked. b.jpg shows that the
                // extension survives: 2021-11-12 13:14:15 gives 20211112-131415.jpg.
                Assert.Equal(new[] { "20200102-030405.txt", "20211112-131415.jpg", "keep.txt" }, Column(G(f, 1)).OrderBy(s => s));
                Assert.Equal(new[] { "20220607-080910.txt" }, Column(G(f, 2)));
                f.Close();
            });
        }

        [Fact]
        public void StampNames_FollowTheChosenTimeAndTheNoDashOption()
        {
            string dir = Dir("t6stamp", "x.txt");
            string file = Path.Combine(dir, "x.txt");
            Seed(dir, dir);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                // Last modified with a dash is the other test's path.
                foreach (string method in new[] { "Created", "LastAccessed" })
                {
                    // The Created pass keeps the dash; the LastAccessed pass also switches on the
                    // no-dash option, so 2011-12-13 14:15:16 would give 20111213141516.txt.
                    bool noDash = method == "LastAccessed";
                    File.SetLastWriteTime(file, new DateTime(2001, 2, 3, 4, 5, 6));
                    File.SetLastAccessTime(file, new DateTime(2011, 12, 13, 14, 15, 16));
                    // The creation time is never set, only read back, so the expected name follows
                    // whatever the file system holds.
                    DateTime t = method == "Created" ? File.GetCreationTime(file) : File.GetLastAccessTime(file);
                    Menu(f, "renameFilesUsingDateTime" + method + "ToolStripMenuItem");
                    if (noDash) Menu(f, "noDashBetweenYYYYMMDDAndHHMMSSToolStripMenuItem");
                    // The single row is selected by whatever name it shows now, because the
                    // previous pass renamed the file.
                    Select(G(f, 1), Column(G(f, 1))[0]);
                    TB.Call(f, "NamingFilesUsingDTS1");
                    TB.Pump();
                    string name = t.ToString(noDash ? "yyyyMMddHHmmss" : "yyyyMMdd-HHmmss") + ".txt";
                    Assert.Equal(new[] { name }, Column(G(f, 1)));
                    // The stamped file is moved back to x.txt so the next pass starts from the
                    // same name; toolStripMenuItem78 is then clicked before the grid is read
                    // again.
                    File.Move(Path.Combine(dir, name), file);
                    Menu(f, "toolStripMenuItem78");
                }
                f.Close();
            });
        }

        [Fact]
        public void SetFileDateTime_TheDialogShowsAndAppliesTheTimesInBothPanes()
        {
            string up = Dir("t6time/up", "a.txt"), low = Dir("t6time/low", "b.txt");
            File.SetLastWriteTime(Path.Combine(up, "a.txt"), new DateTime(2019, 5, 6, 7, 8, 9));
            Seed(up, low);
            // shown stays at MinValue unless the dialog handler runs, so the later assert also
            // proves the dialog opened.
            DateTime shown = DateTime.MinValue, set = new DateTime(2018, 1, 2, 3, 4, 5);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                TB.OnModal = m =>
                {
                    shown = TB.Get<DateTimePicker>(m, "dtpModified").Value;
                    TB.Get<DateTimePicker>(m, "dtpModified").Value = set;
                    TB.Get<DateTimePicker>(m, "dtpAccessed").Value = set.AddDays(1);
                    TB.Get<Button>(m, "btnOK").PerformClick();
                };
                Select(G(f, 1), "a.txt");
                Select(G(f, 2), "b.txt");
                // Item 3 acts on the upper selection; the assert shows the dialog loaded
                // 2019-05-06 07:08:09 from a.txt.
                Menu(f, "toolStripMenuItem3");
                Assert.Equal(new DateTime(2019, 5, 6, 7, 8, 9), shown);
                // Item 5 acts on the lower selection. Afterwards, column 3 of each grid's first
                // row must show the new modified time as DateTime.ToString formats it.
                Menu(f, "toolStripMenuItem5");
                Assert.Equal(set.ToString(), G(f, 1)[3, 0].Value);
                Assert.Equal(set.ToString(), G(f, 2)[3, 0].Value);
                f.Close();
            });
            // The access time is checked on disk for the lower file only; it must be one day after
            // set.
            Assert.Equal(set.AddDays(1), File.GetLastAccessTime(Path.Combine(low, "b.txt")));
        }

        [Fact]
        public void NewFolder_IsMadeInThePaneFolderAndTheProgramRestarts()
        {
            string up = Dir("t6new/up"), low = Dir("t6new/low");
            Seed(up, low);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Answer("made");
                Menu(f, "toolStripMenuItem18");
                // The form has disposed itself after making the folder, so the new folder is
                // checked on disk once the UI block ends.
                Assert.True(f.IsDisposed);
            });
            Assert.True(Directory.Exists(Path.Combine(up, "made")));
        }

        [Fact]
        public void DeleteKey_DeletesTheSelectedFilesWithOrWithoutTheRecycleBin()
        {
            string up = Dir("t6del/up", "a.txt", "b.txt", "c.txt"), low = Dir("t6del/low", "d.txt");
            Seed(up, low);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                // a.txt and c.txt are deleted with the Delete key. The menu item then turns
                // bUserRecycleBin off before d.txt is deleted, so one deletion runs with the
                // setting as it started and the other with it off.
                Select(G(f, 1), "a.txt", "c.txt");
                TB.Raise(G(f, 1), "OnKeyDown", new KeyEventArgs(Keys.Delete));
                Menu(f, "moveDeletedFilesToTheRecycleBinToolStripMenuItem");
                Assert.False(TB.Get<bool>(f, "bUserRecycleBin"));
                Select(G(f, 2), "d.txt");
                TB.Raise(G(f, 2), "OnKeyDown", new KeyEventArgs(Keys.Delete));
                TB.Pump();
                Assert.Equal(new[] { "b.txt" }, Column(G(f, 1)));
                Assert.Equal(0, G(f, 2).RowCount);
                f.Close();
            });
            // Both ways must remove the files from the folder itself: only b.txt remains in the
            // upper folder and nothing in the lower one.
            Assert.Equal(new[] { Path.Combine(up, "b.txt") }, Directory.GetFiles(up));
            Assert.Empty(Directory.GetFiles(low));
        }

        [Fact]
        public void CopyMoveAndDragFiles_BetweenThePanes()
        {
            string up = Dir("t6copy/up", "a.txt", "b.txt"), low = Dir("t6copy/low", "c.txt", "d.txt");
            Seed(up, low);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Select(G(f, 1), "a.txt");
                // Tracing the three items: 69 copies a.txt down, 70 copies c.txt up, and 32 moves
                // d.txt up. That leaves a, b, c and d in the upper pane and a and c in the lower
                // one.
                Menu(f, "toolStripMenuItem69");
                Select(G(f, 2), "c.txt");
                Menu(f, "toolStripMenuItem70");
                Select(G(f, 2), "d.txt");
                Menu(f, "toolStripMenuItem32");
                Assert.Equal(new[] { "a.txt", "b.txt", "c.txt", "d.txt" }, Column(G(f, 1)).OrderBy(s => s));
                Assert.Equal(new[] { "a.txt", "c.txt" }, Column(G(f, 2)).OrderBy(s => s));

                // Shift+drag of b.txt from the upper grid onto the lower one, with its text as the drag cursor.
                Select(G(f, 1), "b.txt");
                TB.Raise(G(f, 1), "OnKeyDown", new KeyEventArgs(Keys.ShiftKey));
                TB.Set(f, "nQuadrantNum", 2);
                // The drag data is only the text b.txt. With Shift held, the drop moves the file
                // rather than copying it, as both grids and the disk show.
                DragEventArgs drag = new DragEventArgs(new DataObject("b.txt"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None);
                TB.Raise(G(f, 2), "OnDragEnter", drag);
                Assert.Equal(DragDropEffects.Copy, drag.Effect);
                // A real handle on a cursor other than the default one shows that DragEnter built
                // a drag cursor.
                Assert.NotEqual(IntPtr.Zero, Cursor.Current.Handle);
                Assert.NotEqual(Cursors.Default, Cursor.Current);
                TB.Raise(G(f, 2), "OnDragDrop", drag);
                TB.Pump();
                Assert.DoesNotContain("b.txt", Column(G(f, 1)));
                Assert.Contains("b.txt", Column(G(f, 2)));
                f.Close();
            });
            // On disk, the upper folder lost b.txt and gained c and d; the lower folder lost d.txt
            // and gained a and b.
            Assert.Equal(new[] { "/a.txt=x", "/c.txt=x", "/d.txt=x" }, Tree(up));
            Assert.Equal(new[] { "/a.txt=x", "/b.txt=x", "/c.txt=x" }, Tree(low));
        }

        [Fact]
        public void MoveFiles_DeletesNothingWhenTheCopyFailedOrWasCancelled()
        {
            // b.txt already exists in the lower folder, and gone.txt is deleted after being
            // selected, so copying it fails during the first move.
            string up = Dir("t6fail/up", "a.txt", "b.txt", "gone.txt"), low = Dir("t6fail/low", "b.txt");
            Seed(up, low);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Select(G(f, 1), "a.txt", "gone.txt");
                File.Delete(Path.Combine(up, "gone.txt"));
                Menu(f, "toolStripMenuItem31");
                // A failed copy must report COPY FILES ERROR and set bNoDelete, so nothing is
                // deleted from the upper pane.
                Assert.Contains(TB.Modals, m => m.StartsWith("COPY FILES ERROR|"));
                Assert.True(TB.Get<bool>(f, "bNoDelete"));
                // Moving a.txt and b.txt meets a question; answering Cancel or No must each leave
                // bNoDelete set.
                foreach (DialogResult r in new[] { DialogResult.Cancel, DialogResult.No })
                {
                    Select(G(f, 1), "a.txt", "b.txt");
                    Answer("", r);
                    Menu(f, "toolStripMenuItem31");
                    Assert.True(TB.Get<bool>(f, "bNoDelete"));
                }
                // Only Yes, with a.txt selected alone, clears bNoDelete. The disk then shows a.txt
                // moved and b.txt present in both folders.
                Select(G(f, 1), "a.txt");
                Answer("", DialogResult.Yes);
                Menu(f, "toolStripMenuItem31");
                Assert.False(TB.Get<bool>(f, "bNoDelete"));
                f.Close();
            });
            Assert.Equal(new[] { "/b.txt=x" }, Tree(up));
            Assert.Equal(new[] { "/a.txt=x", "/b.txt=x" }, Tree(low));
        }

        [Fact]
        public void CopyDirectory_OverwritesOnlyWhenAskedAndRecursesOnlyWhenAsked()
        {
            // dst2 is only a path and is never created beforehand, so the last copy must make it.
            string src = Dir("t6cd/src", "b.txt", "sub/c.txt"), dst = Dir("t6cd/dst"), dst2 = Path.Combine(TBFixture.Temp, "t6cd/dst2");
            // a.txt exists in both folders with different text, new in the source and old in the
            // target, so its content shows whether it was overwritten.
            File.WriteAllText(Path.Combine(src, "a.txt"), "new");
            File.WriteAllText(Path.Combine(dst, "a.txt"), "old");
            Seed(src, dst);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                // As its callers do, the file count starts at 0 below a progress bar maximum that fits.
                TB.Get<ToolStripProgressBar>(f, "toolStripProgressBar2").Maximum = 9;
                Func<string, bool, bool, bool> copy = (to, overwrite, recursive) =>
                {
                    TB.Set(f, "nFc", 0);
                    return (bool)TB.Call(f, "CopyDirectory", src, to, overwrite, recursive);
                };
                // With overwrite on and recursion off, a.txt becomes new and sub is left out,
                // which gives /a.txt=new and /b.txt=x.
                Assert.True(copy(dst, true, false));
                Assert.Equal(new[] { "/a.txt=new", "/b.txt=x" }, Tree(dst));
                File.WriteAllText(Path.Combine(dst, "a.txt"), "old");
                // With a.txt reset to old, the copy without overwrite must return false with an
                // ERROR message and leave old in place.
                Assert.False(copy(dst, false, true));
                Assert.Contains(TB.Modals, m => m.StartsWith("ERROR|"));
                Assert.Equal(new[] { "/a.txt=old", "/b.txt=x" }, Tree(dst));
                // Into a fresh folder with recursion nothing clashes, so the whole tree is copied,
                // including sub/c.txt and a.txt=new.
                Assert.True(copy(dst2, false, true));
                Assert.Equal(Tree(src), Tree(dst2));
                f.Close();
            });
        }

        [Fact]
        public void CopyAndMoveFolders_WithSubfoldersBetweenThePanesAndBetweenTheTrees()
        {
            string top = Dir("t6fold"), u = Dir("t6fold/u"), src = Dir("t6fold/u/src", "a.txt", "sub/b.txt"), l = Dir("t6fold/l", "c.txt"), m = Dir("t6fold/m");
            Seed(top, top, "Enable Folder Drag Drop", "True");
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Click(f, "treeView1", src);
                Click(f, "treeView2", l);
                Menu(f, "showElapsedTimeAfterCopyingFilesToolStripMenuItem");
                Answer("", DialogResult.Yes);
                // The upper folder src is copied into the lower folder l with Yes answered; the
                // elapsed-time option switched on just before makes the copy report how long it
                // took.
                Menu(f, "toolStripMenuItem1");
                Assert.Equal(Tree(src), Tree(Path.Combine(l, "src")));
                Assert.Contains(TB.Modals, s => s.StartsWith("FOLDER COPY|Copy operation took"));

                Click(f, "treeView1", u);
                Answer("", DialogResult.No);
                // l is then copied into u with No answered, and it still arrives as u/l.
                Menu(f, "toolStripMenuItem7");
                Assert.Equal(Tree(l), Tree(Path.Combine(u, "l")));
                // 3 bytes is l's content at this point: c.txt plus the copied src/a.txt and
                // src/sub/b.txt, one byte each. The title and cursor must also be back to normal.
                Assert.Equal("3 bytes", TB.Get<string>(f, "sFolderSize"));
                Assert.Equal("Turbo Browser", f.Text);
                Assert.Equal(Cursors.Default, f.Cursor);

                // Shift+drag from the upper tree onto the lower one: a move.
                Click(f, "treeView1", src);
                Click(f, "treeView2", m);
                TB.Set(f, "nQuadrantNum", 1);
                TB.Set(f, "bShift", true);
                // The drop data is not a path; the folder that moves comes from the clicked tree
                // nodes, and the same event arguments serve both drops.
                var drop = new DragEventArgs(new DataObject("x"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy);
                Answer("", DialogResult.Cancel);
                TB.Raise(TB.Get<TreeView>(f, "treeView2"), "OnDragDrop", drop);
                TB.Pump();
                Assert.True(Directory.Exists(src)); // a cancelled copy deletes nothing
                Answer("", DialogResult.Yes);
                TB.Raise(TB.Get<TreeView>(f, "treeView2"), "OnDragDrop", drop);
                TB.Pump();
                Assert.False(Directory.Exists(src));
                f.Close();
            });
            // src arrives under m with its subfolder intact.
            Assert.Equal(new[] { "/a.txt=x", "/sub/b.txt=x" }, Tree(Path.Combine(m, "src")));
        }

        [Fact]
        public void RemoveEmptyDuplicateAndRenameTheCurrentFolder()
        {
            string top = Dir("t6rm"), a = Dir("t6rm/a", "x.txt", "s/y.txt"), b = Dir("t6rm/b", "z.txt"), c = Dir("t6rm/c", "w.txt"), d = Dir("t6rm/d", "v.txt");
            Seed(top, top);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                // The lower pane follows its folder to the new name (the upper pane is elsewhere, so its watcher
                // does not rebuild the tree).
                Click(f, "treeView1", a);
                Click(f, "treeView2", d);
                Answer("d2");
                Menu(f, "toolStripMenuItem47");
                // Separators are turned into slashes so the comparison does not depend on which
                // separator the status label uses.
                Assert.Equal(Path.Combine(top, "d2"), C<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text.Replace('\\', '/'));
                Assert.Equal(new[] { "v.txt" }, Column(G(f, 2)));
                Click(f, "treeView1", a);
                // Item 80 makes a duplicate named Copy of a next to a, with the same tree.
                Menu(f, "toolStripMenuItem80");
                Assert.Equal(Tree(a), Tree(Path.Combine(top, "Copy of a")));
                Click(f, "treeView1", a);
                // Item 10 empties a of its files and subfolders but keeps the folder itself.
                Menu(f, "toolStripMenuItem10");
                Assert.True(Directory.Exists(a) && Directory.GetFileSystemEntries(a).Length == 0);
                Click(f, "treeView1", b);
                // The Delete key in the upper tree removes b entirely; the check after the UI
                // block finds the RD command that did it.
                TB.Raise(TB.Get<TreeView>(f, "treeView1"), "OnKeyDown", new KeyEventArgs(Keys.Delete));
                Assert.False(Directory.Exists(b));
                Click(f, "treeView1", c);
                Answer("c2");
                // Item 46 renames the upper folder c to c2, and w.txt goes with it.
                Menu(f, "toolStripMenuItem46");
                Assert.True(File.Exists(Path.Combine(top, "c2/w.txt")));
                f.Close();
            });
            // Commands the program launches are read from the file named by STUBS_LOG, with
            // backslashes turned into slashes so they match b's path.
            Assert.Contains("cmd.exe /c RD " + b + " /q /s", File.ReadAllLines(Environment.GetEnvironmentVariable("STUBS_LOG")).Select(l => l.Replace('\\', '/')));
        }

        [Fact]
        public void RemoveTheLowerFolder_RemembersItsParentAndRestarts()
        {
            string top = Dir("t6rml"), sub = Dir("t6rml/p/q", "x.txt");
            Seed(top, top);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Click(f, "treeView2", sub);
                // Clicking the lower tree must store sub's parent, t6rml/p, in sParentNode2 before
                // the removal restarts the form.
                Assert.Equal(Path.GetDirectoryName(sub), TB.Get<string>(f, "sParentNode2").Replace('\\', '/'));
                Menu(f, "removeCurrentFolderIncludingAllSubFoldersToolStripMenuItem1");
                Assert.True(f.IsDisposed);
            });
            Assert.False(Directory.Exists(sub));
        }

        [Fact]
        public void FolderSize_WithAndWithoutSubfolders()
        {
            // Every file holds one byte. The plain size counts only a.txt and b.txt, giving 2
            // bytes and 2 files; the recursive size adds s/c.txt, giving 3 bytes, 3 files and 1
            // folder.
            string dir = Dir("t6size", "a.txt", "b.txt", "s/c.txt");
            Seed(dir, dir);
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Menu(f, "getFolderSizeToolStripMenuItem");
                Menu(f, "getFolderSizeIncludingAllSubFoldersToolStripMenuItem");
                // Each expected modal joins its title and text with | and ends every line with \r;
                // exactly these two must appear, in this order.
                Assert.Equal(new[] { "FOLDER SIZE|Files size = 2 bytes\rNumber of files = 2\r",
                    "RECURSIVE FOLDER SIZE|Files size = 3 bytes\rNumber of files = 3\rNumber of folders = 1\r" }, TB.Modals);
                f.Close();
            });
        }
    }
}
