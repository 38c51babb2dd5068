using Ionic.Zip;
using System;
using System.ComponentModel;
using System.Windows;
using System.IO;
using Microsoft.VisualBasic;
using System.Runtime;
using Microsoft.VisualBasic.CompilerServices;
using System.Xaml;
using System.Windows.Markup;
using System.Windows.Controls;
using System.Windows.Shapes;
using System.Runtime.CompilerServices;
using System.CodeDom.Compiler;
using System.Diagnostics;

namespace Cyvinex
{
    /// <summary>
    /// MainWindow.xaml の相互作用ロジック
    /// </summary>
    public class MainWindow : System.Windows.Window, System.Windows.Markup.IComponentConnector
    {

        public MainWindow()
        {
            xfn = "";
            jfn = "";
            sList = null;
            Tmp = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
            // この呼び出しはデザイナーで必要です。
            InitializeComponent();

            string[] eList = System.Environment.GetCommandLineArgs();

            if (eList.Length == 1)
            {
                System.Windows.MessageBox.Show("このアプリケーションは単独起動できません");
                System.Environment.Exit(0);
            }
            string cfn = eList[1];

            if ((!File.Exists(cfn)))
            {
                System.Windows.MessageBox.Show("ファイルの指定が違います");
                System.Environment.Exit(0);
            }

            Tmp = System.IO.Path.Combine(Tmp, "Tatsujin6", "MasterFileImport");

            if ((Directory.Exists(Tmp)))
            {
                try
                {
                    Directory.Delete(Tmp, true);
                }
                catch (System.Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    System.Windows.MessageBox.Show("致命的なエラーが発生しました。フォルダを削除できません");
                    System.Environment.Exit(0);
                    ProjectData.ClearProjectError();
                }
            }

            try
            {
                Directory.CreateDirectory(Tmp);
            }
            catch (System.Exception ex3)
            {
                ProjectData.SetProjectError(ex3);
                System.Windows.MessageBox.Show("致命的なエラーが発生しました。フォルダを作成できません");
                System.Environment.Exit(0);
                ProjectData.ClearProjectError();
            }

            gr = new GlobalRegistry(false, true, false, false);
            if ((Operators.CompareString(gr.GetBaseFolder(), "", false) == 0))
            {
                System.Windows.MessageBox.Show("DCFフォルダにアクセスできません");
                System.Environment.Exit(0);
            }
            BS = gr.BS;
            ZipFile zipfile = new ZipFile(cfn);


            try
            {
                foreach (ZipEntry zip in zipfile.Entries)
                {
                    if (!IsInsideFolder(Tmp, System.IO.Path.Combine(Tmp, zip.FileName)))
                    {
                        throw new IOException(zip.FileName);
                    }
                    zip.Extract(Tmp, ExtractExistingFileAction.OverwriteSilently);
                }

                zipfile.Dispose();
            }
            catch (System.Exception ex5)
            {
                ProjectData.SetProjectError(ex5);
                System.Windows.MessageBox.Show("ファイルの解凍に失敗しました");
                System.Environment.Exit(0);
                ProjectData.ClearProjectError();
            }
            DirectoryInfo directoryInfo = new DirectoryInfo(Tmp);
            FileInfo[] fileInfoArray = directoryInfo.GetFiles("*.xml");
            int index1 = 0;
            while ((index1 < fileInfoArray.Length))
            {
                FileInfo fileInfo = fileInfoArray[index1];
                xfn = fileInfo.Name;
                checked { ++index1; }
            }

            FileInfo[] fileInfoArray2 = directoryInfo.GetFiles("*.jpg");
            foreach (FileInfo fileInfo in fileInfoArray2)
            {
                jfn = fileInfo.Name;

            }

            if ((Operators.CompareString(xfn, "", false) == 0))
            {
                System.Windows.MessageBox.Show("一部の情報が欠落しています(E=1)");
                System.Environment.Exit(0);
            }
            if (File.Exists(System.IO.Path.Combine(Tmp, "kind.txt")))
            {
                string pnl = "";
                using (StreamReader stream = new StreamReader(System.IO.Path.Combine(Tmp, "kind.txt")))
                {
                    pnl = stream.ReadToEnd();
                }
                if ((Operators.CompareString(pnl, "", false) == 0))
                {
                    System.Windows.MessageBox.Show("一部の情報が欠落しています(E=2)");
                    System.Environment.Exit(0);
                }
                this.sList = Strings.Split(pnl, "\r\n", -1, CompareMethod.Binary);
                this.tLayout1.Text = this.sList[0];
                this.tLayout2.Text = this.sList[1];
            }
            else
            {
                System.Windows.MessageBox.Show("一部の情報が欠落しています(E=3)");
                System.Environment.Exit(0);
            }
        }

        private void CmdCancel_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void CmdOK_Click(object sender, RoutedEventArgs e)
        {
            string text = gr.GetBaseFolder();
            if (!string.IsNullOrEmpty(this.sList[2]))
            {
                string masterFolder = System.IO.Path.Combine(text, "master");
                text = System.IO.Path.Combine(masterFolder, this.sList[2]);
                if (!IsInsideFolder(masterFolder, text))
                {
                    System.Windows.MessageBox.Show("コピーに失敗しました");
                    return;
                }
            }
            else
            {
                text = System.IO.Path.Combine(text, "master");
            }
            if (!Directory.Exists(text))
            {
                try
                {
                    Directory.CreateDirectory(text);
                }
                catch (System.Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    System.Windows.MessageBox.Show("致命的なエラーが発生しました。フォルダを作成できません");
                    System.Environment.Exit(0);
                    ProjectData.ClearProjectError();
                }
            }
            if (Operators.CompareString(this.sList[2], "RCM", false) == 0)
            {
                int MaxID = 0;
                RCMaster rCMaster = (RCMaster)GlobalRegistry.NXmlClass.LoadXmlClass(System.IO.Path.Combine(Tmp, xfn), typeof(RCMaster));
                DirectoryInfo directoryInfo = new DirectoryInfo(text);
                FileInfo[] fileInfoList = directoryInfo.GetFiles("*.xml");
                foreach (FileInfo fileInfo in fileInfoList)
                {
                    string text2 = fileInfo.Name;
                    text2 = text2.Replace(fileInfo.Extension, "");
                    text2 = text2.Replace("RCMaster", "");
                    if (Information.IsNumeric(text2))
                    {
                        if (MaxID < Conversions.ToInteger(text2))
                        {
                            MaxID = Conversions.ToInteger(text2);
                        }
                    }
                    else
                    {
                        System.Windows.MessageBox.Show("RCMに不明なファイルが存在します。サポートセンターまでお問い合わせ下さい");
                        System.Environment.Exit(0);
                    }
                    RCMaster r = (RCMaster)GlobalRegistry.NXmlClass.LoadXmlClass(fileInfo.FullName, typeof(RCMaster));
                    if (Operators.CompareString(rCMaster.MasterName, r.MasterName, false) == 0)
                    {
                        System.Windows.MessageBox.Show("すでにこのファイルは登録されています");
                        System.Environment.Exit(0);
                    }
                }
                MaxID = MaxID + 1;
                rCMaster.MasterNo = MaxID;
                if (!GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(text, "RCMaster" + Conversions.ToString(MaxID) + ".xml"), rCMaster, typeof(RCMaster), false, null))
                {
                    System.Windows.MessageBox.Show("コピーに失敗しました");
                    return;
                }
            }
            else if (Operators.CompareString(this.sList[2], "KN", false) == 0)
            {
                int MaxID = 0;
                DirectoryInfo directoryInfo = new DirectoryInfo(text);
                FileInfo[] fileInfoArray = directoryInfo.GetFiles("*.xml");
                int index1 = 0;
                while ((index1 < fileInfoArray.Length))
                {
                    FileInfo fileInfo = fileInfoArray[index1];
                    string s = fileInfo.Name;
                    s = s.Replace(fileInfo.Extension, "");
                    if (Information.IsNumeric(s))
                    {
                        if (MaxID < Conversions.ToInteger(s))
                        {
                            MaxID = Conversions.ToInteger(s);
                        }
                    }
                    else
                    {
                        System.Windows.MessageBox.Show("KNに不明なファイルが存在します。サポートセンターまでお問い合わせ下さい");
                        System.Environment.Exit(0);
                    }
                    checked { ++index1; }
                }

                MaxID = MaxID + 1;
                KNTemplateItem KNTTarget = (KNTemplateItem)GlobalRegistry.NXmlClass.LoadXmlClass(System.IO.Path.Combine(Tmp, xfn), typeof(KNTemplateItem));
                KNTTarget.SortNo = MaxID;
                KNTTarget.ID = MaxID;

                if (!GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(text, Conversions.ToString(MaxID) + ".xml"), KNTTarget, typeof(KNTemplateItem), false, null))
                {
                    System.Windows.MessageBox.Show("コピーに失敗しました");
                    return;
                }

                if (!string.IsNullOrEmpty(jfn))
                {
                    try
                    {
                        File.Copy(System.IO.Path.Combine(Tmp, jfn), System.IO.Path.Combine(text, Conversions.ToString(MaxID) + ".jpg"), true);
                    }
                    catch (System.Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        System.Windows.MessageBox.Show("コピーに失敗しました");
                        ProjectData.ClearProjectError();
                        return;
                    }
                }
            }
            else
            {
                try
                {
                    File.Copy(System.IO.Path.Combine(Tmp, xfn), System.IO.Path.Combine(text, xfn), true);
                }
                catch (System.Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    System.Windows.MessageBox.Show("コピーに失敗しました");
                    ProjectData.ClearProjectError();
                    return;
                }
            }
            System.Windows.MessageBox.Show("登録が完了しました");
            Close();
        }

        private static bool IsInsideFolder(string baseFolder, string path)
        {
            string root = System.IO.Path.GetFullPath(baseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
            string full = System.IO.Path.GetFullPath(path);
            return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        private string xfn;

        private string jfn;

        private string[] sList;

        private GlobalRegistry gr;

        private BaseSettingInfo BS;

        private string Tmp;

        internal virtual System.Windows.Controls.TextBlock tLayout1
        {
            get
            {
                return _tLayout1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _tLayout1 = value;
            }
        }

        private System.Windows.Controls.TextBlock _tLayout1;

        internal virtual System.Windows.Controls.TextBlock tLayout2
        {
            get
            {
                return _tLayout2;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _tLayout2 = value;
            }
        }

        private System.Windows.Controls.TextBlock _tLayout2;

        internal virtual System.Windows.Controls.Button CmdOK
        {
            get
            {
                return _CmdOK;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                RoutedEventHandler focusCmd = new RoutedEventHandler(CmdOK_Click);

                if (_CmdOK != null)
                {
                    _CmdOK.Click -= focusCmd;
                }
                _CmdOK = value;

                if (_CmdOK != null)
                {
                    _CmdOK.Click += focusCmd;
                }
            }
        }

        private System.Windows.Controls.Button _CmdOK;

        internal virtual System.Windows.Controls.Button CmdCancel
        {
            get
            {
                return _CmdCancel;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                RoutedEventHandler focusCmd = new RoutedEventHandler(CmdCancel_Click);

                if (_CmdCancel != null)
                {
                    _CmdCancel.Click -= focusCmd;
                }
                _CmdCancel = value;

                if (_CmdCancel != null)
                {
                    _CmdCancel.Click += focusCmd;
                }
            }
        }

        private System.Windows.Controls.Button _CmdCancel;

        [DebuggerNonUserCode()]
        [GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Connect(int connectionId, object target)
        {
            if ((connectionId == 1))
            {
                this.tLayout1 = ((System.Windows.Controls.TextBlock)(target));
                return;
            }
            if ((connectionId == 2))
            {
                this.tLayout2 = ((System.Windows.Controls.TextBlock)(target));
                return;
            }
            if ((connectionId == 3))
            {
                this.CmdOK = ((System.Windows.Controls.Button)(target));
                return;
            }
            if ((connectionId == 4))
            {
                this.CmdCancel = ((System.Windows.Controls.Button)(target));
                return;
            }
            this._contentLoaded = true;
        }

        [DebuggerNonUserCode()]
        [GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent()
        {
            if (!this._contentLoaded)
            {
                this._contentLoaded = true;
                System.Uri resourceLocater = new System.Uri("/MasterFileImporter;component/mainwindow.xaml", System.UriKind.Relative);
                System.Windows.Application.LoadComponent(this, resourceLocater);
            }
        }

        private bool _contentLoaded;
    }
}
