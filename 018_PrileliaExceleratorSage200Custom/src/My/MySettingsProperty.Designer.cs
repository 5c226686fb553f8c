using Microsoft.VisualBasic;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace Prilelia.Excelerator.Sage200.Customers.My
{
  [HideModuleName]
  [DebuggerNonUserCode]
  [CompilerGenerated]
  internal static class MySettingsProperty
  {
    [HelpKeyword("My.Settings")]
    internal static MySettings Settings
    {
      get
      {
        return MySettings.Default;
      }
    }
  }
}
