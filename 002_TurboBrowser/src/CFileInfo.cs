namespace TurboBrowser
{
    /// <summary>
    /// The summary fields a file carries (author, comment, subject, title, type, category, version). Files here
    /// carry no summary property set, so each text field is "" and FileVersion is 0.
    /// </summary>
    public class CFileInfo
    {
        public string FileAuthor = "", FileComment = "", FileSubject = "", FileTitle = "", FileType = "", FileCategory = "";
        public int FileVersion;

        public CFileInfo(string sFileName)
        {
        }
    }
}
