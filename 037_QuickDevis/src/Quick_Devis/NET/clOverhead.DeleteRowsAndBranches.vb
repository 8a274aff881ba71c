Imports AlroNia

Imports SpreadsheetGear
Imports ManagementBridge
Imports MelneRia.CommonUI.Dialogs

Namespace Quick_Devis.NET
Partial Public Class clOverhead

#Region "Rows management"
    '------------------------------------------------------------------------------------------------------------------
    ' Basic methods to insert and delete rows
    '------------------------------------------------------------------------------------------------------------------
    Public Function DeleteRows(ByVal CalledFromRibbon As Boolean) As Boolean

        Dim shRange As SpreadsheetGear.IRange = Nothing

#Region "Préliminaires"
        '----------------------------------------------------------------
        'Récupération de la sélection
        '----------------------------------------------------------------
        Try
            shRange = Me.wbView.RangeSelection
        Catch
            ' Any failure to read the selection ends the call with False before any sheet change.
            Call MsgBox(My.Resources.Resources.CannotDeleteRows, MsgBoxStyle.Exclamation)
            Return False
        End Try

        '----------------------------------------------------------------
        ' Raffraichissements à éviter
        '----------------------------------------------------------------
        Me.wbView.BeginUpdate()

#End Region

        ' BeginUpdate has already run, so every exit from here on, including the early returns,
        ' goes through EndUpdate and AdaptRibbon. A failed selection read returns before
        ' BeginUpdate and needs neither.
        Try
            ' The sheet kind is read from the merged area at IV2. The same text drives every
            ' branch below.
            Select Case Me.wbView.ActiveWorksheet.Range("IV2").MergeArea.Text

                Case "LIST BOX", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "CURRENCIES"

                    '----------------------------------------------------------------
                    ' On vérifie que l'on utilise pas une liste bloquée (liste actuellement
                    ' utilisée dans un autre estimé)
                    '----------------------------------------------------------------
                    If Me.CheckIfSharedList() = True Then
                        Return False
                    End If

                    '----------------------------------------------------------------
                    ' Si la feuille ne peut plus avoir de nouvelles lignes, on arrete l'insertion
                    '----------------------------------------------------------------
                    If MelneRia.OverheadUtilities.CanSetRowsInSheet(Me.wbView.ActiveWorksheet) = False Then
                        Call MsgBox(My.Resources.Resources.Overhead_Msg_CannotSetNbOfRows, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    End If

                    '----------------------------------------------------------------
                    ' On teste si l'utilisateur a une ligne pour laquelle il ne peut
                    ' supprimer la devise (il a dû saisir une devise dans cet estimé)
                    '----------------------------------------------------------------
                    If Me.wbView.ActiveWorksheet.Range("IV2").MergeArea.Text = "CURRENCIES" Then

                        Dim iShRange As SpreadsheetGear.Advanced.Cells.IValues = Me.wbView.ActiveWorksheet

                        Dim estimateCurrenciesList As New List(Of String)

                        Dim estimateRowsNumber As Integer = Me.estimate.GetNbOfRows(Me.wbView.ActiveWorksheet)

                        ' première étape. On fait une liste de toutes les devises
                        For iRow As Integer = 11 To 11 + estimateRowsNumber - 1

                            ' Codes are trimmed and uppercased, so "eur " and "EUR" count as one
                            ' currency. Empty cells are never listed.
                            Dim rowCurrency As String = GetTextFromCell(iShRange, iRow, 0, "").ToUpper.Trim

                            If rowCurrency <> "" Then

                                If Not estimateCurrenciesList.Contains(rowCurrency) Then
                                    estimateCurrenciesList.Add(rowCurrency)
                                End If

                            End If

                        Next

                        ' deuxième étape. On retire toutes les devises des lignes qui vont être supprimées
                        For iRow As Integer = Me.wbView.RangeSelection.Row To Me.wbView.RangeSelection.Row + Me.wbView.RangeSelection.RowCount - 1

                            Dim rowCurrency As String = GetTextFromCell(iShRange, iRow, 0, "").ToUpper.Trim

                            ' A currency leaves the list as soon as any selected row carries it.
                            If estimateCurrenciesList.Contains(rowCurrency) Then
                                estimateCurrenciesList.Remove(rowCurrency)
                            End If

                        Next

                        ' troisième étape : on vérifie que la devise de la phase existe encore, après suppression
                        ' éventuelle de la plage sélectionnée (on l'écrit en majuscule, cf. le stockage de la 
                        ' liste des devises plus haut)
                        Dim phaseCurrency As String = GetTextFromCell(iShRange, 2, 5, "").ToUpper

                        ' An empty phase currency is never in the list, so it always blocks the
                        ' deletion.
                        If Not estimateCurrenciesList.Contains(phaseCurrency) Then
                            Call MsgBox(My.Resources.Resources.CannotDeleteCurrencyOfEstimateRow, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                            Return False
                        End If

                    End If

                    '----------------------------------------------------------------
                    ' 1ere étape, on calcule la ligne de début d'insertion
                    '----------------------------------------------------------------
                    Dim startDevisList As Integer = 12
                    ' The currency list starts one row higher than the other list sheets. The scan
                    ' above also starts at row 11.
                    If Me.wbView.ActiveWorksheet.Range("IV2").MergeArea.Text = "CURRENCIES" Then
                        startDevisList = 11
                    End If

                    '----------------------------------------------------------------
                    ' On déprotège la feuille pendant les manipulations
                    '----------------------------------------------------------------
                    Me.wbView.ActiveWorksheet.Unprotect()

                    ' The Finally below runs on every exit, including the rejected-selection
                    ' returns. Undo history is cleared and the overhead task rows are re-shown
                    ' even when nothing was deleted.
                    Try

                        '----------------------------------------------------------------
                        ' 2eme étape, on calcule la ligne de fin de liste
                        '----------------------------------------------------------------
                        Dim endList, endSuperoverhead, endOptions As Integer
                        endList = 0
                        endSuperoverhead = 0
                        endOptions = 0

                        For i As Integer = startDevisList - 1 To Me.wbView.ActiveWorksheet.UsedRange.RowCount - 1
                            ' Zone ends are marked by text in column IV. No Exit For is used, so
                            ' if a marker appears twice, the last occurrence wins. A missing
                            ' marker leaves its end at 0.
                            If Me.wbView.ActiveWorksheet.Cells(i, 255).Text = "TOTAL CORE ESTIMATE" Then
                                ' We find the end of the list
                                endList = i
                            ElseIf Me.wbView.ActiveWorksheet.Cells(i, 255).Text = "TOTAL OVERHEAD TASK" Then
                                ' We find the end of the SuperOverhead zone
                                endSuperoverhead = i
                            ElseIf Me.wbView.ActiveWorksheet.Cells(i, 255).Text = "TOTAL OPTIONAL AREA" Then
                                ' We find the end of the Options zone
                                endOptions = i
                            End If
                        Next

                        '----------------------------------------------------------------
                        ' TEST ON SELECTION
                        ' 3eme étape, on teste si la sélection est incluse dans la date TOTAL CORE ESTIMATE
                        '----------------------------------------------------------------
                        Dim selectionStart, selectionEnd, maxRowsNumber As Integer

                        selectionStart = shRange.Row
                        selectionEnd = shRange.Row + shRange.RowCount - 1
                        ' For example, with the list starting at 12 and the total at 30, this
                        ' gives 16 rows and the last deletable row is 28. A selection of 17 rows
                        ' (12..28) fails the size test below, so at least one list row always
                        ' survives.
                        maxRowsNumber = endList - startDevisList - 1

                        ' Row endList - 1, just above the total, can never be deleted. If the
                        ' TOTAL CORE ESTIMATE marker is missing, endList stays 0 and every
                        ' selection is refused here.
                        If (selectionStart < startDevisList) Or (selectionEnd > endList - 2) Then
                            ' we have detected a selection error.
                            ' The selection is not start in the premiere ligne de la liste des postes, we canceled the action and exit the sub.
                            Call MsgBox(My.Resources.Resources.WrongSelection, MsgBoxStyle.Exclamation)
                            Return False
                        End If

                        ' Il ne reste plus qu'à supprimer la sélection des virtual rows, à condition qu'elle ne soit pas trop grosse
                        If (selectionEnd - selectionStart + 1 > maxRowsNumber - 1) Then
                            ' on envoie un message d'erreur
                            Call MsgBox(My.Resources.Resources.WrongSelection, MsgBoxStyle.Exclamation)
                            Return False
                        End If

                        ' Il ne reste plus qu'à supprimer la sélection

                        ' On calcule les deux deltas que l'on va devoir appliquer pour chaque cell de la liste des Cells à cacher.
                        ' Temporaire. La fin de la Macro va changer dans le cas de l'option
                        Dim firstDelta As Integer = endSuperoverhead - endList
                        ' The overhead task and optional zones mirror the core list row for row,
                        ' so a core row maps to the same row plus these offsets. For example, with
                        ' TOTAL CORE ESTIMATE at 30, TOTAL OVERHEAD TASK at 50 and TOTAL OPTIONAL
                        ' AREA at 70, core rows 14..15 map to 34..35 and 54..55. The optional rows
                        ' are deleted first, then the overhead task rows, then the core rows. Each
                        ' delete is below the next one, so it never shifts the rows still to be
                        ' deleted. Reordering these deletes would make the later offsets point at
                        ' the wrong rows.
                        Dim secondDelta As Integer = endOptions - endList

                        ' *************************************************************************************************************
                        ' Ensuite, ces cells vont être effacées par la fonction EntireRowDelete,
                        ' donc il suffit de leur indiquer qu'elles doivent être cachées,
                        ' même si techniquement, elles vont disparaitre du sheet, mais il y a un tableau
                        ' qui va les remonter à la vie...
                        ' **************************************************************************************************************
                        Me.MustCheckOutlineAndFormulas = True

                        ' Ensuite on efface les lignes sélectionnées du Corps de Estimate
                        ' En premier lieu la partie Options qui est plus basse dans le sheet
                        Me.wbView.ActiveWorksheet.Range(selectionStart + secondDelta, 0, selectionEnd + secondDelta, 0).EntireRow.Delete(DeleteShiftDirection.Up)

                        ' En premier lieu la partie SuperOverhed qui est plus basse dans le sheet
                        Me.wbView.ActiveWorksheet.Range(selectionStart + firstDelta, 0, selectionEnd + firstDelta, 0).EntireRow.Delete(DeleteShiftDirection.Up)

                        '----------------------------------------------------------------
                        ' On applique l'outline level des lignes supprimées, aux suivantes
                        '----------------------------------------------------------------
                        Dim firstChangedRow As Integer = 0       ' numéro de la première ligne dont on a modifié l'indentation
                        Dim lastChangedRow As Integer = 0        ' numéro de la dernière ligne dont on a modifié l'indentation

                        ' si la première ligne supprimée est toutefois une ligne d'entête,
                        ' alors il faut transférer la mise en forme à la première sous-ligne
                        Dim formerFirstRowWasAHeaderRow As Boolean = Me.estimate.RowIsAHeaderRow(Me.wbView.ActiveWorksheet, selectionStart - 1)

                        For iRow As Integer = selectionStart To selectionEnd

                            ' on teste si la ligne suivante est celle qui décroit son outline level, et dans ce cas
                            ' alors il faut appliquer le même outline level à tous les lignes suivantes à partir de celle-ci

                            If iRow + 1 < 65535 AndAlso Me.wbView.ActiveWorksheet.Range(iRow + 1, 0).EntireRow.OutlineLevel > Me.wbView.ActiveWorksheet.Range(iRow, 0).EntireRow.OutlineLevel Then
                                ' on est en train de supprimer une ligne avec des sous-lignes.

                                ' on mémorise son niveau de hiérarchie, pour savoir jusqu'à quand effacer
                                Dim DeletedRowHierarchyLevel As Integer = Me.wbView.ActiveWorksheet.Range(iRow, 0).EntireRow.OutlineLevel

                                ' on va ensuite jusqu'à la fin de la liste des postes pour savoir s'il y a d'autres rows à décaler
                                For jRow As Integer = iRow + 1 To endList - 2

                                    ' The walk stops at the first row that is not deeper than the
                                    ' deleted row, so only that row's own subtree is touched.
                                    ' endList is still valid here because the earlier deletes were
                                    ' all below it.
                                    If Me.wbView.ActiveWorksheet.Range(jRow, 0).EntireRow.OutlineLevel > DeletedRowHierarchyLevel Then
                                        ' la ligne fait partie de la hiérarchie de la ligne supprimée, donc il faut la décaler, le cas échéant

                                        If Me.wbView.ActiveWorksheet.Range(jRow, 0).EntireRow.OutlineLevel > 1 Then
                                            ' Levels are never lowered below 1.
                                            Me.wbView.ActiveWorksheet.Range(jRow, 0).EntireRow.OutlineLevel = Me.wbView.ActiveWorksheet.Range(jRow, 0).EntireRow.OutlineLevel - 1

                                            ' mise à jour de la première et dernière ligne
                                            If firstChangedRow = 0 Then
                                                firstChangedRow = jRow
                                            End If

                                            If jRow > lastChangedRow Then
                                                lastChangedRow = jRow
                                            End If

                                        End If

                                    Else
                                        ' puisque l'outline level n'est plus le même, alors on arrete le processus
                                        ' l'outline level du suivant n'est pas supérieur à celui de la sélectionnée.
                                        Exit For
                                    End If

                                Next

                            End If

                        Next

                        ' on applique la mise en forme de la toute première sous-ligne,
                        ' le cas échéant, à la première des lignes
                        ' pour migrer l'entête sans déborder sur la zone de la première ligne
                        If firstChangedRow > 0 AndAlso lastChangedRow > 0 Then
                            ' This must run before the core rows are deleted, because
                            ' firstChangedRow and lastChangedRow are row numbers from before that
                            ' delete.
                            Me.ApplyFonts(Nothing, firstChangedRow, lastChangedRow, True)
                        End If


                        '----------------------------------------------------------------
                        ' on supprime la ligne
                        '----------------------------------------------------------------
                        Me.wbView.ActiveWorksheet.Range(selectionStart, 0, selectionEnd, 0).EntireRow.Delete(DeleteShiftDirection.Up)

                        '----------------------------------------------------------------
                        ' on teste si la première des lignes sélectionnées, après suppression, était bien la première ligne du devis,
                        '  ou si celle qui reste était une entête, alors il faut la transformer en 
                        '  une virtual row pour la suite
                        '----------------------------------------------------------------
                        Dim newFirstRowIsHeaderRow As Boolean = Me.estimate.RowIsAHeaderRow(Me.wbView.ActiveWorksheet, selectionStart - 1)

                        ' The row above the selection may have lost all its children. If it was a
                        ' header before and is not one now, it is reformatted as a plain row.
                        If formerFirstRowWasAHeaderRow And Not newFirstRowIsHeaderRow Then
                            Me.ApplyFonts(Nothing, selectionStart - 1, selectionStart - 1, False)
                        End If

                        Me.SheetEdited = True

                        '----------------------------------------------------------------
                        ' On supprime également la ligne correspondante de la feuille
                        '----------------------------------------------------------------

                        If Me.wbView.ActiveWorksheet.Cells("IV2").Text = "LIST BOX" Then

                            '----------------------------------------------------------------
                            ' On ne le fait QUE sur le sheet des ListBox (XD 97)
                            '----------------------------------------------------------------
                            If Me.wbView.ActiveWorksheet.Cells("A10").Value = True Then

                                ' Other sheets are updated only on the LIST BOX sheet and only
                                ' when A10 holds True.
                                For Each listSheet As IWorksheet In Me.wbView.ActiveWorkbook.Worksheets

                                    ' Linked sheets are the other sheets with the same IV4 text and a
                                    ' non-empty IV5. The offsets and rows computed on the active
                                    ' sheet are reused as is, so linked sheets must have identical
                                    ' zone positions.
                                    If listSheet IsNot Me.wbView.ActiveWorksheet AndAlso listSheet.Cells("IV4").Text = Me.wbView.ActiveWorksheet.Cells("IV4").Text AndAlso listSheet.Cells("IV5").Text <> "" Then

                                        listSheet.Unprotect()

                                        ' D'abord, on supprime les lignes de Options pour qu'elles ne puissent pas être modifiées lors de l'élimination de l'risk area
                                        listSheet.Range(selectionStart + secondDelta, 0, selectionEnd + secondDelta, 0).EntireRow.Delete(DeleteShiftDirection.Up)

                                        ' Ensuite, on supprime les lignes de SuperOverhead, pour qu'elles ne puissent pas être modifiées lors de l'élimination de l'risk area
                                        listSheet.Range(selectionStart + firstDelta, 0, selectionEnd + firstDelta, 0).EntireRow.Delete(DeleteShiftDirection.Up)

                                        ' The same bottom-up order as on the active sheet keeps
                                        ' each offset valid.
                                        listSheet.Range(selectionStart, 0, selectionEnd, 0).EntireRow.Delete(DeleteShiftDirection.Up)

                                        listSheet.Protect()

                                    End If

                                Next

                            End If

                        End If

                        ' Avant de terminer, on va mettre à jour le block d'outlineLevel du bloc traité
                        Me.estimate.AlignOutlinesInOptionsAnOverhead(Me.wbView.ActiveWorksheet)


                    Finally

                        ' Efface toutes les informations des actions annulables, parce que cette action à été faite et on
                        ' ne veut pas retourner en arrière pour modifier un sheet effacer
                        Call Me.clUndo.InitUndoStack()

                        ' before leaving the sub, we reprotect the wroksheet
                        Me.wbView.ActiveWorksheet.Protect()

                        ' Troisième étape :
                        Me.frmEstimate.MatchingEstimate.ShowHideOverheadTaskRows(Me.wbView.ActiveWorksheet)

                        ' Quatrème étape :
                        Me.AdaptDisplayReference()

                    End Try

                Case "CASHDATA"

                    '----------------------------------------------------------------
                    ' On vérifie que la ligne sélectionnée peut être supprimée
                    '----------------------------------------------------------------
                    Dim canInsert As Boolean = False
                    Dim canDelete As Boolean = False
                    Dim canToggle As Boolean = False
                    Dim extraFlag1 As Boolean = False
                    Dim extraFlag2 As Boolean = False
                    Dim rowInfo As String = ""
                    ' Only canDelete is used here. The other flags are required by the call
                    ' signature.
                    Call Me.CanInsertDeleteOrToggleRow(shRange, canInsert, canDelete, canToggle, extraFlag1, extraFlag2, rowInfo)

                    If Not canDelete Then
                        Call MsgBox(My.Resources.Resources.CannotDeleteRows, MsgBoxStyle.Exclamation)
                        Return False
                    End If

                    Dim firstRow As Integer = shRange.Row
                    Dim lastRow As Integer = shRange.Row + shRange.RowCount - 1
                    Dim rowKind As Integer = 0

                    Dim cashMnemonics As EstimateCalculation.CashMnemonics = EstimateCalculation.GetRowMnemonics(Me.wbView.ActiveWorksheet, rowKind)

                    ' Only rows of kind 19 are deleted. Any other value, including the initial 0,
                    ' is refused.
                    If rowKind = 19 Then

                        Me.wbView.ActiveWorksheet.Unprotect()

                        Try
                            ' The row address form is 1-based, hence the +1. For example, 0-based
                            ' rows 4..6 become "5:7".
                            Me.wbView.ActiveWorksheet.Range((firstRow + 1).ToString & ":" & (lastRow + 1).ToString).EntireRow.Delete(DeleteShiftDirection.Up)
                        Finally
                            Me.wbView.ActiveWorksheet.Protect()
                        End Try

                        ' Here undo history is cleared only after a successful delete.
                        Call Me.clUndo.InitUndoStack()

                        Me.AdaptDisplayReference()

                    Else
                        Call MsgBox(My.Resources.Resources.CannotDeleteRows, MsgBoxStyle.Exclamation)
                        Return False
                    End If

                ' Any other sheet is handed to the GUI connector, and only when the call did not
                ' come from the ribbon and the sheet is a user sheet. Otherwise nothing is done.
                Case Else

                    '----------------------------------------------------------------
                    ' Sinon, on vérifie s'il n'y a pas une sélection sur l'une des 
                    ' listes déroulantes du sheet MAIN COST SUMMARY
                    '----------------------------------------------------------------
                    If Not CalledFromRibbon AndAlso Me.IsUserSheet(Me.wbView.ActiveWorksheet) Then
                        Me.clGuiConnector.DeleteRows()
                    End If

            End Select

        Finally
            ' On remet les raffraichissements qui avaient été stoppés
            Me.wbView.EndUpdate()

            ' On remet à jour le Ribbon
            Me.AdaptRibbon()

        End Try

        ' True is also returned from the Case Else path, whether or not anything was deleted.
        Return True

    End Function
    ''' <summary>
    ''' Retire un groupe si nécessaire
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveGroupIfNeeded()
    End Sub

#End Region

#Region "Subs de Liens"
    ''' <summary>
    ''' Appelé par le ruban
    ''' </summary>
    Friend Sub RemoveBranch()

        ' A branch is removed by deleting its single header row through DeleteRows. DeleteRows
        ' outdents the children by one level, so they stay in the sheet. The return value of
        ' DeleteRows is ignored.
        If (Me.CurrentlyEditing OrElse Me.CurrentlyEditingNonEdit) Then

            '----------------------------------------------------------------
            ' On utilise 2 variables qui sont l'adresse de départ et de fin du range sélectionné
            ' On utilise 2 variables qui sont les lignes du début et de fin du range sélectionné
            '----------------------------------------------------------------
            Dim shRange As IRange = Me.wbView.RangeSelection
            Dim selectionStart As Integer = shRange.Row
            Dim selectionEnd As Integer = shRange.Row + shRange.RowCount - 1

            '----------------------------------------------------------------
            ' On vérifie que l'on utilise pas une liste bloquée (liste actuellement
            ' utilisée dans un autre estimé)
            '----------------------------------------------------------------
            If Me.CheckIfSharedList = True Then
                Exit Sub
            End If

            If Not selectionEnd = selectionStart Then
                MsgBox(My.Resources.Resources.SelectOnlyOneRowToRemoveBranch, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' On calcule la lignne de départ pour le remove
            Dim startColumn As Integer = 12

            '----------------------------------------------------------------
            ' On calcule la ligne de Fin du tableau (depuis le bas)
            ' On le fait ici pour savoir si on a le droit de faire une sélection de row
            ' avec motif !!!
            '----------------------------------------------------------------
            Dim lastRow As Integer = startColumn
            For iRow As Integer = 12 To Me.wbView.ActiveWorksheet.UsedRange.RowCount - 1
                If Me.wbView.ActiveWorksheet.Cells(iRow, 255).Text = "TOTAL CORE ESTIMATE" Then
                    ' The last row allowed is two rows above the total, the same bound DeleteRows
                    ' enforces.
                    lastRow = iRow - 2
                    Exit For
                End If
            Next

            ' A missing total leaves lastRow at its start value. So does a total at row 14,
            ' because 14 - 2 = 12. Both cases are reported as a damaged sheet.
            If lastRow = startColumn Then
                MsgBox(My.Resources.Resources.SheetAppearsDamaged, MsgBoxStyle.Critical)
                Exit Sub
            End If
            '----------------------------------------------------------------

            ' Teste si la sélection est dans la plage autorisée
            If selectionStart < startColumn Or selectionStart > lastRow Then
                MsgBox(My.Resources.Resources.MustSelectValidArea, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' Il n'y a bien qu'une seule ligne sélectionnée, mais on teste s'il s'agit d'une ligne d'entête
            If Not Me.estimate.RowIsAHeaderRow(Me.wbView.ActiveWorksheet, selectionStart) Then
                MsgBox(My.Resources.Resources.SelectedRowNotHeader, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' On supprime le tout
            ' La suppression s'applique aussi bien dans la feuille du devis que celle de la liste de base
            ' La fonction teste si on a des protections.
            Me.DeleteRows(False)

        End If

    End Sub
    ''' <summary>
    ''' Appelé par le ruban
    ''' </summary>
    Friend Sub CreateABranch()

        ' A new header row is inserted above the selection, and the selected rows become its
        ' children.
        If (Me.CurrentlyEditing OrElse Me.CurrentlyEditingNonEdit) Then

            '----------------------------------------------------------------
            ' On utilise 2 variables qui sont l'adresse de départ et de fin du range sélectionné
            ' On utilise 2 variables qui sont les lignes du début et de fin du range sélectionné
            '----------------------------------------------------------------
            Dim shRange As IRange = Me.wbView.RangeSelection
            Dim selectionStart As Integer = shRange.Row
            Dim selectionEnd As Integer = shRange.Row + shRange.RowCount - 1

            '----------------------------------------------------------------
            ' On vérifie que l'on utilise pas une liste bloquée (liste actuellement
            ' utilisée dans un autre estimé)
            '----------------------------------------------------------------
            If Me.CheckIfSharedList = True Then
                Exit Sub
            End If

            ' On calcule la lignne de départ pour le remove
            Dim startColumn As Integer = 12

            '----------------------------------------------------------------
            ' On calcule la ligne de Fin du tableau (depuis le bas)
            '----------------------------------------------------------------
            Dim lastRow As Integer = startColumn
            For iRow As Integer = 12 To Me.wbView.ActiveWorksheet.UsedRange.RowCount - 1
                If Me.wbView.ActiveWorksheet.Cells(iRow, 255).Text = "TOTAL CORE ESTIMATE" Then
                    lastRow = iRow - 2
                    Exit For
                End If
            Next

            If lastRow = startColumn Then
                MsgBox(My.Resources.Resources.SheetAppearsDamaged, MsgBoxStyle.Critical)
                Exit Sub
            End If
            '----------------------------------------------------------------

            ' Teste si la sélection est dans la plage autorisée
            If selectionStart < startColumn Or selectionStart > lastRow Then
                MsgBox(My.Resources.Resources.MustSelectValidArea, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' on teste si la sélection contient déjà un branch
            ' s'il y a un sub branch...
            Dim babyBranchLevel As Integer = Me.wbView.ActiveWorksheet.Range(selectionStart, 0).EntireRow.OutlineLevel
            ' Outline levels start at 1, so a lower reading is clamped to the first real level.
            If babyBranchLevel < 1 Then
                babyBranchLevel = 1
            End If


            For iRow As Integer = selectionStart + 1 To selectionEnd

                ' The first selected row must be the shallowest one. Any row above its level
                ' inside the selection cancels the operation.
                If Me.wbView.ActiveWorksheet.Range(iRow, 0).EntireRow.OutlineLevel < babyBranchLevel Then

                    ' Il y a déjà un baby branch dans la sélection, donc on ne peut pas le redéfinir
                    MsgBox(My.Resources.Resources.LowerIndentLevel, MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

            Next

            ' on teste si insérer un niveau ajouterait un niveau de hiérarchie trop élevé
            For iRow As Integer = selectionStart + 1 To selectionEnd

                ' Rows above level 7 are refused, because indenting them would go past the highest
                ' outline level, 8.
                If Me.wbView.ActiveWorksheet.Range(iRow, 0).EntireRow.OutlineLevel > 7 Then

                    ' on met 7, parce qu'on va déjà en rajouter un en insérant la ligne
                    MsgBox(My.Resources.Resources.InsertingBranchWouldLeadTo8Levels, MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

            Next

            ' On se prépare à insérer une ligne
            Me.wbView.ActiveWorksheet.Range(selectionStart, 0).EntireRow.Select()

            ' On insère un Branch
            Dim branchCreated As Boolean = Me.InsertRows(False)

            ' on vérifie que le branch à bien été rajouté
            If branchCreated Then

                ' on récupère la colonne de fin du estimé
                Dim lastRowIndex As Integer = QDAPI.Estimate.GetLastColumn(Me.wbView.ActiveWorksheet)

                ' On déprotège la feuille
                Me.wbView.ActiveWorksheet.Unprotect()

                Try


                    ' on gère l'outline level. On met la première ligne à "parent level"
                    ' et toutes les suivantes code étant "+1"
                    If lastRowIndex > 0 Then
                        ' After InsertRows, selectionStart is the new header row and the original
                        ' rows sit one lower, at selectionStart + 1 to selectionEnd + 1. A last
                        ' column of 0 or less skips the bold header and the option flag.
                        Me.wbView.ActiveWorksheet.Range(selectionStart, 0, selectionStart, lastRowIndex).Font.Bold = True

                        ' on gère ensuite le cas spécifique des options. A partir d'un branch, 
                        ' il n'est plus possible de déclarer un risque additionnel.
                        Dim workingSheet As String = Me.wbView.ActiveWorksheet.Cells("IV2").Text

                        Select Case workingSheet

                            Case "MATERIAL", "WORKFORCE"

                                Me.wbView.ActiveWorksheet.Cells(selectionStart, 245).Value = "NO"

                        End Select


                    End If

                    ' With summary rows above, the header row over its indented rows acts as the
                    ' group's summary row when collapsed.
                    Me.wbView.ActiveWorksheet.WindowInfo.DisplayOutline = True
                    Me.wbView.ActiveWorksheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above

                    ' *****************
                    ' FORMATAGE DU MENU
                    For iRow As Integer = selectionStart + 1 To selectionEnd + 1

                        ' Each original row, now shifted down by one, goes one level deeper than
                        ' before.
                        With Me.wbView.ActiveWorksheet.Range(iRow, 0).EntireRow
                            .OutlineLevel = .OutlineLevel + 1
                        End With

                    Next

                    ' The header takes the original level of the first selected row. For example,
                    ' rows at levels 2 and 3 at rows 20..21 give a header at 20 with level 2, and
                    ' rows 21..22 at levels 3 and 4.
                    Me.wbView.ActiveWorksheet.Range(selectionStart, 0).EntireRow.OutlineLevel = babyBranchLevel

                    Me.ApplyFonts(Nothing, selectionStart, selectionEnd + 1, True)

                    ' Avant de terminer, on va mettre à jour le block d'outlineLevel du bloc traité
                    Me.estimate.AlignOutlinesInOptionsAnOverhead(Me.wbView.ActiveWorksheet)

                    ' *****************
                    ' FORMATAGE DU CONTENU


                    ' Lors de l'insertion dans les listes bloquées (MATERIAL, WORKFORCE, LIST BOX), il faut:
                    ' . Si une valeur se trouve dans row 1 ou 2, il faut 
                    '   . Garder le texte car il suffit, les formula sont en colonne 9
                    '   . Passer le background en gris
                    '   . Locker la cell pour ne pas la modifier
                    ' Par contre, on laisse la colonne 9 (cf champ Cost Category) libre d'accès.

                    Select Case Me.wbView.ActiveWorksheet.Cells("IV2").Text

                        Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"

                            '----------------------------------------------------------------
                            ' On masque les lignes qui ont trop de contenu pour n'afficher que l'essentiel
                            ' (définit  partir de la colonne 20, pour pouvoir facilement agrandir
                            ' une cell pour y afficher une formula, si pertinent)
                            '----------------------------------------------------------------
                            Dim lastLine As Integer = QDAPI.Estimate.GetLastRow(Me.wbView.ActiveWorksheet)

                            For iCol As Integer = 0 To lastRowIndex

                                ' Three rows below the last estimate row, each column holds a
                                ' marker text that is read here.
                                Dim cellContent As String = Me.wbView.ActiveWorksheet.Cells(lastLine + 3, iCol).Text

                                Select Case Me.estimate.GetColumnKind(Me.wbView.ActiveWorksheet, iCol)

                                    Case QDAPI.Estimate.SortOfColumn.cScale

                                        If Me.estimate.RowIsAHeaderRow(Me.wbView.ActiveWorksheet, selectionStart) Then

                                            ' On a header row, scale cells keep their content only
                                            ' when the marker is "FormulaInTotal". They are always
                                            ' greyed and locked.
                                            If cellContent <> "FormulaInTotal" Then
                                                ' on efface le contenu
                                                Me.wbView.ActiveWorksheet.Range(selectionStart, iCol).ClearContents()
                                            End If

                                            ' change le background en gris, 1 level plus clair
                                            Me.wbView.ActiveWorksheet.Range(selectionStart, iCol).Interior.ColorIndex = -2

                                            ' change l'état de locking de la cellule
                                            Me.wbView.ActiveWorksheet.Range(selectionStart, iCol).Locked = True

                                        End If

                                End Select

                            Next

                    End Select

                    ' Efface toutes les informations des actions annulables, parce que cette action à été faite et on
                    ' ne veut pas retourner en arrière pour modifier un sheet effacer
                    Call Me.clUndo.InitUndoStack()

                    ' ********************
                    ' MISE EN PLACE DU MENU
                    Me.AdaptRibbon()

                Catch

                Finally

                    ' before leaving the sub, we reprotect the wroksheet
                    Me.wbView.ActiveWorksheet.Protect()

                End Try

            End If


        End If

    End Sub
    ''' <summary>
    ''' Appelé par le ruban
    ''' </summary>
    Friend Sub AppendToGroup()

        ' Each selected row is indented one level, so the selection joins the group headed by the
        ' row above it.
        If (Me.CurrentlyEditing OrElse Me.CurrentlyEditingNonEdit) Then

            '----------------------------------------------------------------
            ' On utilise 2 variables qui sont l'adresse de départ et de fin du range sélectionné
            ' On utilise 2 variables qui sont les lignes du début et de fin du range sélectionné
            '----------------------------------------------------------------
            Dim shRange As IRange = Me.wbView.RangeSelection
            Dim selectionStart As Integer = shRange.Row
            Dim selectionEnd As Integer = shRange.Row + shRange.RowCount - 1

            '----------------------------------------------------------------
            ' On vérifie que l'on utilise pas une liste bloquée (liste actuellement
            ' utilisée dans un autre estimé)
            '----------------------------------------------------------------
            If Me.CheckIfSharedList = True Then
                Exit Sub
            End If

            ' On calcule la lignne de départ pour le remove
            Dim startColumn As Integer = 12

            '----------------------------------------------------------------
            ' On calcule la ligne de Fin du tableau (depuis le bas)
            '----------------------------------------------------------------
            Dim lastRow As Integer = startColumn
            For iRow As Integer = 12 To Me.wbView.ActiveWorksheet.UsedRange.RowCount - 1
                If Me.wbView.ActiveWorksheet.Cells(iRow, 255).Text = "TOTAL CORE ESTIMATE" Then
                    lastRow = iRow - 2
                    Exit For
                End If
            Next

            If lastRow = startColumn Then
                MsgBox(My.Resources.Resources.SheetAppearsDamaged, MsgBoxStyle.Critical)
                Exit Sub
            End If
            '----------------------------------------------------------------

            ' Teste si la sélection est dans la plage autorisée
            If selectionStart < startColumn Or selectionStart > lastRow Then
                MsgBox(My.Resources.Resources.MustSelectValidArea, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' on teste si la sélection contient déjà un branch
            ' s'il y a un sub branch...
            Dim babyBranchLevel As Integer = Me.wbView.ActiveWorksheet.Range(selectionStart, 0).EntireRow.OutlineLevel

            If babyBranchLevel < 1 Then
                babyBranchLevel = 1
            End If

            ' As in CreateABranch, the selection must start at its shallowest level.
            For iRow As Integer = selectionStart + 1 To selectionEnd

                If Me.wbView.ActiveWorksheet.Range(iRow, 0).EntireRow.OutlineLevel < babyBranchLevel Then

                    ' Il y a déjà un baby branch dans la sélection, donc on ne peut pas le redéfinir
                    MsgBox(My.Resources.Resources.LowerIndentLevel, MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

            Next

            ' on récupère l'outline level de la ligne d'avant
            babyBranchLevel = Me.wbView.ActiveWorksheet.Range(selectionStart - 1, 0).EntireRow.OutlineLevel

            ' On déprotège la feuille
            Me.wbView.ActiveWorksheet.Unprotect()

            Try

                ' The first selected row is indented too, unlike in CreateABranch where a new
                ' header row takes the original level.
                For iRow As Integer = selectionStart To selectionEnd

                    With Me.wbView.ActiveWorksheet.Range(iRow, 0).EntireRow
                        .OutlineLevel = .OutlineLevel + 1
                    End With
                Next

                Me.ApplyFonts(Nothing, selectionStart, selectionEnd, True)

                ' Avant de terminer, on va mettre à jour le block d'
                ' outlineLevel du bloc traité
                Me.estimate.AlignOutlinesInOptionsAnOverhead(Me.wbView.ActiveWorksheet)

                ' This is set after the outline change, as DeleteRows sets it before deleting.
                Me.MustCheckOutlineAndFormulas = True

                ' Efface toutes les informations des actions annulables, parce que cette action à été faite et on
                ' ne veut pas retourner en arrière pour modifier un sheet effacer
                Call Me.clUndo.InitUndoStack()

                ' ********************
                ' MISE EN PLACE DU MENU
                Me.AdaptRibbon()

            Finally

                ' before leaving the sub, we reprotect the wroksheet
                Me.wbView.ActiveWorksheet.Protect()

            End Try

        End If

    End Sub
#End Region

End Class
End Namespace
