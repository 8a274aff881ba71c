' Two command managers for a workbook set. The first rewrites paste targets: a paste aimed at the
' whole sheet is sent to the range's top-left cell instead. The second refuses any range command
' whose display text is "Entry" and passes every other command to the base manager.
Imports SpreadsheetGear
Public Class MyCommandmanager
    Inherits Commands.CommandManager

    Public Sub New(ByVal wbset As IWorkbookSet)
        MyBase.New(wbset)

    End Sub

    Public Overrides Function CreateCommandPaste(range As IRange) As Commands.Command
        ' A range that spans every column and every row of the workbook set is a whole-sheet
        ' selection; range(0, 0) cuts it down to its top-left cell.
        range = If(range.ColumnCount = range.WorkbookSet.MaxColumns And range.RowCount = range.WorkbookSet.MaxRows, range(0, 0), range)

        Return New Commands.CommandRange.Paste(range)
    End Function

    Public Overrides Function CreateCommandPasteSpecial(range As IRange, pasteType As PasteType, pasteOperation As PasteOperation, skipBlanks As Boolean, transpose As Boolean) As Commands.Command
        range = If(range.ColumnCount = range.WorkbookSet.MaxColumns And range.RowCount = range.WorkbookSet.MaxRows, range(0, 0), range)
        Return New Commands.CommandRange.PasteSpecial(range, pasteType, pasteOperation, skipBlanks, transpose)
    End Function

End Class

Public Class MyFullyLockedCommandmanager
    Inherits Commands.CommandManager

    Public Sub New(ByVal wbset As IWorkbookSet)
        MyBase.New(wbset)

    End Sub

    'Gestion du bloquage de mode entry pour les classeur bloqué 

    Public Overrides Function Execute(command As Commands.Command) As Boolean

        ' Only CommandRange commands are checked. MyCommandRange subclasses report a GUID as
        ' DisplayText, so they never equal "Entry" and always go through.
        Dim commandRange = TryCast(command, Commands.CommandRange)
        If commandRange IsNot Nothing Then
            If commandRange.DisplayText = "Entry" Then
                Return False
            End If
        End If

        Return MyBase.Execute(command)
    End Function

End Class
