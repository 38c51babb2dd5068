Partial Public Class WinKanjya
    Inherits System.Windows.Window

    '''<summary>
    '''CmdShinki コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdShinki As Global.System.Windows.Controls.Button

    '''<summary>
    '''CmdSave コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdSave As Global.System.Windows.Controls.Button

    '''<summary>
    '''Image1 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents Image1 As Global.System.Windows.Controls.Image

    '''<summary>
    '''CmdKoku コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdKoku As Global.System.Windows.Controls.Button

    '''<summary>
    '''LinMonshin コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents LinMonshin As Global.System.Windows.Shapes.Line

    '''<summary>
    '''CmdMonshin コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdMonshin As Global.System.Windows.Controls.Button

    '''<summary>
    '''LinDP コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents LinDP As Global.System.Windows.Shapes.Line

    '''<summary>
    '''CmdDentalPass コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdDentalPass As Global.System.Windows.Controls.Button

    '''<summary>
    '''LinDP2 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents LinDP2 As Global.System.Windows.Shapes.Line

    '''<summary>
    '''CmdDentalPassPrint コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdDentalPassPrint As Global.System.Windows.Controls.Button

    '''<summary>
    '''LinQR コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents LinQR As Global.System.Windows.Shapes.Line

    '''<summary>
    '''CmdQR コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdQR As Global.System.Windows.Controls.Button

    '''<summary>
    '''LinList コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents LinList As Global.System.Windows.Shapes.Line

    '''<summary>
    '''CmdList コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdList As Global.System.Windows.Controls.Button

    '''<summary>
    '''LList コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents LList As Global.System.Windows.Shapes.Line

    '''<summary>
    '''CmdDelete コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdDelete As Global.System.Windows.Controls.Button

    '''<summary>
    '''CmdClose コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdClose As Global.System.Windows.Controls.Button

    '''<summary>
    '''tKarute コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tKarute As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''CmdNewNo コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdNewNo As Global.System.Windows.Controls.Button

    '''<summary>
    '''tName コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tName As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock3 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock3 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tFurigana コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tFurigana As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock6 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock6 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tTanjyobi コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tTanjyobi As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''CmdCal コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdCal As Global.System.Windows.Controls.Button

    '''<summary>
    '''RbMale コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents RbMale As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RbFemale コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents RbFemale As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''tZIPL コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tZIPL As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tZIP コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tZIP As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock14 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock14 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tJ1 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tJ1 As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''tJ2 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tJ2 As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock15 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock15 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tJ3 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tJ3 As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''tJ4 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tJ4 As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock4 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock4 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tTEL コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tTEL As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock17 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock17 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tTEL2 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tTEL2 As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock18 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock18 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tMail コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tMail As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock7 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock7 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''CmbIshi コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmbIshi As Global.System.Windows.Controls.ComboBox

    '''<summary>
    '''CmdDrClear コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdDrClear As Global.System.Windows.Controls.Button

    '''<summary>
    '''TextBlock9 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock9 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''CmbEiseishi コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmbEiseishi As Global.System.Windows.Controls.ComboBox

    '''<summary>
    '''CmdDHClear コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdDHClear As Global.System.Windows.Controls.Button

    '''<summary>
    '''TextBlock12 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock12 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''tSyokai コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tSyokai As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''CmdSyokai コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdSyokai As Global.System.Windows.Controls.Button

    '''<summary>
    '''CmdClear コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdClear As Global.System.Windows.Controls.Button

    '''<summary>
    '''tPHyokabi コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tPHyokabi As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''CmdPCal コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdPCal As Global.System.Windows.Controls.Button

    '''<summary>
    '''BtnShisyu コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents BtnShisyu As Global.System.Windows.Controls.Button

    '''<summary>
    '''BtnShisyu1 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents BtnShisyu1 As Global.System.Windows.Controls.Button

    '''<summary>
    '''BtnShisyu2 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents BtnShisyu2 As Global.System.Windows.Controls.Button

    '''<summary>
    '''ChkKoketsuatsu コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkKoketsuatsu As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''ChkShinzo コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkShinzo As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''ChkKanzo コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkKanzo As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''ChkTonyobyo コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkTonyobyo As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''ChkKitsuen コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkKitsuen As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''ChkZensoku コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkZensoku As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''ChkKotsu コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkKotsu As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''ChkYotyuiyaku コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkYotyuiyaku As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''tYotyuiyakuString コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tYotyuiyakuString As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''tOthershikan コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tOthershikan As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''tBiko コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents tBiko As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextBlock11 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents TextBlock11 As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''ScrollViewer1 コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ScrollViewer1 As Global.System.Windows.Controls.ScrollViewer

    '''<summary>
    '''KbnPanel コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents KbnPanel As Global.System.Windows.Controls.WrapPanel

    '''<summary>
    '''ChkKarute コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ChkKarute As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''SQR コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents SQR As Global.System.Windows.Controls.Grid

    '''<summary>
    '''CmdOClose コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents CmdOClose As Global.System.Windows.Controls.Button

    '''<summary>
    '''ImgQR コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド
    '''変更するには、フィールドの宣言をコード ファイルから、指定子が WithEvents の
    '''デザイナー ファイルに移動します。
    '''</remarks>
    Friend WithEvents ImgQR As Global.System.Windows.Controls.Image
End Class
