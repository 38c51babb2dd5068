using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace Cyvinex
{
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public partial class FrmMain : System.Windows.Forms.Form
	{
		
		//フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
				base.Dispose(disposing);
			}
		}
		
		//Windows フォーム デザイナで必要です。
		private System.ComponentModel.IContainer components;
		
		//メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
		//Windows フォーム デザイナを使用して変更できます。  
		//コード エディタを使って変更しないでください。
		[global::System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmMain));
			this.Sp = new System.Windows.Forms.SplitContainer();
			this.CmdClose = new System.Windows.Forms.Button();
			this.CmdStart = new System.Windows.Forms.Button();
			this.Label1 = new System.Windows.Forms.Label();
			this.CmdFolder = new System.Windows.Forms.Button();
			this.tFil = new System.Windows.Forms.TextBox();
			this.LOG = new System.Windows.Forms.TextBox();
			this.Tim = new System.Windows.Forms.Timer(this.components);
			this.NI = new System.Windows.Forms.NotifyIcon(this.components);
			this.FBD = new System.Windows.Forms.FolderBrowserDialog();
			((System.ComponentModel.ISupportInitialize)this.Sp).BeginInit();
			this.Sp.Panel1.SuspendLayout();
			this.Sp.Panel2.SuspendLayout();
			this.Sp.SuspendLayout();
			this.SuspendLayout();
			//
			//Sp
			//
			this.Sp.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Sp.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
			this.Sp.Location = new System.Drawing.Point(0, 0);
			this.Sp.Name = "Sp";
			this.Sp.Orientation = System.Windows.Forms.Orientation.Horizontal;
			//
			//Sp.Panel1
			//
			this.Sp.Panel1.Controls.Add(this.CmdClose);
			this.Sp.Panel1.Controls.Add(this.CmdStart);
			this.Sp.Panel1.Controls.Add(this.Label1);
			this.Sp.Panel1.Controls.Add(this.CmdFolder);
			this.Sp.Panel1.Controls.Add(this.tFil);
			//
			//Sp.Panel2
			//
			this.Sp.Panel2.Controls.Add(this.LOG);
			this.Sp.Size = new System.Drawing.Size(468, 402);
			this.Sp.SplitterDistance = 73;
			this.Sp.TabIndex = 1;
			//
			//CmdClose
			//
			this.CmdClose.Location = new System.Drawing.Point(381, 41);
			this.CmdClose.Name = "CmdClose";
			this.CmdClose.Size = new System.Drawing.Size(75, 23);
			this.CmdClose.TabIndex = 4;
			this.CmdClose.Text = "終了";
			this.CmdClose.UseVisualStyleBackColor = true;
			//
			//CmdStart
			//
			this.CmdStart.Location = new System.Drawing.Point(300, 41);
			this.CmdStart.Name = "CmdStart";
			this.CmdStart.Size = new System.Drawing.Size(75, 23);
			this.CmdStart.TabIndex = 3;
			this.CmdStart.Text = "連携開始";
			this.CmdStart.UseVisualStyleBackColor = true;
			//
			//Label1
			//
			this.Label1.AutoSize = true;
			this.Label1.Location = new System.Drawing.Point(12, 17);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(64, 12);
			this.Label1.TabIndex = 2;
			this.Label1.Text = "連携フォルダ";
			//
			//CmdFolder
			//
			this.CmdFolder.Location = new System.Drawing.Point(381, 12);
			this.CmdFolder.Name = "CmdFolder";
			this.CmdFolder.Size = new System.Drawing.Size(75, 23);
			this.CmdFolder.TabIndex = 1;
			this.CmdFolder.Text = "参照";
			this.CmdFolder.UseVisualStyleBackColor = true;
			//
			//tFil
			//
			this.tFil.Location = new System.Drawing.Point(92, 14);
			this.tFil.Name = "tFil";
			this.tFil.Size = new System.Drawing.Size(283, 19);
			this.tFil.TabIndex = 0;
			//
			//LOG
			//
			this.LOG.BackColor = System.Drawing.Color.White;
			this.LOG.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LOG.Location = new System.Drawing.Point(0, 0);
			this.LOG.Multiline = true;
			this.LOG.Name = "LOG";
			this.LOG.ReadOnly = true;
			this.LOG.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.LOG.Size = new System.Drawing.Size(468, 325);
			this.LOG.TabIndex = 0;
			//
			//Tim
			//
			this.Tim.Interval = 60000;
			//
			//NI
			//
			this.NI.Icon = ((System.Drawing.Icon)(resources.GetObject("NI.Icon")));
			this.NI.Text = "達人プラス SIRONA連携";
			//
			//FrmMain
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(468, 402);
			this.Controls.Add(this.Sp);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "FrmMain";
			this.Text = "Tatsujin Plus Asahi Checker";
			this.Sp.Panel1.ResumeLayout(false);
			this.Sp.Panel1.PerformLayout();
			this.Sp.Panel2.ResumeLayout(false);
			this.Sp.Panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.Sp).EndInit();
			this.Sp.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		internal virtual SplitContainer Sp {
			get {
				return _Sp;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				_Sp = value;
			}
		}
		private SplitContainer _Sp;
		internal virtual System.Windows.Forms.Button CmdStart {
			get {
				return _CmdStart;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				if (_CmdStart != null) {
					_CmdStart.Click -= CmdStart_Click;
				}
				_CmdStart = value;
				if (_CmdStart != null) {
					_CmdStart.Click += CmdStart_Click;
				}
			}
		}
		private System.Windows.Forms.Button _CmdStart;
		internal virtual System.Windows.Forms.Label Label1 {
			get {
				return _Label1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				_Label1 = value;
			}
		}
		private System.Windows.Forms.Label _Label1;
		internal virtual System.Windows.Forms.Button CmdFolder {
			get {
				return _CmdFolder;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				if (_CmdFolder != null) {
					_CmdFolder.Click -= CmdFolder_Click;
				}
				_CmdFolder = value;
				if (_CmdFolder != null) {
					_CmdFolder.Click += CmdFolder_Click;
				}
			}
		}
		private System.Windows.Forms.Button _CmdFolder;
		internal virtual System.Windows.Forms.TextBox tFil {
			get {
				return _tFil;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				_tFil = value;
			}
		}
		private System.Windows.Forms.TextBox _tFil;
		internal virtual System.Windows.Forms.TextBox LOG {
			get {
				return _LOG;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				_LOG = value;
			}
		}
		private System.Windows.Forms.TextBox _LOG;
		internal virtual System.Windows.Forms.Timer Tim {
			get {
				return _Tim;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				if (_Tim != null) {
					_Tim.Tick -= Tim_Tick;
				}
				_Tim = value;
				if (_Tim != null) {
					_Tim.Tick += Tim_Tick;
				}
			}
		}
		private System.Windows.Forms.Timer _Tim;
		internal virtual System.Windows.Forms.Button CmdClose {
			get {
				return _CmdClose;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				if (_CmdClose != null) {
					_CmdClose.Click -= CmdClose_Click;
				}
				_CmdClose = value;
				if (_CmdClose != null) {
					_CmdClose.Click += CmdClose_Click;
				}
			}
		}
		private System.Windows.Forms.Button _CmdClose;
		internal virtual System.Windows.Forms.NotifyIcon NI {
			get {
				return _NI;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				if (_NI != null) {
					_NI.DoubleClick -= NI_DoubleClick;
				}
				_NI = value;
				if (_NI != null) {
					_NI.DoubleClick += NI_DoubleClick;
				}
			}
		}
		private System.Windows.Forms.NotifyIcon _NI;
		internal virtual System.Windows.Forms.FolderBrowserDialog FBD {
			get {
				return _FBD;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				_FBD = value;
			}
		}
		private System.Windows.Forms.FolderBrowserDialog _FBD;
	}
}
