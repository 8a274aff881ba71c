Imports Microsoft.CodeAnalysis.Diagnostics

Namespace CodeAnalysis
''' <summary>
''' Links Roslyn syntax-node contexts to event handlers. IsMethodEventHandler returns the handled
''' events through its ByRef list, which callers should read only when it returns True.
''' </summary>
Friend Interface IEventResolver
    ''' <summary>
    ''' Finds handlers in assembly method definitions.
    ''' </summary>
    ''' <param name="typ">Handler definition search context.</param>
    ''' <param name="handledEvent">Event handled by this handler.</param>
    Function FindEventHandler(typ As SyntaxNodeAnalysisContext, handledEvent As EventInfo) As SyntaxNodeAnalysisContext

    ''' <summary>
    ''' Checks if method is event handler form active in definition file code.
    ''' </summary>
    ''' <param name="method">Method defined in the file "typ" to check.</param>
    ''' <param name="events">Events handled when method is handler.</param>
    Function IsMethodEventHandler(
        typ As SyntaxNodeAnalysisContext, method As SyntaxNodeAnalysisContext, ByRef events As IList(Of EventInfo)) As Boolean
End Interface
End Namespace
