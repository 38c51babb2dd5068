namespace Cyvinex.My
{
	/// <summary>
	/// My.Settings: the one MySettings instance of the program.
	/// </summary>
	[global::Microsoft.VisualBasic.HideModuleNameAttribute(), global::System.Diagnostics.DebuggerNonUserCodeAttribute(), global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
	internal sealed class MySettingsProperty
	{
		[global::System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")]
		internal static global::Cyvinex.My.MySettings Settings {
			get {
				return global::Cyvinex.My.MySettings.Default;
			}
		}
	}
}
