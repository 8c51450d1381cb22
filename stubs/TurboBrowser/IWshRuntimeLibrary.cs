// Stands in for the COM library "Windows Script Host Object Model" (wshom.ocx, IWshRuntimeLibrary); only the
// members TurboBrowser calls.
// A shortcut is saved as a plain text file holding its target, description and working folder.
using System.IO;

namespace IWshRuntimeLibrary
{
    public interface IWshShortcut { string TargetPath { get; set; } string Description { get; set; } string WorkingDirectory { get; set; } void Save(); }
    public interface WshShell { object CreateShortcut(string PathLink); }

    public class WshShellClass : WshShell
    {
        public object CreateShortcut(string PathLink) { return new WshShortcut { FullName = PathLink }; }
    }

    class WshShortcut : IWshShortcut
    {
        public string FullName;
        public string TargetPath { get; set; }
        public string Description { get; set; }
        public string WorkingDirectory { get; set; }
        public void Save()
        {
            File.WriteAllLines(FullName, new[] { "TargetPath=" + TargetPath, "Description=" + Description, "WorkingDirectory=" + WorkingDirectory });
        }
    }
}
