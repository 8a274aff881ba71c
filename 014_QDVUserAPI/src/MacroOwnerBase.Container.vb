Imports Ixdaza.Macro
Imports Ixdaza.DynamicCompilation
Imports System.CodeDom.Compiler

''' <summary>
''' The compiling members the macro containers offer the editor and the macro packages: compiling
''' only, without running.
''' </summary>
Partial Friend MustInherit Class MacroOwnerBase

	''' <summary>
	''' Compiles a normal macro into PathToDLL without running it.
	''' </summary>
	Public Function CompileMacro(MacroName As String, macroFolder As String, FilesToCompile() As String,
								 MacroID As String, MacroLanguage As String, PathToDLL As String,
								 LinkedLibraries As Dictionary(Of String, String),
								 compileOptions As CompileOptions,
								 ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object Implements IMacroContainer.CompileMacro
		Dim messageStack() As String = Nothing
		Return CompileAndRunNormalMacro(MacroName, macroFolder, FilesToCompile, MacroID, MacroLanguage, messageStack, False, PathToDLL, True, LinkedLibraries, compileOptions, compilerErrors, ErrorMetWhileCompiling, AvoidLicenseMessage)
	End Function

	''' <summary>
	''' Compiles the code of a mini-macro (or of the events macro) into DLLFullPath without running it.
	''' </summary>
	Public Function CompileMacroForMiniEditor(MacroName As String, CodeText As String, MacroID As String, DLLFullPath As String, ForEvents As Boolean, ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object Implements IMacroContainer.CompileMacroForMiniEditor
		Dim compiler As New DynamicCompiler(QdvApi)
		Dim result As CompilerResults = compiler.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)
		compilerErrors = compiler.CompilerErrors
		Return result
	End Function

End Class
