using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

// The registry is shared by the whole test run, so tests run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Cyvinex
{
    /// <summary>
    /// Each test shows FrmMain over data folders of its own; a folder that should count as a data
    /// folder holds an empty Iin.xml, as the form only looks for that file.
    /// </summary>
    public class FrmMainTests : IDisposable
    {
        readonly string Top = Path.Combine(Path.GetTempPath(), "cyvinex-" + Guid.NewGuid().ToString("N"));

        public void Dispose() { Directory.Delete(Top, true); }

        string Folder(string Name, bool Iin = true)
        {
            string f = Path.Combine(Top, Name);
            Directory.CreateDirectory(f);
            if (Iin) File.WriteAllText(Path.Combine(f, "Iin.xml"), "");
            return f;
        }

        static void Set(string BaseFolder, params string[] Hist)
        {
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\Cyvinex\DE", false);
            using (var k = Registry.LocalMachine.CreateSubKey(@"Software\Cyvinex\DE")) k.SetValue("BaseFolder", BaseFolder);
            using (var k = Registry.LocalMachine.CreateSubKey(@"Software\Cyvinex\DE\History"))
                for (int i = 0; i < Hist.Length; i++) k.SetValue("HIST" + (i + 1), Hist[i]);
        }

        static string[] Saved()
        {
            using (var k = Registry.LocalMachine.OpenSubKey(@"Software\Cyvinex\DE"))
            using (var h = Registry.LocalMachine.OpenSubKey(@"Software\Cyvinex\DE\History"))
                return new[] { (string)k.GetValue("BaseFolder") }.Concat(Enumerable.Range(1, 5).Select(i => (string)h?.GetValue("HIST" + i))).ToArray();
        }

        /// <summary>
        /// Clicks the button and answers each window that it opens (message box or folder chooser)
        /// with its OK button; returns how many opened.
        /// </summary>
        static int Click(FrmMain f, Button b)
        {
            int Opened = 0;
            using (var t = new Timer { Interval = 200 })
            {
                t.Tick += (s, e) =>
                {
                    foreach (Form o in Application.OpenForms.Cast<Form>().Where(o => o != f).ToList())
                    {
                        Opened++;
                        var ok = Buttons(o).FirstOrDefault(c => c.Text == "OK");
                        if (ok != null) ok.PerformClick(); else o.Close();
                    }
                };
                t.Start();
                b.PerformClick();
            }
            return Opened;
        }

        static System.Collections.Generic.IEnumerable<Button> Buttons(Control c) =>
            c.Controls.Cast<Control>().SelectMany(x => (x is Button btn ? new[] { btn } : new Button[0]).Concat(Buttons(x)));

        [Fact]
        public void ShowsTheCurrentFolderAndTheHistory()
        {
            string Gone = Path.Combine(Top, "gone");
            Set(Gone, "", Folder("A"), Folder("B"));
            using (var f = new FrmMain())
            {
                Assert.Equal(new object[] { Gone, Path.Combine(Top, "A"), Path.Combine(Top, "B") }, f.Txt.Items.Cast<object>());
                Assert.Equal(Gone, f.Txt.Text);
                Assert.Equal("現在接続されていません", f.Lbl.Text);
            }
        }

        [Fact]
        public void BrowsingTakesOnlyAFolderHoldingIinXml()
        {
            Set(Folder("Now"));
            using (var f = new FrmMain())
            {
                f.Show();
                f.FBD.SelectedPath = Folder("Plain", false);
                Assert.Equal(2, Click(f, f.CmdFolder));
                Assert.Equal(Path.Combine(Top, "Now"), f.Txt.Text);
                f.FBD.SelectedPath = Folder("Data");
                Assert.Equal(1, Click(f, f.CmdFolder));
                Assert.Equal(Path.Combine(Top, "Data"), f.Txt.Text);
            }
        }

        [Fact]
        public void UpdateSavesTheFolderAndTheLastFive()
        {
            string[] Hist = { "H1", "H2", "New", "H4", "H5" };
            Set(Folder("Now"), Hist.Select(h => Folder(h)).ToArray());
            using (var f = new FrmMain())
            {
                f.Show();
                f.Txt.Text = Folder("Plain", false);
                Assert.Equal(1, Click(f, f.CmdOK));
                Assert.Equal(Path.Combine(Top, "Now"), Saved()[0]);

                f.Txt.Text = Path.Combine(Top, "New");
                Assert.Equal(1, Click(f, f.CmdOK));
                Assert.Equal(new[] { "New", "Now", "H1", "H2", "H4", "H5" }.Select(n => Path.Combine(Top, n)), Saved());
            }
        }
    }
}
