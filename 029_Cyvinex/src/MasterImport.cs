using Ionic.Zip;
using System;
using System.IO;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Cyvinex
{
    /// <summary>
    /// What MainWindow does without WPF: unpacks a master package (a zip of one master xml, an
    /// optional jpg and kind.txt: two title lines and the kind) into the import folder, and
    /// registers its master under BaseFolder\master. Each step answers the message that the
    /// window shows; Ends tells whether the program then ends.
    /// </summary>
    internal class MasterImport
    {
        public MasterImport(string Top)
        {
            Tmp = System.IO.Path.Combine(Top, "Tatsujin6", "MasterFileImport");
        }

        /// <summary>Unpacks cfn and reads kind.txt; "" when the package can be registered.</summary>
        public string Open(string cfn)
        {
            if ((Directory.Exists(Tmp)))
            {
                try
                {
                    Directory.Delete(Tmp, true);
                }
                catch (System.Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    ProjectData.ClearProjectError();
                    return "致命的なエラーが発生しました。フォルダを削除できません";
                }
            }

            try
            {
                Directory.CreateDirectory(Tmp);
            }
            catch (System.Exception ex3)
            {
                ProjectData.SetProjectError(ex3);
                ProjectData.ClearProjectError();
                return "致命的なエラーが発生しました。フォルダを作成できません";
            }

            gr = new GlobalRegistry(false, true, false, false);
            if ((Operators.CompareString(gr.GetBaseFolder(), "", false) == 0))
            {
                return "DCFフォルダにアクセスできません";
            }
            BS = gr.BS;

            try
            {
                using (ZipFile zipfile = new ZipFile(cfn))
                {
                    foreach (ZipEntry zip in zipfile.Entries)
                    {
                        if (!IsInsideFolder(Tmp, System.IO.Path.Combine(Tmp, zip.FileName)))
                        {
                            throw new IOException(zip.FileName);
                        }
                        zip.Extract(Tmp, ExtractExistingFileAction.OverwriteSilently);
                    }
                }
            }
            catch (System.Exception ex5)
            {
                ProjectData.SetProjectError(ex5);
                ProjectData.ClearProjectError();
                return "ファイルの解凍に失敗しました";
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
                return "一部の情報が欠落しています(E=1)";
            }
            if (File.Exists(System.IO.Path.Combine(Tmp, "kind.txt")))
            {
                string pnl = "";
                using (StreamReader stream = new StreamReader(System.IO.Path.Combine(Tmp, "kind.txt")))
                {
                    pnl = stream.ReadToEnd();
                }
                this.sList = Strings.Split(pnl, "\r\n", -1, CompareMethod.Binary);
                // The two titles and the kind (which may be empty) are needed.
                if ((Operators.CompareString(pnl, "", false) == 0) || this.sList.Length < 3)
                {
                    return "一部の情報が欠落しています(E=2)";
                }
            }
            else
            {
                return "一部の情報が欠落しています(E=3)";
            }
            return "";
        }

        /// <summary>Registers the unpacked master (the OK button).</summary>
        public string Register(out bool Ends)
        {
            Ends = true;
            string targetFolder = gr.GetBaseFolder();
            if (!string.IsNullOrEmpty(this.sList[2]))
            {
                string masterFolder = System.IO.Path.Combine(targetFolder, "master");
                targetFolder = System.IO.Path.Combine(masterFolder, this.sList[2]);
                if (!IsInsideFolder(masterFolder, targetFolder))
                {
                    Ends = false;
                    return "コピーに失敗しました";
                }
            }
            else
            {
                targetFolder = System.IO.Path.Combine(targetFolder, "master");
            }
            if (!Directory.Exists(targetFolder))
            {
                try
                {
                    Directory.CreateDirectory(targetFolder);
                }
                catch (System.Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    ProjectData.ClearProjectError();
                    return "致命的なエラーが発生しました。フォルダを作成できません";
                }
            }
            if (Operators.CompareString(this.sList[2], "RCM", false) == 0)
            {
                int MaxID = 0;
                RCMaster rCMaster = (RCMaster)GlobalRegistry.NXmlClass.LoadXmlClass(System.IO.Path.Combine(Tmp, xfn), typeof(RCMaster));
                if (rCMaster == null)
                {
                    Ends = false;
                    return "コピーに失敗しました";
                }
                DirectoryInfo directoryInfo = new DirectoryInfo(targetFolder);
                FileInfo[] fileInfoList = directoryInfo.GetFiles("*.xml");
                foreach (FileInfo fileInfo in fileInfoList)
                {
                    string number = fileInfo.Name;
                    number = number.Replace(fileInfo.Extension, "");
                    number = number.Replace("RCMaster", "");
                    if (Information.IsNumeric(number))
                    {
                        if (MaxID < Conversions.ToInteger(number))
                        {
                            MaxID = Conversions.ToInteger(number);
                        }
                    }
                    else
                    {
                        return "RCMに不明なファイルが存在します。サポートセンターまでお問い合わせ下さい";
                    }
                    RCMaster r = (RCMaster)GlobalRegistry.NXmlClass.LoadXmlClass(fileInfo.FullName, typeof(RCMaster));
                    // A master that does not load can't be the same one.
                    if (r != null && Operators.CompareString(rCMaster.MasterName, r.MasterName, false) == 0)
                    {
                        return "すでにこのファイルは登録されています";
                    }
                }
                MaxID = MaxID + 1;
                rCMaster.MasterNo = MaxID;
                if (!GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(targetFolder, "RCMaster" + Conversions.ToString(MaxID) + ".xml"), rCMaster, typeof(RCMaster), false, null))
                {
                    Ends = false;
                    return "コピーに失敗しました";
                }
            }
            else if (Operators.CompareString(this.sList[2], "KN", false) == 0)
            {
                int MaxID = 0;
                DirectoryInfo directoryInfo = new DirectoryInfo(targetFolder);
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
                        return "KNに不明なファイルが存在します。サポートセンターまでお問い合わせ下さい";
                    }
                    checked { ++index1; }
                }

                MaxID = MaxID + 1;
                KNTemplateItem KNTTarget = (KNTemplateItem)GlobalRegistry.NXmlClass.LoadXmlClass(System.IO.Path.Combine(Tmp, xfn), typeof(KNTemplateItem));
                if (KNTTarget == null)
                {
                    Ends = false;
                    return "コピーに失敗しました";
                }
                KNTTarget.SortNo = MaxID;
                KNTTarget.ID = MaxID;

                if (!GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(targetFolder, Conversions.ToString(MaxID) + ".xml"), KNTTarget, typeof(KNTemplateItem), false, null))
                {
                    Ends = false;
                    return "コピーに失敗しました";
                }

                if (!string.IsNullOrEmpty(jfn))
                {
                    try
                    {
                        File.Copy(System.IO.Path.Combine(Tmp, jfn), System.IO.Path.Combine(targetFolder, Conversions.ToString(MaxID) + ".jpg"), true);
                    }
                    catch (System.Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        ProjectData.ClearProjectError();
                        Ends = false;
                        return "コピーに失敗しました";
                    }
                }
            }
            else
            {
                try
                {
                    File.Copy(System.IO.Path.Combine(Tmp, xfn), System.IO.Path.Combine(targetFolder, xfn), true);
                }
                catch (System.Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    ProjectData.ClearProjectError();
                    Ends = false;
                    return "コピーに失敗しました";
                }
            }
            return "登録が完了しました";
        }

        private static bool IsInsideFolder(string baseFolder, string path)
        {
            string root = System.IO.Path.GetFullPath(baseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
            string full = System.IO.Path.GetFullPath(path);
            return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        private string xfn = "";

        private string jfn = "";

        internal string[] sList;

        private GlobalRegistry gr;

        private BaseSettingInfo BS;

        internal string Tmp;
    }
}
