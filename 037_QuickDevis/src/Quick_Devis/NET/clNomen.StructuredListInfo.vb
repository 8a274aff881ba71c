' Builds the structured-list settings that a list-type estimate column needs, or returns Nothing
' when none apply. The column's definition names the list to look for, and the overhead workbook
' is searched for a sheet tagged with that list. The column's hard name or list-box code then sets
' how entries are displayed. When the estimate reports a parent list, the result is also linked to
' the parent column's on-screen position.
Imports Microsoft.Office.Interop
Imports QDAPI
Imports MelneRia
Imports MelneRia.clLorsaTroColor
Imports MelneRia.clIconesColor
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Drawing

Imports QDV_Editor
Imports Ixdaza.EditorConnector

Imports Microsoft.VisualBasic.PowerPacks

Namespace Quick_Devis.NET
    Partial Public Class clNomen
        Implements MelneRia.IEditColumns

        Private Function GetStructuredListInfo(ColumnID As String) As MelneRia.MyWorkbookView.StructuredListInfo
            ' Column IDs missing from VarColsNomen skip straight to the final Return Nothing, so
            ' callers must handle a missing result.
            If VarColsNomen.ContainsKey(ColumnID) Then
                Dim cd = VarColsNomen(ColumnID)

                Dim ListID As String = cd.ColumnId
                ' A non-empty SetOfFields overrides the column's own ID as the list key. For
                ' example, column "C1" with SetOfFields "S1" searches for sheets tagged "S1".
                If cd.SetOfFields <> "" Then
                    ListID = cd.SetOfFields
                End If

                Dim OverheadWorkbook As SpreadsheetGear.IWorkbook = estimate.GetOverheadWorkbook()
                For Each OverheadSheet As SpreadsheetGear.IWorksheet In OverheadWorkbook.Worksheets
                    ' Sheets are matched by the tag text in IV4, and any sheet whose IV3 reads
                    ' "TEMPLATE" is skipped. The first qualifying sheet wins, so later sheets with
                    ' the same tag are never used.
                    If OverheadSheet.Cells("IV4").Text = ListID AndAlso OverheadSheet.Cells("IV3").Text <> "TEMPLATE" Then
                        Dim smst As MyWorkbookView.StructuredListInfo
                        smst = New MyWorkbookView.StructuredListInfo()
                        smst.OverheadSheet = OverheadSheet
                        Dim ParentListInfo As QDAPI.Estimate.ParentListInfo
                        Dim ParentColumID As String
                        Select Case cd.HardColumnName
                            Case "MaterialKindID", "TimeKindID", "PlannerKindID" : smst.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.OnlyID
                            Case "KindAndNameMT", "KindAndNameWF" : smst.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.IDAndName
                            Case "NameAndKindMT", "NameAndKindWF" : smst.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.NameAndID
                            Case "FullNameMT", "FullNameWF" : smst.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.OnlyName
                            ' Only hard columns outside the named ones fall back to the ListBox
                            ' code. Codes 2 to 5 map to the four shapes, and any other code leaves
                            ' ShowWhat at its default.
                            Case Else
                                Select Case cd.ListBox
                                    Case 2 : smst.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.OnlyID
                                    Case 3 : smst.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.IDAndName
                                    Case 4 : smst.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.NameAndID
                                    Case 5 : smst.ShowWhat = MelneRia.StructuredListBox.DataShapeInList.OnlyName
                                End Select
                        End Select
                        ParentListInfo = estimate.GetParentListInfo(ColumnID)
                        ParentColumID = ParentListInfo.ParentColumnID

                        ' An empty parent column ID means the list is independent, so no parent or
                        ' child fields are set.
                        If ParentColumID <> "" Then
                            For Each PositionOfColumn As Integer In VarInfoOnPosition.Keys
                                ' Only the first position whose ColumnID matches is linked. If no
                                ' position matches, the info is still returned, just without
                                ' parent linkage.
                                If VarInfoOnPosition(PositionOfColumn).ColumnID = ParentColumID Then
                                    smst.AllowedChildValues = ParentListInfo.AllowedChildValues
                                    smst.ParentColumn = PositionOfColumn
                                    smst.ParentColumnID = ParentColumID
                                    smst.ChildColumnID = ColumnID
                                    Exit For
                                End If
                            Next
                        End If

                        Return smst
                    End If
                Next

            End If
            ' Reached when the column is unknown or when no non-template sheet carries ListID.
            Return Nothing
        End Function

    End Class
End Namespace
