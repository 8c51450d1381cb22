using System;
using System.Collections;
using Microsoft.Win32;

namespace TurboBrowser
{
	/// <summary>
	/// Reads the registered file classes (HKEY_CLASSES_ROOT): hshFType maps an extension such as
	/// ".txt" to its description, and the returned table maps it to its DefaultIcon entry.
	/// </summary>
	public class RegisteredFileType
	{
		public Hashtable hshFType = new Hashtable();

		public Hashtable GetFileTypeAndIcon()
		{
			Hashtable hshIcons = new Hashtable();
			foreach (string sExt in Registry.ClassesRoot.GetSubKeyNames())
			{
				if (!sExt.StartsWith("."))
					continue;
				string sClass;
				using (RegistryKey rkExt = Registry.ClassesRoot.OpenSubKey(sExt))
					sClass = Convert.ToString(rkExt.GetValue(""));
				using (RegistryKey rkClass = sClass == "" ? null : Registry.ClassesRoot.OpenSubKey(sClass))
				{
					if (rkClass == null)
						continue;
					hshFType[sExt] = rkClass.GetValue("");
					using (RegistryKey rkIcon = rkClass.OpenSubKey("DefaultIcon"))
						if (rkIcon != null)
							hshIcons[sExt] = rkIcon.GetValue("");
				}
			}
			return hshIcons;
		}
	}
}
