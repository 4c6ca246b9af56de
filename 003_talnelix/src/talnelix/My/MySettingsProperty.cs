/*
 * Exposes the shared MySettings.Default instance through one property, so every reader of
 * My.Settings gets the same settings object.
 */
namespace talneLix.My;

using System.CodeDom.Compiler;
using System.ComponentModel.Design;
using System.Diagnostics;

[DebuggerNonUserCode()]
[global::Microsoft.VisualBasic.HideModuleName()]
[global::Microsoft.VisualBasic.CompilerServices.StandardModule()]
internal static class MySettingsProperty
{
        [HelpKeyword("My.Settings")]
        internal static global::talneLix.My.MySettings Settings
        {
            get
            {
                return global::talneLix.My.MySettings.Default;
            }
        }
}
