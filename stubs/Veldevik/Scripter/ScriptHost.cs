// Stand-in for Veldevik.Scripter.ScriptHost (Veldevik library): where a compiled script module goes
// and what the last compile reported.
using System.Reflection;

namespace Veldevik.Scripter
{
    public class ScriptHost
    {
        internal ScriptHost()
        {
            CompilerErrors = new ScriptCompilationDiagnostic[0];
        }

        /// <summary>File name of the module; a name is made up when none is given.</summary>
        public string AssemblyFileName { get; set; }

        /// <summary>True writes the module into ModulesDirectoryPath, false keeps it in memory.</summary>
        public bool GenerateModulesOnDisk { get; set; }

        public string ModulesDirectoryPath { get; set; }

        /// <summary>Full path of the module written by the last successful compile (null when kept
        /// in memory).</summary>
        public string ExecutableModulePath { get; internal set; }

        public bool CompileFailed { get; internal set; }

        /// <summary>Errors and warnings of the last compile.</summary>
        public ScriptCompilationDiagnostic[] CompilerErrors { get; internal set; }

        /// <summary>The image of the last module compiled.</summary>
        internal byte[] ModuleImage { get; set; }

        internal byte[] SymbolsImage { get; set; }

        private Assembly scriptAssembly;

        /// <summary>The last module compiled, loaded into this process on first use.</summary>
        internal Assembly ScriptAssembly
        {
            get
            {
                if (scriptAssembly == null && ModuleImage != null)
                {
                    scriptAssembly = ExecutableModulePath != null
                        ? Assembly.LoadFrom(ExecutableModulePath)
                        : Assembly.Load(ModuleImage, SymbolsImage);
                }
                return scriptAssembly;
            }
        }

        internal void ResetModule()
        {
            scriptAssembly = null;
            ModuleImage = null;
            SymbolsImage = null;
            ExecutableModulePath = null;
        }
    }
}
