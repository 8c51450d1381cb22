// Stands in for ShellLib.ShellExecute (a wrapper of the Windows shell's ShellExecuteEx). The shell's window it
// opens (here the "find" search window) is a host: this records "ShellExecute <verb> <path>" in $STUBS_LOG.
using System;
using System.IO;

namespace ShellLib
{
    public class ShellExecute
    {
        public string Verb;
        public string Path;
        public IntPtr OwnerHandle;

        public bool Execute()
        {
            string sLog = Environment.GetEnvironmentVariable("STUBS_LOG");
            if (string.IsNullOrEmpty(sLog))
                sLog = Environment.GetEnvironmentVariable("HOME") + "/stubs.log";
            File.AppendAllText(sLog, "ShellExecute " + Verb + " " + Path + "\n");
            return true;
        }
    }
}
