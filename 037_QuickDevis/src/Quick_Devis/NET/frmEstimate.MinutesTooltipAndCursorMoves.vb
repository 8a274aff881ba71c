' Shows a floating help panel over the minutes sheet after a delay timer ticks. The panel explains
' in words what the active quantity, set-variable, throughput or unit cell expects for the current
' row, and a colored second line can flag a unit mismatch. The tick handler reads a minutes
' context and asks MatchingEstimate for row, set and WBS data. It then picks one main text and an
' optional complement by column ID, sizes and places the panel under the active cell, and arms a
' display timer. The same part of the form also holds a one-shot timer that defers
' focusToDataFromQDVBrowser, two write-only opening-time targets, and three interface methods that
' move the user to a planner task, a global variable or a WBS task, reporting failures in message
' boxes.
Imports System.ComponentModel
Imports SpreadsheetGear
Imports Ixdaza.Gantt
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Advanced.Cells
Imports System.Windows.Forms
Imports MelneRia
Imports System.Timers


Namespace Quick_Devis.NET

Partial Public Class frmEstimate
    Inherits Form

    Implements IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider


#Region "public interface for MacroDialog"





    ''' <summary>
    ''' Runs once per start of the delay timer. It builds the tooltip text from the active cell's
    ''' column and row, then either shows the panel under the cell or hides it when no text results.
    ''' Every nested condition must pass before any text is built, so most cells end with the panel
    ''' hidden.
    ''' </summary>
    Private Sub FloattingTooltipDelayStart_Tick(sender As Object, e As EventArgs) Handles FloattingTooltipDelayStart.Tick

        ' Stopping the delay timer first makes this handler a single shot. Without it, the whole
        ' lookup would repeat on every interval while the cursor stays on the same cell.
        FloattingTooltipDelayStart.Enabled = False

        ' Becomes True only when a text is chosen. It is checked at the end to decide whether to
        ' hide the panel and stop the display timer.
        Dim tooltipPresenting As Boolean = False

        ' sCalculation is the main tooltip line. sComplement is an optional second line, shown
        ' only when non-empty, whose background color comes from indiceTooltipTexte.
        Dim sCalculation As String = ""
        Dim sComplement As String = ""

        ' Fetched before the Loaded check. While the form is not loaded, the handler leaves
        ' without touching any control.
        Dim minutesContext As ContextForMinutes = Me.GetContextForMinutes()


        If Loaded = False Then
            Exit Sub
        End If

        ' Both labels are hidden up front so an earlier tooltip does not linger while the new text
        ' is worked out. The panel itself is hidden only at the end, when no text was chosen.
        Me.LabelFloattingTooltip.Visible = False

        Me.LabelFloattingTooltip2.Visible = False

        ' A missing context leaves the panel as it was, since the final hide step lies inside this
        ' block.
        If IsNothing(minutesContext) = False Then
            If Not minutesContext.taskIndex = "" Then
                ' Only rows 1 to 99999 are handled. A multi-row selection, where the first
                ' selected row differs from the last, gets no tooltip.
                If minutesContext.rowNumber > 0 And minutesContext.rowNumber < 100000 Then
                    If minutesContext.firstSelectedRow = minutesContext.lastSelectedRow Then

                        ' Reparenting the panel to the sheet view makes its Left and Top relative
                        ' to that control, matching the coordinates read next.
                        Me.PanelFloattingToolTip.Parent = WbViewMinutes

                        Dim columnForHomeInSheet As Integer
                        Dim LeftColumnForEndInSheet As Integer
                        Dim RightColumnForEndInSheet As Integer
                        Dim linForHomeAndEndInSheet As Integer

                        ' Fills four ByRef integers with the active cell's home column, its left
                        ' and right end columns, and its line coordinate. The last argument is
                        ' passed as Nothing.
                        WbViewMinutes.GetCoordinatesOfActivecell(columnForHomeInSheet, LeftColumnForEndInSheet, RightColumnForEndInSheet, linForHomeAndEndInSheet, Nothing)

                        ' Pixel bounds for the label width: whatever space the cell offers is
                        ' clamped into 200 to 450 further down.
                        Dim minTooltipPanelWidth As Integer = 200
                        Dim maxTooltipPanelWidth As Integer = 450

                        ' Despite its name, this value is the gap between the cell's home
                        ' coordinate and its left end, and it is used as a width. For example,
                        ' home 100 and left end 260 give 159. A gap of 5 or less skips the tooltip
                        ' altogether.
                        Dim maxCharsForTooltip As Integer = LeftColumnForEndInSheet - columnForHomeInSheet - 1

                        ' Color code for the complement line: 0 is white, 1 is light green for the
                        ' WBS evaluated quantity, and 2 is light pink for a unit mismatch.
                        Dim indiceTooltipTexte As Integer = 0

                        If maxCharsForTooltip > 5 Then
                            ' A row ID of zero or less means the sheet row has no matching
                            ' estimate row, so nothing is shown.
                            Dim idRow As Long = MatchingEstimate.GetRowID(minutesContext.taskIndex, minutesContext.rowNumber)

                            If idRow > 0 Then

                                Dim displayForQuantity As Boolean = False

                                Dim removeQuantityWordInCaseOfParent As Boolean = False

                                ' Only these columns get a tooltip. The set-variable,
                                ' evaluated-quantity and throughput columns count only when
                                ' MatchingEstimate has that feature turned on. The quantity
                                ' column's ID is read at run time through getQuantityRep. The
                                ' "Unit" column is gated on mustHandleUnitsOfThroughPut.
                                If minutesContext.columnID = "FORMULA_FOR_QUANTITY" _
                                    OrElse (MatchingEstimate.mustHandleVariablesForSets AndAlso minutesContext.columnID = "VARIABLES_FOR_SETS") _
                                    OrElse (MatchingEstimate.mustHandleEvaluatedQuantity AndAlso minutesContext.columnID = "EVALUATED_QUANTITY") _
                                    OrElse minutesContext.columnID = MatchingEstimate.getQuantityRep() _
                                    OrElse minutesContext.columnID = "QuantityPerUnit" _
                                    OrElse (MatchingEstimate.mustHandleThroughPut AndAlso minutesContext.columnID = "THROUGHPUT_PACE") _
                                    OrElse (MatchingEstimate.mustHandleUnitsOfThroughPut AndAlso minutesContext.columnID = "UNITSOFTHROUGHPUT") _
                                    OrElse (MatchingEstimate.mustHandleUnitsOfThroughPut AndAlso minutesContext.columnID = "Unit") Then
                                    displayForQuantity = True
                                    removeQuantityWordInCaseOfParent = True

                                End If

                                If displayForQuantity Then

                                    Dim minutesInfosForTooltips As QDAPI.Estimate.SpecialinfoOnSetForTooltip = Nothing

                                    Dim setNumber As Integer = 0
                                    Dim firstSetRow As Integer = 0

                                    Dim currentRowIsInSet As Boolean = False

                                    ' The default of 1 stands for no WBS evaluated quantity. The
                                    ' WBS-based wording below is used only when this value differs
                                    ' from 1.
                                    Dim evalquantityForWBS As Double = 1

                                    Dim columnVarsForSets As String = ""

                                    Dim descriptionOfParent As String = ""
                                    Dim unitOfParent As String = ""
                                    Dim evalQuantityFromSetVariables As Double = 1

                                    Dim setIsCalced As Integer = 0

                                    Dim evalQuantityForSet As Double = 0

                                    Dim setVariableName As String = ""

                                    Dim vbListOfSetVariables As New List(Of String)

                                    'Récup de l'info feuille sur les variables pour calcul des formules
                                    Dim fastComputationVariablesBuffer As QDAPI.Estimate.fastComputationVariablesBuffer = MatchingEstimate.GetWBSVariablesForFormulasCalculation(minutesContext.taskIndex)
                                    ' When the buffer is Nothing, evalquantityForWBS keeps its
                                    ' default of 1.
                                    If IsNothing(fastComputationVariablesBuffer) = False Then
                                        evalquantityForWBS = fastComputationVariablesBuffer.valueForQEval
                                    End If

                                    ' Returns whether the row belongs to a set. By reference, it
                                    ' fills the set number, the first set row, the set variable
                                    ' list and minutesInfosForTooltips, which carries the row's
                                    ' description, unit and throughput data plus its parents'
                                    ' descriptions and units for the branches below.
                                    currentRowIsInSet = MatchingEstimate.GetCurrentSetInfo(idRow, setNumber, setIsCalced, firstSetRow, evalQuantityForSet, True, columnVarsForSets, vbListOfSetVariables, minutesInfosForTooltips)


                                    setVariableName = ""

                                    ' The loop leaves setVariableName holding the last variable
                                    ' enumerated. With an empty list it stays empty.
                                    If vbListOfSetVariables.Count > 0 Then
                                        For Each sVar As String In vbListOfSetVariables
                                            setVariableName = sVar
                                        Next
                                    End If


                                    ' A result of 0 is turned into 1, so the set-based wording
                                    ' never shows a zero quantity. The complement in the parent
                                    ' branch appears only for values other than 1.
                                    evalQuantityFromSetVariables = MatchingEstimate.GetEvaluatedQuantityFromSetVariables(setVariableName)
                                    If evalQuantityFromSetVariables = 0 Then
                                        evalQuantityFromSetVariables = 1
                                    End If

                                    If displayForQuantity Then

                                        ' A row with neither a description nor an article
                                        ' reference gets no text. A blank unit is displayed as
                                        ' "?".
                                        If (minutesInfosForTooltips.currentRowDescription <> "" OrElse minutesInfosForTooltips.currentRowReferenceToArticle <> "") Then
                                            If minutesInfosForTooltips.currentRowUnit = "" Then
                                                minutesInfosForTooltips.currentRowUnit = "?"
                                            End If
                                            ' A row outside any set, or one where setNumber equals
                                            ' firstSetRow, is described by its own data. Other set
                                            ' rows fall to the Else branch, where the wording
                                            ' relates the row to its parent.
                                            If currentRowIsInSet = False OrElse setNumber = firstSetRow Then

                                                ' Visual Basic tests Select Case branches in order
                                                ' and accepts non-constant expressions. So the
                                                ' run-time quantity column from getQuantityRep
                                                ' matches only if no earlier literal case has the
                                                ' same value.
                                                Select Case minutesContext.columnID

                                                    Case "FORMULA_FOR_QUANTITY", "EVALUATED_QUANTITY"
                                                        ' Supplies the WBS task's unit and description, used
                                                        ' as the "per" object when an evaluated quantity
                                                        ' applies.
                                                        Dim unitForWBSTask As QDAPI.Estimate.unitAndDescriptionFromWBS = MatchingEstimate.GetUnitAndDescriptonForWBSTask(minutesContext.taskIndex, 50)

                                                        ' The calculated-quantity wording is used only when
                                                        ' the feature is on and the WBS evaluated quantity
                                                        ' is not 1. For example, with 12 the text names the
                                                        ' row's unit and description, then 12, then the WBS
                                                        ' task's unit and description.
                                                        If MatchingEstimate.mustHandleEvaluatedQuantity And evalquantityForWBS <> 1 Then
                                                            If minutesContext.columnID = "FORMULA_FOR_QUANTITY" Then
                                                                tooltipPresenting = True

                                                                indiceTooltipTexte = 0
                                                                sCalculation = String.Format(My.Resources.Resources.InputFormulaForCalculatedQuantity, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription, evalquantityForWBS.ToString, unitForWBSTask.unit, unitForWBSTask.description)

                                                            Else
                                                                If minutesContext.columnID = "EVALUATED_QUANTITY" Then
                                                                    tooltipPresenting = True
                                                                    indiceTooltipTexte = 0
                                                                    sCalculation = String.Format(My.Resources.Resources.InputXCalculatedForQuantity, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription, evalquantityForWBS.ToString, unitForWBSTask.unit, unitForWBSTask.description)

                                                                End If

                                                            End If

                                                            ' Adds the light-green complement stating the WBS
                                                            ' evaluated quantity with the WBS task's unit.
                                                            If evalquantityForWBS <> 1 Then
                                                                If MatchingEstimate.mustHandleEvaluatedQuantity Then
                                                                    sComplement = String.Format(My.Resources.Resources.QTEvalWBSEquals, evalquantityForWBS.ToString, unitForWBSTask.unit)
                                                                    indiceTooltipTexte = 1
                                                                End If
                                                            End If
                                                        Else
                                                            ' Without an evaluated quantity, the formula column
                                                            ' asks for a formula and the evaluated-quantity
                                                            ' column asks for a plain amount of the row's unit.
                                                            If minutesContext.columnID = "FORMULA_FOR_QUANTITY" Then
                                                                tooltipPresenting = True
                                                                indiceTooltipTexte = 0
                                                                sCalculation = String.Format(My.Resources.Resources.InputAFormula1, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription)
                                                            Else
                                                                tooltipPresenting = True
                                                                indiceTooltipTexte = 0
                                                                sCalculation = String.Format(My.Resources.Resources.InputXOf, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription)

                                                            End If
                                                        End If

                                                    ' Set-variable text appears only for rows with no
                                                    ' article reference. For a row outside any set, the
                                                    ' text explains that the cell has no meaning there.
                                                    Case "VARIABLES_FOR_SETS"
                                                        If minutesInfosForTooltips.currentRowReferenceToArticle = "" Then 'si article pas 0entré en clonage ou remplacement
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            If currentRowIsInSet Then
                                                                sCalculation = String.Format(My.Resources.Resources.InputVariablesSeparatedBuSemicolon, minutesInfosForTooltips.currentRowDescription)
                                                            Else
                                                                sCalculation = My.Resources.Resources.CellHasNoMeaningForRowsOutsideSet
                                                            End If

                                                        End If

                                                    ' Without throughput handling, the per-unit quantity
                                                    ' has no meaning in this branch. A set row reaching
                                                    ' here is the head of its set; any other row lies
                                                    ' outside a set. The text states whichever case
                                                    ' applies.
                                                    Case "QuantityPerUnit"
                                                        If Not MatchingEstimate.mustHandleThroughPut Then
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            If currentRowIsInSet Then
                                                                sCalculation = My.Resources.Resources.CellHasNoMeaningAtTopOfASet
                                                            Else
                                                                sCalculation = My.Resources.Resources.CellHasNoMeaningForRowsOutsideSet
                                                            End If
                                                        Else
                                                            ' The throughput is compared as a string. The value
                                                            ' "1" selects the plain "input X of" wording with no
                                                            ' complement.
                                                            If minutesInfosForTooltips.currentRowThroughPut = "1" Then
                                                                tooltipPresenting = True
                                                                indiceTooltipTexte = 0
                                                                sCalculation = String.Format(My.Resources.Resources.InputXOf, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription)
                                                            Else

                                                                ' The richer wording needs units of throughput
                                                                ' turned on and a slash after at least one
                                                                ' character, as in "m2/h". Anything else, such as
                                                                ' "/h" or "m2", falls back to the
                                                                ' throughput-times-quantity text, with the
                                                                ' throughput as the complement.
                                                                If (Not MatchingEstimate.mustHandleUnitsOfThroughPut) OrElse (Not minutesInfosForTooltips.currentRowUnitOfThroughput.Contains("/")) OrElse (minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/") <= 0) Then 'pas de mustHandleUnitsOfThroughPut ou pas d unit key Or nouvelle gestion d'unite non ok 
                                                                    tooltipPresenting = True
                                                                    indiceTooltipTexte = 0
                                                                    sCalculation = String.Format(My.Resources.Resources.InputXTimesX, minutesInfosForTooltips.currentRowThroughPut, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription)
                                                                    sComplement = String.Format(My.Resources.Resources.ThroughputEqual, minutesInfosForTooltips.currentRowThroughPut)
                                                                Else
                                                                    tooltipPresenting = True
                                                                    indiceTooltipTexte = 0
                                                                    ' For "m2/h", the slash sits at index 2 and the
                                                                    ' first part is "m2", which the text uses as the
                                                                    ' quantity's unit.
                                                                    Dim slashPosition As Integer = minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/")
                                                                    Dim firstPartOfUnitOfThroughputRowUnit As String = minutesInfosForTooltips.currentRowUnitOfThroughput.Substring(0, slashPosition)
                                                                    sCalculation = String.Format(My.Resources.Resources.InputX123, firstPartOfUnitOfThroughputRowUnit, minutesInfosForTooltips.currentRowDescription, minutesInfosForTooltips.currentRowThroughPut, minutesInfosForTooltips.currentRowUnitOfThroughput)
                                                                    sComplement = String.Format(My.Resources.Resources.ThroughputEqual1, minutesInfosForTooltips.currentRowThroughPut, minutesInfosForTooltips.currentRowUnitOfThroughput)
                                                                End If
                                                            End If
                                                        End If

                                                    ' The quantity column whose ID comes from
                                                    ' getQuantityRep gets the same plain wording as the
                                                    ' untransformed quantity case.
                                                    Case MatchingEstimate.getQuantityRep
                                                        tooltipPresenting = True
                                                        indiceTooltipTexte = 0
                                                        sCalculation = String.Format(My.Resources.Resources.InputXOf, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription)

                                                    Case "THROUGHPUT_PACE"
                                                        tooltipPresenting = True
                                                        indiceTooltipTexte = 0
                                                        sCalculation = String.Format(My.Resources.Resources.InputTheThroughput, minutesInfosForTooltips.currentRowDescription)

                                                    ' With throughput "1", the unit-of-throughput column
                                                    ' has no meaning. Otherwise a help text is shown and
                                                    ' the part after the slash is checked against the
                                                    ' row unit.
                                                    Case "UNITSOFTHROUGHPUT"
                                                        If minutesInfosForTooltips.currentRowThroughPut = "1" Then
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            sCalculation = My.Resources.Resources.CellHasNoMeaningWhenThrougputHasNoValue
                                                        Else
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            sCalculation = My.Resources.Resources.InputUnitsOfThroughput
                                                            If minutesInfosForTooltips.currentRowUnitOfThroughput.Contains("/") AndAlso minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/") > 0 Then
                                                                Dim slashPosition As Integer = minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/")
                                                                ' The appended space is removed by Trim, so a
                                                                ' trailing slash yields an empty part. The
                                                                ' comparison ignores case. For example, "m3/day"
                                                                ' against row unit "h" compares "DAY" with "H"; they
                                                                ' differ, so the pink mismatch complement (code 2)
                                                                ' is added.
                                                                If (minutesInfosForTooltips.currentRowUnitOfThroughput & " ").Substring(slashPosition + 1).Trim.ToUpper <> minutesInfosForTooltips.currentRowUnit.ToUpper Then
                                                                    sComplement = My.Resources.Resources.UnitsMismatch
                                                                    indiceTooltipTexte = 2
                                                                End If
                                                            End If
                                                        End If

                                                    ' The unit column gets text only when a throughput
                                                    ' is set and the unit after the slash differs from
                                                    ' the row unit. A matching unit leaves sCalculation
                                                    ' empty, so no tooltip appears.
                                                    Case "Unit"
                                                        If Not (minutesInfosForTooltips.currentRowThroughPut = "1") Then
                                                            If minutesInfosForTooltips.currentRowUnitOfThroughput.Contains("/") AndAlso minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/") > 0 Then
                                                                Dim slashPosition As Integer = minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/")
                                                                If (minutesInfosForTooltips.currentRowUnitOfThroughput & " ").Substring(slashPosition + 1).Trim.ToUpper <> minutesInfosForTooltips.currentRowUnit.ToUpper Then
                                                                    sCalculation = String.Format(My.Resources.Resources.UnitsMismatch2, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowUnitOfThroughput)
                                                                    sComplement = My.Resources.Resources.UnitsMismatch
                                                                    indiceTooltipTexte = 2
                                                                End If
                                                            End If
                                                        End If
                                                End Select


                                            Else 'If currentRowIsInSet and firstSetRow not reached
                                                ' The parents' descriptions and units fall back to
                                                ' "?" when missing or blank.
                                                Dim firstParentDescription As String = ""
                                                Dim firstParentUnit As String = ""

                                                If minutesInfosForTooltips.descriptionsOfParents.Count() > 0 Then
                                                    ' The loop leaves the last element enumerated, which
                                                    ' the existing comment treats as the first parent
                                                    ' because the collection is stored in reverse order.
                                                    For Each s As String In minutesInfosForTooltips.descriptionsOfParents
                                                        firstParentDescription = s 'premier élt de la collection qui a les éléments dans l'ordre inverse
                                                    Next
                                                End If

                                                If firstParentDescription.Trim = "" Then
                                                    firstParentDescription = "?"
                                                End If

                                                If minutesInfosForTooltips.unitsOfParents.Count() > 0 Then
                                                    For Each s As String In minutesInfosForTooltips.unitsOfParents
                                                        firstParentUnit = s 'premier élt de la collection qui a les éléments dans l'ordre inverse
                                                    Next
                                                End If

                                                If firstParentUnit.Trim = "" Then
                                                    firstParentUnit = "?"
                                                End If

                                                ' Mirrors the first Select Case, but quantities are
                                                ' expressed per the parent. The set-variable
                                                ' evaluated quantity replaces the WBS one, and the
                                                ' first parent's unit and description replace the
                                                ' WBS task's. THROUGHPUT_PACE has no case here, so
                                                ' such a set row gets no tooltip.
                                                Select Case minutesContext.columnID
                                                    Case "FORMULA_FOR_QUANTITY", "EVALUATED_QUANTITY"
                                                        If minutesContext.columnID = "FORMULA_FOR_QUANTITY" Then
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            sCalculation = String.Format(My.Resources.Resources.InputFormulaForCalculatedQuantity, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription, evalQuantityFromSetVariables.ToString, firstParentUnit, firstParentDescription)
                                                        Else
                                                            If minutesContext.columnID = "EVALUATED_QUANTITY" Then
                                                                tooltipPresenting = True
                                                                indiceTooltipTexte = 0
                                                                sCalculation = String.Format(My.Resources.Resources.InputXCalculatedForQuantity, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription, evalQuantityFromSetVariables.ToString, firstParentUnit, firstParentDescription)
                                                            End If
                                                        End If
                                                        ' The complement appears only when the set quantity
                                                        ' is not 1 and the evaluated-quantity feature is on.
                                                        ' indiceTooltipTexte stays 0 on this path, so the
                                                        ' line is white.
                                                        If evalQuantityFromSetVariables <> 1 Then
                                                            If MatchingEstimate.mustHandleEvaluatedQuantity Then
                                                                sComplement = String.Format(My.Resources.Resources.QTEvalEquals, evalQuantityFromSetVariables.ToString, firstParentUnit)
                                                            End If
                                                        End If

                                                    Case "VARIABLES_FOR_SETS"
                                                        If minutesInfosForTooltips.currentRowReferenceToArticle = "" Then 'si article pas 0entré en clonage ou remplacement
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            ' Set-variable input is described only on rows
                                                            ' listed among the heading rows. Other rows get the
                                                            ' outside-a-set text.
                                                            If minutesInfosForTooltips.rowNumbersMatchingHeadings.Contains(minutesContext.rowNumber) Then
                                                                sCalculation = String.Format(My.Resources.Resources.InputVariablesSeparatedBuSemicolon, minutesInfosForTooltips.currentRowDescription)
                                                            Else
                                                                sCalculation = My.Resources.Resources.CellHasNoMeaningForARowOutsideASet
                                                            End If

                                                        End If

                                                    ' Unlike the first branch, this case does not depend
                                                    ' on mustHandleThroughPut. Throughput "1" gives the
                                                    ' per-parent wording with no complement.
                                                    Case "QuantityPerUnit"
                                                        If minutesInfosForTooltips.currentRowThroughPut = "1" Then
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            sCalculation = String.Format(My.Resources.Resources.InputXFor1of2, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription, firstParentUnit, firstParentDescription)
                                                        Else
                                                            ' Same slash test as the first branch. The richer
                                                            ' wording places the first part of the unit of
                                                            ' throughput alongside the parent's unit and
                                                            ' description.
                                                            If (Not MatchingEstimate.mustHandleUnitsOfThroughPut) OrElse (Not minutesInfosForTooltips.currentRowUnitOfThroughput.Contains("/")) OrElse (minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/") <= 0) Then 'pas de mustHandleUnitsOfThroughPut ou pas d unit key Or nouvelle gestion d'unite non ok 
                                                                tooltipPresenting = True
                                                                indiceTooltipTexte = 0
                                                                sCalculation = String.Format(My.Resources.Resources.InputXFor1of2, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription, firstParentUnit, firstParentDescription)
                                                                sComplement = String.Format(My.Resources.Resources.ThroughputEqual, minutesInfosForTooltips.currentRowThroughPut)
                                                            Else
                                                                tooltipPresenting = True
                                                                indiceTooltipTexte = 0
                                                                Dim slashPosition As Integer = minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/")
                                                                Dim firstPartOfUnitOfThroughputRowUnit As String = minutesInfosForTooltips.currentRowUnitOfThroughput.Substring(0, slashPosition)
                                                                sCalculation = String.Format(My.Resources.Resources.InputXFor12345, firstPartOfUnitOfThroughputRowUnit, firstParentUnit, firstParentDescription, minutesInfosForTooltips.currentRowDescription, minutesInfosForTooltips.currentRowThroughPut, minutesInfosForTooltips.currentRowUnitOfThroughput)
                                                                sComplement = String.Format(My.Resources.Resources.ThroughputEqual1, minutesInfosForTooltips.currentRowThroughPut, minutesInfosForTooltips.currentRowUnitOfThroughput)
                                                            End If
                                                        End If

                                                    Case MatchingEstimate.getQuantityRep
                                                        tooltipPresenting = True
                                                        indiceTooltipTexte = 0
                                                        sCalculation = String.Format(My.Resources.Resources.InputXFor1of2, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowDescription, firstParentUnit, firstParentDescription)

                                                    ' Same unit-of-throughput logic as the first branch,
                                                    ' including the case-insensitive check of the part
                                                    ' after the slash.
                                                    Case "UNITSOFTHROUGHPUT"
                                                        If minutesInfosForTooltips.currentRowThroughPut = "1" Then
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            sCalculation = My.Resources.Resources.CellHasNoMeaningWhenThrougputHasNoValue
                                                        Else
                                                            tooltipPresenting = True
                                                            indiceTooltipTexte = 0
                                                            sCalculation = My.Resources.Resources.InputUnitsOfThroughput
                                                            If minutesInfosForTooltips.currentRowUnitOfThroughput.Contains("/") AndAlso minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/") > 0 Then
                                                                Dim slashPosition As Integer = minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/")
                                                                If (minutesInfosForTooltips.currentRowUnitOfThroughput & " ").Substring(slashPosition + 1).Trim.ToUpper <> minutesInfosForTooltips.currentRowUnit.ToUpper Then
                                                                    sComplement = My.Resources.Resources.UnitsMismatch
                                                                    indiceTooltipTexte = 2
                                                                End If
                                                            End If
                                                        End If

                                                    Case "Unit"
                                                        If Not (minutesInfosForTooltips.currentRowThroughPut = "1") Then
                                                            If minutesInfosForTooltips.currentRowUnitOfThroughput.Contains("/") AndAlso minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/") > 0 Then
                                                                Dim slashPosition As Integer = minutesInfosForTooltips.currentRowUnitOfThroughput.IndexOf("/")
                                                                If (minutesInfosForTooltips.currentRowUnitOfThroughput & " ").Substring(slashPosition + 1).Trim.ToUpper <> minutesInfosForTooltips.currentRowUnit.ToUpper Then
                                                                    sCalculation = String.Format(My.Resources.Resources.UnitsMismatch2, minutesInfosForTooltips.currentRowUnit, minutesInfosForTooltips.currentRowUnitOfThroughput)
                                                                    sComplement = My.Resources.Resources.UnitsMismatch
                                                                    indiceTooltipTexte = 2
                                                                End If
                                                            End If
                                                        End If
                                                End Select

                                            End If
                                            ' Layout runs only when a main text was chosen; a
                                            ' complement on its own is never shown.
                                            If sCalculation <> "" Then
                                                ' For example, a gap of 159 becomes 200 and a gap of
                                                ' 600 becomes 450.
                                                Dim largeurForColumn As Integer = maxCharsForTooltip
                                                If largeurForColumn < minTooltipPanelWidth Then
                                                    largeurForColumn = minTooltipPanelWidth
                                                End If
                                                If largeurForColumn > maxTooltipPanelWidth Then
                                                    largeurForColumn = maxTooltipPanelWidth
                                                End If

                                                ' The panel takes the label's background, so any
                                                ' space around the label shows the same color.
                                                Me.PanelFloattingToolTip.BackColor = LabelFloattingTooltip.BackColor

                                                ' Places the panel one pixel below the active cell's
                                                ' line coordinate.
                                                Me.PanelFloattingToolTip.Top = linForHomeAndEndInSheet + 1

                                                Dim info1 As Label = Me.LabelFloattingTooltip

                                                info1.Left = 0
                                                info1.Top = 0
                                                ' A zero height in MaximumSize leaves the height
                                                ' unbounded. With AutoSize on, the label wraps the
                                                ' text at the clamped width and grows downward.
                                                info1.MaximumSize = New Size(largeurForColumn, 0)
                                                info1.Width = largeurForColumn
                                                info1.Height = 0
                                                info1.AutoSize = True
                                                info1.Text = sCalculation


                                                ' Read after the text is set, so the panel takes the
                                                ' width the label actually settled on. For short
                                                ' text, this can be less than the clamp.
                                                Dim LabelWidth As Integer = info1.Width

                                                Me.PanelFloattingToolTip.Width = LabelWidth

                                                Dim panelLeft As Integer = columnForHomeInSheet
                                                ' A panel wider than the cell gap is shifted left by
                                                ' half the excess to center it. For example, width
                                                ' 300 with gap 159 gives CInt(70.5), which rounds to
                                                ' even as 70. A home column of 100 then gives 30,
                                                ' and 32 after the 2-pixel offset.
                                                If PanelFloattingToolTip.Width > maxCharsForTooltip Then
                                                    Dim decalage As Integer = CInt((PanelFloattingToolTip.Width - maxCharsForTooltip) / 2)
                                                    panelLeft = panelLeft - decalage
                                                End If

                                                ' Keeps the panel from extending past the sheet's
                                                ' left edge.
                                                If panelLeft < 0 Then
                                                    panelLeft = 0
                                                End If

                                                Me.PanelFloattingToolTip.Left = panelLeft + 2

                                                Dim info2 As Label = Me.LabelFloattingTooltip2

                                                ' Without a complement, the panel is exactly as tall
                                                ' as the main label and the second label stays
                                                ' hidden.
                                                If sComplement = "" Then
                                                    Me.PanelFloattingToolTip.Height = info1.Height
                                                    info2.Visible = False
                                                Else

                                                    info2.Left = 0
                                                    info2.Top = 0
                                                    ' The complement is a fixed box 20 pixels high,
                                                    ' capped at the main label's width. With AutoSize
                                                    ' off, text beyond that box is not shown.
                                                    info2.MaximumSize = New Size(info1.Width, 20)
                                                    info2.Width = largeurForColumn
                                                    info2.Height = 20

                                                    info2.AutoSize = False
                                                    info2.Text = sComplement

                                                    ' The main label moves just below the complement, so
                                                    ' the complement sits on top and the panel height is
                                                    ' the two heights plus one.
                                                    info1.Top = info2.Height + 1
                                                    info2.Visible = True

                                                    Me.PanelFloattingToolTip.Height = info1.Height + info2.Height + 1

                                                    LabelFloattingTooltip2.BringToFront()
                                                    LabelFloattingTooltip2.Refresh()

                                                    ' Code 0 gives white, 1 gives light green, and any
                                                    ' other value gives light pink.
                                                    If indiceTooltipTexte = 0 Then
                                                        info2.BackColor = System.Drawing.Color.White
                                                    Else
                                                        If indiceTooltipTexte = 1 Then
                                                            info2.BackColor = System.Drawing.Color.LightGreen
                                                        Else
                                                            'Unités output mismatch 
                                                            info2.BackColor = System.Drawing.Color.LightPink

                                                        End If
                                                    End If

                                                End If

                                                LabelFloattingTooltip.Visible = True

                                                LabelFloattingTooltip.BringToFront()

                                                Me.PanelFloattingToolTip.Visible = True
                                                Me.PanelFloattingToolTip.BringToFront()

                                                ' The display timer gets a 2000 ms interval and is
                                                ' enabled only after all controls are laid out and
                                                ' refreshed.
                                                FloattingTooltipTimer.Interval = 2000

                                                LabelFloattingTooltip.Refresh()

                                                FloattingTooltipTimer.Enabled = True

                                                ' Also covers the Unit case, which sets text without
                                                ' setting this flag itself.
                                                tooltipPresenting = True

                                            End If

                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' When nothing was chosen, the display timer stops and the panel hides, so a tooltip
            ' from an earlier cell does not stay over the new one.
            If tooltipPresenting = False Then
                FloattingTooltipTimer.Enabled = False
                Me.PanelFloattingToolTip.Visible = False
            End If

        End If


    End Sub

    ''' <summary>
    ''' Creates a fresh timer that starts disabled. With AutoReset False, Elapsed fires once, 250 ms
    ''' after startTimerForQDVBrowser enables it.
    ''' </summary>
    Private Sub ImplementTimerForQDVBrowser()

        Me.timerForQDVBrowserCalls = New System.Timers.Timer
        ' The handler takes no parameters. Visual Basic's relaxed delegate conversion lets it
        ' serve as the Elapsed handler.
        AddHandler timerForQDVBrowserCalls.Elapsed, AddressOf OnTimerForQDVBrowser
        timerForQDVBrowserCalls.Interval = 250 ' 0.25 sec to let the time to each and all RefreshQDVBrowser calls
        timerForQDVBrowserCalls.Enabled = False
        timerForQDVBrowserCalls.AutoReset = False

    End Sub

    ''' <summary>
    ''' Runs once per timer. It moves focus, then unhooks and disposes the timer, so
    ''' ImplementTimerForQDVBrowser has to create a new one before the next startTimerForQDVBrowser.
    ''' </summary>
    Private Sub OnTimerForQDVBrowser()

        ' Disabled before the focus call, so this timer raises no further Elapsed.
        Me.timerForQDVBrowserCalls.Enabled = False

        focusToDataFromQDVBrowser()

        RemoveHandler timerForQDVBrowserCalls.Elapsed, AddressOf OnTimerForQDVBrowser
        timerForQDVBrowserCalls.Dispose()

    End Sub

    ''' <summary>
    ''' Expects a timer created by ImplementTimerForQDVBrowser that has not yet elapsed and been
    ''' disposed.
    ''' </summary>
    Private Sub startTimerForQDVBrowser()
        Me.timerForQDVBrowserCalls.Enabled = True
    End Sub

    ''' <summary>
    ''' Hidden from the property grid and from designer serialization. The value only lands in the
    ''' backing field below.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public WriteOnly Property gUIDToReachInPlannerAtOpeningTime As String
        Set(value As String)

            _gUIDToReachInPlannerAtOpeningTime = value

        End Set
    End Property

    ''' <summary>
    ''' Backing fields of the two write-only properties; each holds whatever was last assigned.
    ''' </summary>
    Private _globalVariableToReachAtOpeningTime As String
    Private _gUIDToReachInPlannerAtOpeningTime As String

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public WriteOnly Property globalVariableToReachAtOpeningTime As String
        Set(value As String)

            _globalVariableToReachAtOpeningTime = value

        End Set
    End Property

    ''' <summary>
    ''' Selects the planner task whose Key equals the given GUID and scrolls it into view. An empty
    ''' string does nothing, and failures end in a message box rather than a thrown exception.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Sub MoveCursorToGanttGuid(sGuig As String) Implements QDAPI.IMacrosFrmEstimate.MoveCursorToGanttGuid
        If sGuig <> "" Then

            Try

                Dim tabActive As Boolean = False
                ' Without a "P" entry in Tabs, tabActive stays False and the method reports that
                ' the planner cannot be reached.
                If Tabs.ContainsKey("P") Then

                    ActivateTheTab(5) 'Il faut activer le tab Planner avant d'obtenir GanttDiagram sinon on n'obtient pas un objet de controle valable

                    ' The planner counts as active only when the selected tab index equals the
                    ' index stored for "P".
                    If TabControl1.SelectedIndex = Tabs("P") Then
                        tabActive = True
                    End If

                End If

                If tabActive Then
                    Dim ganttDiagramInstance As Gantt = GetGanttDiagram()

                    Dim taskFound As Boolean = False

                    ' A linear search over all tasks; only the first match is used.
                    For Each tItem As KS.Gantt.TaskItem In ganttDiagramInstance.Tasks

                        If tItem.Key = sGuig Then
                            ' Clears any previous selection so only the found task is selected.
                            ' Its parents are then expanded before the diagram scrolls it into
                            ' view.
                            GanttDataGrid1.ResetSelection()
                            GanttDataGrid1.SelectItem(tItem)

                            expandParentsOfGanttTask(tItem)

                            ganttDiagramInstance.EnsureItemVisible(tItem)

                            taskFound = True


                            Exit For

                        End If

                    Next

                    ' Reached when no task Key matched the GUID.
                    If Not taskFound Then
                        MsgBox(My.Resources.Resources.PlannerTaskFromQDVBrowserNoLongerExists, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))

                    End If

                Else
                    MsgBox(My.Resources.Resources.CannotReachPlannerTabInThisContext, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                End If

            Catch ex As Exception

                ' The exception's message is appended after a blank line.
                MsgBox(My.Resources.Resources.CannotSelectPlannerTaskFromQDVBrowser & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Opens the global variables dialog modally, passing the variable name with a
    ''' "{From_QDV_Browser}" prefix as one of its arguments. An empty name does nothing.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Sub MoveCursorToGlobalVariables(sVar As String) Implements QDAPI.IMacrosFrmEstimate.MoveCursorToGlobalVariables
        If sVar <> "" Then

            Dim frmGlobalsVar As MelneRia.frmGlobalVars = Nothing

            Try

                frmGlobalsVar = New frmGlobalVars(MatchingEstimate, True, False, "", False, "{From_QDV_Browser}" & sVar, Nothing, Nothing, Nothing)
                frmGlobalsVar.ShowDialog()

            Catch ex As Exception

                MsgBox(String.Format(My.Resources.Resources.CannotReachGlobalVariableFromQDVBrowser, sVar) & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))

            Finally
                ' Dispose runs whether ShowDialog returns or throws. The Nothing check covers a
                ' constructor that failed before assignment.
                If IsNothing(frmGlobalsVar) = False Then
                    frmGlobalsVar.Dispose()
                End If


            End Try

        End If
    End Sub

    ''' <summary>
    ''' Navigates the BoQ view to the WBS task with the given hex index, but only when WhereAmI
    ''' returns "B". Because And does not short-circuit, WhereAmI runs even for an empty task
    ''' string.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Sub MoveCursorToWBSTask(sTask As String) Implements QDAPI.IMacrosFrmEstimate.MoveCursorToWBSTask
        If (sTask <> "") And (WhereAmI(False, False) = "B") Then


            Try
                ' The progress statement number is concatenated into the SQL, while the task index
                ' is passed as a parameter. The query yields the task's on-screen position plus
                ' one.
                Using sQ As New SQLite.SQLiteCommand("Select BOQPosOnScreen + 1 from BoQ Where ProgressStatementItBelongs = " &
                                                               CStr(MatchingEstimate.ProgressStatement) & " AND BoQHexIndex = @boqHexIndex", MatchingEstimate.EstimateConnection)
                sQ.Parameters.AddWithValue("@boqHexIndex", sTask)

                ' ExecuteScalar returns Nothing when no row matches and DBNull when the value is
                ' null. Either case leaves the view unchanged and shows no message.
                Dim retour As Object = sQ.ExecuteScalar()

                If retour IsNot Nothing AndAlso Not IsDBNull(retour) Then

                    ' The position plus one is passed as the row. For example, a stored position
                    ' of 4 gives row 5.
                    Me.clBoq.NavigateToTaskAndRow(sTask, CInt(retour), -1, False, False)

                End If
                End Using

            Catch ex As Exception

                ' Any error, including one from the query or the connection, is shown with its
                ' message after a blank line.
                MsgBox(My.Resources.Resources.CannotReachWBSTaskFromQDVBrowser & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))

            End Try
        End If
    End Sub


#End Region

End Class
End Namespace
