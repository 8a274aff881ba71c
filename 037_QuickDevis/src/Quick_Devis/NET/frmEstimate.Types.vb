Namespace Quick_Devis.NET
Partial Public Class frmEstimate

    ''' <summary>A task or branch of the WBS that DeleteWhereQuantityIsNull will remove (its item, description and minute flag).</summary>
    Friend Class tasksOrBranchesToRemove
        Friend item As String = ""
        Friend description As String = ""
        Friend isAMinute As Integer
    End Class

    ''' <summary>
    ''' An Excel macro kept outside the estimate, as QDVMacroList.xml lists them (XML-serialised):
    ''' its name, its file, the folder it runs from and the image of its row.
    ''' </summary>
    Public Structure MacroDefinitions
        Public Name As String
        Public FullPath As String
        Public RootPath As String
        Public ImgIndex As Integer
    End Structure

    ''' <summary>The task selected in the tree before (undo) and after (redo) a change of the WBS.</summary>
    Partial Private Class PositionInfoTree
        Public TaskIndexUndo As String = ""
        Public TaskIndexRedo As String = ""
    End Class

End Class
End Namespace
