/*
 * Lets the user choose a data folder, kept as the BaseFolder value in an HKLM registry key, and
 * keeps up to five earlier folders as HIST1 to HIST5. The constructor loads the current folder and
 * the history into both the combo box and the hist array. CmdFolder_Click only fills the combo
 * text from a folder dialog. CmdOK_Click checks whatever text the combo holds, writes the new
 * folder, rebuilds the history from hist and closes the form. The hist array is the only state
 * that loading and saving share.
 */
namespace Cyvinex
{
	using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.IO;
    using Microsoft.Win32;
    using Microsoft.VisualBasic.MyServices.Internal;
    using My;

    [DesignerGenerated]
    public class FrmMain : global::System.Windows.Forms.Form
    {

        private global::System.ComponentModel.IContainer components;

        /// <summary>
        /// Slot 0 holds the BaseFolder read at startup, and slots 1 to 5 hold HIST1 to HIST5 at
        /// matching indexes. An empty history value therefore leaves a null gap rather than
        /// shifting later entries down.
        /// </summary>
        private string[] hist;

        
        [global::System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                // Runs in finally so the form itself is still released if disposing the designer
                // components throws.
                base.Dispose(disposing);
            }
        }

        [global::System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			global::System.ComponentModel.ComponentResourceManager resources = new global::System.ComponentModel.ComponentResourceManager(typeof(FrmMain));
			this.CmdOK = new System.Windows.Forms.Button();
			this.Txt = new System.Windows.Forms.ComboBox();
			this.Lbl = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.CmdFolder = new System.Windows.Forms.Button();
			this.FBD = new System.Windows.Forms.FolderBrowserDialog();
			this.SuspendLayout();
			//
			//CmdOK
			//
			this.CmdOK.Location = new System.Drawing.Point(317, 84);
			this.CmdOK.Name = "CmdOK";
			this.CmdOK.Size = new System.Drawing.Size(75, 23);
			this.CmdOK.TabIndex = 3;
			this.CmdOK.Text = "更新";
			this.CmdOK.UseVisualStyleBackColor = true;
			//
			//Txt
			//
			this.Txt.FormattingEnabled = true;
			this.Txt.Location = new System.Drawing.Point(12, 38);
			this.Txt.Name = "Txt";
			this.Txt.Size = new System.Drawing.Size(331, 20);
			this.Txt.TabIndex = 1;
			//
			//Lbl
			//
			this.Lbl.AutoSize = true;
			this.Lbl.Location = new System.Drawing.Point(12, 61);
			this.Lbl.Name = "Lbl";
			this.Lbl.Size = new System.Drawing.Size(0, 12);
			this.Lbl.TabIndex = 2;
			//
			//Label2
			//
			this.Label2.AutoSize = true;
			this.Label2.Location = new System.Drawing.Point(12, 9);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(199, 12);
			this.Label2.TabIndex = 0;
			this.Label2.Text = "達人プラスデータフォルダを選択して下さい";
			//
			//CmdFolder
			//
			this.CmdFolder.Location = new System.Drawing.Point(349, 36);
			this.CmdFolder.Name = "CmdFolder";
			this.CmdFolder.Size = new System.Drawing.Size(48, 23);
			this.CmdFolder.TabIndex = 2;
			this.CmdFolder.Text = "参照";
			this.CmdFolder.UseVisualStyleBackColor = true;
			//
			//FrmMain
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(401, 119);
			this.Controls.Add(this.CmdFolder);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.Lbl);
			this.Controls.Add(this.Txt);
			this.Controls.Add(this.CmdOK);
			this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
			this.Name = "FrmMain";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "達人プラス\u3000データフォルダの変更";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		internal virtual System.Windows.Forms.Button CmdOK {
			get { return _CmdOK; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // Removing a freshly built delegate works because delegates compare equal by
                // target and method. Replacing the button therefore moves the Click handler to the
                // new control rather than attaching it twice. The assignment in
                // InitializeComponent is what first wires up CmdOK_Click.
                EventHandler value_CmdOK_Click = new EventHandler(CmdOK_Click);
                if ((_CmdOK != null)) {
                    _CmdOK.Click -= value_CmdOK_Click;
                }
                _CmdOK = value;
                if ((_CmdOK != null)) {
                    _CmdOK.Click += value_CmdOK_Click;
                }
            }
		}
		internal virtual System.Windows.Forms.ComboBox Txt {
			get { return _Txt; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                _Txt = value;
            }
		}
		internal virtual System.Windows.Forms.Label Lbl {
			get { return _Lbl; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                _Lbl = value;
            }
		}
		internal virtual System.Windows.Forms.Label Label2 {
			get { return _Label2; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                _Label2 = value;
            }
		}
		internal virtual System.Windows.Forms.Button CmdFolder {
			get { return _CmdFolder; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // This is the same handler swap as for CmdOK; the assignment in
                // InitializeComponent is what attaches CmdFolder_Click.
                EventHandler value_CmdFolder_Click = new EventHandler(CmdFolder_Click);
                if ((_CmdFolder != null)) {
                    _CmdFolder.Click -= value_CmdFolder_Click;
                }
                _CmdFolder = value;
                if ((_CmdFolder != null)) {
                    _CmdFolder.Click += value_CmdFolder_Click;
                }
            }
		}
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("CmdOK")]
        private System.Windows.Forms.Button _CmdOK;

        [global::System.Runtime.CompilerServices.AccessedThroughProperty("Txt")]
        private System.Windows.Forms.ComboBox _Txt;

        [global::System.Runtime.CompilerServices.AccessedThroughProperty("Lbl")]
        private System.Windows.Forms.Label _Lbl;

        [global::System.Runtime.CompilerServices.AccessedThroughProperty("Label2")]
        private System.Windows.Forms.Label _Label2;

        [global::System.Runtime.CompilerServices.AccessedThroughProperty("CmdFolder")]
        private System.Windows.Forms.Button _CmdFolder;

		internal virtual System.Windows.Forms.FolderBrowserDialog FBD {
			get { return _FBD; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				_FBD = value;
			}
		}
        [global::System.Runtime.CompilerServices.AccessedThroughProperty("FBD")]
        private System.Windows.Forms.FolderBrowserDialog _FBD;

		public FrmMain()
		{
			hist = new  string[6];
			
			// Must run before the registry reads below, which use Txt and Lbl.
			InitializeComponent();
			
			// OpenSubKey returns null when the key is absent, so on a first run the form opens
			// with an empty combo and a blank label.
			using (RegistryKey RK = Registry.LocalMachine.OpenSubKey(@"Software\Cyvinex\DE"))
			{
				if (RK != null)
				{
					string Folder = Conversions.ToString(RK.GetValue("BaseFolder", ""));
					if (Operators.CompareString(Folder, "", false) != 0)
					{
						hist[0] = Folder;
						Txt.Items.Add(Folder);
						Txt.SelectedIndex = 0;
						// A folder that no longer exists stays selected; only the label warns that
						// it is not connected.
						if (!Directory.Exists(Folder))
						{
							Lbl.Text = "現在接続されていません";
						}
					}
					else
					{
						Txt.SelectedIndex = -1;
					}
					RK.Close();
				}
			}
			
			using (RegistryKey RK = Registry.LocalMachine.OpenSubKey(@"Software\Cyvinex\DE\History"))
			{
				if (RK != null)
				{
					int I = 1;
					do
					{
						string Folder = Conversions.ToString(RK.GetValue("HIST" + Conversions.ToString(I), ""));
						if (Operators.CompareString(Folder, "", false) != 0)
						{
							Txt.Items.Add(Folder);
							hist[I] = Folder;
						}
						I = (I + 1);
					} while (I <= 5);
					RK.Close();
				}
			}
		}
		
		private void CmdOK_Click(object sender, EventArgs e)
		{
			// Txt.Text is read rather than the selected item, so a typed path, a picked history
			// entry and a path filled in by CmdFolder_Click all take the same route.
			string Folder = Txt.Text;
			
			// The Iin.xml check is repeated here because the combo text can be edited by hand
			// after CmdFolder_Click has checked it.
			if (Directory.Exists(Folder) && File.Exists(Path.Combine(Folder, "Iin.xml")))
			{
				using (RegistryKey RK = Registry.LocalMachine.CreateSubKey(@"Software\Cyvinex\DE"))
				{
					if (RK != null)
					{
						RK.SetValue("BaseFolder", Folder, RegistryValueKind.String);
						using (RegistryKey HK = Registry.LocalMachine.CreateSubKey(@"Software\Cyvinex\DE\History"))
						{
							if (HK != null)
							{
								int I;
								// All five slots are blanked first, so when fewer entries are
								// written below, older values beyond the new count do not survive.
								HK.SetValue("HIST1", "", RegistryValueKind.String);
								HK.SetValue("HIST2", "", RegistryValueKind.String);
								HK.SetValue("HIST3", "", RegistryValueKind.String);
								HK.SetValue("HIST4", "", RegistryValueKind.String);
								HK.SetValue("HIST5", "", RegistryValueKind.String);
								I = 1;
								// Candidates are the old BaseFolder followed by the old history in
								// order, skipping empty slots and any entry equal to the new
								// folder when both are lowercased. For example, hist = {A, B,
								// null, C, null, null} with Folder "b" writes HIST1=A and HIST2=C.
								// With six usable entries the loop stops after five, so hist[5] is
								// dropped.
								for (int J = 0; J <= 5; J++)
								{
									if (!String.IsNullOrEmpty(hist[J]) && Operators.CompareString(Strings.StrConv(hist[J], VbStrConv.Lowercase, 0), Strings.StrConv(Folder, VbStrConv.Lowercase, 0), false) != 0)
									{
										HK.SetValue("HIST" + Conversions.ToString(I), hist[J]);
										
										I = (I + 1);
										if (I == 6)
										{
											break;
										}
									}
								}
								
								HK.Close();
							}
						}
						
						RK.Close();
						
						System.Windows.Forms.MessageBox.Show("更新しました");

	                    // The form closes only after a successful save; a failed check keeps it
	                    // open for another try.
	                    this.Close();
					}
				}
			}
			else
			{
				// A path that does not exist or holds no Iin.xml is refused with the same message
				// as in CmdFolder_Click.
				System.Windows.Forms.MessageBox.Show("達人プラスデータフォルダではありません");
			}
		}
		
		private void CmdFolder_Click(object sender, EventArgs e)
		{
			// Cancelling the dialog leaves the combo text unchanged.
			if (FBD.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				//'接続確認を行う
				string IinFile = Path.Combine(FBD.SelectedPath, "Iin.xml");
				
				if (File.Exists(IinFile))
				{
					Txt.Text = FBD.SelectedPath;
				}
				else
				{
					System.Windows.Forms.MessageBox.Show("達人プラスデータフォルダではありません");
				}
			}
		}
	}
}
