/*
 * Restores the second tree's saved expansion path and fills the upper file grid, both as parts of
 * the main form that share its fields. ExpandNode2 reads one child index per line from
 * sNodes2FileName and walks treeView2 down those indexes, expanding and selecting each level. It
 * builds sLowerPaneFolder from the node texts and stores the indexes in arNodes2, and a read or
 * lookup failure deletes the file and relaunches the program. PopulateGridView1 queues its work on
 * the form's message loop, then collects, sorts and details the files of sUpperPaneFolder before
 * setting the virtual grid's row count, with bRecursiveCall, bCancel and bQuit steering reentry,
 * aborts and shutdown. The two GetDesktop helpers turn a folder that starts with "Desktop" into a
 * full profile path and copy the result to a status label.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CD_Library;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using System.Diagnostics;
using System.Management;
using System.Security.Principal;
using Application = System.Windows.Forms.Application;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        private void ExpandNode2()
        {
            // With no saved file, treeView2, sLowerPaneFolder and arNodes2 are all left as they
            // were.
            if (!File.Exists(sNodes2FileName))
            {
                return;
            }
            // Twenty slots, all starting at -1 for "no level". Slots past the last line read stay
            // -1, and the first of them ends the walk below. A twenty-first line overflows the
            // array and lands in the catch.
            int[] arLocNodes2 = { -1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1 };

            try
            {
                using (TextReader tr = new StreamReader(sNodes2FileName))
                {
                    string theNode;
                    int i = 0;
                    // Convert.ToInt32 throws on a blank or non-numeric line, which also goes to
                    // the catch. A line of "-1" in the middle of the file stops the walk there,
                    // just as an unread slot does.
                    while ((theNode = tr.ReadLine()) != null)
                    {
                        arLocNodes2[i] = Convert.ToInt32(theNode);
                        i++;
                    }
                }

                // Root level. Its text is the start of the path and is given a trailing backslash,
                // so a root "C:" becomes "C:\", while one that is already "C:\" stays as it is.
                if (arLocNodes2[0] != -1)   
                {
                    treeView2.Nodes[arLocNodes2[0]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]];
                    
                    sLowerPaneFolder = treeView2.SelectedNode.Text;
                    if (!sLowerPaneFolder.EndsWith("\\"))
                    {
                        sLowerPaneFolder += "\\";
                    }
                }
                else
                {
                    // Storing before each early return keeps arNodes2 equal to the indexes read,
                    // however deep the walk went.
                    arNodes2 = arLocNodes2;
                    return;
                }

                // Level 1 is appended straight after the root text with no separator, since the
                // root part already ends in a backslash: "C:\" plus "Data" gives "C:\Data".
                if (arLocNodes2[1] != -1)   //treeView2.Nodes[0].Nodes[1]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]];

                    sLowerPaneFolder = sLowerPaneFolder + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                // From level 2 on, each text is joined with a backslash: "C:\Data" plus "Logs"
                // gives "C:\Data\Logs". Every deeper block repeats this pattern with one more
                // index in the chain.
                if (arLocNodes2[2] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2]
                {
                    // The node chain is rebuilt from the root at each level rather than carried
                    // over from the level before. An index past the end of any Nodes collection
                    // throws and ends in the catch.
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[3] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[4] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[5] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[6] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[7] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[8] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[9] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[10] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[11] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10].Nodes[11]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[12] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10].Nodes[11].Nodes[12]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[13] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10].Nodes[11].Nodes[12].Nodes[13]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[14] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10].Nodes[11].Nodes[12].Nodes[13].Nodes[14]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[15] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10].Nodes[11].Nodes[12].Nodes[13].Nodes[14].Nodes[15]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Nodes[arLocNodes2[15]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Nodes[arLocNodes2[15]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[16] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10].Nodes[11].Nodes[12].Nodes[13].Nodes[14].Nodes[15].Nodes[16]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Nodes[arLocNodes2[15]].Nodes[arLocNodes2[16]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Nodes[arLocNodes2[15]].Nodes[arLocNodes2[16]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                if (arLocNodes2[17] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10].Nodes[11].Nodes[12].Nodes[13].Nodes[14].Nodes[15].Nodes[16].Nodes[17]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Nodes[arLocNodes2[15]].Nodes[arLocNodes2[16]].Nodes[arLocNodes2[17]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Nodes[arLocNodes2[15]].Nodes[arLocNodes2[16]].Nodes[arLocNodes2[17]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

                // Level 18 is the last level walked here; after it, control leaves the try and
                // reaches the final store.
                if (arLocNodes2[18] != -1)   //treeView2.Nodes[0].Nodes[1].Nodes[2].Nodes[3].nodes[4].Nodes[5].Nodes[6].Nodes[7].Nodes[8].Nodes[9].Nodes[10].Nodes[11].Nodes[12].Nodes[13].Nodes[14].Nodes[15].Nodes[16].Nodes[17].Nodes[18]
                {
                    treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Nodes[arLocNodes2[15]].Nodes[arLocNodes2[16]].Nodes[arLocNodes2[17]].Nodes[arLocNodes2[18]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arLocNodes2[0]].Nodes[arLocNodes2[1]].Nodes[arLocNodes2[2]].Nodes[arLocNodes2[3]].Nodes[arLocNodes2[4]].Nodes[arLocNodes2[5]].Nodes[arLocNodes2[6]].Nodes[arLocNodes2[7]].Nodes[arLocNodes2[8]].Nodes[arLocNodes2[9]].Nodes[arLocNodes2[10]].Nodes[arLocNodes2[11]].Nodes[arLocNodes2[12]].Nodes[arLocNodes2[13]].Nodes[arLocNodes2[14]].Nodes[arLocNodes2[15]].Nodes[arLocNodes2[16]].Nodes[arLocNodes2[17]].Nodes[arLocNodes2[18]];

                    sLowerPaneFolder = sLowerPaneFolder + "\\" + treeView2.SelectedNode.Text; ;
                }
                else
                {
                    arNodes2 = arLocNodes2;
                    return;
                }

            }
            catch
            {
                // Any failure gets here: a line that is not an integer, too many lines, or an
                // index that no longer exists at some depth of treeView2. The saved list is
                // deleted first so the new instance does not fail on the same file. This one exits
                // as ExpandNode1's catch does, and arNodes2 keeps its previous value on this path.
                File.Delete(sNodes2FileName);
                // A new instance of the same executable is started before this one exits. bQuit is
                // set after Application.Exit so that work already queued can see it and stop.
                var proc = new Process
                {
                    StartInfo = { FileName = Application.ExecutablePath },
                    EnableRaisingEvents = true
                };
                proc.Start();
                Application.Exit();
                bQuit = true;
                return;
           }
        
            // Reached only when all nineteen walked levels were set; this store matches the ones
            // made before each early return.
            arNodes2 = arLocNodes2;

        }

        /// <summary>
        /// Inside the queued delegate the work runs in a fixed order: file names are gathered, then
        /// sorted by nSortType1 and the Ascending menu check, then turned into Files1 entries, and
        /// finally dataGridView1.RowCount is set. Every exit path inside the delegate resets
        /// bRecursiveCall and the cursor, except the error path that closes the program.
        /// bRecursiveCall is read here but set only inside the delegate.
        /// </summary>
        private void PopulateGridView1()
        {
            if (bRecursiveCall)
            {
                return;
            }

            // BeginInvoke posts the delegate to the form's UI thread and returns at once, so the
            // caller never waits for the listing.
            this.BeginInvoke(new MethodInvoker(() =>
            {
                // A fill queued before a restart does not run in the instance that is ending.
                if (bQuit) return;
                // Read from the config table on each fill, so a changed "Upper Folder Sort Method"
                // takes effect on the next call. The value 1 gathers files through
                // ProcessDirectory1, while 0, 2 and 3 are sorted further down.
                nSortType1 = Convert.ToInt32(hshCFGItems["Upper Folder Sort Method"]);

                bRecursiveCall = true;
                // nNumFiles1 starts at zero so that the resize below keeps only the entries
                // counted during this fill.
                nNumFiles1 = 0;
                try
                {
                    // Resolves a Desktop-relative folder before it is listed and copies the folder
                    // to toolStripStatusLabel1.
                    GetDesktopUpperFolder();

                    if (nSortType1 == 1)
                    {
                        // 1 for ascending and 2 for descending. It is set before ProcessDirectory1
                        // runs, so the field already holds this value during that call.
                        nSortOrder = ascendingToolStripMenuItem1.Checked ? 1 : 2;

                        ProcessDirectory1(new DirectoryInfo(@sUpperPaneFolder), hshCFGItems["File Spec 1"].ToString());
                        // Array.Resize trims or grows fileEntries1 to exactly nNumFiles1 slots.
                        // With a count of 0 the array becomes empty and the grid gets no rows.
                        Array.Resize(ref fileEntries1, nNumFiles1);
                    }
                    else
                    {
                        // The other sort types take the plain top-level listing that matches "File
                        // Spec 1" and sort it afterwards.
                        fileEntries1 = Directory.GetFiles(@sUpperPaneFolder, hshCFGItems["File Spec 1"].ToString());
                    }
                }
                catch (Exception e)
                {
                    // A "device is not ready" error is passed over and the fill carries on. Any
                    // other error is shown to the user and closes the program.
                    if (!e.Message.ToLower().StartsWith("the device is not ready"))
                    {
                        // A three-character folder is a drive root such as "Z:\". When its share
                        // cannot be found, the user is warned and that mapping is removed before
                        // the exit below.
                        if (sUpperPaneFolder.Length == 3 &&
                            e.Message.StartsWith("The network name cannot be found"))
                        {
                            MessageBox.Show(e.Message + "\r\r" + sUpperPaneFolder +
                                            " will be disconnected.", "WARNING!", MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
                            DisconnectMappedDrive(sUpperPaneFolder);
                        }
                        else
                        {
                            MessageBox.Show(e.Message, "ERROR!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        }

                        // Takes the first two characters of the status label, such as "Z:" from
                        // "Z:\Docs", as the drive to disconnect.
                        if (e.Message.StartsWith("The network path was not found."))
                        {
                            DisconnectMappedDrive(toolStripStatusLabel1.Text.Substring(0, 2));
                        }
                        // bQuit is set before Exit so that any fill still queued returns at its
                        // first check.
                        bQuit = true;
                        Application.Exit();
                        return;
                    }
                }

                // Rows are cleared before the cancel check, so a cancel left over from an earlier
                // fill leaves an empty grid and also clears the flag.
                Cursor = Cursors.WaitCursor;

                dataGridView1.Rows.Clear();

                if (bCancel)
                {
                    bCancel = bRecursiveCall = false;
                    Cursor = Cursors.Default;
                    return;
                }

                // Timing starts after the listing, so the seconds reported later cover sorting and
                // building Files1, not the directory read.
                var time = new Stopwatch();
                time.Reset();
                time.Start();

                // No folder is selected, so there is nothing to load.
                if (string.IsNullOrEmpty(toolStripStatusLabel1.Text))
                {
                    Cursor = Cursors.Default;
                    bRecursiveCall = false;
                    return;
                }
                // The label, which GetDesktopUpperFolder set above, becomes the folder again. The
                // second call below finds no "Desktop" prefix left and only rewrites the label.
                sUpperPaneFolder = toolStripStatusLabel1.Text;

                GetDesktopUpperFolder();

                // A folder that does not exist skips all of this work; the grid stays empty and
                // the status bar below reports "no file".
                if (Directory.Exists(sUpperPaneFolder))
                {
                    toolStripProgressBar2.Visible = true;
                    toolStripStatusLabel.Text = "BUSY: Getting directory info for " + sUpperPaneFolder + "...";
                    // DoEvents repaints the status text and lets a click on the progress bar set
                    // bCancel while this work runs on the UI thread.
                    Application.DoEvents();

                    // Type 1 has no case here, so its list keeps the order ProcessDirectory1 left.
                    // Any value outside 0, 2 and 3 also leaves the order unchanged.
                    switch (nSortType1)
                    {
                        case 0:
                            if (ascendingToolStripMenuItem1.Checked)
                            {
                                // FileComparer sorts the full paths in fileEntries1. The
                                // a-prefixed modes are used when Ascending is checked and the
                                // d-prefixed ones otherwise, by name, last write time or type.
                                IComparer f = new FileComparer(FileComparer.CompareBy.aName);
                                Array.Sort(fileEntries1, f);
                            }
                            else
                            {
                                IComparer f = new FileComparer(FileComparer.CompareBy.dName);
                                Array.Sort(fileEntries1, f);
                            }
                            break;

                        case 2:
                            if (ascendingToolStripMenuItem1.Checked)
                            {
                                IComparer f = new FileComparer(FileComparer.CompareBy.aLastWriteTime);
                                Array.Sort(fileEntries1, f);
                            }
                            else
                            {
                                IComparer f = new FileComparer(FileComparer.CompareBy.dLastWriteTime);
                                Array.Sort(fileEntries1, f);
                            }
                            break;

                        case 3:
                            if (ascendingToolStripMenuItem1.Checked)
                            {
                                IComparer f = new FileComparer(FileComparer.CompareBy.aType);
                                Array.Sort(fileEntries1, f);
                            }
                            else
                            {
                                IComparer f = new FileComparer(FileComparer.CompareBy.dType);
                                Array.Sort(fileEntries1, f);
                            }
                            break;
                    }

                    // One-time grid setup. Handlers are attached only once, so later fills do not
                    // make dataGridView1_CellValueNeeded fire several times per cell.
                    if (bCreateG1COnce)
                    {
                        // In virtual mode the grid stores no cell values and instead asks
                        // CellValueNeeded for each cell it shows. That is why only RowCount is set
                        // at the end.
                        dataGridView1.VirtualMode = true;
                        dataGridView1.AllowUserToAddRows = false;
                        dataGridView1.AllowUserToResizeColumns = true;
                        dataGridView1.RowHeadersVisible = false;

                        dataGridView1.CellValueNeeded +=
                            dataGridView1_CellValueNeeded;
                        dataGridView1.CellClick += dataGridView1_CellClicked;

                        dataGridView1.ColumnHeaderMouseClick +=
                             dataGridView1_ColumnHeaderMouseClick;

                        // Column 0 is the unnamed image column for the icon, so the text columns
                        // sit at indexes 1 to 4. Config widths 1 to 5 therefore map to grid
                        // columns 0 to 4.
                        var biCol1 = new DataGridViewImageColumn();
                        dataGridView1.Columns.Add(biCol1);

                        var cDGVTextBoxColumn0 = new DataGridViewTextBoxColumn
                                                     {HeaderText = "File Name", Name = "File Name"};

                        var cDGVTextBoxColumn1 = new DataGridViewTextBoxColumn
                                                     {HeaderText = "Size", Name = "Size"};

                        var cDGVTextBoxColumn2 = new DataGridViewTextBoxColumn
                                                     {HeaderText = "Last Modified", Name = "Last Modified"};

                        var cDGVTextBoxColumn3 = new DataGridViewTextBoxColumn
                                                     {HeaderText = "Type", Name = "Type"};

                        dataGridView1.Columns.Add(cDGVTextBoxColumn0);
                        dataGridView1.Columns.Add(cDGVTextBoxColumn1);
                        dataGridView1.Columns.Add(cDGVTextBoxColumn2);
                        dataGridView1.Columns.Add(cDGVTextBoxColumn3);

                        // Convert.ToInt16 accepts only numeric values from -32768 to 32767; a
                        // width outside that range or one that is not numeric throws here.
                        dataGridView1.Columns[0].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 1 width"]);
                        dataGridView1.Columns[1].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 2 width"]);
                        dataGridView1.Columns[2].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 3 width"]);
                        dataGridView1.Columns[3].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 4 width"]);
                        dataGridView1.Columns[4].Width = Convert.ToInt16(hshCFGItems["Upper Pane Column 5 width"]);
                        bCreateG1COnce = false;
                    }
                    // Taken from fileEntries1 before Files1 is built. It later becomes RowCount,
                    // so the number of rows follows the listing count, not Files1.Count.
                    int NumFilesInFolder = fileEntries1.Length;
                    Show();

                    // "#,###" groups thousands, so 12345 shows as "12,345", and for zero this
                    // format prints nothing, which gives "[ items]".
                    toolStripStatusLabel.Text = "BUSY: Building file list for " + sUpperPaneFolder + " [" +
                                                NumFilesInFolder.ToString("#,###") +
                                                " items] (Click progress bar to abort)";
                    Application.DoEvents();
                    toolStripProgressBar2.Visible = true;
                    // Maximum is the listing length; NumFiles counts the entries added and drives
                    // Value.
                    toolStripProgressBar2.Maximum = fileEntries1.Length;
                    NumFiles = 0;
                    // Files1 is rebuilt from empty on every fill.
                    Files1.Clear();

                    // Above lNumFilesToShow entries only names are stored, with icon, size, date
                    // and type left null, so no FileInfo or shell call is made per file. For
                    // example, with a limit of 5000, a folder of 5001 files takes this path.
                    if (fileEntries1.Length > lNumFilesToShow)
                    {
                        foreach (string fileName in fileEntries1)
                        {
                            // Here fileName is the full path from the listing, while the detailed
                            // path below stores fi.Name, the name alone.
                            Files1.Add(new Files(null, fileName, null, null, null));
                            // Value is set before NumFiles is incremented, so it runs from 0 to
                            // Length-1 and never passes Maximum.
                            toolStripProgressBar2.Value = NumFiles;
                            Application.DoEvents();

                            // A cancel leaves Files1 partly filled, and the grid stays empty
                            // because its rows were cleared above.
                            if (bCancel)
                            {
                                bCancel = bRecursiveCall = false;
                                toolStripStatusLabel.Text = "Operation canceled!";
                                toolStripProgressBar2.Visible = false;
                                Cursor = Cursors.Default;
                                return;
                            }
                            NumFiles++;
                        }
                    }
                    else
                    {
                        // Makes sure "*.*" is among the filter choices; the per-extension entries
                        // are added to the same list below.
                        if (!cboFileSpec1.Items.Contains("*.*"))
                        {
                            cboFileSpec1.Items.Add("*.*");
                        }

                        string strType = null;

                        foreach (string fileName in fileEntries1)
                        {
                            // Entries that vanished after the listing are skipped and not counted.
                            if (File.Exists(fileName))
                            {
                                var fi = new FileInfo(fileName);

                                // The type text is the extension followed by a description in
                                // braces: ".txt" with the table entry "Text Document" gives ".txt
                                // {Text Document}". The lookup uses the extension in its own case.
                                strType = hshFileType[fi.Extension] == null
                                              ? null
                                              : fi.Extension + " {" + hshFileType[fi.Extension] + "}";
                                if (strType == null)
                                {
                                    // With no table entry, an extension ending in exe in any case
                                    // gets "{Application}", so ".EXE" gives ".EXE {Application}".
                                    // A ".dat" file gives ".dat {File}", and a file with no
                                    // extension gives " {File}".
                                    strType = fi.Extension.ToLower().EndsWith("exe")
                                                  ? fi.Extension + " {Application}"
                                                  : fi.Extension + " {File}";
                                }

                                // The shell is asked for the small icon. A file whose icon handle comes
                                // back zero is skipped: it is not added to Files1 and NumFiles is
                                // not incremented.
                                var hImgSmall = SHGetFileInfo(fileName,
                                                              0,
                                                              ref shinfo, (uint)Marshal.SizeOf(shinfo),
                                                              SHGFI_ICON |
                                                              SHGFI_SMALLICON);


                                if (shinfo.hIcon != IntPtr.Zero)
                                {
                                    // The icon gets its own copy, so the shell's handle is destroyed.
                                    System.Drawing.Icon myIcon = (System.Drawing.Icon)System.Drawing.Icon.FromHandle(shinfo.hIcon).Clone();
                                    DestroyIcon(shinfo.hIcon);

                                    // With the byte option the size is the raw count, so 1536
                                    // shows as "1536"; otherwise sGetFileSize formats it. Both
                                    // branches use sGetLastWriteTime for the date.
                                    if (bShowFileSizeInBytes)
                                    {
                                        Files1.Add(new Files(myIcon, fi.Name, fi.Length.ToString(),
                                                             sGetLastWriteTime(fileName), strType));
                                    }
                                    else if (File.Exists(fileName))
                                    {
                                        Files1.Add(new Files(myIcon, fi.Name, sGetFileSize(fi.Length),
                                                             sGetLastWriteTime(fileName), strType));
                                    }
                                    else
                                    {
                                        // A file that is gone since the check at the top of the
                                        // loop refreshes the whole browser and ends this fill,
                                        // with Files1 incomplete.
                                        RefreshBrowser();
                                        Cursor = Cursors.Default;
                                        bRecursiveCall = false;
                                        return;
                                    }

                                    // Each new extension adds a lowercase filter such as "*.txt";
                                    // files without an extension add none.
                                    if (!cboFileSpec1.Items.Contains("*" + fi.Extension.ToLower()) && fi.Extension != "")
                                    {
                                        cboFileSpec1.Items.Add("*" + fi.Extension.ToLower());
                                    }


                                    // Value only moves while it is below Maximum. NumFiles here is
                                    // at most Length-1, because it counts only the files kept
                                    // before this one.
                                    if (toolStripProgressBar2.Value < toolStripProgressBar2.Maximum)
                                    {
                                        toolStripProgressBar2.Value = NumFiles;
                                    }
                                    Application.DoEvents();
                                    if (bCancel)
                                    {
                                        bCancel = bRecursiveCall = false;
                                        toolStripProgressBar2.Visible = false;
                                        Cursor = Cursors.Default;
                                        return;
                                    }
                                    // Incremented only for files that were kept, so a skipped file
                                    // leaves no gap in Files1.
                                    NumFiles++;
                                }
                            }
                        }
                    }

                    try
                    {
                        // Setting RowCount makes the virtual grid ask for values for the rows it
                        // shows. If that throws, Restart is called and the method goes on.
                        dataGridView1.RowCount = NumFilesInFolder;
                    }
                    catch (Exception)
                    {
                        Restart();
                    }

                    toolStripProgressBar2.Visible = false;
                    time.Stop();

                    // Elapsed time is shown in seconds. Example: 1534 ms gives "1.534". The
                    // "#,##0" format shows a count of 0 as "0".
                    toolStripStatusLabel.Text = NumFilesInFolder.ToString("#,##0") + " file(s) loaded in upper grid in " +
                                                0.001 * time.ElapsedMilliseconds + " second(s)";
                }
                // Sorted is set after all the additions, so the filter list, "*.*" included,
                // appears in alphabetical order.
                cboFileSpec1.Sorted = true;
                // Shows the row count and the seconds; for example, 1,234 rows after 1534 ms gives
                // "1,234 files [1.534]". An empty grid shows "no file".
                toolStripStatusLabel3.Text = dataGridView1.Rows.Count < 1
                                                 ? "no file"
                                                 : (dataGridView1.Rows.Count.ToString("#,### files [") +
                                                    0.001 * time.ElapsedMilliseconds + "]");
                Cursor = Cursors.Default;
                bRecursiveCall = false;
                try
                {
                    // The upper folder watcher is switched on once the grid is filled. If that
                    // throws, the catch only repeats the flag reset and the watcher stays off.
                    fwatcher1.EnableRaisingEvents = true;
                }
                catch
                {
                    bRecursiveCall = false;
                }
            }));
        }

        private void GetDesktopUpperFolder()
        {
            if (sUpperPaneFolder.StartsWith("Desktop"))
            {
                string userName = WindowsIdentity.GetCurrent().Name;
                int pos = userName.IndexOf("\\");

                // pos > 0 drops the domain or machine part of the name. A name with no backslash,
                // or one that starts with it, is used whole.
                if (pos > 0)
                {
                    userName = userName.Substring(pos + 1);
                }
                sUpperPaneFolder = @"C:\Documents and Settings\" + userName + "\\" + sUpperPaneFolder;
            }
            toolStripStatusLabel1.Text = sUpperPaneFolder;
        }

        /// <summary>
        /// Same rewrite for sLowerPaneFolder, with the result written to toolStripStatusLabel2.
        /// Running it twice gives the same result, since a rewritten path no longer starts with
        /// "Desktop".
        /// </summary>
        private void GetDesktopLowerFolder()
        {
            if (sLowerPaneFolder.StartsWith("Desktop"))
            {
                string userName = WindowsIdentity.GetCurrent().Name;
                int pos = userName.IndexOf("\\");

                if (pos > 0)
                {
                    userName = userName.Substring(pos + 1);
                }
                sLowerPaneFolder = @"C:\Documents and Settings\" + userName + "\\" + sLowerPaneFolder;
            }
            toolStripStatusLabel2.Text = sLowerPaneFolder;
        }
    }
}
