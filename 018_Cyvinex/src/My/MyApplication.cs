namespace Cyvinex.My {
    using System.CodeDom.Compiler;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.ApplicationServices;
    using Microsoft.VisualBasic.CompilerServices;
    using System.Windows.Forms;
    using Microsoft.Win32;
    
    
    [GeneratedCode("MyTemplate", "10.0.0.0")]
    internal class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase {
        /// <summary>
        /// Starts the program on its one form, the default instance of FrmMain.
        /// </summary>
        [global::System.STAThread]
        internal static void Main() {
            Application.Run(MyProject.Forms.FrmMain);
        }
    }
}
