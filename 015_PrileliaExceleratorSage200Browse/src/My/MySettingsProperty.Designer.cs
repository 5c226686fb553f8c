namespace Prilelia.Excelerator.Sage200.Browses.My
{
    [global::Microsoft.VisualBasic.HideModuleName()]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal static class MySettingsProperty {
        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")]
        internal static global::Prilelia.Excelerator.Sage200.Browses.My.MySettings Settings {
            get {
                return global::Prilelia.Excelerator.Sage200.Browses.My.MySettings.Default;
            }
        }
    }
}
