' Turns the estimate form's current view and cell selection into a calling context for user
' macros, and gives macros ways back into the form. GetCallingContextForUserMacros asks WhereAmI
' for a view code and copies the position and selection from that view's grid into the matching
' sub-context. For the minutes and nomenclature views it uses the GetContextFor helpers.
' OnAfterMacroExecute reads the report name back from the context after a macro runs, and
' UpdateMacroButton forwards button changes. The tree view handlers and both WBS variable editors
' work through clMinutes and clBoq, and both editors end with the same refresh sequence.
Option Strict On
Option Explicit On
Option Infer Off


Imports QDVU = QDVUserAPI


Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate
    Implements QDVU.IExecutionContextProvider


#Region "   IMPLEMENTATION OF INTERFACES"

#Region "   QDVCommon  -> for user interface: ribbon buttons"

    ''' <summary>
    ''' Builds a new context on each call, so a macro sees the selection as it was when the macro
    ''' was invoked. The reporting fields are filled whatever the view. The view code from WhereAmI
    ''' then picks which sub-context is filled; unmatched codes leave the sub-contexts as the
    ''' constructor made them.
    ''' </summary>
    Public Function GetCallingContextForUserMacros(ByVal callingEventName As String, ByVal isFromEventMacro As Boolean, ByVal isForeignMacro As Boolean) As Ixdaza.UserApi.ICommonCallingContext _
        Implements QDVU.IExecutionContextProvider.GetCallingContextForUserMacros

        Dim newCallingContext As New QDVUserAPI.QDVAPIFunctions.CallingContext(QdvProxy.QdvManager)
        Dim BoQview As String
        Dim contextForMinutes As ContextForMinutes
        Dim contextForNom As ContextForNomenclatures

        With newCallingContext

            ' Reads the form's current reporting fields. OnAfterMacroExecute writes
            ' CallingReportName back, so a name set by one macro shows up in the next context
            ' built.
            With .CallingContextAnalyticReporting
                .DataSourceFileName = DataSourceFileName
                .Caller = DataSourceCaller
                .CallingReportName = DataSourceCallingReportFileName

            End With

            BoQview = WhereAmI(False, False)

            Select Case BoQview

                Case "A"
                    .CallingTabPage = QDAPI.CallingTabPage.Wbs_CommingFromEvent

                    ' With no active cell, only the tab page is set and the WBS sub-context keeps
                    ' its defaults.
                    If Not IsNothing(wbViewBoQ.ActiveCell) Then

                        .CallingContextWBS.ActiveRow = wbViewBoQ.ActiveCell.Row
                        .CallingContextWBS.ActiveColumn = wbViewBoQ.ActiveCell.Column


                        ' Last row and column are inclusive. For example, a selection starting at
                        ' row 5 with RowCount 3 gives first row 5 and last row 5 + 3 - 1 = 7.
                        .CallingContextWBS.SelectedFirstRow = wbViewBoQ.RangeSelection.Row
                        .CallingContextWBS.SelectedLastRow = wbViewBoQ.RangeSelection.Row + wbViewBoQ.RangeSelection.RowCount - 1
                        .CallingContextWBS.SelectedFirstColumn = wbViewBoQ.RangeSelection.Column
                        .CallingContextWBS.SelectedLastColumn = wbViewBoQ.RangeSelection.Column + wbViewBoQ.RangeSelection.ColumnCount - 1

                        ' The task identifier is taken from hidden column 220 of the first sheet,
                        ' on the active row.
                        .CallingContextWBS.HexID = wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(wbViewBoQ.ActiveCell.Row, 220).Text

                        ' Column IDs are fixed by grid position; columns past 9 get an empty ID.
                        Select Case wbViewBoQ.ActiveCell.Column

                            Case 0
                                .CallingContextWBS.ColID = "WBS_Item"
                            Case 1
                                .CallingContextWBS.ColID = "WBS_Description"

                            Case 2
                                .CallingContextWBS.ColID = "WBS_Unit"

                            Case 3
                                .CallingContextWBS.ColID = "WBS_Quantity"

                            Case 4
                                .CallingContextWBS.ColID = "WBS_CostPerUnit"

                            Case 5
                                .CallingContextWBS.ColID = "WBS_CostTotal"

                            Case 6
                                .CallingContextWBS.ColID = "WBS_Incidence"

                            Case 7
                                .CallingContextWBS.ColID = "WBS_SellingPriceBeforeCoeffPerUnit"

                            Case 8
                                .CallingContextWBS.ColID = "WBS_SellingPriceBeforeCoeffTotal"

                            Case 9
                                .CallingContextWBS.ColID = "WBS_Item"

                            Case Else
                                .CallingContextWBS.ColID = ""

                        End Select

                        .CallingContextWBS.ColSubID = ""

                        ' The -1 values stay whenever the row is a header row or the hidden column
                        ' holds nothing numeric, so callers must treat -1 as no match.
                        .CallingContextWBS.MatchingRowInCondensed = -1 ' by default or when no EstimateIsCreated
                        .CallingContextWBS.MatchingRowInExtended = -1
                        .CallingContextWBS.MatchingTotalRowInExtended = -1

                        If wbViewBoQ.ActiveCell.Row >= 2 Then 'row #0 contains the WbsVarId, #1 contains wbsDescription

                            ' Hidden columns 225, 226 and 228 of the same row store the matching
                            ' row numbers. Each is read separately, so one can be found while
                            ' another stays -1.
                            If IsNumeric(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(wbViewBoQ.ActiveCell.Row, 225).Value) Then
                                .CallingContextWBS.MatchingRowInCondensed = CInt(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(wbViewBoQ.ActiveCell.Row, 225).Value)
                            End If

                            If IsNumeric(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(wbViewBoQ.ActiveCell.Row, 226).Value) Then
                                .CallingContextWBS.MatchingRowInExtended = CInt(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(wbViewBoQ.ActiveCell.Row, 226).Value)
                            End If

                            If IsNumeric(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(wbViewBoQ.ActiveCell.Row, 228).Value) Then
                                .CallingContextWBS.MatchingTotalRowInExtended = CInt(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(wbViewBoQ.ActiveCell.Row, 228).Value)

                            End If

                        End If

                    End If




                Case "B"
                    .CallingTabPage = QDAPI.CallingTabPage.Boq_CommingFromEvent
                    If Not IsNothing(wbViewBoQ.ActiveCell) Then

                        .CallingContextWBS.ActiveRow = wbViewBoQ.ActiveCell.Row
                        .CallingContextWBS.ActiveColumn = wbViewBoQ.ActiveCell.Column

                        .CallingContextWBS.SelectedFirstRow = wbViewBoQ.RangeSelection.Row
                        .CallingContextWBS.SelectedLastRow = wbViewBoQ.RangeSelection.Row + wbViewBoQ.RangeSelection.RowCount - 1
                        .CallingContextWBS.SelectedFirstColumn = wbViewBoQ.RangeSelection.Column
                        .CallingContextWBS.SelectedLastColumn = wbViewBoQ.RangeSelection.Column + wbViewBoQ.RangeSelection.ColumnCount - 1

                        .CallingContextWBS.HexID = ""

                        .CallingContextWBS.MatchingRowInCondensed = -1
                        .CallingContextWBS.MatchingRowInExtended = -1
                        .CallingContextWBS.MatchingTotalRowInExtended = -1

                        ' Only a task's own header row carries its 24-character identifier, so the
                        ' loop walks upward from the active row to the nearest one.
                        Dim actualTaskLine As Integer = wbViewBoQ.ActiveCell.Row

                        ' If the active row is above row 12 the loop never runs, and HexID stays
                        ' empty with all matches at -1. For example, from active row 40 with a
                        ' task header at row 35, rows 40 to 36 are skipped and row 35 supplies the
                        ' ID.
                        For rowNr As Integer = actualTaskLine To 12 Step -1  'suppose on BoQ sheet data starts at row 12
                            If Len(wbViewBoQ.ActiveWorkbook.Worksheets(1).Cells(rowNr, 0).Text) = 24 Then
                                .CallingContextWBS.HexID = wbViewBoQ.ActiveWorkbook.Worksheets(1).Cells(rowNr, 0).Text


                                ' Column 5 of the found header row gives the condensed row. That
                                ' row then indexes hidden columns 226 and 228 of the first sheet,
                                ' the same columns read in the WBS case.
                                If IsNumeric(wbViewBoQ.ActiveWorkbook.Worksheets(1).Cells(rowNr, 5).Value) Then
                                    .CallingContextWBS.MatchingRowInCondensed = CInt(wbViewBoQ.ActiveWorkbook.Worksheets(1).Cells(rowNr, 5).Value)

                                    If IsNumeric(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(.CallingContextWBS.MatchingRowInCondensed, 226).Value) Then
                                        .CallingContextWBS.MatchingRowInExtended = CInt(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(.CallingContextWBS.MatchingRowInCondensed, 226).Value)

                                    End If

                                    If IsNumeric(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(.CallingContextWBS.MatchingRowInCondensed, 228).Value) Then
                                        .CallingContextWBS.MatchingTotalRowInExtended = CInt(wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(.CallingContextWBS.MatchingRowInCondensed, 228).Value)

                                    End If

                                End If
                                ' The loop stops at the first identifier found even when its
                                ' column 5 is not numeric, so a task further up is never used.
                                Exit For

                            End If

                        Next


                        ' Header rows 7 and 8 of the second sheet name the column and sub-column,
                        ' so the IDs come from the grid itself rather than from a fixed table.
                        .CallingContextWBS.ColID = wbViewBoQ.ActiveWorkbook.Worksheets(1).Cells(7, wbViewBoQ.ActiveCell.Column).Text
                        .CallingContextWBS.ColSubID = wbViewBoQ.ActiveWorkbook.Worksheets(1).Cells(8, wbViewBoQ.ActiveCell.Column).Text

                    End If


                Case "C1", "C"
                    .CallingTabPage = QDAPI.CallingTabPage.Wbs_Var_CommingFromEvent

                    ' Sheet index and name are filled only when a workbook and an active worksheet
                    ' exist. The cell fields separately need an active cell.
                    If Not IsNothing(wbViewWBS.ActiveWorkbook) Then
                        If Not IsNothing(wbViewWBS.ActiveWorksheet) Then

                            .CallingContextBOQ.SelectedSheetPosition = wbViewWBS.ActiveWorkbook.ActiveWorksheet.Index
                            .CallingContextBOQ.SelectedSheetName = wbViewWBS.ActiveWorkbook.ActiveWorksheet.Name

                        End If

                        If Not IsNothing(wbViewWBS.ActiveCell) Then

                            .CallingContextBOQ.ActiveRow = wbViewWBS.ActiveCell.Row
                            .CallingContextBOQ.ActiveColumn = wbViewWBS.ActiveCell.Column
                            .CallingContextBOQ.SelectedFirstRow = wbViewWBS.RangeSelection.Row
                            .CallingContextBOQ.SelectedLastRow = wbViewWBS.RangeSelection.Row + wbViewWBS.RangeSelection.RowCount - 1
                            .CallingContextBOQ.SelectedFirstColumn = wbViewWBS.RangeSelection.Column
                            .CallingContextBOQ.SelectedLastColumn = wbViewWBS.RangeSelection.Column + wbViewWBS.RangeSelection.ColumnCount - 1

                        End If

                    End If

                ' The codes C2, P, P1, P2, O and R set only the tab page; no selection data is
                ' gathered for them.
                Case "C2"
                    .CallingTabPage = QDAPI.CallingTabPage.Wbs_Sb_CommingFromEvent

                Case "M"
                    .CallingTabPage = QDAPI.CallingTabPage.Minutes_CommingFromEvent
                    ' Minutes positions go through clMinutes so that macros get logical line
                    ' numbers and the task ID, not raw grid rows.
                    contextForMinutes = GetContextForMinutes()

                    If Not IsNothing(contextForMinutes) Then

                        .CallingContextMinutes.HexID = contextForMinutes.taskIndex
                        .CallingContextMinutes.RowNumber = contextForMinutes.rowNumber
                        .CallingContextMinutes.FirstSelectedRow = contextForMinutes.firstSelectedRow
                        .CallingContextMinutes.LastSelectedRow = contextForMinutes.lastSelectedRow
                        .CallingContextMinutes.ColID = contextForMinutes.columnID
                        .CallingContextMinutes.ColPosition = contextForMinutes.columnPosition
                    End If

                Case "P1", "P"
                    .CallingTabPage = QDAPI.CallingTabPage.Estutils_CommingFromEvent
                Case "P2"
                    .CallingTabPage = QDAPI.CallingTabPage.Gen_Utils_CommingFromEvent
                Case "N"

                    .CallingTabPage = QDAPI.CallingTabPage.Nomenclatures_CommingFromEvent
                    contextForNom = GetContextForNomenclatures()

                    If Not IsNothing(contextForNom) Then
                        .CallingContextNomenclatures.SelectedFirstColumn = contextForNom.firstSelectedColumn
                        .CallingContextNomenclatures.SelectedLastColumn = contextForNom.lastSelectedColumn
                        .CallingContextNomenclatures.SelectedFirstRow = contextForNom.firstSelectedRow
                        .CallingContextNomenclatures.SelectedLastRow = contextForNom.lastSelectedRow

                    End If

                Case "O"
                    .CallingTabPage = QDAPI.CallingTabPage.Options_CommingFromEvent
                Case "R"
                    .CallingTabPage = QDAPI.CallingTabPage.Reports_CommingFromEvent
                Case Else
                    .CallingTabPage = Nothing
            End Select

            ' These values are set after the switch, so they are applied the same way for every
            ' view code.
            .CallingEventName = callingEventName
            .IsFromEventMacro = isFromEventMacro
            .IsForeignMacro = isForeignMacro

            .Estimate = EstimateInUserAPIFormat
            ' The context refers to itself as the active estimate context, so a macro reaching it
            ' through either property sees the same object.
            .ActiveEstimateContext = newCallingContext


        End With

        Return newCallingContext


    End Function

    ''' <summary>
    ''' Holds the minutes view position already turned into line numbers and a task ID, ready to
    ''' copy into the macro context.
    ''' </summary>
    Private Structure ContextForMinutes

        Public taskIndex As String
        Public rowNumber As Integer
        Public firstSelectedRow As Integer
        Public lastSelectedRow As Integer
        Public columnID As String
        Public columnPosition As Integer

    End Structure

    ''' <summary>
    ''' Any exception keeps the fields set before it and leaves the rest at their defaults, so a
    ''' partly filled context can still be returned.
    ''' </summary>
    Private Function GetContextForMinutes() As ContextForMinutes

        If Not IsNothing(wbViewMinutes.ActiveCell) Then
            Dim c As New ContextForMinutes
            Dim col As Integer
            Dim lnr As Integer

            With c

                Try
                    lnr = wbViewMinutes.ActiveCell.Row
                    col = wbViewMinutes.ActiveCell.Column

                    ' The active row and both ends of the selection all go through GetLineNr, so
                    ' the reported rows share one numbering.
                    .rowNumber = clMinutes.GetLineNr(lnr)
                    .taskIndex = clMinutes.GetTaskId(lnr)
                    .firstSelectedRow = clMinutes.GetLineNr(wbViewMinutes.RangeSelection.Row)
                    .lastSelectedRow = clMinutes.GetLineNr(wbViewMinutes.RangeSelection.Row + wbViewMinutes.RangeSelection.RowCount - 1)

                    ' A column ID is looked up only for positions 1 to 1000; other positions leave
                    ' columnID as Nothing but are still reported in columnPosition.
                    If col > 0 And col < 1001 Then
                        .columnID = clMinutes.VarInfoOnPosition(col).ColumnID
                    End If
                    .columnPosition = col
                Catch
                End Try

            End With

            Return c
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Raw grid selection bounds of the nomenclature view, with inclusive last row and column.
    ''' </summary>
    Private Structure ContextForNomenclatures

        Public firstSelectedRow As Integer
        Public lastSelectedRow As Integer
        Public firstSelectedColumn As Integer
        Public lastSelectedColumn As Integer

    End Structure

    ''' <summary>
    ''' Uses the same inclusive bound arithmetic as the other views. A failure while reading leaves
    ''' the bounds not yet read at zero.
    ''' </summary>
    Private Function GetContextForNomenclatures() As ContextForNomenclatures

        If Not IsNothing(wbViewNomen.ActiveCell) Then
            Dim c As New ContextForNomenclatures

            With c

                Try
                    .firstSelectedRow = wbViewNomen.RangeSelection.Row
                    .lastSelectedRow = wbViewNomen.RangeSelection.Row + wbViewNomen.RangeSelection.RowCount - 1
                    .firstSelectedColumn = wbViewNomen.RangeSelection.Column
                    .lastSelectedColumn = wbViewNomen.RangeSelection.Column + wbViewNomen.RangeSelection.ColumnCount - 1

                Catch
                End Try

            End With

            Return c

        Else

            Return Nothing

        End If

    End Function

    Public Sub OnBeforeMacroExecute(ByVal context As Ixdaza.UserApi.ICommonCallingContext) Implements QDVU.IExecutionContextProvider.OnBeforeMacroExecute

    End Sub

    ''' <summary>
    ''' Only estimate-type contexts are handled; any other context passed in is ignored.
    ''' </summary>
    Public Sub OnAfterMacroExecute(ByVal context As Ixdaza.UserApi.ICommonCallingContext) Implements QDVU.IExecutionContextProvider.OnAfterMacroExecute

        Dim EstimCtxt As Ixdaza.UserApi.IEstimateCallingContext
        EstimCtxt = TryCast(context, Ixdaza.UserApi.IEstimateCallingContext)

        If EstimCtxt IsNot Nothing Then


            ' Stores the report name a macro may have changed, so the next context built starts
            ' from it.
            DataSourceCallingReportFileName = EstimCtxt.CallingContextAnalyticReporting.CallingReportName
        End If

    End Sub

#End Region

#Region "   INTERFACE MENU/TOOLBAR BUTTONS:: QdvCommon "

    '      Macro Button info on Start Estimate Screen
    Public Sub UpdateMacroButton(ByVal macroButtonNumber As Integer, ByVal macroButtonNewData As QDAPI.Estimate.ButtonMacros) Implements QDAPI.IMacrosFrmEstimate.UpdateMacroButton, QDVUserAPI.IExecutionContextProvider.UpdateMacroButton
        ' One method serves both interfaces, so a button update through either path has the same
        ' effect.
        AdaptMacroButton(macroButtonNumber, macroButtonNewData)
    End Sub

#End Region

#End Region

#Region "   LINK WITH MINUTES::  PROCEDURES and FUNCTIONS (ONLY ONE PLACED HERE "

    ''' <summary>
    ''' Selection changes are ignored while the tree is being filled or while the shared suppress
    ''' flag is set. Otherwise the programmatic changes made during a refill would open views.
    ''' </summary>
    Private Sub TreeView3_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView3.AfterSelect

        If Not Treeview3FillingBusy AndAlso Not DoNotHandleTreeView3and4Events Then

            ' The current database view is checked before the view chosen in the tree is opened.
            clMinutes.CheckCurrentDbaseView()

            If Not (TreeView3.SelectedNode Is Nothing) Then

                ' The node's Tag holds the key of the database view to open.
                clMinutes.OpenView(clMinutes.ViewType.Database, TreeView3.SelectedNode.Tag.ToString, False, True)

            End If


        End If


    End Sub

    Private Sub TreeView4_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView4.AfterSelect
        ' Uses the same suppress rule as TreeView3, with its own filling flag.
        If (Not Treeview4FillingBusy) AndAlso Not DoNotHandleTreeView3and4Events Then

            If Not (TreeView4.SelectedNode Is Nothing) Then

                Dim lineNr As Integer
                ' Each node's Tag holds the minutes line number that the node jumps to.
                lineNr = CInt(TreeView4.SelectedNode.Tag)

                clMinutes.SelectLineNr(lineNr)

            End If

        End If

    End Sub

    Private Sub EditWBSVariablesMinutesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditWBSVariablesMinutesToolStripMenuItem.Click

        Dim actualTaskIndex As String = ""

        actualTaskIndex = clMinutes.GetActualTaskIndex

        ' This 24-character value is tested before the length check. It would otherwise pass as a
        ' task identifier, so the order of these tests matters.
        If actualTaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then    '  this is valid for a view on main dBase
            MdlCommonQDV.MsgBox(My.Resources.Resources.NoLocalVarsInDbOfEstimate, MsgBoxStyle.Exclamation, My.Resources.Resources.CannotDefineWBSVariablesHere, CType(0, MsgBoxResult))
        ElseIf actualTaskIndex.Length = 24 Then

            Dim uf As MelneRia.frmGlobalVars
            ' The dialog is opened for the single task given by actualTaskIndex.
            uf = New MelneRia.frmGlobalVars(MatchingEstimate, False, True, actualTaskIndex, False, "", TreeView1, ImageList2, MainForm)

            uf.ShowDialog()

            If Not IsNothing(uf) Then
                uf.Dispose()
            End If

            ' After the dialog closes, the variable flags of the expanded view are refreshed
            ' before the repaint so that it shows them. The workbook flag is refreshed only when
            ' the estimate asks for it.
            clBoq.AdaptHasWBSVariablesInExpanded("")

            If MatchingEstimate.mustHandleWorkbookWrittingToWBSVariables Then
                clBoq.AdaptHasVariablesWorkbookInExpanded("")
            End If


            RepaintCurrentView(False, True, True)

        End If


    End Sub


    ''' <summary>
    ''' Unlike the menu handler, this picks its task from the current view: the active minutes cell
    ''' when in minutes, otherwise the task clBoq reports.
    ''' </summary>
    Friend Sub EditWBSVariablesFromWBS()

        Dim actualTaskIndex As String = ""
        Dim theFrmGlobalVars As MelneRia.frmGlobalVars

        If WhereAmI(False, False) = "M" Then

            Dim ctxt As ContextForMinutes = GetContextForMinutes()
            ' GetContextForMinutes can return a context with no task set, so the checks below also
            ' guard against a Nothing or short taskIndex.
            If IsNothing(ctxt) Then Exit Sub
            Dim myActualTaskIndex As String = ctxt.taskIndex
            If IsNothing(myActualTaskIndex) OrElse Not myActualTaskIndex.Length = 24 Then
                Exit Sub
            End If
            actualTaskIndex = myActualTaskIndex


        Else

            actualTaskIndex = clBoq.ActualTaskIndex

        End If


        ' Only a 24-character index opens the editor. In other cases, for example an empty index
        ' from clBoq, the method does nothing.
        If actualTaskIndex.Length = 24 Then

            theFrmGlobalVars = New MelneRia.frmGlobalVars(MatchingEstimate, False, True, actualTaskIndex, False, "", TreeView1, ImageList2, MainForm)

            theFrmGlobalVars.ShowDialog()

            If Not IsNothing(theFrmGlobalVars) Then
                theFrmGlobalVars.Dispose()
            End If

            ' Uses the same refresh sequence as the menu handler, so both paths leave the expanded
            ' view and the repaint in the same state.
            clBoq.AdaptHasWBSVariablesInExpanded("")

            If MatchingEstimate.mustHandleWorkbookWrittingToWBSVariables Then
                clBoq.AdaptHasVariablesWorkbookInExpanded("")
            End If


            RepaintCurrentView(False, True, True)

        End If

    End Sub

#End Region

End Class
End Namespace
