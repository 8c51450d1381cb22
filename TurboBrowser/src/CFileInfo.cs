using System;
using System.Collections.Generic;
using System.Text;
using OpenMcdf;

namespace TurboBrowser
{
    /// <summary>
    /// The summary fields a document carries. An OLE compound document (.doc, .xls, .ppt, .msi and the like)
    /// holds them in its SummaryInformation (title, subject, author, comments) and DocumentSummaryInformation
    /// (category, version, content type) property sets. A file that is not a compound document, or lacks a
    /// stream or a property, leaves that text field "" and FileVersion 0; a file that cannot be read leaves all.
    /// </summary>
    public class CFileInfo
    {
        public string FileAuthor = "", FileComment = "", FileSubject = "", FileTitle = "", FileType = "", FileCategory = "";
        public int FileVersion;

        public CFileInfo(string sFileName)
        {
            Dictionary<int, object> hshSummary, hshDocument;
            try
            {
                using (RootStorage oRoot = RootStorage.OpenRead(sFileName))
                {
                    hshSummary = ReadPropertySet(oRoot, "\u0005SummaryInformation");
                    hshDocument = ReadPropertySet(oRoot, "\u0005DocumentSummaryInformation");
                }
            }
            catch (Exception)
            {
                return;
            }
            FileTitle = Text(hshSummary, 2);
            FileSubject = Text(hshSummary, 3);
            FileAuthor = Text(hshSummary, 4);
            FileComment = Text(hshSummary, 6);
            FileCategory = Text(hshDocument, 2);
            FileType = Text(hshDocument, 26);
            if (hshDocument.ContainsKey(23) && hshDocument[23] is int)
                FileVersion = (int)hshDocument[23];
        }

        private static string Text(Dictionary<int, object> hshProps, int nId)
        {
            return hshProps.ContainsKey(nId) && hshProps[nId] is string ? (string)hshProps[nId] : "";
        }

        // The properties of a stream's first section, by id. The stream starts with the byte order mark FFFE,
        // version, system id, class id and section count, then each section's format id and offset (the first
        // at byte 44). A section holds its size, its property count and an id/offset pair a property; a value
        // is a type word, two bytes of padding and the data. Integers (VT_I2 2, read unsigned for the code
        // page 1; VT_I4 3) come first, so that strings (VT_LPSTR 30 in the code page, VT_LPWSTR 31) can be read.
        private static Dictionary<int, object> ReadPropertySet(RootStorage oRoot, string sStream)
        {
            Dictionary<int, object> hshProps = new Dictionary<int, object>();
            CfbStream oStream;
            if (!oRoot.TryOpenStream(sStream, out oStream))
                return hshProps;
            byte[] abData = new byte[oStream.Length];
            using (oStream)
                for (int nRead = 0; nRead < abData.Length; )
                    nRead += oStream.Read(abData, nRead, abData.Length - nRead);
            if (BitConverter.ToUInt16(abData, 0) != 0xFFFE)
                return hshProps;
            int nSection = BitConverter.ToInt32(abData, 44);
            int nCount = BitConverter.ToInt32(abData, nSection + 4);
            for (int nPass = 0; nPass < 2; nPass++)
            {
                Encoding oEncoding = hshProps.ContainsKey(1) ? Encoding.GetEncoding((int)hshProps[1]) : Encoding.Default;
                for (int i = 0; i < nCount; i++)
                {
                    int nId = BitConverter.ToInt32(abData, nSection + 8 + 8 * i);
                    int nAt = nSection + BitConverter.ToInt32(abData, nSection + 12 + 8 * i);
                    int nType = BitConverter.ToUInt16(abData, nAt), nSize = BitConverter.ToInt32(abData, nAt + 4);
                    if (nPass == 0 && nType == 2)
                        hshProps[nId] = (int)BitConverter.ToUInt16(abData, nAt + 4);
                    else if (nPass == 0 && nType == 3)
                        hshProps[nId] = nSize;
                    else if (nPass == 1 && nType == 30)
                        hshProps[nId] = oEncoding.GetString(abData, nAt + 8, nSize).TrimEnd('\0');
                    else if (nPass == 1 && nType == 31)
                        hshProps[nId] = Encoding.Unicode.GetString(abData, nAt + 8, 2 * nSize).TrimEnd('\0');
                }
            }
            return hshProps;
        }
    }
}
