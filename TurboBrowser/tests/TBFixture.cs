using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace TurboBrowser.Tests
{
    // Shared by all TurboBrowser tests ([Collection("TB")]): a throwaway registry, stand-in log and settings
    // folder for the run, removed afterwards.
    public class TBFixture : IDisposable
    {
        public static readonly string Temp = Path.Combine(Path.GetTempPath(), "tbtests-" + Guid.NewGuid().ToString("N"));
        public static readonly string Cfg = Path.Combine(Temp, "TurboBrowser.cfg");
        static readonly string[] Written = { "TurboBrowser.cfg", "Nodes1.txt", "Nodes2.txt" };

        public TBFixture()
        {
            Directory.CreateDirectory(Temp);
            // Mono 6.8 ignores MONO_REGISTRY_PATH and keeps the user registry under $HOME/.mono/registry, a path it
            // reads once, so it is pointed at the temp folder before the first registry use.
            typeof(Microsoft.Win32.RegistryKey).Assembly.GetType("Microsoft.Win32.KeyHandler")
                .GetField("user_store", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, Path.Combine(Temp, "registry"));
            // Mono's file dialog remembers its last folder in ~/.mono/mwf_config and hangs when that folder is gone (an
            // earlier run's temp folder), so the run keeps that memory in its own folder too.
            foreach (string field in new[] { "default_file_name", "full_file_name" })
                typeof(Form).Assembly.GetType("System.Windows.Forms.MWFConfig+MWFConfigInstance")
                    .GetField(field, BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, Path.Combine(Temp, "mwf_config"));
            Environment.SetEnvironmentVariable("STUBS_LOG", Path.Combine(Temp, "stubs.log"));
            // The stand-ins in stubs/bin (cmd.exe, Notepad, net.exe, ...) are found on PATH, as the start command has it.
            string stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/bin"));
            Environment.SetEnvironmentVariable("PATH", stubs + ":" + Environment.GetEnvironmentVariable("PATH"));
            Clean();
        }

        // Removes the settings and saved tree positions, as before a first run.
        public static void Clean()
        {
            foreach (string s in Written)
                File.Delete(Path.Combine(Temp, s));
        }

        public void Dispose()
        {
            Clean();
            Directory.Delete(Temp, true);
        }
    }

    [CollectionDefinition("TB")]
    public class TBCollection : ICollectionFixture<TBFixture> { }

    public static class TB
    {
        const BindingFlags All = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;

        // Captions and texts ("caption|text") of the modal windows the closer closed, and an optional hook that
        // fills a dialog (e.g. sets colorDialog1.Color) before the closer ends it with OK.
        public static List<string> Modals = new List<string>();
        public static Action<Form> OnModal;

        // Runs body on its own STA thread with a timer that closes every modal window, so none stays open.
        public static void UI(Action body)
        {
            Exception failure = null;
            Thread t = new Thread(() =>
            {
                System.Windows.Forms.Timer closer = new System.Windows.Forms.Timer { Interval = 100 };
                closer.Tick += delegate
                {
                    foreach (Form f in new ArrayList(Application.OpenForms))
                        if (f.Modal && f.Visible)
                        {
                            FieldInfo fi = f.GetType().GetField("msgbox_text", All);
                            Modals.Add(f.Text + "|" + (fi == null ? "" : fi.GetValue(f)));
                            if (OnModal != null) OnModal(f);
                            f.DialogResult = DialogResult.OK;
                        }
                };
                closer.Start();
                try { body(); } catch (Exception e) { failure = e; }
                closer.Dispose();
                foreach (Form f in new ArrayList(Application.OpenForms)) f.Dispose();
            });
            t.SetApartmentState(ApartmentState.STA);
            Modals.Clear();
            OnModal = null;
            t.Start();
            t.Join();
            if (failure != null) throw new Exception("UI thread failed", failure);
        }

        // Lets queued work (BeginInvoke fills, watcher events, timers) run for ms milliseconds.
        public static void Pump(int ms = 1500)
        {
            Stopwatch sw = Stopwatch.StartNew();
            while (sw.ElapsedMilliseconds < ms)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
        }

        // Starts the main window as Program does (Show runs Load) and lets its first fills finish. The program
        // keeps its settings beside Application.StartupPath, a folder that every test run on the machine shares,
        // so they are kept in the run's temp folder instead (TBFixture.Cfg, Nodes1.txt, Nodes2.txt).
        public static frmMain Start()
        {
            frmMain.bQuit = false;
            frmMain f = new frmMain();
            Set(f, "sCFGFileName", TBFixture.Cfg);
            Set(f, "sNodes1FileName", Path.Combine(TBFixture.Temp, "Nodes1.txt"));
            Set(f, "sNodes2FileName", Path.Combine(TBFixture.Temp, "Nodes2.txt"));
            f.Show();
            Pump();
            return f;
        }

        // A folder under the run's temp folder holding the named files ("sub/x" makes a sub-folder).
        public static string Dir(string name, params string[] files)
        {
            string dir = Path.Combine(TBFixture.Temp, name);
            Directory.CreateDirectory(dir);
            foreach (string f in files)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(dir, f)));
                File.WriteAllText(Path.Combine(dir, f), "x");
            }
            return dir;
        }

        static Hashtable defaults;

        // The settings the program's own first run saves, with both panes on the given folders, no saved tree
        // positions and the given extra key/value pairs.
        public static void Seed(string upper, string lower, params string[] kv)
        {
            if (defaults == null)
            {
                TBFixture.Clean();
                UI(() => Start().Close());
                CD_Library.frmCDLIBMain.CFGFile_IO(TBFixture.Cfg, defaults = new Hashtable(), "read");
            }
            Hashtable h = (Hashtable)defaults.Clone();
            h["Upper Pane Folder"] = upper;
            h["Lower Pane Folder"] = lower;
            for (int i = 0; i < kv.Length; i += 2)
                h[kv[i]] = kv[i + 1];
            CD_Library.frmCDLIBMain.CFGFile_IO(TBFixture.Cfg, h, "write");
            File.Delete(Path.Combine(TBFixture.Temp, "Nodes1.txt"));
            File.Delete(Path.Combine(TBFixture.Temp, "Nodes2.txt"));
        }

        public static T C<T>(object o, string name) { return Get<T>(o, name); }

        // Expands the tree down to path, as a user opening each level does, and returns its node.
        public static TreeNode Open(TreeView tv, string path)
        {
            string[] parts = path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            TreeNode node = tv.Nodes.Cast<TreeNode>().First(n => n.Text == "/" + parts[0]);
            foreach (string part in parts.Skip(1))
            {
                node.Expand();
                node = node.Nodes.Cast<TreeNode>().First(n => n.Text == part);
            }
            return node;
        }

        public static void Click(TreeView tv, TreeNode node)
        {
            Raise(tv, "OnNodeMouseClick", new TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0));
            Pump();
        }

        public static string[] Column(DataGridView g, int col = 1)
        {
            return Enumerable.Range(0, g.RowCount).Select(r => Convert.ToString(g[col, r].Value)).ToArray();
        }

        public static void Menu(frmMain f, string item, int ms = 1500)
        {
            C<ToolStripItem>(f, item).PerformClick();
            Pump(ms);
        }

        public static void Select(DataGridView g, params string[] names)
        {
            g.ClearSelection();
            foreach (string name in names)
                g.Rows[Array.IndexOf(Column(g), name)].Selected = true;
        }

        // The next modal window gets its text boxes filled (InputBox) and is answered r (MessageBox): the closer
        // ends it with OK, and r is put back as the window closes.
        public static void Answer(string text, DialogResult r = DialogResult.OK)
        {
            OnModal = m =>
            {
                foreach (TextBox t in m.Controls.OfType<TextBox>()) t.Text = text;
                m.FormClosed += delegate { typeof(Form).GetField("dialog_result", All).SetValue(m, r); };
            };
        }

        // The stand-ins' record, once it holds line count times (they may run in a started process).
        public static string[] Logged(string line, int count = 1)
        {
            string log = Environment.GetEnvironmentVariable("STUBS_LOG");
            Stopwatch sw = Stopwatch.StartNew();
            while (sw.ElapsedMilliseconds < 5000 && !(File.Exists(log) && File.ReadAllLines(log).Count(l => l == line) >= count))
                Pump(100);
            return File.Exists(log) ? File.ReadAllLines(log) : new string[0];
        }

        public static T Get<T>(object o, string field)
        {
            return (T)o.GetType().GetField(field, All).GetValue(o);
        }

        public static void Set(object o, string field, object value)
        {
            o.GetType().GetField(field, All).SetValue(o, value);
        }

        public static object Call(object o, string method, params object[] args)
        {
            return o.GetType().GetMethod(method, All).Invoke(o, args);
        }

        // Raises a control's event the way input does, through its protected On<Event> method.
        public static void Raise(object control, string onEvent, EventArgs e)
        {
            control.GetType().GetMethod(onEvent, All, null, new[] { e.GetType() }, null).Invoke(control, new object[] { e });
        }
    }
}
