namespace talneLix;

using System.Reflection;
using VERSION = System.Version;

[Microsoft.VisualBasic.CompilerServices.StandardModule()]
internal static class VersionInfo
{
        internal const bool IsBeta = false;

        internal static VERSION MyFileVersion()
        {
            return Assembly.GetExecutingAssembly().GetName().Version;
        }

        internal static VERSION My3PartFileVersion()     // Without the revision component
        {
            VERSION V = MyFileVersion();
            return new VERSION(V.Major, V.Minor, V.Build);
        }
}
