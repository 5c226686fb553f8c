using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Configuration;

namespace Prilelia.Excelerator.My
{
[GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"), EditorBrowsable(EditorBrowsableState.Advanced)]
internal sealed class MySettings : System.Configuration.ApplicationSettingsBase
{
    public static MySettings Default
    {
        get
        {
            return defaultInstance;
        }
    }

    private static MySettings defaultInstance = ((MySettings)(SettingsBase.Synchronized(new MySettings())));
}
}
