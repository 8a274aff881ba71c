Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("MacroProjectVB")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyProduct("MacroProjectVB")>
<Assembly: ComVisible(False)>
<Assembly: Guid("ada69b42-c3ec-467c-8e6f-01f935e70975")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
