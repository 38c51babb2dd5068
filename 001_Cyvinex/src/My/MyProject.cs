// The part of the Visual Basic My helper that this program's files call (My.Computer,
// My.Application), and its start, which runs the tray form FrmMain.
using System;
using Microsoft.VisualBasic.ApplicationServices;
using Microsoft.VisualBasic.Devices;

namespace Cyvinex.My
{
    internal static class MyProject
    {
        internal static Computer Computer { get; } = new Computer();

        private static MyApplication m_Application;
        internal static MyApplication Application => m_Application ?? (m_Application = new MyApplication());

        [STAThread]
        private static void Main()
        {
            System.Windows.Forms.Application.EnableVisualStyles();
            System.Windows.Forms.Application.Run(new FrmMain());
        }
    }

    internal class MyApplication : WindowsFormsApplicationBase
    {
    }
}
