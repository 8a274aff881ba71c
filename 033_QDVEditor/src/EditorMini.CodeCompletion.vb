Imports Veldevik.Syntax
Imports Veldevik.Syntax.CodeCompletion

Partial Public Class EditorMini
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Completion of the mini language: after "&lt;field prefix&gt;." (Minutes., Articles., ...) the
    ''' fields of the macro owner, after "GlobalVariables." its global variables, each as the
    ''' "[Name]" the language writes (a dot of a variable's name written "___"). Other requests are
    ''' left to the parser.
    ''' </summary>
    Private Sub edit_NeedCodeCompletion(ByVal sender As Object, ByVal e As CodeCompletionArgs)
        If e.CompletionType <> CodeCompletionType.ListMembers AndAlso e.CompletionType <> CodeCompletionType.CompleteWord Then Return
        If MacroOwner Is Nothing OrElse edit Is Nothing Then Return

        Dim position As Point = e.StartPosition
        If position.Y < 0 OrElse position.Y >= edit.Lines.Count Then Return
        Dim line As String = edit.Lines(position.Y)
        Dim dot As Integer = Math.Min(position.X, line.Length) - 1
        ' The caret may stand after the dot or after a started word: go back to the dot.
        While dot >= 0 AndAlso (Char.IsLetterOrDigit(line(dot)) OrElse line(dot) = "_"c OrElse line(dot) = "["c)
            dot -= 1
        End While
        If dot < 0 OrElse line(dot) <> "."c Then Return
        Dim start As Integer = dot - 1
        While start >= 0 AndAlso (Char.IsLetterOrDigit(line(start)) OrElse line(start) = "_"c)
            start -= 1
        End While
        Dim word As String = line.Substring(start + 1, dot - start - 1)

        Dim members As New ListMembers()
        If String.Equals(word, MacroOwner.MiniMacroProcessor.FieldAccessPrefix, StringComparison.OrdinalIgnoreCase) AndAlso FieldList IsNot Nothing Then
            For Each field As String In FieldList.Keys
                Dim member As IListMember = members.AddListMember()
                member.Name = "[" & field & "]"
                member.Description = field
            Next
        ElseIf String.Equals(word, "GlobalVariables", StringComparison.OrdinalIgnoreCase) AndAlso GlobalVariables IsNot Nothing Then
            For Each variable As String In GlobalVariables.Keys
                Dim member As IListMember = members.AddListMember()
                member.Name = "[" & variable.Replace(".", "___") & "]"
                member.Description = variable
            Next
        Else
            Return
        End If

        If members.Count > 0 Then
            e.Provider = members
            e.NeedShow = True
            e.Handled = True
        End If
    End Sub

End Class
