using System;
using System.Collections;
using System.IO;

namespace CD_Library
{
	public class frmCDLIBMain
	{
		/// <summary>
		/// "read" fills hsh from the file, "write" replaces the file with hsh. One "key=value" line
		/// an entry; keys hold spaces, values hold ':', '\' and ',', so a line splits at its first '='.
		/// </summary>
		public static void CFGFile_IO(string sFileName, Hashtable hsh, string sMode)
		{
			if (sMode == "read")
			{
				foreach (string sLine in File.ReadAllLines(sFileName))
				{
					int nPos = sLine.IndexOf('=');
					if (nPos > 0)
						hsh[sLine.Substring(0, nPos)] = sLine.Substring(nPos + 1);
				}
			}
			else if (sMode == "write")
			{
				using (StreamWriter sw = new StreamWriter(sFileName, false))
				{
					foreach (DictionaryEntry de in hsh)
						sw.WriteLine(de.Key + "=" + de.Value);
				}
			}
		}
	}
}
