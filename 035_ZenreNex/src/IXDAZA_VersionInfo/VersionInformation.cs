using System;
using System.Reflection;

namespace IXDAZA_VersionInfo
{
    /// <summary>
    /// The version of the running tools: the version of this assembly (major.minor.build), marked as a
    /// beta when its informational version says so.
    /// </summary>
    public static class VersionInformation
    {
        private static readonly Assembly ToolsAssembly = typeof(VersionInformation).Assembly;

        public static int MajorVersion => ToolsAssembly.GetName().Version.Major;

        public static int MinorVersion => ToolsAssembly.GetName().Version.Minor;

        public static int BuildVersion => Math.Max(ToolsAssembly.GetName().Version.Build, 0);

        public static bool IsBeta
        {
            get
            {
                var information = ToolsAssembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>();
                return information != null && information.InformationalVersion.ToLowerInvariant().Contains("beta");
            }
        }
    }
}
