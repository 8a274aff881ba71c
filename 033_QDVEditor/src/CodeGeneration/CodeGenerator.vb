' Abstract base for generators that find or insert an event handler in source text and report the
' outcome.
Imports System.ComponentModel


Namespace CodeGeneration
Friend MustInherit Class CodeGenerator
    Protected Shared CursorMarker As String = "{5E43EF37-E7CA-4F60-B231-53250444A59E}"

    Public MustOverride Function GetOrInsertEventhandler(ByVal origSrcCode As String, component As EventTargetDescriptor, [event] As EventDescriptor) As CodeGeneratorResult

End Class
End Namespace
