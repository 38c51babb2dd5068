using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using Microsoft.Win32;
using Xunit;

// The registry is shared by the whole test run, so tests run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Cyvinex
{
    /// <summary>
    /// Each test unpacks a package it makes into an import folder of its own and registers it
    /// into a data folder of its own, which HKLM BaseFolder points at, as MainWindow and its OK
    /// button do.
    /// </summary>
    public class MasterImportTests : IDisposable
    {
        readonly string Top = Path.Combine(Path.GetTempPath(), "cyvinex-" + Guid.NewGuid().ToString("N"));
        string Base => Path.Combine(Top, "DCF");

        public MasterImportTests()
        {
            Directory.CreateDirectory(Base);
            using (var k = Registry.LocalMachine.CreateSubKey(@"Software\Cyvinex\DE")) k.SetValue("BaseFolder", Base);
        }

        public void Dispose() { Directory.Delete(Top, true); }

        /// <summary>A zip of the given (name, text) entries, as the maker ships a master.</summary>
        string Package(params string[] NameText)
        {
            string zip = Path.Combine(Top, "package" + Guid.NewGuid().ToString("N") + ".zip");
            using (var z = ZipFile.Open(zip, ZipArchiveMode.Create))
                for (int i = 0; i < NameText.Length; i += 2)
                    using (var w = new StreamWriter(z.CreateEntry(NameText[i]).Open(), new UTF8Encoding(false)))
                        w.Write(NameText[i + 1]);
            return zip;
        }

        MasterImport Opened(string Kind, string Xml, params string[] More)
        {
            var imp = new MasterImport(Top);
            Assert.Equal("", imp.Open(Package(new[] { "kind.txt", "RC表\r\n歯周病リスク\r\n" + Kind, "master.xml", Xml }.Concat(More).ToArray())));
            return imp;
        }

        static string Xml<T>(T Obj)
        {
            var ms = new MemoryStream();
            new System.Xml.Serialization.XmlSerializer(typeof(T)).Serialize(ms, Obj);
            return Encoding.UTF8.GetString(ms.ToArray()).TrimStart('\uFEFF');
        }

        [Fact]
        public void UnpacksThePackageAndShowsItsTitles()
        {
            var imp = new MasterImport(Top);
            Directory.CreateDirectory(imp.Tmp);
            File.WriteAllText(Path.Combine(imp.Tmp, "old.xml"), "");

            Assert.Equal("", imp.Open(Package("kind.txt", "RC表\r\n歯周病リスク\r\nRCM", "sub/", "", "master.xml", "<RCMaster/>")));

            Assert.Equal(new[] { "RC表", "歯周病リスク", "RCM" }, imp.sList);
            Assert.Equal(new[] { "kind.txt", "master.xml" }, Directory.GetFiles(imp.Tmp).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal));
        }

        [Fact]
        public void RefusesAPackageThatEscapesTheImportFolderOrLacksItsParts()
        {
            var imp = new MasterImport(Top);
            Assert.Equal("ファイルの解凍に失敗しました", imp.Open(Package("kind.txt", "a\r\nb\r\n", "../../escaped.xml", "<x/>")));
            Assert.False(File.Exists(Path.Combine(Top, "escaped.xml")));
            File.WriteAllText(Path.Combine(Top, "text.zip"), "no zip");
            Assert.Equal("ファイルの解凍に失敗しました", imp.Open(Path.Combine(Top, "text.zip")));
            Assert.Equal("一部の情報が欠落しています(E=1)", imp.Open(Package("kind.txt", "a\r\nb\r\n")));
            Assert.Equal("一部の情報が欠落しています(E=2)", imp.Open(Package("kind.txt", "a\r\nb", "m.xml", "<x/>")));
            Assert.Equal("一部の情報が欠落しています(E=3)", imp.Open(Package("m.xml", "<x/>")));
        }

        [Fact]
        public void RegistersAnRCMasterUnderTheNextNumberOnce()
        {
            string rcm = Path.Combine(Base, "master", "RCM");
            Directory.CreateDirectory(rcm);
            File.WriteAllText(Path.Combine(rcm, "RCMaster2.xml"), Xml(new RCMaster { MasterNo = 2, MasterName = "う蝕" }));
            File.WriteAllText(Path.Combine(rcm, "RCMaster7.xml"), "broken");
            bool Ends;

            Assert.Equal("登録が完了しました", Opened("RCM", Xml(new RCMaster { MasterNo = 1, MasterName = "歯周病" })).Register(out Ends));
            Assert.True(Ends);
            var saved = (RCMaster)GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(rcm, "RCMaster8.xml"), typeof(RCMaster));
            Assert.Equal(8, saved.MasterNo);
            Assert.Equal("歯周病", saved.MasterName);

            Assert.Equal("すでにこのファイルは登録されています", Opened("RCM", Xml(new RCMaster { MasterName = "歯周病" })).Register(out Ends));
            Assert.True(Ends);
            Assert.Equal("コピーに失敗しました", Opened("RCM", "<KNTemplateItem/>").Register(out Ends));
            Assert.False(Ends);
            File.WriteAllText(Path.Combine(rcm, "memo.xml"), "");
            Assert.Equal("RCMに不明なファイルが存在します。サポートセンターまでお問い合わせ下さい", Opened("RCM", Xml(new RCMaster { MasterName = "新" })).Register(out Ends));
            Assert.Equal(3, Directory.GetFiles(rcm, "RCMaster*.xml").Length);
        }

        [Fact]
        public void RegistersAKNTemplateWithItsPictureUnderTheNextNumber()
        {
            string kn = Path.Combine(Base, "master", "KN");
            Directory.CreateDirectory(kn);
            File.WriteAllText(Path.Combine(kn, "3.xml"), "");
            bool Ends;

            Assert.Equal("登録が完了しました", Opened("KN", Xml(new KNTemplateItem { Name = "初診", ID = 1, SortNo = 1 }), "t.jpg", "JPEG").Register(out Ends));

            var saved = (KNTemplateItem)GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(kn, "4.xml"), typeof(KNTemplateItem));
            Assert.Equal(new object[] { "初診", 4, 4 }, new object[] { saved.Name, saved.ID, saved.SortNo });
            Assert.Equal("JPEG", File.ReadAllText(Path.Combine(kn, "4.jpg")));
        }

        [Fact]
        public void CopiesAnyOtherMasterIntoItsKindFolderButNotOutsideTheMaster()
        {
            bool Ends;
            Assert.Equal("登録が完了しました", Opened("Letter", "<Letter/>").Register(out Ends));
            Assert.Equal("<Letter/>", File.ReadAllText(Path.Combine(Base, "master", "Letter", "master.xml")));

            Assert.Equal("コピーに失敗しました", Opened("../..", "<x/>").Register(out Ends));
            Assert.False(Ends);
            Assert.False(File.Exists(Path.Combine(Top, "master.xml")));
        }
    }
}
