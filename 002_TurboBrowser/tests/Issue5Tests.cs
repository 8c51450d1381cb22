using System;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace TurboBrowser.Tests
{
    [Collection("TB")]
    public class Issue5Tests
    {
        static readonly string Home = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);

        [Fact]
        public void Start_FirstRun_ShowsTrialNoticeAndListsTheHomeFolderInBothPanes()
        {
            Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\111bt.reg", false);
            TBFixture.Clean();
            TB.UI(() =>
            {
                frmMain f = TB.Start();
                Assert.Contains("Turbo Browser 1.11|30 days remained.", TB.Modals);
                Assert.Equal("?", Registry.CurrentUser.OpenSubKey(@"SOFTWARE\111bt.reg").GetValue("DR"));
                int nFiles = Directory.GetFiles(Home, "*.*").Length;
                Assert.Equal(Home, TB.Get<ToolStripStatusLabel>(f, "toolStripStatusLabel1").Text);
                Assert.Equal(Home, TB.Get<ToolStripStatusLabel>(f, "toolStripStatusLabel2").Text);
                Assert.Equal(nFiles, TB.Get<DataGridView>(f, "dataGridView1").RowCount);
                Assert.Equal(nFiles, TB.Get<DataGridView>(f, "dataGridView2").RowCount);
                f.Close();
            });
        }
    }
}
