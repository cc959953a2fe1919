namespace DaldeVio.RalvoBex.keyLEDAssistant.My
{
    [global::Microsoft.VisualBasic.HideModuleNameAttribute()]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute()]
    internal sealed class MySettingsProperty
    {

        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")]
        internal static global::DaldeVio.RalvoBex.keyLEDAssistant.My.MySettings Settings
        {
            get
            {
                return global::DaldeVio.RalvoBex.keyLEDAssistant.My.MySettings.Default;
            }
        }
    }
}
