/*
 * Validates a file path given on the command line, loads it through MasterImport and shows two of
 * its loaded strings, exiting with a message on any failure. OK registers the data and closes only
 * when registration reports it is finished.
 */
using System;
using System.Windows;
using System.IO;

namespace Cyvinex
{
    /// <summary>
    /// MainWindow.xaml の相互作用ロジック
    /// </summary>
    public partial class MainWindow : System.Windows.Window
    {

        public MainWindow()
        {
            // この呼び出しはデザイナーで必要です。
            InitializeComponent();

            // Index 0 holds the executable path, so a length of 1 means no file was passed.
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

            // An empty string means success; any other text is the error to show.
            string msg = Imp.Open(cfn);
            if (msg != "")
            {
                System.Windows.MessageBox.Show(msg);
                System.Environment.Exit(0);
            }
            this.tLayout1.Text = Imp.sList[0];
            this.tLayout2.Text = Imp.sList[1];
        }

        private void CmdCancel_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void CmdOK_Click(object sender, RoutedEventArgs e)
        {
            bool Ends;
            // Register returns the message to display and sets Ends; the window stays open when
            // Ends is false.
            System.Windows.MessageBox.Show(Imp.Register(out Ends));
            if (Ends)
            {
                Close();
            }
        }

        /// <summary>
        /// Field initializers run before the constructor body, so Imp already exists when the
        /// constructor calls Open.
        /// </summary>
        private readonly MasterImport Imp = new MasterImport(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData));
    }
}
