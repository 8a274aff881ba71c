using System.Reflection;
using System.Runtime.InteropServices;

[assembly: AssemblyTitle("MacroProjectCsharp")]
[assembly: AssemblyDescription("")]
[assembly: AssemblyProduct("MacroProjectCsharp")]
[assembly: ComVisible(false)]
[assembly: Guid("ada69b42-c3ec-467c-8e6f-01f935e70975")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
