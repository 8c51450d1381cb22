using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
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
            Environment.SetEnvironmentVariable("STUBS_LOG", Path.Combine(Temp, "stubs.log"));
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
