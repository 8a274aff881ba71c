' Decides whether the estimate's bill-of-quantities workbook view may be edited, dragged from or
' dropped onto, and copies dropped item data into empty WBS columns of the expanded sheet. The
' minutes checks combine the user's tab "M" profile, the form's global edit switch and, when the
' locked-tasks editing option is on, a lookup in the Minutes table. The drag and drop checks
' branch on the active tab of wbView, with tab 0 read through CondensedWorksheet/CondensedValues
' and the other tab through ExpandedWorksheet/DetailedValues. In both sheets a 24-character text
' in a key column marks a row that carries an identifier. HandleRowInWBS records each change in a
' MultiEditInfo, which doubles as the undo record, before writing it through EndEditBOQ.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraSplashScreen
Imports Elegant.Ui
Imports QDAPI.Common
Imports LorsaTro.Common
Imports LorsaTro.Common.Forms
Imports LorsaTroART
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms
Imports System.Data.SQLite
Imports System.Diagnostics.Eventing
Imports System.Runtime.InteropServices
Imports Ixdaza.EditorConnector


Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

#Region "Shortcuts to MyWorkbookView to access flags flagDataChange..."


#End Region

    ''' <summary>
    ''' Determines if one can edit minutes in a row
    ''' </summary>
    ''' <param name="TaskIndex"></param>
    ''' <returns></returns>
    Private Function RowsInMinutesAllowed(ByVal TaskIndex As String) As Boolean
        ' The profile refusal wins over everything else, so even with editing enabled on the form
        ' a profile without row rights gets False.
        If Me.frmEstimate.clUserProfile.GetTabProfile("M").RowsAllowed = False Then  'Check first that the profile allows it
            Return False
        End If
        If Me.frmEstimate.EditEnabled Then
            Return True
        End If
        If Not estimate Is Nothing AndAlso estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.accessToLockedMEtasks) = True Then
            Dim o As Object
            ' The CASE turns the column into '' for NULL and 'x' otherwise, so the test below
            ' never depends on the embedded content itself.
            Using cmd As New SQLite.SQLiteCommand("Select Case When EmbeddedExcel IS NULL THEN '' Else 'x' END" & _
                                         " From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & _
                                         " AND Taskindex = @TaskIndex AND Linenumber = 0",
                                         estimate.EstimateConnection)
                cmd.Parameters.AddWithValue("@TaskIndex", If(TaskIndex, ""))
                o = cmd.ExecuteScalar
            End Using
            ' No matching row makes ExecuteScalar return Nothing, which falls to False just as an
            ' embedded Excel ('x') does.
            If Not o Is Nothing AndAlso IsDBNull(o) = False AndAlso o.ToString = "" Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Determines if a user can edit minutes in the current task index
    ''' </summary>
    ''' <param name="TaskIndex"></param>
    ''' <returns></returns>
    Private Function EditInMinutesAllowed(ByVal TaskIndex As String) As Boolean
        ' Same decision as RowsInMinutesAllowed, but gated on the profile's EditAllowed flag
        ' instead of RowsAllowed.
        If Me.frmEstimate.clUserProfile.GetTabProfile("M").EditAllowed = False Then
            Return False
        End If
        If Me.frmEstimate.EditEnabled Then
            Return True
        End If
        ' When the locked-tasks option is set, editing depends on the header minute of the task
        ' having no embedded Excel; a missing row denies it.
        If Not estimate Is Nothing AndAlso estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.accessToLockedMEtasks) = True Then
            Dim o As Object
            Using cmd As New SQLite.SQLiteCommand("Select Case When EmbeddedExcel IS NULL THEN '' Else 'x' END" & _
                                         " From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & _
                                         " AND Taskindex = @TaskIndex AND Linenumber = 0",
                                         estimate.EstimateConnection)
                cmd.Parameters.AddWithValue("@TaskIndex", If(TaskIndex, ""))
                o = cmd.ExecuteScalar
            End Using
            If Not o Is Nothing AndAlso IsDBNull(o) = False AndAlso o.ToString = "" Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Is this object "draggable"?
    ''' </summary>
    ''' <param name="SelectedRange">The selected range. May be Nothing</param>
    ''' <returns>True if dragging is possible and authorized</returns>
    ''' <remarks></remarks>
    Private Function OnDragableObject(ByVal SelectedRange As IRange, ByVal MouseDown As Boolean) As Boolean
        ' A Nothing range is never draggable and falls straight to the final False.
        If Not SelectedRange Is Nothing Then
            If wbView.ActiveTabIndex = 0 Then
                ' On tab 0 a whole-row selection (column 0, 20 columns wide, one row) is draggable
                ' when the pointed range is a single row inside it.
                If wbView.RangeSelection.Column = 0 And _
                    wbView.RangeSelection.ColumnCount = 20 And wbView.RangeSelection.RowCount = 1 AndAlso _
                        Not wbView.RangeSelection.Intersect(SelectedRange) Is Nothing AndAlso _
                        SelectedRange.RowCount = 1 Then
                    Return True
                End If
                ' A single cell is also draggable on tab 0 when a glossary is open and column 220
                ' of its row holds a 24-character identifier.
                If Not Me.frmEstimate.Glossary Is Nothing AndAlso _
                    SelectedRange.CellCount = 1 AndAlso _
                    CondensedWorksheet.Cells(SelectedRange.Row, 220).Text.Length = 24 Then
                    'Item maybe not in the glossary
                    Return True
                End If
            Else
                ' On the other tab the same 24-character test uses column 0 of the expanded sheet.
                If Not Me.frmEstimate.Glossary Is Nothing Then
                    If SelectedRange.CellCount = 1 AndAlso _
                        ExpandedWorksheet.Cells(SelectedRange.Row, 0).Text.Length = 24 Then
                        'Article maybe not in the glossary
                        Return True
                    End If
                Else
                    ' Without a glossary, dragging needs WhereAmI2 "C1B" and an edit-enabled WBS
                    ' before the row's context is examined.
                    If Me.frmEstimate.WhereAmI2 = "C1B" AndAlso Not Me.frmEstimate.clWBS Is Nothing AndAlso Me.frmEstimate.clWBS.IsEditEnabled _
                        AndAlso SelectedRange.CellCount = 1 AndAlso _
                        ExpandedWorksheet.Cells(SelectedRange.Row, 0).Text.Length = 24 Then
                        Select Case GetContext2(SelectedRange)
                            Case QDAPI.Common.Context.Article, QDAPI.Common.Context.Minute, QDAPI.Common.Context.TextRow, QDAPI.Common.Context.TitleRow, QDAPI.Common.Context.MemoRow
                                Return True
                            Case QDAPI.Common.Context.BaseLineWBSProductivity, QDAPI.Common.Context.BaseLineWBSLevel1, QDAPI.Common.Context.BaseLineWBSLevel2
                                ' For baseline WBS contexts a column whose CondensedRefs value is
                                ' 1 or less blocks the drag, while a column absent from
                                ' CondensedRefs allows it.
                                If CondensedRefs.ContainsKey(SelectedRange.Column) AndAlso CondensedRefs.Item(SelectedRange.Column) <= 1 Then
                                    Return False
                                Else
                                    Return True
                                End If
                            Case QDAPI.Common.Context.GroupProduct, QDAPI.Common.Context.GroupProductArticle, QDAPI.Common.Context.GroupFormula
                                ' Group contexts use the opposite rule: only columns mapped in
                                ' CondensedRefs to 1 or less can be dragged.
                                If CondensedRefs.ContainsKey(SelectedRange.Column) AndAlso CondensedRefs.Item(SelectedRange.Column) <= 1 Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Case Else
                                Return False
                        End Select
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Both formats carry the workbook view itself as payload; only the format name tells the drop
    ''' side whether branches (tab 0) or a cell of the other tab are being moved.
    ''' </summary>
    Private Function GetDragObject() As DataObject
        If wbView.ActiveTabIndex = 0 Then
            Dim data As New DataObject
            Dim format As DataFormats.Format
            format = DataFormats.GetFormat(MelneRia.DragDrop.DragBranches)
            data.SetData(format.Name, wbView)
            Return data
        End If

        Dim data2 As New DataObject
        Dim format2 As DataFormats.Format
        format2 = DataFormats.GetFormat(MelneRia.DragDrop.DragWBVCell)
        data2.SetData(format2.Name, wbView)
        Return data2
    End Function

    ''' <summary>
    ''' Determines if a drop if possible on cells of the workbook view object
    ''' </summary>
    ''' <param name="data">Content of the dataobject being dragged</param>
    ''' <param name="selection">The cells directly under meetings on drop is triggered</param>
    ''' <param name="PositionToDrop">On entry = InCell, on output: where to drop dragged data regarding criteria defined</param>
    ''' <returns></returns>
    Private Function OnDropableDestination(ByVal data As System.Windows.Forms.IDataObject, _
                                           ByVal selection As SpreadsheetGear.IRange,
                                           ByRef PositionToDrop As MyWorkbookView.DropPosition) As Boolean

        ' Article references and minutes always drop into the cell, and only onto rows whose flag
        ' cell holds the number 1; a missing or non-numeric flag falls through to the final False.
        If data.GetDataPresent(MelneRia.DragDrop.DragArticleRefs) OrElse _
           data.GetDataPresent(MelneRia.DragDrop.DragMinutes) Then
            PositionToDrop = MyWorkbookView.DropPosition.InCell
            Select Case wbView.ActiveTabIndex
                Case 0
                    ' On tab 0 the flag is read from column 221 and the task index from column 220
                    ' of the condensed values.
                    If Not CondensedValues.Item(selection.Row, 221) Is Nothing AndAlso _
                        IsNumeric(CondensedValues.Item(selection.Row, 221).Number) = True Then
                        'Rows and minutes are accepted
                        If CondensedValues.Item(selection.Row, 221).Number = 1 Then
                            'The row is one we have the right to edit in mines of the active task (if there is one)
                            Dim TaskIndex As String = CondensedValues.Item(selection.Row, 220).Text
                            Return RowsInMinutesAllowed(TaskIndex)
                        Else 'We do not have access to the row
                            Return False
                        End If
                    End If
                Case 1
                    ' On the other tab the flag sits in column 1 and the task index in column 0 of
                    ' the detailed values.
                    If Not DetailedValues.Item(selection.Row, 1) Is Nothing AndAlso _
                        IsNumeric(DetailedValues.Item(selection.Row, 1).Number) = True Then
                        'Rows and minutes are accepted
                        If DetailedValues.Item(selection.Row, 1).Number = 1 Then
                            'The row is one we have the right to edit in mines of the active task (if there is one)
                            Dim TaskIndex As String = DetailedValues.Item(selection.Row, 0).Text
                            Return RowsInMinutesAllowed(TaskIndex)
                        Else 'We do not have access to the row
                            Return False
                        End If
                    End If
            End Select
        Else
            If data.GetDataPresent(MelneRia.DragDrop.DragBranches) Then
                ' PositionToDrop is set before any check, so callers get a position even when the
                ' drop is refused.
                PositionToDrop = MyWorkbookView.DropPosition.BeforeRow
                ' Branches drop before a row, only on tab 0 and below row 1, and only when the tab
                ' "A" profile grants row rights.
                If wbView.ActiveTabIndex = 0 AndAlso selection.Row > 1 Then
                    Return Me.frmEstimate.clUserProfile.GetTabProfile("A").RowsAllowed
                End If
            Else
                If data.GetDataPresent(MelneRia.DragDrop.DragWordFromBuilder) Then
                    PositionToDrop = MyWorkbookView.DropPosition.InCell
                    ' Words from the builder go into a cell on tab 1 below row 1, again under the
                    ' tab "A" row right.
                    If wbView.ActiveTabIndex = 1 AndAlso selection.Row > 1 Then
                        Return Me.frmEstimate.clUserProfile.GetTabProfile("A").RowsAllowed
                    End If
                Else
                    ' A buffer ID drops before any row that carries a 24-character identifier,
                    ' read from column 0 on tab 1 and column 220 on any other tab.
                    If data.GetDataPresent(MelneRia.DragDrop.DragBufferID) Then
                        PositionToDrop = MyWorkbookView.DropPosition.BeforeRow
                        If wbView.ActiveTabIndex = 1 Then
                            If ExpandedWorksheet.Cells(selection.Row, 0).Text.Length = 24 Then
                                Return True
                            End If
                        Else
                            If CondensedWorksheet.Cells(selection.Row, 220).Text.Length = 24 Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Completes the data got from the detailed MiniWBS with WBS information, if neccessary
    ''' </summary>
    ''' <param name="expandedRow">Row dropped</param>
    ''' <param name="Fields">Dictionnary</param>
    Private Function HandleRowInWBS(ByVal expandedRow As Integer,
                             ByVal Fields As Dictionary(Of String, Object)) As MultiEditInfo

        ' The WBS column definitions, keyed by column, drive which dropped fields are copied and
        ' where.
        Dim SortedByColumn As Dictionary(Of Integer, ColumnsWBS) = estimate.GetColumnDefinitionWBS

        ' The undo record is filled with the current tab, selection and active cell before
        ' anything is changed, so undo can restore this view.
        Dim UndoInfo As New MultiEditInfo
        UndoInfo.UndoFunction = AddressOf UndoMultipleEdit
        UndoInfo.RedoFunction = AddressOf RedoMultipleEdit
        UndoInfo.SelectedTab = frmEstimate.TabControl1.SelectedIndex
        UndoInfo.SelectedRange = wbView.RangeSelection
        UndoInfo.SelectedCell = wbView.ActiveCell
        UndoInfo.RowInExpanded = expandedRow

        ' A Nothing Fields dictionary yields an undo record with no changes.
        If Fields Is Nothing Then
            Return UndoInfo
        End If
        ' Only empty target cells are filled, which is why every OldData is recorded as an empty
        ' string.
        For Each Col In SortedByColumn.Keys
            'Default: nothing to do
            Dim WbsColumn As ColumnsWBS = SortedByColumn.Item(Col)
            Dim ExpandedColumn As Integer = WbsColumn.Column
            Select Case WbsColumn.TypeOfColumn
                Case TypeOfBoQColumn.Fixed
                    'Identify the fields that correspond to a wbs column and moves the information there
                    Select Case WbsColumn.ColumnID
                        Case "WBS_Description", "WBS_Unit"
                            ' Stripping the prefix maps WBS_Description to the "Description" field
                            ' and WBS_Unit to "Unit".
                            Dim fieldname As String = WbsColumn.ColumnID.Replace("WBS_", "")
                            If Fields.ContainsKey(fieldname) AndAlso _
                                ExpandedWorksheet.Cells(expandedRow, ExpandedColumn).Text = "" Then
                                Dim datainfo As New MultiEditInfo.OldNewData
                                datainfo.OldData = ""
                                datainfo.NewData = Fields.Item(fieldname).ToString
                                UndoInfo.ChangedFields.Add(WbsColumn.Column, datainfo)
                            End If
                        Case "WBS_Item"
                            ' The item column takes the dropped "Reference" field, e.g. a
                            ' reference "A-12" lands in an empty WBS_Item cell.
                            Dim fieldname As String = "Reference"
                            If Fields.ContainsKey(fieldname) AndAlso _
                                ExpandedWorksheet.Cells(expandedRow, ExpandedColumn).Text = "" Then
                                Dim datainfo As New MultiEditInfo.OldNewData
                                datainfo.OldData = ""
                                datainfo.NewData = Fields.Item(fieldname).ToString
                                UndoInfo.ChangedFields.Add(WbsColumn.Column, datainfo)
                            End If
                        Case "WBS_Quantity"
                            Dim fieldname As String = "Quantity"
                            If Fields.ContainsKey(fieldname) AndAlso _
                                ExpandedWorksheet.Cells(expandedRow, ExpandedColumn).Text = "" Then
                                Dim datainfo As New MultiEditInfo.OldNewData
                                datainfo.OldData = ""
                                datainfo.NewData = Fields.Item(fieldname).ToString
                                UndoInfo.ChangedFields.Add(WbsColumn.Column, datainfo)
                            End If
                    End Select
                Case TypeOfBoQColumn.Product
                    'Identify the fields that correspond to a progress of the BoQ and adds the information
                    If WbsColumn.HasFormula = False AndAlso Fields.ContainsKey(WbsColumn.ColumnID) AndAlso _
                        ExpandedWorksheet.Cells(expandedRow, ExpandedColumn).Text = "" Then
                        Dim datainfo As New MultiEditInfo.OldNewData
                        datainfo.OldData = ""
                        datainfo.NewData = Fields.Item(WbsColumn.ColumnID).ToString
                        UndoInfo.ChangedFields.Add(WbsColumn.Column, datainfo)

                    End If
            End Select
        Next

        ' Nothing is written when no field matched an empty cell.
        If UndoInfo.ChangedFields.Count > 0 Then
            Dim SelectedTab As Integer = wbView.ActiveTabIndex
            ' The changes are written on the tab registered as "B"; starting from tab 0 without a
            ' "B" tab returns the record with AlsoAction still False, so none of the recorded
            ' changes are applied.
            If SelectedTab = 0 Then
                If Me.frmEstimate.Tabs.ContainsKey("B") Then
                    Me.frmEstimate.TabControl1.SelectedIndex = Me.frmEstimate.Tabs("B")
                Else
                    Return UndoInfo
                End If
            End If
            ' AlsoAction is set only on the path that actually writes the values.
            UndoInfo.AlsoAction = True
            wbView.BeginUpdate()
            Try
            For Each Column In UndoInfo.ChangedFields.Keys
                Dim ChangeForColumn As MultiEditInfo.OldNewData = UndoInfo.ChangedFields(Column)
                Dim AutomatedChange As Boolean = False
                Dim newval As String = ChangeForColumn.NewData
                ' EndEditBOQ sees each new value first and reports through AutomatedChange whether
                ' it already handled it; only unhandled values are written directly below.
                EndEditBOQ(expandedRow, Column, newval, AutomatedChange, True, "", Nothing, False, True)
                If AutomatedChange = False Then
                    ' A value starting with "=" is set as a formula, e.g. "=2*3" becomes a formula
                    ' while "6" is stored as a value.
                    If newval.StartsWith("=") Then
                        ExpandedWorksheet.Cells(expandedRow, Column).Formula = newval
                    Else
                        ExpandedWorksheet.Cells(expandedRow, Column).Value = newval
                    End If
                End If
            Next
            Finally
            ' The Finally block ends the batch update and returns to tab "A" when the call began
            ' on tab 0, even if a write throws.
            wbView.EndUpdate()
            If SelectedTab = 0 AndAlso Me.frmEstimate.Tabs.ContainsKey("A") Then
                Me.frmEstimate.TabControl1.SelectedIndex = Me.frmEstimate.Tabs("A")
            End If
            End Try
            Return UndoInfo
        Else
            Return UndoInfo
        End If

    End Function

End Class
End Namespace
