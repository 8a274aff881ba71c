Imports System.Reflection

''' <summary>Typing into a spreadsheet view as a user types: the cell selected, a key pressed, the text, Enter.</summary>
Friend Module Typing

    ''' <summary>
    ''' Selects the cell (0-based row, column), presses the text's first key, completes the text and presses Enter.
    ''' False when the view refused the edit (it did not open, or Enter left it open).
    ''' </summary>
    Friend Function TypeIntoCell(view As SpreadsheetGear.Windows.Forms.WorkbookView, row As Integer, column As Integer, text As String)
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim viewType = GetType(SpreadsheetGear.Windows.Forms.WorkbookView)
        view.ActiveWorksheet.Cells(row, column).Select()
        viewType.GetMethod("OnKeyPress", flags).Invoke(view, {New KeyPressEventArgs(text(0))})
        Dim editor = CType(viewType.GetField("editor", flags).GetValue(view), TextBox)
        If Not view.IsEditing Then Return False
        editor.Text = text
        viewType.GetMethod("EditorKeyDown", flags).Invoke(view, {editor, New KeyEventArgs(Keys.Enter)})
        Return Not view.IsEditing
    End Function

End Module
