' Lets the user choose which sheets of the overhead source workbook are copied into the report's
' active workbook. On load, the source sheets are listed, and those already recorded in
' NamesMapping are pre-checked. On OK, the list is walked in order: newly checked sheets are
' copied and protected, and previously copied sheets that are now unchecked are deleted.
' NamesMapping, NativeSheets and HiddenSheets on the shared clReportsOverhead are updated along
' the way, and the last two are then written into OverheadSettings.
Imports System.Windows.Forms
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.Runtime.InteropServices
Imports LorsaTro.Common
Imports System.Collections.Generic

Namespace Quick_Devis.NET
Public Class frmOverheadSheets

    Dim clreport As clReportsOverhead
    Dim estimate As QDAPI.Estimate

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim olddoc As IWorkbook = clreport.OverheadWorkbookOrCopy

        'Add a fake sheet, cause wb is empty


        Dim dummySheet As IWorksheet = clreport.wbView.ActiveWorkbook.Worksheets.AddBefore(clreport.wbView.ActiveWorkbook.Worksheets.Item(0))

        ' If the rename fails, the error is swallowed and the placeholder keeps whatever name it
        ' was given on creation.
        Try
            dummySheet.Name = My.Resources.DummySheet
        Catch ex As Exception
        End Try

        ' Anchor for placement: each new copy goes right after the previous copied or
        ' already-present sheet, so the report keeps the list's order. Starting at the placeholder
        ' at index 0 puts the first copy at the front.
        Dim currentCopySheet As IWorksheet = dummySheet

        ' Every item is visited, not only the checked ones, so that unchecked items can trigger
        ' removal of earlier copies.
        For Each key As String In Me.lstSheets.Items

            If lstSheets.CheckedItems.Contains(key) Then 'Est sélectionnée pour copie

                If clreport.NamesMapping.ContainsKey(key) = False Then 'Pas déjà copiée

                    ' A copy is made only when the target has no sheet of that name. Otherwise a
                    ' warning is shown and the anchor is left unchanged.
                    If clreport.wbView.ActiveWorkbook.Worksheets(key) Is Nothing Then 'Ok plus de une avec même nom

                        'Copie de la sheet
                        Dim currentSheet As IWorksheet = olddoc.Worksheets(key).CopyAfter(currentCopySheet)
                        currentCopySheet = currentSheet
                        currentSheet.Name = key
                        ' The copy keeps the source name, so the key maps to itself.
                        clreport.NamesMapping.Add(key, key)
                        clreport.NativeSheets.Add(key)

                        'Pour éviter que des choix décalent les charts
                        Dim oldUsedAddress As String = olddoc.Worksheets(key).UsedRange.Address

                        currentSheet.Protect("")
                        currentSheet.Unprotect("")

                        ' The full cell copy runs after CopyAfter. The next line then applies only
                        ' column widths, over the same address as the source's used range.
                        olddoc.Worksheets(key).Cells.Copy(currentSheet.Cells, PasteType.All, PasteOperation.None, False, False)

                        olddoc.Worksheets(key).UsedRange.Copy(currentSheet.Cells(oldUsedAddress), PasteType.ColumnWidths, PasteOperation.None, False, False)

                        ' Every cell is locked first. Cell IJ1 is then unlocked only on sheets
                        ' whose IV2 text is one of the four listed markers, so after protection it
                        ' stays the only editable cell.
                        currentSheet.Cells.Locked = True
                        currentSheet.Visible = SheetVisibility.Visible

                        Dim titleAdmin3 As String = currentSheet.Cells("IV2").Text

                        If titleAdmin3 = "MATERIAL" OrElse titleAdmin3 = "WORKFORCE" OrElse titleAdmin3 = "TIMEFRAMEM" OrElse titleAdmin3 = "TIMEFRAMEW" Then
                            currentSheet.Cells("IJ1").Locked = False
                        End If

                        currentSheet.Protect("IaesQDV7123456")

                    Else
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.SheetWithNameAlreadyExists, key), MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
                    End If
                Else 'Was copied previously
                    ' An existing copy becomes the anchor, so new copies later in the list are
                    ' placed after it.
                    currentCopySheet = clreport.wbView.ActiveWorkbook.Worksheets(clreport.NamesMapping(key))
                End If

            Else 'pas sélectionnée pour copie

                If clreport.NamesMapping.ContainsKey(key) = True Then 'Est déjà copiée
                    'On la remove

                    Dim sheetToRemove As IWorksheet = clreport.wbView.ActiveWorkbook.Worksheets(clreport.NamesMapping(key))
                    ' The sheet's name is taken from the workbook through the mapping before
                    ' deletion, and entries are removed from both lists only if present.
                    If clreport.NativeSheets.Contains(sheetToRemove.Name) Then
                        clreport.NativeSheets.Remove(sheetToRemove.Name)
                    End If
                    If clreport.HiddenSheets.Contains(sheetToRemove.Name) Then
                        clreport.HiddenSheets.Remove(sheetToRemove.Name)
                    End If
                    sheetToRemove.Delete()
                    clreport.NamesMapping.Remove(key)

                End If

            End If

        Next

        ' The placeholder is no longer needed once all copies are positioned; a failed delete is
        ' ignored.
        Try
            dummySheet.Delete()
        Catch ex As Exception
        End Try
        ' Converted to arrays so the stored settings match the lists after all additions and
        ' removals.
        clreport.OverheadSettings.NativeSheets = clreport.NativeSheets.ToArray
        clreport.OverheadSettings.HiddenSheets = clreport.HiddenSheets.ToArray
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Public Sub New(clreport As clReportsOverhead)
        Me.clreport = clreport

        ' Used in Load to decide whether hidden sheets are offered (admin profile).
        estimate = clreport.frmEstimate.MatchingEstimate
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

    End Sub

    Private Sub frmOverheadSheets_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim olddoc As IWorkbook = clreport.OverheadWorkbookOrCopy

        For Each sheet As IWorksheet In olddoc.Worksheets

            ' Skipped: sheets marked TEMPLATE in IV3, the QDV_Names sheet and the placeholder
            ' sheet. Hidden sheets are listed only for admins.
            If Not (sheet.Cells("IV3").Text = "TEMPLATE") AndAlso sheet.Name <> "QDV_Names" AndAlso sheet.Name <> My.Resources.DummySheet Then
                ' If not in save mode and sheet is hidden  : don't display
                If estimate.UserProfile.Admin OrElse sheet.Visible = SheetVisibility.Visible Then

                    ' Add returns the item's index, which is used to check it when the sheet is
                    ' already mapped, so reopening the form shows the current selection.
                    Dim index As Integer = Me.lstSheets.Items.Add(sheet.Name)
                    If clreport.NamesMapping.ContainsKey(sheet.Name) Then
                        Me.lstSheets.SetItemChecked(index, True)
                    End If
                End If

            End If

        Next
    End Sub
End Class
End Namespace
