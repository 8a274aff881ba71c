' Adds small nested holder types to the estimate form, plus handlers that move focus and guard
' edits. MyEnvironment records a cursor position (task, line, row ids, set membership, article)
' and can be copied or cloned. focusToDataFromQDVBrowser acts on a target stored on the form, once
' the form is loaded. A planner task key opens the planner tab and selects, expands and scrolls to
' that Gantt task; otherwise a global variable name opens the global variables dialog. The key
' handlers stop editing of frozen or progress-statement workbooks and track the Control key for
' the minutes view.
Imports LorsaTro.ManagementBridge
Imports QDAPI.clGlobals

Imports LorsaTro.Common.clSharedMethodsQDV


Imports SpreadsheetGear


Imports MelneRia

Imports System.Threading
Imports System.Drawing.Drawing2D

Imports SpreadsheetGear.Drawing.Printing

Imports QDAPI



Imports System.Timers
Imports Elegant.Ui
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form


    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider


    ''' <summary>
    ''' Declares no members of its own, so it behaves exactly like clUndoBase2.PositionInfo but is a
    ''' distinct private type.
    ''' </summary>
    Private Class PositionInfoTree
        Inherits clUndoBase2.PositionInfo

    End Class


    ''' <summary>
    ''' Pairs the Long id of a set with a PositionInfo for the whole set; both fields start unset (0
    ''' and Nothing).
    ''' </summary>
    Public Class UpdateSetInfo
        Public SetToUpdate As Long
        Public thewholeSet As clUndoBase2.PositionInfo
    End Class


#Region "Fonction Fonctionnelles"


#Region "Utilitaires juste pour aider à voir les dépendances mutuelles"


#End Region


#End Region


    ''' <summary>
    ''' Defaults mark an unset position: linenumber -1, row ids 0, strings empty.
    ''' </summary>
    Public Class MyEnvironment


        Public taskindex As String = ""
        Public linenumber As Integer = -1
        Public RowID As Long = 0

        ''' <summary>
        ''' Neither CopyFrom nor Clone copies Row_in_ws, so a clone always has 0 here and CopyFrom
        ''' keeps the target's own value.
        ''' </summary>
        Public Row_in_ws As Integer


        Public HeaderSelected As Boolean = False

        ''' <summary>
        ''' Has no initializer, so it is Nothing until assigned, and copies carry Nothing along.
        ''' </summary>
        Public HardColumn As String


        Public RowIdSelectedInBase As Long = 0
        Public RowIdOfSet As Long = 0
        Public PositionInSet As Integer = 0

        ' pour pouvoir revenir rapidement à l'article au sein du set.

        Public ArticleName As String = ""


        ''' <summary>
        ''' Overwrites this instance field by field from the argument; passing Nothing leaves every
        ''' field unchanged.
        ''' </summary>
        Public Sub CopyFrom(Environment As MyEnvironment)
            If Not Environment Is Nothing Then
                Me.taskindex = Environment.taskindex
                Me.linenumber = Environment.linenumber
                Me.RowID = Environment.RowID

                Me.HeaderSelected = Environment.HeaderSelected
                Me.HardColumn = Environment.HardColumn
                Me.RowIdSelectedInBase = Environment.RowIdSelectedInBase
                Me.RowIdOfSet = Environment.RowIdOfSet
                Me.PositionInSet = Environment.PositionInSet
                Me.ArticleName = Environment.ArticleName

            End If
        End Sub

        ''' <summary>
        ''' Copies the same fields as CopyFrom into a fresh instance, so the original and the clone
        ''' can then change independently.
        ''' </summary>
        Public Function Clone() As MyEnvironment
            Dim myNewPosition As MyEnvironment

            myNewPosition = New MyEnvironment

            myNewPosition.taskindex = Me.taskindex
            myNewPosition.linenumber = Me.linenumber
            myNewPosition.RowID = Me.RowID


            myNewPosition.HeaderSelected = Me.HeaderSelected
            myNewPosition.HardColumn = Me.HardColumn
            myNewPosition.RowIdSelectedInBase = Me.RowIdSelectedInBase

            myNewPosition.RowIdOfSet = Me.RowIdOfSet
            myNewPosition.PositionInSet = Me.PositionInSet

            myNewPosition.ArticleName = Me.ArticleName

            Return myNewPosition
        End Function


    End Class


#Region "Surcharge de tous les Events de wbView"

#End Region

#Region "Handling attachements"


#Region "Utilities"


    ''' <summary>
    ''' Does nothing until Loaded is True. If both targets are set, the planner task key wins and
    ''' the global variable is never opened.
    ''' </summary>
    Private Sub focusToDataFromQDVBrowser()

        If Me.Loaded = True Then

            If Me._gUIDToReachInPlannerAtOpeningTime <> "" OrElse Me._globalVariableToReachAtOpeningTime <> "" Then
                If _gUIDToReachInPlannerAtOpeningTime <> "" Then
                    Try
                        Dim PlannerTabSelectable As Boolean = False

                        ' The planner counts as reachable only if, after activation, the selected
                        ' tab index equals the index stored under "P"; if not, a warning is shown
                        ' and the method stops.
                        If Tabs.ContainsKey("P") Then
                            ActivateTheTab(5)
                            If Me.TabControl1.SelectedIndex = Tabs("P") Then
                                PlannerTabSelectable = True
                            End If
                        End If

                        If PlannerTabSelectable = False Then
                            MsgBox(My.Resources.Resources.CannotReachPlannerTabInThisContext, MsgBoxStyle.Exclamation, "", 0)
                            Exit Sub
                        End If


                        Dim gtt As KS.Gantt.Gantt
                        gtt = GetGanttDiagram()
                        Dim trouve As Boolean = False
                        ' Linear scan comparing each task's Key with the stored key; the first
                        ' match ends the loop.
                        For Each task As KS.Gantt.TaskItem In gtt.Tasks
                            If task.Key = _gUIDToReachInPlannerAtOpeningTime Then
                                ' le sélectionner puis le rendre visible dans la Grille.
                                GanttDataGrid1.ResetSelection()
                                GanttDataGrid1.SelectItem(task)
                                expandParentsOfGanttTask(task)
                                gtt.EnsureItemVisible(task)
                                trouve = True
                                Exit For
                            End If
                        Next


                        ' Reached when no task key matched, so the user learns the requested task
                        ' is gone rather than seeing no reaction.
                        If trouve = False Then
                            MsgBox(My.Resources.Resources.PlannerTaskFromQDVBrowserNoLongerExists, MsgBoxStyle.Exclamation, "", 0)
                        End If


                    Catch exc As Exception

                        ' Any failure in tab activation, the Gantt lookup or the selection is
                        ' reported with its message, and nothing further runs.
                        MsgBox(My.Resources.Resources.CannotSelectPlannerTaskFromQDVBrowser & vbCrLf & vbCrLf & exc.Message, MsgBoxStyle.Exclamation, "", 0)
                    End Try
                Else
                    If _globalVariableToReachAtOpeningTime <> " then" Then
                        ' c'est une demande d'accès à une variable globale.

                        Dim frmGlobal As frmGlobalVars = Nothing
                        Try
                            ' The dialog gets the name with the literal "{From_QDV_Browser}"
                            ' prefix; for a name "Rate" it receives "{From_QDV_Browser}Rate".
                            frmGlobal = New frmGlobalVars(MatchingEstimate, True, False, "", False, "{From_QDV_Browser}" & Me._globalVariableToReachAtOpeningTime, Nothing, Nothing, Nothing)


                            frmGlobal.ShowDialog()
                            Exit Sub
                        Catch exc As Exception
                            MsgBox(String.Format(My.Resources.Resources.CannotReachGlobalVariableFromQDVBrowser, Me._globalVariableToReachAtOpeningTime) & vbCrLf & vbCrLf & exc.Message, MsgBoxStyle.Exclamation, "", 0)
                            Exit Sub
                        Finally
                            ' Runs after ShowDialog returns or after a failure. frmGlobal is still
                            ' Nothing if the constructor threw, hence the check.
                            If Not IsNothing(frmGlobal) Then
                                frmGlobal.Dispose()
                            End If
                        End Try
                    End If
                End If




            End If
        End If
    End Sub


    ''' <summary>
    ''' Walks up the ParentItem chain recursively, expanding each collapsed ancestor, and stops at a
    ''' root whose ParentItem is Nothing; recursion depth equals nesting depth.
    ''' </summary>
    Private Sub expandParentsOfGanttTask(task As KS.Gantt.GanttItem)
        If Not IsNothing(task.ParentItem) Then
            If task.ParentItem.IsExpanded = False Then
                task.ParentItem.Expand()
            End If
            expandParentsOfGanttTask(task.ParentItem)
        End If

    End Sub


    Private Sub WBSVariablesToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles WBSVariablesToolStripMenuItem3.Click
        EditWBSVariablesFromWBS()
    End Sub


    Private Sub ImportAllColumnValuesFromColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportAllColumnValuesFromColumnToolStripMenuItem.Click
        Dim where As String
        ' The import runs only when the location code is "B"; the click is ignored anywhere else.
        where = WhereAmI(False, False)
        If where = "B" Then
            Me.clBoq.ImportAllColumnValuesFromColumn()
        End If
    End Sub

    Private Sub wbViewOverhead_KeyDown(sender As Object, e As KeyEventArgs) Handles wbViewEmbedded.KeyDown, wbViewOverhead.KeyDown
        ' Shared by the embedded and overhead views: the sender workbook is handed to
        ' PreventEditionOfFrozenWorkbooks when the version is frozen or any progress statement is
        ' above 0.
        If MatchingEstimate.VersionFrozen OrElse MatchingEstimate.ProgressStatement > 0 Then
            ' on ne peut pas éditer un progress statement cloturé. 
            Dim wb As SpreadsheetGear.Windows.Forms.WorkbookView
            wb = sender
            PreventEditionOfFrozenWorkbooks(wb)
            Exit Sub
            ' c'est géré par l'event
        End If
    End Sub

    Private Sub wbViewMinutes_KeyDown(sender As Object, e As KeyEventArgs) Handles wbViewMinutes.KeyDown
        ' uniquement pour laisser l'internal control se gérer lui tout seul. 
        If e.Control = True AndAlso Not IsNothing(Me.clMinutes) Then
            Me.clMinutes.controlPressedForControlClickInMinutes = True
        End If
    End Sub

    Private Sub wbViewMinutes_KeyUp(sender As Object, e As KeyEventArgs) Handles wbViewMinutes.KeyUp
        ' à mettre le flag en false. 
        If Not IsNothing(Me.clMinutes) Then
            ' Cleared on release of any key, not only Control, so the flag never outlives a key
            ' press.
            Me.clMinutes.controlPressedForControlClickInMinutes = False
        End If
    End Sub

#End Region


#Region "Prepare update set"


#End Region


#End Region


End Class
End Namespace
