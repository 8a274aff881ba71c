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
        ' MelneRia's view (its Behavior.OwnEdit) edits in a box of its own, kept while its EditMode holds
        Dim ownType = GetType(MelneRia.MyWorkbookView)
        If TypeOf view Is MelneRia.MyWorkbookView AndAlso CBool(ownType.GetField("EditMode", flags).GetValue(view)) Then
            Dim box = CType(ownType.GetField("myText", flags).GetValue(view), TextBox)
            box.Text = text
            ownType.GetMethod("EditKeyDown", flags).Invoke(view, {box, New KeyEventArgs(Keys.Enter)})
            Return Not CBool(ownType.GetField("EditMode", flags).GetValue(view))
        End If
        Dim editor = CType(viewType.GetField("editor", flags).GetValue(view), TextBox)
        If Not editor.Visible Then Return False
        editor.Text = text
        viewType.GetMethod("EditorKeyDown", flags).Invoke(view, {editor, New KeyEventArgs(Keys.Enter)})
        Return Not editor.Visible
    End Function

End Module
