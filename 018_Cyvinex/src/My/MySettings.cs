/*
 * An application settings class with a single default instance. The first read of Default
 * subscribes AutoSaveSettings to the Shutdown event of MyProject.Application, and that handler
 * saves the settings when SaveMySettingsOnExit is set. A double-checked lock attaches the handler
 * once, even when several threads read Default at the same time.
 */
namespace Cyvinex.My {
    using System.Diagnostics;
    
    
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0")]
    internal sealed class MySettings : global::System.Configuration.ApplicationSettingsBase {
        
        /// <summary>
        /// ApplicationSettingsBase.Synchronized returns a wrapper that locks around property
        /// access, and Default hands out that wrapper.
        /// </summary>
        private static MySettings defaultInstance = ((MySettings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new MySettings())));
        
        public MySettings() {
        }
        
        #region 自動保存設定
        /// <summary>
        /// Becomes true once, after the Shutdown handler is attached, and is never reset.
        /// </summary>
        private static bool addedHandler;

        private static object addedHandlerLockObject = new object();

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        private static void AutoSaveSettings(global::System.Object sender, global::System.EventArgs e) {
            if (global::Cyvinex.My.MyProject.Application.SaveMySettingsOnExit) {
                global::Cyvinex.My.MySettingsProperty.Settings.Save();
            }
        }
        #endregion
        
        public static MySettings Default {
            get {
                // The outer check skips the lock once the handler is attached. The inner check
                // stops a thread that was waiting on the lock from subscribing a second time.
                if (!addedHandler) {
                    lock (addedHandlerLockObject) {
                        if (!addedHandler) {
                            global::Cyvinex.My.MyProject.Application.Shutdown += new global::Microsoft.VisualBasic.ApplicationServices.ShutdownEventHandler(AutoSaveSettings);
                            addedHandler = true;
                        }
                    }
                }
                return defaultInstance;
            }
        }
    }
}
