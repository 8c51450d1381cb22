/*
 * Holds static settings shared by every frmMain instance, a size comparer driven by one of them,
 * and managed mirrors of Win32 structures and flags for window flashing, icon and shell file
 * information, shell file operations and emptying the Recycle Bin.
 */
namespace TurboBrowser
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    public partial class frmMain : Form
    {
        public static bool bQuit = false;
        public static bool bShowFilesInTreeView = false;
        private static int nNumLevels = 20;
        /// <summary>
        /// SizeComparer reads this on every comparison: 1 sorts by ascending size, and any other
        /// value, including this default 0, sorts descending.
        /// </summary>
        private static int nSortOrder = 0;
        public static bool bUseBuiltInImgView = false;

        private class SizeComparer : IComparer
        {
            public int Compare(object info1, object info2)
            {
                FileInfo fileInfo1 = info1 as FileInfo;
                FileInfo fileInfo2 = info2 as FileInfo;
                // Items that are not FileInfo, or are null, count as size -1, below any real file
                // including empty ones, so they sort first ascending and last descending.
                long size1 = (fileInfo1 == null) ? -1 : fileInfo1.Length;
                long size2 = (fileInfo2 == null) ? -1 : fileInfo2.Length;
                // With nSortOrder 1, sizes 10 and 20 return -1, so the 10-byte file comes first;
                // otherwise the same pair returns 1.
                if (nSortOrder == 1)
                {
                    if (size1 > size2)
                        return 1;
                    else if (size1 < size2)
                        return -1;
                }
                else
                {
                    if (size1 > size2)
                        return -1;
                    else if (size1 < size2)
                        return 1;
                }
                return 0;
            }
        }

        public struct FLASHWINFO
        {
            public uint cbSize;
            public System.IntPtr hwnd;
            public int dwFlags;
            public uint uCount;
            public int dwTimeout;
        }

        public struct IconInfo
        {
            public bool fIcon;
            public int xHotspot;
            public int yHotspot;
            public IntPtr hbmMask;
            public IntPtr hbmColor;
        }

        /// <summary>
        /// Each value is a distinct bit, so the flags can be OR-combined.
        /// </summary>
        private enum RecycleFlags : int
        {
            SHERB_NOCONFIRMATION = 0x00000001,
            SHERB_NOPROGRESSUI = 0x00000002,
            SHERB_NOSOUND = 0x00000004
        }


        public struct SHFILEINFO
        {
            public IntPtr hIcon;
            public int iIcon;
            public uint dwAttributes;
            /// <summary>
            /// These are fixed in-line buffers of 260 and 80 characters, and the sizes must match
            /// the native structure for szTypeName to line up.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;
        };

        /// <summary>
        /// Packing and field order set the byte layout passed to native code, so fields must not be
        /// reordered or retyped.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Auto)]
        public struct SHFILEOPSTRUCT
        {
            public IntPtr hwnd;
            [MarshalAs(UnmanagedType.U4)]
            public int wFunc;
            public string pFrom;
            public string pTo;
            public short fFlags;
            [MarshalAs(UnmanagedType.Bool)]
            public bool fAnyOperationsAborted;
            public IntPtr hNameMappings;
            public string lpszProgressTitle;
        }
    }
}
