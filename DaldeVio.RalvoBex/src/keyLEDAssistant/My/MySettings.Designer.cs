namespace DaldeVio.RalvoBex.keyLEDAssistant.My
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.0.0.0")]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    internal sealed partial class MySettings : global::System.Configuration.ApplicationSettingsBase
    {
        private static global::DaldeVio.RalvoBex.keyLEDAssistant.My.MySettings defaultInstance = (global::DaldeVio.RalvoBex.keyLEDAssistant.My.MySettings)Synchronized(new global::DaldeVio.RalvoBex.keyLEDAssistant.My.MySettings());

        public static global::DaldeVio.RalvoBex.keyLEDAssistant.My.MySettings Default
        {
            get
            {
                return defaultInstance;
            }
        }
    }
}
