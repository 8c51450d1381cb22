/*
 * Builds the folder tree for the browser's upper pane and, when the two-pane menu item is checked,
 * a copy of it for the lower pane, then selects a saved folder in each pane and fills that pane's
 * grid. SetUpTree drives the sequence: it rebuilds treeView1, replays a saved path of node indices
 * through ExpandNode1, and falls back to the user profile folder when the pane folder does not
 * exist on disk. In two-pane mode it then clones the tree and repeats the same steps for the lower
 * pane. ExpandNode1 reads the index path one line per depth, expands and selects each node along
 * it, and builds sUpperPaneFolder from the node texts. The methods share arNodes1,
 * sUpperPaneFolder and bQuit with the rest of the form, and bQuit set to true means the program
 * has relaunched itself and setup must stop at once.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Management;
using CD_Library;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        #region private methods

        /// <summary>
        /// Order matters here: the tree must exist before ExpandNode1 can index into it, and the
        /// folder check runs only after ExpandNode1 and GetDesktopUpperFolder. The grid is filled
        /// from the checked folder only after that. The lower pane is handled only after the upper
        /// pane is complete.
        /// </summary>
        private void SetUpTree()
        {
            SetActivePaneColor();    // Method entirely because of this line of code.

            // Clearing first means the tree holds only what CreateTree adds on this call, so the
            // saved indices are resolved against this fresh node order.
            treeView1.Nodes.Clear();
            fe.CreateTree(treeView1);
            // The saved indices are positions among sibling nodes, so they pick the same folders
            // only if CreateTree produces the nodes in the same order as when the file was
            // written.
            ExpandNode1();
            // ExpandNode1 sets bQuit after it has started a new copy of the program and asked this
            // one to exit; returning here stops any further work on a form that is shutting down.
            if (bQuit) return;

            GetDesktopUpperFolder();
            // Exception code
            if (!Directory.Exists(sUpperPaneFolder))
            {
                // The saved folder is gone, so the pane falls back to the home folder and the
                // config file is rewritten with that path.
                sUpperPaneFolder = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                hshCFGItems["Upper Pane Folder"] = sUpperPaneFolder;
                frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
                // Removing the index file means the next ExpandNode1 call finds no file and
                // returns without selecting anything, instead of replaying the index path again.
                File.Delete(sNodes1FileName);
            }
            // End of insertection.
            toolStripStatusLabel1.Text = sUpperPaneFolder;
            // The grid is filled only after the folder has been checked and, if needed, replaced
            // by the profile folder, so it never lists a missing directory.
            PopulateGridView1();

            // The checked state of this menu item is the only switch between two-pane and
            // single-pane layout in this method; it also drives the visibility settings at the
            // end.
            if (onToolStripMenuItem.Checked)
            {    // Two pane browser
                // The lower tree is copied from the already built upper tree rather than built
                // again with CreateTree.
                CloneTreeView(treeView1, treeView2);
                ExpandNode2();
                // Checked again in the same way as after ExpandNode1, so a relaunch started during
                // the lower pane's setup also stops this method.
                if (bQuit) return;

                GetDesktopLowerFolder();
                // Exception code
                if (!Directory.Exists(sLowerPaneFolder))
                {
                    // Same fallback as the upper pane, but it writes the "Lower Pane Folder"
                    // config entry and deletes the second pane's index file.
                    sLowerPaneFolder = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
                    hshCFGItems["Lower Pane Folder"] = sLowerPaneFolder;
                    frmCDLIBMain.CFGFile_IO(sCFGFileName, hshCFGItems, "write");
                    File.Delete(sNodes2FileName);
                }
                // End of exception code insertion
                toolStripStatusLabel2.Text = sLowerPaneFolder;
                PopulateGridView2();
                try
                {
                    // For example, a container 600 pixels high puts the splitter at 300. Setting
                    // SplitterDistance throws when the value conflicts with the panels' minimum
                    // sizes, such as on a very small container; the empty catch then leaves the
                    // previous distance in place.
                    splitContainer1.SplitterDistance = splitContainer1.Height / 2;
                }
                catch  // Exception error
                {
                    //  Do absolutely nothing
                }
            }
            else
            {    // Single pane browser
                // Putting the splitter at the full height gives the whole container to the first
                // panel, which leaves no room for the lower pane in single-pane mode.
                splitContainer1.SplitterDistance = splitContainer1.Height;
            }
            // Must set lower pane visible property here'
            splitContainer3.Visible = onToolStripMenuItem.Checked;
            // The status strip and file-spec box for the lower pane follow splitContainer3's
            // visibility, so all three appear and disappear together with the menu setting.
            statusStrip2.Visible = splitContainer3.Visible;
            cboFileSpec2.Visible = splitContainer3.Visible;
        }

        /// <summary>
        /// Copies every top-level node of the source tree into the destination tree. TreeNode.Clone
        /// copies a node together with its child nodes, and the copies are new objects, which is
        /// needed because a TreeNode can belong to only one TreeView at a time. Later changes to
        /// one tree's nodes do not alter the other tree's nodes.
        /// </summary>
        private void CloneTreeView(TreeView tvSource, TreeView tvDestination)
        {
            // Without the clear, a second call would add a second set of top-level nodes after the
            // first.
            tvDestination.Nodes.Clear();    // Precaution only

            foreach (TreeNode node in tvSource.Nodes)
            {
                // Clone returns object, so the result is cast back to TreeNode before it is added.
                var cloned_node = node.Clone() as TreeNode;
                tvDestination.Nodes.Add(cloned_node);
            }
        }

        private void ExpandNode1()
        {
            // Twenty slots, each starting at -1, which marks "no deeper level". Slots the file
            // does not fill stay -1, so the walk stops after the last line read.
            int[] arNodesX = {-1, -1, -1, -1, -1, -1, -1, -1, -1, -1,-1, -1, -1, -1, -1, -1, -1, -1, -1, -1};
            // With no file, neither arNodes1 nor sUpperPaneFolder is changed here.
            if (!File.Exists(sNodes1FileName)) return;
            try
            {
                using (TextReader tr = new StreamReader(sNodes1FileName))
                {
                    string sNode = null;
                    int k = 0;
                    // A file with more than 20 lines writes past the array and throws, which leads
                    // to the catch below.
                    while ((sNode = tr.ReadLine()) != null)
                    {
                        // A line that is not an integer, including an empty line, makes
                        // Convert.ToInt32 throw a FormatException, which also ends in the catch.
                        arNodesX[k] = Convert.ToInt32(sNode);
                        k++;
                    }
                }
                // Depth 0 indexes the top-level nodes. An index at or beyond the number of nodes
                // makes the Nodes indexer throw and ends in the catch.
                if (arNodesX[0] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]];
                    sUpperPaneFolder = treeView1.SelectedNode.Text;
                    // Ensuring a trailing backslash on the top-level text lets the depth-1 text be
                    // appended directly on the next step.
                    if (!sUpperPaneFolder.EndsWith(@"\")) sUpperPaneFolder += @"\";
                }
                else
                {
                    // Even an all -1 array is stored, so arNodes1 always reflects the file that
                    // was just read when this point is reached.
                    arNodes1 = arNodesX;
                    return;
                }
            
                if (arNodesX[1] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]];
                    // No separator is added at depth 1 because the depth-0 text already ends with
                    // a backslash.
                    sUpperPaneFolder += treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[2] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]];
                    // From depth 2 on, each node text is joined with a backslash, as in "C:\Data"
                    // plus "Work" giving "C:\Data\Work".
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }
            
                // Depths 3 through 18 repeat the same step: walk the whole index chain from the
                // root again, one index longer, expand and select that node, and append its text.
                if (arNodesX[3] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[
                        arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }
            
                if (arNodesX[4] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[
                        arNodesX[3]].Nodes[arNodesX[4]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[
                        arNodesX[2]].Nodes[arNodesX[3]].Nodes[arNodesX[4]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[5] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].
                        Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]]
                        .Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[6] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[
                        arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[
                            arNodesX[2]].Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[7] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[
                        arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[
                        2]].Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[8] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes
                        [arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].
                        Nodes[arNodesX[7]].Nodes[arNodesX[8]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[
                            arNodesX[2]].Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].
                            Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[9] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[
                        arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].
                        Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[arNodesX[9]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].
                        Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].
                        Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[arNodesX[9]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[10] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[
                        arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].
                        Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[arNodesX[10]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].
                        Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].
                        Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[arNodesX[10]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[11] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Nodes[
                       arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[
                       arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]]
                        .Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[
                        arNodesX[8]].Nodes[arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[12] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]]
                        .Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]]
                        .Nodes[arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]]
                        .Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]]
                        .Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[13] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Nodes[
                        arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]]
                        .Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].
                        Nodes[arNodesX[13]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[
                        arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]]
                        .Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]]
                        .Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].
                        Nodes[arNodesX[12]].Nodes[arNodesX[13]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[14] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[
                        arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]]
                        .Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[
                            arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Nodes[arNodesX[13]].Nodes[
                                arNodesX[14]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[
                        arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]]
                        .Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]]
                            .Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[
                            arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Nodes[arNodesX[13]].Nodes[
                                arNodesX[14]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[15] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[
                            arNodesX[2]].Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[
                            arNodesX[7]].Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[
                            arNodesX[12]].Nodes[arNodesX[13]].Nodes[arNodesX[14]].Nodes[arNodesX[15]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[
                            arNodesX[2]].Nodes[arNodesX[3]].Nodes[arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[
                            arNodesX[7]].Nodes[arNodesX[8]].Nodes[arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[
                            arNodesX[12]].Nodes[arNodesX[13]].Nodes[arNodesX[14]].Nodes[arNodesX[15]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[16] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Nodes[
                        arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[
                        arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Nodes[arNodesX[13]].Nodes[
                        arNodesX[14]].Nodes[arNodesX[15]].Nodes[arNodesX[16]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[
                        arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Nodes[
                        arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[
                        arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Nodes[arNodesX[13]].Nodes[
                        arNodesX[14]].Nodes[arNodesX[15]].Nodes[arNodesX[16]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                if (arNodesX[17] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Nodes[
                            arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[
                            arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Nodes[arNodesX[13]].Nodes[
                            arNodesX[14]].Nodes[arNodesX[15]].Nodes[arNodesX[16]].Nodes[arNodesX[17]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[
                            arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Nodes[
                            arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[
                            arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Nodes[arNodesX[13]].Nodes[
                            arNodesX[14]].Nodes[arNodesX[15]].Nodes[arNodesX[16]].Nodes[arNodesX[17]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }

                // Depth 18 is the last level checked. Slot 19 is read from the file but is never
                // used as a level, so a path that is deeper still ends here with 19 levels
                // applied.
                if (arNodesX[18] != -1)
                {
                    treeView1.Nodes[arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Nodes[
                        arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[
                        arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Nodes[arNodesX[13]].Nodes[
                        arNodesX[14]].Nodes[arNodesX[15]].Nodes[arNodesX[16]].Nodes[arNodesX[17]].Nodes[arNodesX[18]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[
                        arNodesX[0]].Nodes[arNodesX[1]].Nodes[arNodesX[2]].Nodes[arNodesX[3]].Nodes[
                        arNodesX[4]].Nodes[arNodesX[5]].Nodes[arNodesX[6]].Nodes[arNodesX[7]].Nodes[arNodesX[8]].Nodes[
                        arNodesX[9]].Nodes[arNodesX[10]].Nodes[arNodesX[11]].Nodes[arNodesX[12]].Nodes[arNodesX[13]].Nodes[
                        arNodesX[14]].Nodes[arNodesX[15]].Nodes[arNodesX[16]].Nodes[arNodesX[17]].Nodes[arNodesX[18]];
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arNodesX;
                    return;
                }
            }
            catch (Exception)
            {
                // Do nothing except delete nodes file, restart and stop.
                File.Delete(sNodes1FileName);
                // Reached for any failure while reading the file or walking the tree. The index
                // file is deleted before the relaunch, so the new copy of the program starts
                // without it and does not hit the same failure again.
                new System.Diagnostics.Process
                {
                    StartInfo = {FileName = Application.ExecutablePath},
                    EnableRaisingEvents = true
                }.Start();
                // Application.Exit asks the message loop to close the forms, but this method keeps
                // running until it returns. bQuit is set so that SetUpTree stops after this call
                // instead of going on with setup.
                Application.Exit();
                bQuit = true;
                return;
            }
            // Reached only when all 19 levels held an index, so arNodes1 is stored here as well as
            // on each early return.
            arNodes1 = arNodesX;
        }
        #endregion private methods
    }
}
