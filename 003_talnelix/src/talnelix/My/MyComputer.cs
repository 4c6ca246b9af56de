namespace talneLix.My;

using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;

// NOTE: This file is auto-generated; do not modify it directly.  To make changes,
//       or if you encounter build errors in this file, go to the Project Designer
//       (go to Project Properties or double-click the My Project node in
//       Solution Explorer), and make changes on the Application tab.
//
[EditorBrowsable(EditorBrowsableState.Never)]
[global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
internal class MyApplication : Microsoft.VisualBasic.ApplicationServices.ConsoleApplicationBase
{
    /// <summary>
    /// Required by the Visual Basic application model; it has no custom start-up logic.
    /// </summary>
    public MyApplication()
    {
    }
}

[EditorBrowsable(EditorBrowsableState.Never)]
[global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "11.0.0.0")]
internal class MyComputer : global::Microsoft.VisualBasic.Devices.Computer
{
    /// <summary>
    /// Gives access to the Visual Basic computer services with no added behaviour.
    /// </summary>
    [DebuggerHidden()]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public MyComputer()
    {
    }
}
