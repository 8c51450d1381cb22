using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace TurboBrowser
{
	/// <summary>
	/// Fills a folder tree on demand. Every folder node's Tag is its path and it starts with one
	/// child whose Text is "", which BeforeExpand replaces with the real listing. Names are sorted
	/// ordinally, so Nodes1.txt/Nodes2.txt indexes name the same nodes on every run.
	/// </summary>
	public class FileExplorer
	{
		public void CreateTree(TreeView tv)
		{
			string[] asRoots = Environment.GetLogicalDrives();
			// The code joins Parent.FullPath + "\" + Text, and a root "/" would give "//x", a UNC
			// path to Mono, so where "/" is a drive its top-level folders take its place.
			if (Array.IndexOf(asRoots, "/") >= 0)
				asRoots = asRoots.Where(s => s != "/").Concat(Directory.GetDirectories("/")).ToArray();
			Array.Sort(asRoots, StringComparer.Ordinal);
			foreach (string sRoot in asRoots)
				AddFolder(tv.Nodes, sRoot, sRoot);
		}

		public void EnumerateDirectory(TreeNode node)
		{
			node.Nodes.Clear();
			string sFolder = node.Tag.ToString();
			try
			{
				string[] asDirs = Directory.GetDirectories(sFolder);
				Array.Sort(asDirs, StringComparer.Ordinal);
				foreach (string sDir in asDirs)
					AddFolder(node.Nodes, Path.GetFileName(sDir), sDir);
				if (frmMain.bShowFilesInTreeView)
				{
					string[] asFiles = Directory.GetFiles(sFolder);
					Array.Sort(asFiles, StringComparer.Ordinal);
					foreach (string sFile in asFiles)
						node.Nodes.Add(new TreeNode(Path.GetFileName(sFile)) { Tag = "File" });
				}
			}
			catch (Exception)
			{
				// A folder that cannot be read stays empty.
			}
		}

		private void AddFolder(TreeNodeCollection nodes, string sText, string sPath)
		{
			TreeNode node = nodes.Add(sText);
			node.Tag = sPath;
			node.Nodes.Add(new TreeNode("") { Tag = "" });
		}
	}
}
