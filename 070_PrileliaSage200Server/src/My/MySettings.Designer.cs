using System.CodeDom.Compiler;
using System.Configuration;
using System.Diagnostics;
 
using System.Runtime.CompilerServices;

namespace Prilelia.Sage200.Server.My
{
	[CompilerGenerated]
	[GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0")]
	internal sealed class MySettings : ApplicationSettingsBase
	{
		#region Public members

		public static MySettings Default
		{
			get
			{
				return defaultInstance;
			}
		}

		#endregion

		#region Non-public members

		private static MySettings defaultInstance = (MySettings)Synchronized(new MySettings());

		#endregion
	}

	[Microsoft.VisualBasic.HideModuleName]
	[DebuggerNonUserCode]
	internal static class MySettingsProperty
	{
		[System.ComponentModel.Design.HelpKeyword("My.Settings")]
		internal static MySettings Settings
		{
			get
			{
				return MySettings.Default;
			}
		}
	}
}
