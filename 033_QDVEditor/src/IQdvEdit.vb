Imports Veldevik.Syntax
Imports Veldevik.Editor

''' <summary>
''' An editor tab that is both an VeldeVik syntax editor and a debug target.
''' </summary>
Friend Interface IQdvEdit
    Inherits ISyntaxEdit
    Inherits IDebugEdit

    ''' <summary>
    ''' Raised with the F1 keyword for a help request.
    ''' </summary>
    Event F1HelpRequested As EventHandler(Of HelpRequestedEventArgs)

    Property MacroProject As MacroProject
    Property EditTabPage As TabPage
    Property FileTitle As String
    Property Parser As ISyntaxParser
    Property TabIsDirty As Boolean

End Interface
