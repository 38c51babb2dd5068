using System;
using System.Windows.Forms;
using Leadtools;
using Leadtools.Codecs;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Diagnostics;
using Microsoft;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;

namespace Cyvinex
{
	public partial class FrmMain
	{

        /// <summary>
        /// Registry helper that supplies the base data folder and each patient's record folder;
        /// created after InitializeComponent.
        /// </summary>
        GlobalRegistry gr;
        /// <summary>
        /// True while polling is active; the start button, load handler and tick handler keep it in
        /// step with Tim.Enabled and the button caption.
        /// </summary>
        bool NowRun;
        Leadtools.Codecs.RasterCodecs codec;
        /// <summary>
        /// Daily log file writer, opened lazily by LogWrite and closed when the form really closes.
        /// </summary>
        StreamWriter writer;
        /// <summary>
        /// Set only by the close button so FormClosing lets the close go through instead of hiding
        /// to the tray.
        /// </summary>
        bool EndFlg;
        public FrmMain() : base()
		{
			this.FormClosing += this.FrmMain_FormClosing;
			this.Load += this.FrmMain_Load;

            //この呼び出しはデザイナーで必要です。
            NowRun = false;
            // The codec is created once and reused for every comment read, load and save during
            // polling.
            codec = new RasterCodecs();
            EndFlg = false;
            InitializeComponent();

            //初期化を InitializeComponent() 呼び出しの後に追加します。
            gr = new GlobalRegistry(false, true, false);
		}

        private void CmdFolder_Click(object sender, System.EventArgs e)
        {
            if (FBD.ShowDialog() == DialogResult.OK)
            {
                tFil.Text = FBD.SelectedPath;
            }
        }
        private void FrmMain_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // A user close without the close button only hides the window to the tray and cancels
            // the close; other close reasons fall through and save state.
            if (e.CloseReason == CloseReason.UserClosing & EndFlg == false)
            {
                this.WindowState = FormWindowState.Minimized;
                this.Visible = false;
                this.NI.Visible = true;
      
                e.Cancel = true;
                return;
            }

            // The watched folder path is saved here and read back by FrmMain_Load on the next
            // start.
            using (RegistryKey RegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\Cyvinex\DE\Temp"))
            {
                if (RegKey != null)
                {
                    RegKey.SetValue("ASAHI_RELAY", tFil.Text, RegistryValueKind.String);
                    RegKey.Close();
                }
            }

            // Closing the writer here means any LogWrite after this point would write to a closed
            // stream.
            if (writer != null)
            {
                writer.Close();
                writer.Dispose();
            }
        }

        private void FrmMain_Load(object sender, System.EventArgs e)
        {
            string TRGPath = Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName);
            // The license must be set before the codec reads or saves any image.
            Leadtools.RasterSupport.SetLicense(NFil.GetFullPath(TRGPath, "lead.lic"), "YOUR_LEADTOOLS_DEVELOPER_KEY");
            //タイムアウトになるまで待つ//6万ミリ秒(60秒)
            if (Environment.GetCommandLineArgs().Length > 1)
            {
                // With any command-line argument the form waits 60 seconds before loading the
                // saved path.
                System.Threading.Thread.Sleep(60000);
            }
            //レジストリから保存しておいたPATHをロード
            using (RegistryKey RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\Cyvinex\DE\Temp"))
            {
                if ((RegKey != null))
                {
                    tFil.Text = Conversions.ToString(RegKey.GetValue("ASAHI_RELAY", ""));
                    RegKey.Close();
                }
            }
            var TRG = Cyvinex.My.MyProject.Computer.Screen.WorkingArea;

            // Places the window in the bottom-right corner of the working area with a 5 pixel
            // margin.
            this.Location = new Point(TRG.Width - this.Width - 5, TRG.Height - this.Height - 5);

            // Polling starts on load only when the saved path is set, its parent folder exists and
            // the base folder exists; otherwise it waits for the start button.
            if (tFil.Text == "")
            {
                return;
            }

            // Only the parent of the watched folder is checked here; the watched folder itself is
            // checked on each tick.
            string bPath = Path.GetDirectoryName(tFil.Text);
            if (Directory.Exists(bPath) == false)
            {
                return;
            }

            if (Directory.Exists(gr.GetBaseFolder()) == false)
            {
                return;
            }

            Directory.CreateDirectory(NFil.GetFullPath(gr.GetBaseFolder(), "LOG\\Import"));
            NowRun = true;
            CmdStart.Text = "連携停止";
            Tim.Enabled = true;
            LogWrite("連携を開始しました");
        }
        private void CmdStart_Click(object sender, System.EventArgs e)
        {
            //Importフォルダがなかったら作る
            if (NFol.FolderExt(NFil.GetFullPath(gr.GetBaseFolder(), "LOG\\Import")) == false)
            {
                try
                {
                    // The log folder must exist before LogWrite first opens the daily file; a
                    // failure here is ignored.
                    Directory.CreateDirectory(NFil.GetFullPath(gr.GetBaseFolder(), "LOG\\Import"));
                }
                catch(Exception ex)
                {
                }
            }

            // The same button toggles polling, so a second press while running stops the timer.
            if (NowRun == true)
            {
                CmdStart.Text = "連携開始";
                Tim.Enabled = false;
                NowRun = false;
                LogWrite("連携を停止しました");
                return;
            }

            if (tFil.Text == "")
            {
                LogWrite("連携フォルダにアクセスできません");
                return;
            }
            //親フォルダを取得
            string bPath = Path.GetDirectoryName(tFil.Text);

            if (Directory.Exists(bPath) == false)
            {
                LogWrite("連携フォルダにアクセスできません");
                return;
            }

            if (Directory.Exists(gr.GetBaseFolder()) == false)
            {
                // This message goes only to the screen, not to the log file.
                LOG.Text += "DCFフォルダにアクセスできません" + "\r\n";
                return;
            }

            NowRun = true;
            CmdStart.Text = "連携停止";
            Tim.Enabled = true;
            LogWrite("連携を開始しました");
        }

        private void Tim_Tick(object sender, System.EventArgs e)
        {
            // The timer is stopped while a batch runs so a slow batch cannot overlap the next
            // tick; it is re-enabled only at the end of a completed pass.
            Tim.Enabled = false;
            LogWrite("連携作業を開始します");
            // If either folder disappears, polling stops and the user must press start again.
            if (Directory.Exists(tFil.Text) == false)
            {
                LogWrite("連携フォルダにアクセスできません");
                CmdStart.Text = "連携開始";
                Tim.Enabled = false;
                NowRun = false;
                return;
            }

            if (Directory.Exists(gr.GetBaseFolder()) == false)
            {
                LogWrite("DCFフォルダにアクセスできません");
                CmdStart.Text = "連携開始";
                Tim.Enabled = false;
                NowRun = false;
                return;
            }

            DirectoryInfo di = new DirectoryInfo(tFil.Text);

            foreach (FileInfo file in di.GetFiles("*.jpg"))
            {

                try
                {
                    var FilName = Path.GetFileNameWithoutExtension(file.Name);
                    // Expected file name is "<record number>_<code>", for example "1234_00121"
                    // splits into "1234" and "00121"; names without exactly one underscore are
                    // skipped and left in place.
                    var h = FilName.Split('_');
                    if (h.Length == 2)
                    {
                        //出力フォルダを作る
                        string KartePath = h[0];
                        // The record number selects the patient's folder, and output goes to its
                        // Import subfolder.
                        string TRG = Path.Combine(gr.GetPatientFolder(KartePath), "Import");
                        if (NFol.FolderExt(TRG) == false)
                        {
                            Directory.CreateDirectory(TRG);
                        }

                        ImageInfomation info = new ImageInfomation();
                        info.ExeID = ExeIDEnum.Asahi;
                        //1
                        info.ID = h[1].Substring(0, 4);

                        //出力先JPGPATH
                        string OutJpg = Path.Combine(TRG, info.ID + ".jpg");
                        string OutXml = Path.Combine(TRG, info.ID + ".xml");

                        //2
                        switch (h[1].Substring(4, 1))
                        {
                            case "0":
                                info.ImageType = ImageTypeEnum.Panorama;
                                break;
                            case "1":
                                info.ImageType = ImageTypeEnum.Dental;
                                break;
                            case "2":
                                info.ImageType = ImageTypeEnum.IntraOral;
                                break;
                            case "3":
                                info.ImageType = ImageTypeEnum.Cephalo;
                                break;
                        }
                        try
                        {
                            // The image date comes from the first ImageDescription comment, read
                            // as "yyyy?MM?dd" at offsets 0, 5 and 8; if it is too short or not a
                            // date, the file's last write date is used instead.
                            var Comments = codec.ReadComments(file.FullName, 1);
                            foreach (RasterCommentMetadata Comment in Comments)
                            {
                                if (Comment.Type == RasterCommentMetadataType.ImageDescription)
                                {
                                    string Str = Comment.ToAscii();
                                    try
                                    {
                                        info.ImageDate = Conversions.ToDate(Str.Substring(0, 4) + "/" + Str.Substring(5, 2) + "/" + Str.Substring(8, 2));
                                    }
                                    catch (Exception ex)
                                    {
                                        info.ImageDate = Conversions.ToDate(file.LastWriteTime.ToString("yyyy/MM/dd"));
                                    }
                                    break;
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                        }

                        // If no description comment was found, ImageDate is still
                        // DateTime.MinValue, so the file date is used.
                        if (DateTime.Compare(info.ImageDate, DateTime.MinValue) == 0)
                        {
                            info.ImageDate = Conversions.ToDate(file.LastWriteTime.ToString("yyyy/MM/dd"));
                        }

                        if (info.ImageType == ImageTypeEnum.Dental)
                        {
                            // For dental images, characters six and seven give a position 1 to 32;
                            // for example 09 maps to 21 and 25 maps to 31. A non-numeric value or
                            // one outside this range marks no tooth.
                            string T = h[1].Substring(5, 2);
                            if (Information.IsNumeric(T))
                            {
                                int Num = Conversions.ToInteger(T);
                                int tID = 0;
                                switch (Num)
                                {
                                    case 1:
                                        tID = 11;
                                        break;
                                    case 2:
                                        tID = 12;
                                        break;
                                    case 3:
                                        tID = 13;
                                        break;
                                    case 4:
                                        tID = 14;
                                        break;
                                    case 5:
                                        tID = 15;
                                        break;
                                    case 6:
                                        tID = 16;
                                        break;
                                    case 7:
                                        tID = 17;
                                        break;
                                    case 8:
                                        tID = 18;
                                        break;
                                    case 9:
                                        tID = 21;
                                        break;
                                    case 10:
                                        tID = 22;
                                        break;
                                    case 11:
                                        tID = 23;
                                        break;
                                    case 12:
                                        tID = 24;
                                        break;
                                    case 13:
                                        tID = 25;
                                        break;
                                    case 14:
                                        tID = 26;
                                        break;
                                    case 15:
                                        tID = 27;
                                        break;
                                    case 16:
                                        tID = 28;
                                        break;
                                    case 17:
                                        tID = 41;
                                        break;
                                    case 18:
                                        tID = 42;
                                        break;
                                    case 19:
                                        tID = 43;
                                        break;
                                    case 20:
                                        tID = 44;
                                        break;
                                    case 21:
                                        tID = 45;
                                        break;
                                    case 22:
                                        tID = 46;
                                        break;
                                    case 23:
                                        tID = 47;
                                        break;
                                    case 24:
                                        tID = 48;
                                        break;
                                    case 25:
                                        tID = 31;
                                        break;
                                    case 26:
                                        tID = 32;
                                        break;
                                    case 27:
                                        tID = 33;
                                        break;
                                    case 28:
                                        tID = 34;
                                        break;
                                    case 29:
                                        tID = 35;
                                        break;
                                    case 30:
                                        tID = 36;
                                        break;
                                    case 31:
                                        tID = 37;
                                        break;
                                    case 32:
                                        tID = 38;
                                        break;
                                }
                                if (tID > 0)
                                {
                                    // Index tID in D is marked "1"; D has 91 slots, so the highest
                                    // mapped value, 48, fits.
                                    info.D[tID] = "1";
                                }
                            }
                        }

                        //Jpgファイルを出力先に移動する
                        RasterImage img = codec.Load(file.FullName);
                        //Jpgファイルに移動
                        codec.Save(img, OutJpg, RasterImageFormat.Jpeg, 24);
                        // The source file is deleted only after the XML is saved; if saving fails
                        // the source stays and is processed again on the next tick.
                        if (GlobalRegistry.NXmlClass.SaveXmlClass(OutXml, info, typeof(ImageInfomation), false) == true)
                        {
                            NFil.FileDelete(file.FullName);
                            LogWrite("カルテ番号：" + KartePath + " ID:" + info.ID + "を保存しました");
                        }
                    }

                }
                catch (Exception ex)
                {
                    // A failing file is logged and left in place, and the loop carries on with the
                    // next file.
                    LogWrite(file.FullName);
                    LogWrite(ex.Message.ToString());
                }
            }
            Tim.Enabled = true;
            LogWrite("連携作業が正常に終了しました");
        }
        //**********************************************
        //
        // LOGウインドウにテキストを表示し、LOGファイルに情報を書き込む
        //
        //**********************************************
        private void LogWrite(string Txt)
        {
            if (writer == null)
            {
                // The file name takes today's date when it is first opened and is kept open, so a
                // run past midnight keeps writing to the earlier day's file.
                writer = new StreamWriter(NFil.GetFullPath(gr.GetBaseFolder(), "LOG\\Import\\" + "Asahi" + DateTime.Today.ToString("yyyyMMdd") + ".txt"), true);
            }
            if (writer != null)
            {
                writer.WriteLine(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") + " " + Txt);
                writer.Flush();
            }

            // The whole log text is rebuilt on every call, so the on-screen log grows without
            // limit while the form stays open.
            LOG.Text = LOG.Text + DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") + " " + Txt + "\r\n";
            LOG.SelectionStart = this.LOG.Text.Length;
            LOG.ScrollToCaret();
        }

        private void CmdClose_Click(object sender, System.EventArgs e)
        {
            if (MessageBox.Show("連携プロセスを終了してもよろしいですか", "", MessageBoxButtons.OKCancel) == DialogResult.Cancel)
            {
                return;
            }
            // Must be set before Close so FormClosing does not cancel the close.
            EndFlg = true;
            this.Close();
        }

        private void NI_DoubleClick(object sender, EventArgs e)
        {
            this.Visible = true;
            // Reverses the hide-to-tray done in FormClosing.
            this.ShowInTaskbar = true;
            this.WindowState = FormWindowState.Normal;
            NI.Visible = false;
            this.Activate();
        }
    }
}
