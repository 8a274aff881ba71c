// Stand-in for Veldevik.Scripter.ScriptRun (Veldevik library): compiles a C# or Visual Basic script
// with Roslyn in process, into memory or onto disk. A debugger of the same program may hand in a
// rewriter (DebugRewriter, internal) that prepares Debug builds for stepping.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Emit;
using CS = Microsoft.CodeAnalysis.CSharp;
using VB = Microsoft.CodeAnalysis.VisualBasic;

[assembly: InternalsVisibleTo("Veldevik.Scripter.Debugger")]

namespace Veldevik.Scripter
{
    public class ScriptRun : IScriptRun
    {
        private static readonly string[] DefaultReferences =
        {
            "mscorlib.dll", "System.dll", "System.Core.dll", "System.Data.dll", "System.Drawing.dll",
            "System.Windows.Forms.dll", "System.Xml.dll", "System.Xml.Linq.dll", "Microsoft.CSharp.dll",
        };

        private static readonly string[] VisualBasicImports =
        {
            "Microsoft.VisualBasic", "System", "System.Collections", "System.Collections.Generic", "System.Linq",
        };

        private bool compiled;

        public ScriptRun()
        {
            ScriptSource = new ScriptSource(this);
            ScriptHost = new ScriptHost();
            ScriptLanguage = ScriptLanguage.CSharp;
            AssemblyKind = ScriptAssemblyKind.DynamicLibrary;
        }

        public ScriptLanguage ScriptLanguage { get; set; }

        public ScriptPlatform Platform { get; set; }

        public ScriptAssemblyKind AssemblyKind { get; set; }

        public ScriptMode ScriptMode { get; set; }

        public ScriptSource ScriptSource { get; private set; }

        public ScriptHost ScriptHost { get; private set; }

        public bool Compiled => compiled;

        /// <summary>Rewrites a compilation that has no errors before a Debug build is written.</summary>
        internal Func<Compilation, ScriptRun, Compilation> DebugRewriter { get; set; }

        internal IReadOnlyList<SyntaxTree> SyntaxTrees { get; private set; }

        internal void Invalidate()
        {
            compiled = false;
        }

        /// <summary>Compiles the script's files; the outcome is in ScriptHost.</summary>
        public bool Compile()
        {
            compiled = false;
            ScriptHost.ResetModule();
            var diagnostics = new List<ScriptCompilationDiagnostic>();
            try
            {
                var compilation = CreateCompilation(diagnostics);
                if (compilation != null)
                {
                    // Errors are reported from the script as written, before any rewriting.
                    var errors = compilation.GetDiagnostics().Where(d => d.Severity >= DiagnosticSeverity.Warning).ToList();
                    diagnostics.AddRange(errors.Select(ToScriptDiagnostic));
                    if (!errors.Any(d => d.Severity == DiagnosticSeverity.Error))
                    {
                        if (ScriptMode == ScriptMode.Debug && DebugRewriter != null)
                            compilation = DebugRewriter(compilation, this);
                        compiled = Emit(compilation, diagnostics);
                    }
                }
            }
            catch (Exception ex)
            {
                diagnostics.Add(new ScriptCompilationDiagnostic { Message = ex.Message, Code = ex.GetType().Name });
                compiled = false;
            }
            ScriptHost.CompilerErrors = diagnostics.ToArray();
            ScriptHost.CompileFailed = !compiled;
            return compiled;
        }

        private Compilation CreateCompilation(List<ScriptCompilationDiagnostic> diagnostics)
        {
            var trees = new List<SyntaxTree>();
            foreach (var file in ScriptSource.Files)
            {
                var text = File.ReadAllText(file);
                var path = Path.GetFullPath(file);
                trees.Add(ScriptLanguage == ScriptLanguage.VisualBasic
                    ? VB.VisualBasicSyntaxTree.ParseText(text, path: path, encoding: Encoding.UTF8)
                    : CS.CSharpSyntaxTree.ParseText(text, path: path, encoding: Encoding.UTF8));
            }
            SyntaxTrees = trees;

            var references = new List<MetadataReference>();
            foreach (var reference in DefaultReferences.Concat(ScriptLanguage == ScriptLanguage.VisualBasic
                         ? new[] { "Microsoft.VisualBasic.dll" } : new string[0]).Concat(ScriptSource.References))
            {
                var path = ResolveReference(reference);
                if (path == null)
                {
                    diagnostics.Add(new ScriptCompilationDiagnostic
                    {
                        Code = "REF",
                        Message = string.Format("The reference '{0}' was not found.", reference),
                    });
                    continue;
                }
                if (!references.OfType<PortableExecutableReference>().Any(r => string.Equals(r.FilePath, path, StringComparison.OrdinalIgnoreCase)))
                    references.Add(MetadataReference.CreateFromFile(path));
            }
            var facade = Path.Combine(RuntimeDirectory, "Facades", "netstandard.dll");
            if (File.Exists(facade))
                references.Add(MetadataReference.CreateFromFile(facade));

            var name = Path.GetFileNameWithoutExtension(ModuleFileName);
            var outputKind = AssemblyKind == ScriptAssemblyKind.DynamicLibrary ? OutputKind.DynamicallyLinkedLibrary
                : AssemblyKind == ScriptAssemblyKind.ConsoleApplication ? OutputKind.ConsoleApplication
                : OutputKind.WindowsApplication;
            var optimization = ScriptMode == ScriptMode.Debug ? OptimizationLevel.Debug : OptimizationLevel.Release;
            var platform = Platform == ScriptPlatform.X86 ? Microsoft.CodeAnalysis.Platform.X86
                : Platform == ScriptPlatform.X64 ? Microsoft.CodeAnalysis.Platform.X64
                : Microsoft.CodeAnalysis.Platform.AnyCpu;

            if (ScriptLanguage == ScriptLanguage.VisualBasic)
            {
                var options = new VB.VisualBasicCompilationOptions(outputKind,
                        globalImports: VisualBasicImports.Select(VB.GlobalImport.Parse),
                        optionStrict: VB.OptionStrict.Off, optionInfer: true, optionExplicit: true)
                    .WithOptimizationLevel(optimization).WithPlatform(platform);
                return VB.VisualBasicCompilation.Create(name, trees, references, options);
            }
            var csOptions = new CS.CSharpCompilationOptions(outputKind)
                .WithOptimizationLevel(optimization).WithPlatform(platform).WithAllowUnsafe(true);
            return CS.CSharpCompilation.Create(name, trees, references, csOptions);
        }

        private bool Emit(Compilation compilation, List<ScriptCompilationDiagnostic> diagnostics)
        {
            using (var peStream = new MemoryStream())
            using (var pdbStream = new MemoryStream())
            {
                var emitOptions = new EmitOptions(debugInformationFormat: DebugInformationFormat.PortablePdb);
                var result = compilation.Emit(peStream, ScriptMode == ScriptMode.Debug ? pdbStream : null, options: emitOptions);
                if (!result.Success)
                {
                    diagnostics.AddRange(result.Diagnostics.Where(d => d.Severity == DiagnosticSeverity.Error).Select(ToScriptDiagnostic));
                    return false;
                }
                ScriptHost.ModuleImage = peStream.ToArray();
                ScriptHost.SymbolsImage = ScriptMode == ScriptMode.Debug ? pdbStream.ToArray() : null;
                if (ScriptHost.GenerateModulesOnDisk)
                {
                    var directory = string.IsNullOrEmpty(ScriptHost.ModulesDirectoryPath)
                        ? Path.GetTempPath() : ScriptHost.ModulesDirectoryPath;
                    Directory.CreateDirectory(directory);
                    var path = Path.Combine(directory, ModuleFileName);
                    File.WriteAllBytes(path, ScriptHost.ModuleImage);
                    if (ScriptHost.SymbolsImage != null)
                        File.WriteAllBytes(Path.ChangeExtension(path, ".pdb"), ScriptHost.SymbolsImage);
                    ScriptHost.ExecutableModulePath = path;
                }
                return true;
            }
        }

        private string ModuleFileName
        {
            get
            {
                if (string.IsNullOrEmpty(ScriptHost.AssemblyFileName))
                    ScriptHost.AssemblyFileName = "Script_" + Guid.NewGuid().ToString("N") +
                        (AssemblyKind == ScriptAssemblyKind.DynamicLibrary ? ".dll" : ".exe");
                return ScriptHost.AssemblyFileName;
            }
        }

        private static string RuntimeDirectory => Path.GetDirectoryName(typeof(object).Assembly.Location);

        /// <summary>Finds a reference given as a path, or by name in the search folders, the
        /// program's folder and the framework's folders.</summary>
        private string ResolveReference(string reference)
        {
            if (string.IsNullOrEmpty(reference))
                return null;
            if (Path.IsPathRooted(reference))
                return File.Exists(reference) ? reference : null;
            var fileName = reference.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) ||
                           reference.EndsWith(".exe", StringComparison.OrdinalIgnoreCase)
                ? reference : reference + ".dll";
            var folders = ScriptSource.SearchPaths
                .Concat(new[] { AppDomain.CurrentDomain.BaseDirectory, RuntimeDirectory, Path.Combine(RuntimeDirectory, "Facades") });
            foreach (var folder in folders.Where(f => !string.IsNullOrEmpty(f)))
            {
                var path = Path.Combine(folder, fileName);
                if (File.Exists(path))
                    return path;
            }
            var loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => !a.IsDynamic &&
                string.Equals(a.GetName().Name, Path.GetFileNameWithoutExtension(fileName), StringComparison.OrdinalIgnoreCase));
            return loaded != null && !string.IsNullOrEmpty(loaded.Location) ? loaded.Location : null;
        }

        private static ScriptCompilationDiagnostic ToScriptDiagnostic(Diagnostic diagnostic)
        {
            var span = diagnostic.Location.GetLineSpan();
            return new ScriptCompilationDiagnostic
            {
                FileName = span.Path,
                Line = span.IsValid ? span.StartLinePosition.Line + 1 : 0,
                Column = span.IsValid ? span.StartLinePosition.Character + 1 : 0,
                Code = diagnostic.Id,
                Message = diagnostic.GetMessage(),
                IsWarning = diagnostic.Severity != DiagnosticSeverity.Error,
            };
        }
    }
}
