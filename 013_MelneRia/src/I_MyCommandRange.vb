' Declares the undo text and command identifier a command range exposes.
Imports System.ComponentModel
Imports SpreadsheetGear
Imports SpreadsheetGear.Commands

Public Interface I_MyCommandRange
    ReadOnly Property UndoText() As String
    ReadOnly Property CommandID() As String
End Interface
