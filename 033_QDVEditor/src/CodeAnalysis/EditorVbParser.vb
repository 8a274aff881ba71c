' Subclasses the VB parser so the editor can build it with or without a Roslyn solution and read
' that solution back through a public property.
Imports Veldevik.Syntax.Parsers.Roslyn

Namespace CodeAnalysis
Friend Class EditorVbParser
    Inherits VbParser

    Public Sub New()
    End Sub

    Public Sub New(ByVal roslynSolution As IRoslynSolution)
        MyBase.New(roslynSolution)
    End Sub

    Public ReadOnly Property Solution() As IRoslynSolution
        Get
            Return RoslynSolution
        End Get
    End Property
End Class
End Namespace
