' Builds the estimate form's tab sets and controls editing in its spreadsheet views.
' HideOrShowTabPages rebuilds both tab controls from the user profile and the estimate's features,
' then AdaptTabsTable records each page's Tag at its position, and that map drives menu enabling
' and the choice of the selected tab. The CellBeginEdit handlers cancel edits the profile or sheet
' handler forbids, and the CellEndEdit handlers pass committed entries to the per-sheet objects.
' Text-box edits in the Minutes and Nomenclature views whose entry starts with a marker open a
' modal dialog for a quantity formula or for set variables. The dialog reopens until the sheet's
' EndEdit accepts the result.
Imports QDAPI
Imports MelneRia

Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

#Region "Onglets externes"
    ''' <summary>
    ''' Pages are added in a fixed order, so each page's index depends on which earlier pages are
    ''' visible; AdaptTabsTable must record these positions before anything selects a page by tag.
    ''' </summary>
    Private Sub HideOrShowTabPages()
        ' Both controls are emptied first so that calling this again rebuilds the pages instead of
        ' adding them a second time.
        Me.TabControl1.TabPages.Clear()
        Me.RightTabControl.TabPages.Clear()

        If clUserProfile.TabVisible("A") Then
            Me.TabControl1.TabPages.Add(TabPage1)
        End If

        If clUserProfile.TabVisible("B") Then
            Me.TabControl1.TabPages.Add(TabPage2)
            ' Tag "B" also brings in the right-hand WBS panel, so that panel shows only when this
            ' left page does.
            Me.RightTabControl.TabPages.Add(Me.TabRightWBS)
        End If

        'ajouter TabPage6
        If clUserProfile.TabVisible("C") And (MatchingEstimate.WBSFeature) Then
            Me.TabControl1.TabPages.Add(TabPage6)
        End If

        ' Three separate "M" checks add up to three left pages: page 9 only with
        ' DatabaseOfEstimate, page 10 only with Hat, and page 3 whenever "M" is visible.
        If clUserProfile.TabVisible("M") Then
            If MatchingEstimate.DatabaseOfEstimate Then
                Me.TabControl1.TabPages.Add(TabPage9)
            End If
        End If

        If clUserProfile.TabVisible("M") Then
            If MatchingEstimate.Hat Then
                Me.TabControl1.TabPages.Add(TabPage10)
            End If
        End If

        If clUserProfile.TabVisible("M") Then
            Me.TabControl1.TabPages.Add(TabPage3)
            ' The right-hand Hat and Minutes panels are added only when the main form reports
            ' version 30 or above, even if "M" is visible.
            If MyAPI.Mainform.Version >= 30 Then
                'Pour 3.x
                If MatchingEstimate.Hat Then
                    Me.RightTabControl.TabPages.Add(TabRightHat)
                End If
                Me.RightTabControl.TabPages.Add(Me.TabRightMinutes)
            End If
        End If

        ' Page 7 needs a GanttFeature value other than zero as well as the "P" profile flag.
        If clUserProfile.TabVisible("P") And (MatchingEstimate.GanttFeature <> 0) Then
            Me.TabControl1.TabPages.Add(TabPage7)
        End If
        If clUserProfile.TabVisible("N") Then
            Me.TabControl1.TabPages.Add(Me.TabPage4)
        End If

        If clUserProfile.TabVisible("O") Then
            Me.TabControl1.TabPages.Add(Me.TabPage5)
            Me.RightTabControl.TabPages.Add(TabRightOverhead)
        End If

        If clUserProfile.TabVisible("R") Then
            Me.TabControl1.TabPages.Add(Me.TabPage8)
        End If

        ' The captions of pages 1 and 2 switch between WBS and BoQ wording from WBSFeature and are
        ' set whether or not those pages were added.
        Me.TabPage1.Text = If(MatchingEstimate.WBSFeature,
                              My.Resources.Resources.Estimate_Tab_CondensedWBS,
                              My.Resources.Resources.Estimate_Tab_CondensedBoQ)

        Me.TabPage2.Text = If(MatchingEstimate.WBSFeature,
                              My.Resources.Resources.Estimate_Tab_ExpandedWBS,
                              My.Resources.Resources.Estimate_Tab_ExpandedBoQ)

        ' Must run after every Add above and before the selection below, because the selection
        ' reads indices from Tabs.
        AdaptTabsTable()

        ' The saved tab is restored only if its tag is still among the visible pages. Example: a
        ' saved "P" with GanttFeature 0 is not in Tabs, so selection falls back to "B", and then
        ' to the first page. With no pages at all, nothing is selected.
        If MyUserSettings.TabID <> "" AndAlso Me.Tabs.ContainsKey(MyUserSettings.TabID) Then
            Me.TabControl1.SelectedIndex = Me.Tabs(MyUserSettings.TabID)

        ElseIf Me.Tabs.ContainsKey("B") Then 'si pas de tabID ou tabID invalide, l'onglet "B" si visible
            Me.TabControl1.SelectedIndex = Me.Tabs("B")

        ElseIf Me.TabControl1.TabPages.Count > 0 Then
            Me.TabControl1.SelectedIndex = 0
        End If

        ' Runs even when no page could be selected.
        AdaptControlsToSelectedTab()
    End Sub
#End Region

#Region "Gestion des onglets"

    ''' <summary>
    ''' Maps each visible page's Tag string to its current index. If three pages tagged "B", "M" and
    ''' "O" were added, Tabs holds B→0, M→1, O→2. Dictionary.Add throws on a repeated tag or on a
    ''' Nothing tag, so every page added must carry a distinct string Tag.
    ''' </summary>
    Private Sub AdaptTabsTable()
        Tabs = New Dictionary(Of String, Integer)
        For i As Integer = 0 To Me.TabControl1.TabPages.Count - 1
            Dim cTab As TabPage = Me.TabControl1.TabPages(i)
            Tabs.Add(CType(cTab.Tag, String), i)
        Next

        Me.TabControl1.Update()

        ' Each group of menu items is enabled only while the page with the matching tag is
        ' visible, because Tabs holds only pages that were added.
        CondensedToolStripMenuItem.Enabled = Me.tabs.ContainsKey("A")
        CondensedToolStripMenuItem2.Enabled = Me.tabs.ContainsKey("A")
        CondensedToolStripMenuItem3.Enabled = Me.tabs.ContainsKey("A")
        CondensedToolStripMenuItem4.Enabled = Me.tabs.ContainsKey("A")
        CondensedToolStripMenuItem5.Enabled = Me.tabs.ContainsKey("A")
        CondensedToolStripMenuItem6.Enabled = Me.tabs.ContainsKey("A")
        CondensedToolStripMenuItem7.Enabled = Me.tabs.ContainsKey("A")

        BoQF4ToolStripMenuItem.Enabled = Me.tabs.ContainsKey("B")
        BoQF4ToolStripMenuItem2.Enabled = Me.tabs.ContainsKey("B")
        BoQF4ToolStripMenuItem3.Enabled = Me.tabs.ContainsKey("B")
        BoQF4ToolStripMenuItem4.Enabled = Me.tabs.ContainsKey("B")
        BoQToolStripMenuItem.Enabled = Me.tabs.ContainsKey("B")
        ExpandedBoQToolStripMenuItem.Enabled = Me.tabs.ContainsKey("B")
        BoQF4ToolStripMenuItem6.Enabled = Me.tabs.ContainsKey("B")

        WBSToolStripMenuItem.Enabled = Me.tabs.ContainsKey("C")
        WBSToolStripMenuItem2.Enabled = Me.tabs.ContainsKey("C")
        WBSToolStripMenuItem3.Enabled = Me.tabs.ContainsKey("C")
        WBSToolStripMenuItem4.Enabled = Me.tabs.ContainsKey("C")
        WBSToolStripMenuItem5.Enabled = Me.tabs.ContainsKey("C")
        WBSToolStripMenuItem6.Enabled = Me.tabs.ContainsKey("C")
        WBSToolStripMenuItem7.Enabled = Me.tabs.ContainsKey("C")

        DetailedViewToolStripMenuItem.Enabled = Me.tabs.ContainsKey("M")
        DetailedViewToolStripMenuItem2.Enabled = Me.tabs.ContainsKey("M")
        DetailedViewToolStripMenuItem3.Enabled = Me.tabs.ContainsKey("M")
        MinutesToolStripMenuItem.Enabled = Me.tabs.ContainsKey("M")
        MinutesToolStripMenuItem1.Enabled = Me.tabs.ContainsKey("M")
        MinutesToolStripMenuItem2.Enabled = Me.tabs.ContainsKey("M")
        DetailedViewToolStripMenuItem6.Enabled = Me.tabs.ContainsKey("M")

        NomenclaturesToolStripMenuItem.Enabled = Me.tabs.ContainsKey("N")
        NomenclaturesToolStripMenuItem2.Enabled = Me.tabs.ContainsKey("N")
        NomenclaturesToolStripMenuItem3.Enabled = Me.tabs.ContainsKey("N")
        NomenclaturesToolStripMenuItem4.Enabled = Me.tabs.ContainsKey("N")
        NomenclaturesToolStripMenuItem5.Enabled = Me.tabs.ContainsKey("N")
        NomenclaturesToolStripMenuItem6.Enabled = Me.tabs.ContainsKey("N")
        NomenclaturesToolStripMenuItem7.Enabled = Me.tabs.ContainsKey("N")

        OverheadSheetToolStripMenuItem.Enabled = Me.tabs.ContainsKey("O")
        OverheadSheetToolStripMenuItem2.Enabled = Me.tabs.ContainsKey("O")
        OverheadSheetToolStripMenuItem3.Enabled = Me.tabs.ContainsKey("O")
        OverheadToolStripMenuItem.Enabled = Me.tabs.ContainsKey("O")
        OverheadToolStripMenuItem1.Enabled = Me.tabs.ContainsKey("O")
        OverheadSheetToolStripMenuItem4.Enabled = Me.tabs.ContainsKey("O")
        OverheadSheetToolStripMenuItem6.Enabled = Me.tabs.ContainsKey("O")

        GanttToolStripMenuItem.Enabled = Me.tabs.ContainsKey("P")
        GanttToolStripMenuItem2.Enabled = Me.tabs.ContainsKey("P")
        GanttToolStripMenuItem3.Enabled = Me.tabs.ContainsKey("P")
        GanttToolStripMenuItem4.Enabled = Me.tabs.ContainsKey("P")
        GanttToolStripMenuItem5.Enabled = Me.tabs.ContainsKey("P")
        GanttToolStripMenuItem6.Enabled = Me.tabs.ContainsKey("P")
        GanttToolStripMenuItem7.Enabled = Me.tabs.ContainsKey("P")
    End Sub

#End Region

#Region "gestion saisie overhead dans spreadsheetview"

    ''' <summary>
    ''' An edit in the overhead view starts only if the overhead handler accepts the active
    ''' worksheet as editable.
    ''' </summary>
    Private Sub wbViewOverhead_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles wbViewOverhead.CellBeginEdit
        If Not Me.clOverhead.IsEditableSheet(Me.wbViewOverhead.ActiveWorksheet) Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' The cell, the typed text and the view's cancel flag are handed over unchanged to the
    ''' overhead handler.
    ''' </summary>
    Private Sub wbViewOverhead_CellEndEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles wbViewOverhead.CellEndEdit
        Me.clOverhead.EndEdit(e.ActiveCell, e.Entry, e.Cancel)
    End Sub

#End Region

#Region "gestion saisie BoQ dans spreadsheetview"

    ''' <summary>
    ''' Editability comes from the column profile that the BoQ handler returns for a Nothing
    ''' argument, not from a lookup on the active column.
    ''' </summary>
    Private Sub wbViewBoQ_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles wbViewBoQ.CellBeginEdit
        If Not Me.clBoq.GetColumnProfile(Nothing).Editable Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Row and column come from the view's ActiveCell, not from the event arguments, unlike the
    ''' overhead handler.
    ''' </summary>
    Private Sub wbViewBoQ_CellEndEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles wbViewBoQ.CellEndEdit
        Me.clBoq.EndEditBOQ(Me.wbViewBoQ.ActiveCell.Row,
                            Me.wbViewBoQ.ActiveCell.Column,
                            e.Entry,
                            e.Cancel)
    End Sub

#End Region

#Region "gestion saisie Reports dans spreadsheetview"

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only if attached with AddHandler. It forwards
    ''' the entry when the report handler is a clReportsOverhead, or when the active sheet is the
    ''' worksheet at index 0 of the workbook at index 1 in the view's workbook set. Any other
    ''' sheet's edit is not forwarded.
    ''' </summary>
    Private Sub wbViewReports_CellEndEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)
        If TypeOf Me.clReports Is clReportsOverhead OrElse
            Me.wbViewReports.ActiveWorksheet Is Me.wbViewReports.ActiveWorkbookSet.Workbooks(1).Worksheets(0) Then
            Me.clReports.EndEditBOQ(Me.wbViewReports.ActiveCell.Row, Me.wbViewReports.ActiveCell.Column, e.Entry, e.Cancel)
        End If
    End Sub

#End Region

#Region "gestion saisie Minutes dans spreadsheetview"

    ''' <summary>
    ''' Cell edits on a task that the Minutes handler reports as not editable are refused before
    ''' they start.
    ''' </summary>
    Private Sub wbViewMinutes_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles wbViewMinutes.CellBeginEdit
        If Not Me.clMinutes.IsActiveTaskEditable Then
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' Opens the quantity-formula dialog and keeps reopening it until the sheet's EndEdit returns
    ''' True. "[INVALID]" lets the view's own edit go ahead. "[CANCELED]" drops the edit. Any other
    ''' result is written through EndEdit, so e.cancel stays True and the view never commits the
    ''' text itself.
    ''' </summary>
    Private Sub HandleEditFormulaForQuantity(ByRef sender As MyWorkbookView, ByRef e As MyWorkbookView.myEventParams)
        If MatchingEstimate.mustHandleFormulaOnQuantity Then
            Dim cancel As Boolean = False
            Dim formulaText As String = e.entry
            Dim readFormulafromDB As Boolean = True
            ' A False result from EndEdit keeps the loop going, and the dialog reopens with the
            ' text the user just entered.
            While Not cancel
                ' Setting cancel at the top of every pass means every exit except the "[INVALID]"
                ' branch leaves the view's own edit cancelled.
                e.cancel = True
                Dim locVars As Dictionary(Of String, QDAPI.Estimate.WBSVarInfo) = Nothing
                'si formulaText contient {F2WITHINF2}, c'est que cela vient du MEF ou corbeille
                If formulaText.Contains("{F2WITHINF2}") Then
                    readFormulafromDB = False
                End If
                Dim retour As String = Me.displayWBSVariablesForFormula(sender, formulaText, locVars, readFormulafromDB)
                ' Only the first pass may read the stored formula; later passes show the user's
                ' last text.
                readFormulafromDB = False

                If retour = "[INVALID]" Then
                    ' The text goes back to the view as a formula. Example: an entry 2*L becomes
                    ' =2*L, while =2*L is left as it is.
                    If Not e.entry.StartsWith("=") Then
                        e.entry = "=" & e.entry
                    End If
                    e.cancel = False
                    Return
                ElseIf retour = "[CANCELED]" Then
                    e.cancel = True
                    Return
                End If

                ' The separator arguments are the reverse of those used when the stored formula is
                ' read in displayWBSVariablesForFormula, with "," as the list separator here.
                Dim myTextToReplace As String = CommonFunctions.AdaptComaAndSeparatorInFormula(retour, DecimalSeparator, ListSeparator, ".", ",")
                Dim actionNameForMacros As String = sender.Name.ToLower

                If actionNameForMacros = "WbViewMinutes".ToLower Then
                    ' Minutes also receives the WBS variables that the dialog call filled through
                    ' locVars; Nomenclature receives only the text.
                    cancel = Me.clMinutes.EndEdit(myTextToReplace, False, , locVars, True)
                ElseIf actionNameForMacros = "WbViewNomen".ToLower Then
                    cancel = Me.clNomen.EndEdit(myTextToReplace, True)
                End If
                e.cancel = True
                formulaText = retour
            End While
        End If
    End Sub

    ''' <summary>
    ''' Follows the same reopen-until-accepted loop as HandleEditFormulaForQuantity, but for set
    ''' variables. On "[INVALID]" the entry is turned into plain text rather than a formula.
    ''' </summary>
    Private Sub HandleVariablesForSet(ByRef sender As MyWorkbookView, ByRef e As MyWorkbookView.myEventParams)
        If MatchingEstimate.mustHandleVariablesForSets Then
            Dim cancel As Boolean = False
            Dim formulaText As String = e.entry
            Dim readVariablesForSetfromDB As Boolean = True
            While Not cancel
                e.cancel = True

                'si formulaText contient {F2WITHINF2}, c'est que cela vient du MEF ou corbeille
                If formulaText.Contains("{F2WITHINF2}") Then
                    readVariablesForSetfromDB = False
                End If
                Dim retour As String = Me.displayEditVariablesForSet(sender, formulaText, readVariablesForSetfromDB)
                readVariablesForSetfromDB = False

                If retour = "[INVALID]" Then
                    ' Trims, then drops one leading "=". Example: " =a=1 " trims to "=a=1", and
                    ' ("=a=1 ").Substring(1).Trim gives "a=1".
                    e.entry = e.entry.Trim
                    If e.entry.StartsWith("=") Then
                        e.entry = (e.entry & " ").Substring(1).Trim
                    End If

                    e.cancel = False
                    Return
                ElseIf retour = "[CANCELED]" Then
                    e.cancel = True
                    Return
                End If

                ' Set variables use ";" as the list separator, matching the read in
                ' displayEditVariablesForSet, whereas quantity formulas use ",".
                Dim myTextToReplace As String = CommonFunctions.AdaptComaAndSeparatorInFormula(retour, DecimalSeparator, ListSeparator, ".", ";")
                Dim actionNameForMacros As String = sender.Name.ToLower

                If actionNameForMacros = "WbViewMinutes".ToLower Then
                    ' Both sheets receive False here, whereas the formula path passes True.
                    cancel = Me.clMinutes.EndEdit(myTextToReplace, False)
                ElseIf actionNameForMacros = "WbViewNomen".ToLower Then
                    cancel = Me.clNomen.EndEdit(myTextToReplace, False)
                End If
                e.cancel = True
                formulaText = retour
            End While
        End If
    End Sub


    ''' <summary>
    ''' Says which dialog a text-box entry asks for, taken from the marker at its start.
    ''' </summary>
    Private Enum f2ComesFromWhere
        formulaForQuantity
        variablesForSets
        unknown
    End Enum


    ''' <summary>
    ''' Detects the marker at the start of the entry and removes it through the ByRef argument so
    ''' that the handlers see the bare text. Example: "{VARIABLES_FOR_SETS}=x" leaves "=x" and
    ''' returns variablesForSets. Replace removes every occurrence of the marker, not only the
    ''' leading one. An entry without either marker is returned unchanged as unknown.
    ''' </summary>
    Private Function whereDoesF2ComesFrom(ByRef entryText As String) As f2ComesFromWhere
        Dim myText As String = entryText
        If myText.StartsWith("{FORMULA_FOR_QUANTITY}") Then
            myText = myText.Replace("{FORMULA_FOR_QUANTITY}", "")
            entryText = myText
            Return f2ComesFromWhere.formulaForQuantity
        ElseIf myText.StartsWith("{VARIABLES_FOR_SETS}") Then
            myText = myText.Replace("{VARIABLES_FOR_SETS}", "")
            entryText = myText
            Return f2ComesFromWhere.variablesForSets
        Else
            Return f2ComesFromWhere.unknown
        End If
    End Function

    ''' <summary>
    ''' The editability test comes before marker stripping, so a refused entry keeps its marker.
    ''' Entries without a recognised marker open no dialog and only set e.handled.
    ''' </summary>
    Private Sub wbViewMinutes_MyBeginEditWithTextBox(sender As MelneRia.MyWorkbookView, e As MelneRia.MyWorkbookView.myEventParams) Handles wbViewMinutes.MyBeginEditWithTextBox
        If Not Me.clMinutes.IsActiveTaskEditable Then
            e.cancel = True
            Return
        End If

        Select Case whereDoesF2ComesFrom(e.entry)
            Case f2ComesFromWhere.formulaForQuantity
                Me.HandleEditFormulaForQuantity(sender, e)
                Return
            Case f2ComesFromWhere.variablesForSets
                Me.HandleVariablesForSet(sender, e)
                Return
        End Select
        e.handled = True
    End Sub

    ''' <summary>
    ''' Routes entries the same way as the Minutes handler but applies no editability test first.
    ''' </summary>
    Private Sub wbViewNomen_MyBeginEditWithTextBox(sender As MelneRia.MyWorkbookView, e As MelneRia.MyWorkbookView.myEventParams) Handles wbViewNomen.MyBeginEditWithTextBox
        Select Case whereDoesF2ComesFrom(e.entry)
            Case f2ComesFromWhere.formulaForQuantity
                Me.HandleEditFormulaForQuantity(sender, e)
                Return
            Case f2ComesFromWhere.variablesForSets
                Me.HandleVariablesForSet(sender, e)
                Return
        End Select
        e.handled = True
    End Sub

    ''' <summary>
    ''' Returns the edited formula, "[CANCELED]" or "[INVALID]". It returns "[INVALID]" when there
    ''' is no context, when the task index is not 24 characters long, when the row is not positive
    ''' or the column is not FORMULA_FOR_QUANTITY, and when any exception occurs. locVars is filled
    ''' for the caller's EndEdit call.
    ''' </summary>
    Private Function displayWBSVariablesForFormula(ByVal sender As MyWorkbookView, ByVal entry As Object, ByRef locVars As Dictionary(Of String, QDAPI.Estimate.WBSVarInfo), ByVal readFormulafromDB As Boolean) As String
        Dim myContext As ContextForMinutes = GetContextForMinutes()
        If IsNothing(myContext) Then Return "[INVALID]"
        Dim taskIndex As String = myContext.taskIndex
        If taskIndex.Length <> 24 Then
            Return "[INVALID]"
        End If


        If myContext.rowNumber > 0 And myContext.columnID = "FORMULA_FOR_QUANTITY" Then

            ' locVars is ByRef, so the dictionary read here is the one
            ' HandleEditFormulaForQuantity later passes to clMinutes.EndEdit.
            locVars = MatchingEstimate.GetWBSVariablesForBranchOrTask(taskIndex, , , False)

            Dim rowNumber As Integer = myContext.rowNumber
            Dim currentRow As ULong = MatchingEstimate.GetRowID(taskIndex, rowNumber)
            Dim localsetIndex As Integer = 0
            Dim localartSetIndex As Integer = 0
            Dim localvariantIndex As Integer = 0
            Dim quantity As Double = 0
            Dim setName As String = ""
            Dim WBSVarNames As New List(Of String)

            ' WBSVarNames is filled here from the row's set and handed to the dialog below.
            MatchingEstimate.GetCurrentSetInfo(currentRow, localsetIndex, localartSetIndex, localvariantIndex, quantity,
                                        False, setName, WBSVarNames)
            Dim myX As Integer = sender.PointToScreen(sender.Location).X
            Dim myY As Integer = sender.PointToScreen(sender.Location).Y
            ' The main ribbon stays disabled while the modal dialog is open. The Finally block
            ' re-enables it on every exit, including the Returns inside Try.
            If Not MainForm Is Nothing Then
                MainForm.enableMainRibbon(False)
            End If
            Try

                Dim locGlobs As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = MatchingEstimate.GetGlobalVariables
                Dim locGlobs2 As New Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo)
                ' Only global variables whose upper-cased name starts with "GLV_." are offered.
                ' "glv_.Rate" is kept, "Rate" is not.
                For Each gv As String In locGlobs.Keys
                    If gv.ToUpper.StartsWith("GLV_.") Then
                        locGlobs2.Add(gv, locGlobs(gv))
                    End If
                Next

                Dim LocfrmFormulaWBSVariables As New frmFormulaWBSVariables(locVars, WBSVarNames, locGlobs2, MatchingEstimate.mustHandleEvaluatedQuantity)


                Dim xpos As Integer
                Dim ypos As Integer
                Dim cell_W As Integer
                Dim cell_H As Integer
                sender.GetCoordinatesOfActivecell(xpos, ypos, cell_W, cell_H)
                ' Top = screen Y of the view + cell height - dialog height + 2. Example: 300 + 20
                ' - 250 + 2 = 72. Left uses the active cell's X, clamped at 0, minus 2.
                LocfrmFormulaWBSVariables.Top = myY + cell_H - LocfrmFormulaWBSVariables.Height + 2
                Dim xpos2 As Integer = xpos
                If xpos2 < 0 Then xpos2 = 0
                LocfrmFormulaWBSVariables.Left = myX + xpos2 - 2

                Dim tempText As String = entry.ToString
                Dim mySelectionStart As Integer = -1
                Dim mySelectionLength As Integer = -1
                ' A marked entry carries the text, then "{/^\}", then the selection start and
                ' length. "{F2WITHINF2}=A+B{/^\}3{/^\}1" yields "=A+B", start 3, length 1. A
                ' missing part makes the indexing throw, which ends in "[INVALID]".
                If tempText.Contains("{F2WITHINF2}") Then
                    Dim tempArray As String() = Split(tempText, "{/^\}")
                    tempText = tempArray(0).Replace("{F2WITHINF2}", "")
                    mySelectionStart = CType(tempArray(1), Integer)
                    mySelectionLength = CType(tempArray(2), Integer)
                End If

                ' On the first pass the stored formula replaces the typed text and is converted
                ' from "." and "," to the local separators.
                If readFormulafromDB AndAlso MatchingEstimate.mustHandleFormulaOnQuantity Then
                    Dim LinesValues As New Dictionary(Of String, Object)
                    LinesValues.Add("FORMULA_FOR_QUANTITY", Nothing)
                    MatchingEstimate.GetRowInfo(myContext.taskIndex, _
                                                            myContext.rowNumber, _
                                                            QDAPI.Estimate.GetRowInfoMode.Minutes, _
                                                            LinesValues, _
                                                            False, 0, True, True, Nothing, True)

                    ' A Nothing value from GetRowInfo makes ToString throw, and the Catch turns
                    ' that into "[INVALID]".
                    tempText = LinesValues("FORMULA_FOR_QUANTITY").ToString.Trim
                    tempText = CommonFunctions.AdaptComaAndSeparatorInFormula(tempText, ".", ",", DecimalSeparator, ListSeparator)
                End If

                ' Every leading "=" is removed and the selection start is moved back by one each
                ' time. The example above becomes "A+B" with start 2. Without a marker the start,
                ' -1, simply becomes more negative.
                Do While tempText.StartsWith("=")
                    tempText = tempText.Substring(1)
                    mySelectionStart -= 1
                Loop

                LocfrmFormulaWBSVariables.FormulaWBSVariables = tempText
                LocfrmFormulaWBSVariables.textSelectionStart = mySelectionStart
                LocfrmFormulaWBSVariables.textSelectionLength = mySelectionLength
                ' The dialog is modal and owned by the view; its text and OK flag are read before
                ' it is disposed.
                LocfrmFormulaWBSVariables.ShowDialog(sender)
                Dim myText As String = LocfrmFormulaWBSVariables.FormulaWBSVariables
                Dim myOkPressed As Boolean = LocfrmFormulaWBSVariables.okPressed
                If Not IsNothing(LocfrmFormulaWBSVariables) Then
                    LocfrmFormulaWBSVariables.Dispose()
                End If
                If myOkPressed Then
                    Return myText
                Else

                    Return "[CANCELED]"
                End If
            Catch ex As Exception
                Return "[INVALID]"
            Finally
                If Not MainForm Is Nothing Then
                    MainForm.enableMainRibbon(True)
                End If
            End Try
        End If
        ' Reached when the row or column does not match, so the ribbon is never touched in that
        ' case.
        Return "[INVALID]"
    End Function

    ''' <summary>
    ''' Builds the set-variables dialog the same way as displayWBSVariablesForFormula, with two
    ''' differences. It also returns "[INVALID]" when the row refers to an internal article. It
    ''' gives the selection to the dialog's constructor rather than setting it afterwards.
    ''' </summary>
    Private Function displayEditVariablesForSet(ByVal sender As MyWorkbookView, ByVal entry As Object, ByVal readVariablesForSetfromDB As Boolean) As String
        Dim myContext As ContextForMinutes = GetContextForMinutes()
        If IsNothing(myContext) Then Return "[INVALID]"
        Dim taskIndex As String = myContext.taskIndex
        If taskIndex.Length <> 24 Then
            Return "[INVALID]"
        End If

        ' A non-empty internal-article reference means the row's set variables are not edited
        ' through this dialog.
        If MatchingEstimate.GetReferenceToInternalArticle(taskIndex, myContext.rowNumber) <> "" Then
            Return "[INVALID]"
        End If


        If myContext.rowNumber > 0 And myContext.columnID = "VARIABLES_FOR_SETS" Then


            Dim myX As Integer = sender.PointToScreen(sender.Location).X
            Dim myY As Integer = sender.PointToScreen(sender.Location).Y
            If Not MainForm Is Nothing Then
                MainForm.enableMainRibbon(False)
            End If
            Try
                Dim tempText As String = entry.ToString
                Dim mySelectionStart As Integer = -1
                Dim mySelectionLength As Integer = -1
                If tempText.Contains("{F2WITHINF2}") Then
                    Dim tempArray As String() = Split(tempText, "{/^\}")
                    tempText = tempArray(0).Replace("{F2WITHINF2}", "")
                    mySelectionStart = CType(tempArray(1), Integer)
                    mySelectionLength = CType(tempArray(2), Integer)
                End If

                'si pas lu dans DB, c'est que la lecture a déjà été faite
                If readVariablesForSetfromDB AndAlso MatchingEstimate.mustHandleVariablesForSets Then
                    Dim LinesValues As New Dictionary(Of String, Object)
                    LinesValues.Add("VARIABLES_FOR_SETS", Nothing)
                    MatchingEstimate.GetRowInfo(myContext.taskIndex, _
                                                            myContext.rowNumber, _
                                                            QDAPI.Estimate.GetRowInfoMode.Minutes, _
                                                            LinesValues, _
                                                            False, 0, True, True, Nothing, True)

                    tempText = LinesValues("VARIABLES_FOR_SETS").ToString.Trim
                    ' The stored text is converted from "." and ";" to the local separators, the
                    ' reverse of the conversion in HandleVariablesForSet.
                    tempText = CommonFunctions.AdaptComaAndSeparatorInFormula(tempText, ".", ";", DecimalSeparator, ListSeparator)
                End If

                Do While tempText.StartsWith("=")
                    tempText = tempText.Substring(1)
                    mySelectionStart -= 1
                Loop

                Dim locForm As New frmVariablesForSet(tempText, MatchingEstimate.mustHandleEvaluatedQuantity, mySelectionStart, mySelectionLength)

                Dim xpos As Integer
                Dim ypos As Integer
                Dim cell_W As Integer
                Dim cell_H As Integer
                sender.GetCoordinatesOfActivecell(xpos, ypos, cell_W, cell_H)
                ' Placed with the same formula as the quantity dialog, so both dialogs open at the
                ' same spot over the active cell.
                locForm.Top = myY + cell_H - locForm.Height + 2
                Dim xpos2 As Integer = xpos
                If xpos2 < 0 Then xpos2 = 0
                locForm.Left = myX + xpos2 - 2

                locForm.ShowDialog(sender)
                Dim myText As String = locForm.variablesForTheSet
                Dim myOkPressed As Boolean = locForm.okPressed
                If Not IsNothing(locForm) Then
                    locForm.Dispose()
                End If
                If myOkPressed Then
                    Return myText
                Else
                    Return "[CANCELED]"
                End If
            Catch ex As Exception
                Return "[INVALID]"
            Finally
                If Not MainForm Is Nothing Then
                    MainForm.enableMainRibbon(True)
                End If
            End Try
        End If
        Return "[INVALID]"
    End Function


    ''' <summary>
    ''' Ordinary cell commits reach Minutes with False as the last argument, while the formula
    ''' dialog path passes True.
    ''' </summary>
    Private Sub wbViewMinutes_CellEndEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles wbViewMinutes.CellEndEdit
        Me.clMinutes.EndEdit(e.Entry, False, , , False)
    End Sub
#End Region

#Region "gestion saisie Nomenclatures dans spreadsheetview"

    ''' <summary>
    ''' Nomenclature editing is governed by the tab profile for "N" rather than by a sheet profile.
    ''' </summary>
    Private Sub wbViewNomen_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles wbViewNomen.CellBeginEdit
        'modif 12.0RC5
        If Not clUserProfile.GetTabProfile("N").Editable Then
            e.Cancel = True
            Return
        End If
    End Sub

    ''' <summary>
    ''' Passes False, whereas an accepted quantity formula reaches the same EndEdit with True.
    ''' </summary>
    Private Sub wbViewNomen_CellEndEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles wbViewNomen.CellEndEdit
        Me.clNomen.EndEdit(e.Entry, False)
    End Sub

#End Region

#Region "gestion saisie Gantt dans spreadsheetview"

    ''' <summary>
    ''' Gantt edits follow the sheet profile for "P", queried with empty sheet identifiers and
    ''' False.
    ''' </summary>
    Private Sub wbViewGantt_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles wbViewGantt.CellBeginEdit
        'modif 12.0RC5
        If Not clUserProfile.GetSheetProfile("P", "", "", "", False).Editable Then
            e.Cancel = True
            Return
        End If
    End Sub

#End Region

#Region "gestion saisie WBSMINUTES dans spreadsheetview"

    ''' <summary>
    ''' Uses the "C" sheet profile, the same flag that decides whether page 6 is shown.
    ''' </summary>
    Private Sub wbViewWBSMinutes_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles wbViewWBSMinutes.CellBeginEdit
        'modif 12.0RC5
        If Not clUserProfile.GetSheetProfile("C", "", "", "", False).Editable Then
            e.Cancel = True
            Return
        End If
    End Sub

#End Region


#Region "gestion saisie WBS dans spreadsheetview"

    ''' <summary>
    ''' Every edit in this view is refused, which makes it read-only for typing.
    ''' </summary>
    Private Sub wbViewWBS_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles wbViewWBS.CellBeginEdit
        e.Cancel = True
    End Sub

#End Region


#Region "gestion LE ZOOM"
    ''' <summary>
    ''' One handler serves the zoom events of all eight views. It copies the zoom of the active
    ''' sheet of whichever view changed into both the slider and the zoom factor, so the shared
    ''' control follows the last view that zoomed.
    ''' </summary>
    Private Sub wbViewBoQ_ZoomChanged(ByVal sender As MelneRia.MyWorkbookView) Handles wbViewBoQ.MyZoomChanged, wbViewEmbedded.MyZoomChanged, wbViewGantt.MyZoomChanged, wbViewMinutes.MyZoomChanged, wbViewNomen.MyZoomChanged, wbViewOverhead.MyZoomChanged, wbViewWBS.MyZoomChanged, wbViewWBSMinutes.MyZoomChanged
        SetSliderValue(sender.ActiveWorksheet.WindowInfo.Zoom, True)
        SetZoomFactor(sender.ActiveWorksheet.WindowInfo.Zoom, "")
    End Sub


#End Region

#Region "gestion de l'onglet overhead"

    ''' <summary>
    ''' Outline level changes in the overhead view are forwarded to the overhead handler as they
    ''' happen.
    ''' </summary>
    Private Sub wbViewOverhead_MyShowLevelChanged(ByVal sender As MyWorkbookView, ByVal level As Integer) Handles wbViewOverhead.MyShowLevelChanged
        Me.clOverhead.ShowLevelChangedForRow(level)
    End Sub


#End Region


End Class
End Namespace
