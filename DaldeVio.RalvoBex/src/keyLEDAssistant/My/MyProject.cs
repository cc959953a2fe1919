/*
 * Keeps one MyApplication, made by the static field initializer, and returns that same instance
 * from the read-only Application property. The two module attributes let Visual Basic code reach
 * Application without naming MyProject.
 */
namespace DaldeVio.RalvoBex.keyLEDAssistant.My
{
    [global::Microsoft.VisualBasic.HideModuleNameAttribute()]
    [global::Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute()]
    internal sealed class MyProject
    {
        private static readonly global::DaldeVio.RalvoBex.keyLEDAssistant.My.MyApplication application = new global::DaldeVio.RalvoBex.keyLEDAssistant.My.MyApplication();

        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Application")]
        internal static global::DaldeVio.RalvoBex.keyLEDAssistant.My.MyApplication Application
        {
            get
            {
                return application;
            }
        }
    }
}
