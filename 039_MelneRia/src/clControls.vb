''' <summary>
''' Opens SpreadsheetGear dialogs for the single selected shape in a workbook view and keeps cell
''' protection in step with form-control links. Each dialog method raises the caller's ByRef busy
''' flag and clears it in Finally, even on early exit; it returns False unless exactly one shape is
''' selected, True once the dialog closes, and routes exceptions to MyError. ShapeExplorer resolves
''' the linked cell through GetLinkedCell before and after the dialog, from "Sheet!Address" or a
''' same-sheet address: a new link unlocks its cell, a removed or moved link clears and locks the
''' old one. DeleteShapes removes the selection without a dialog.
''' </summary>
Public Class clControls
    Private Function GetLinkedCell(ByVal shape As SpreadsheetGear.Shapes.IShape) As SpreadsheetGear.IRange
        Try
            If shape.Type = SpreadsheetGear.Shapes.ShapeType.FormControl Then
                Dim LinkedCell As String = ""
                ' La cellule liée n'est pas systématiquement renseignée dans l'objet ControlFormat
                Try
                    LinkedCell = shape.ControlFormat.LinkedCell
                Catch ex As Exception

                End Try
                If LinkedCell <> "" Then
                    Dim rng As SpreadsheetGear.IRange = Nothing
                    If LinkedCell.Contains("!") Then
                        Dim splitadd As String() = LinkedCell.Split("!"c)
                        Dim ws As SpreadsheetGear.IWorksheet = shape.Sheet.Workbook.Worksheets(splitadd(0).Trim("'"c))
                        If ws Is Nothing Then Return Nothing
                        rng = ws.Cells(splitadd(1))
                    Else
                        rng = CType(shape.Sheet, SpreadsheetGear.IWorksheet).Cells(LinkedCell)
                    End If
                    Return rng
                End If

            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
        Return Nothing
    End Function

    Public Function ShapeExplorer(ByVal wbview As MyWorkbookView, ByRef ShapeExplorerBusy As Boolean) As Boolean
        ShapeExplorer = False
        Try
            ShapeExplorerBusy = True
            If wbview.ShapeSelection Is Nothing Then Return False
            If wbview.ShapeSelection.Count <> 1 Then Return False
            Dim shape As SpreadsheetGear.Shapes.IShape = wbview.ShapeSelection.Item(0)
            Dim oldrng As SpreadsheetGear.IRange = GetLinkedCell(shape)
            Using shpExplorer As New SpreadsheetGear.Windows.Forms.ShapeExplorer(wbview.ActiveWorkbookSet)
                shpExplorer.ShowDialog(wbview)
            End Using
            Dim newrng As SpreadsheetGear.IRange = GetLinkedCell(shape)
            If oldrng Is Nothing And newrng IsNot Nothing Then
                newrng.Locked = False
            ElseIf oldrng IsNot Nothing And newrng Is Nothing Then
                oldrng.ClearContents()
                oldrng.Locked = True
            ElseIf oldrng IsNot Nothing And newrng IsNot Nothing Then
                ' Sheet names and absolute addresses are compared so a link that still points at
                ' the same cell is not cleared.
                If oldrng.Worksheet.Name <> newrng.Worksheet.Name OrElse oldrng.GetAddress(True, True) <> newrng.GetAddress(True, True) Then
                    oldrng.ClearContents()
                    oldrng.Locked = True
                    newrng.Locked = False
                End If
            End If
            Return True
        Catch ex As Exception
            MyError(ex, True)
        Finally
            ShapeExplorerBusy = False
        End Try
    End Function

    Public Function ButtonFunctions(ByVal wbview As MyWorkbookView, ByVal Context As String, ByRef ShapeExplorerBusy As Boolean, Optional ByVal ListOfMacrosAndRequests As Dictionary(Of String, String) = Nothing) As Boolean
        ButtonFunctions = False
        Try
            ShapeExplorerBusy = True
            If wbview.ShapeSelection Is Nothing Then Return False
            If wbview.ShapeSelection.Count <> 1 Then Return False
            Dim btn As SpreadsheetGear.Shapes.IShape = wbview.ShapeSelection.Item(0)
            Using btnform As New frmBuiltInFunctions(btn, Context, wbview.ActiveWorkbook, ListOfMacrosAndRequests)
                btnform.ShowDialog(wbview)
            End Using
            Return True
        Catch ex As Exception
            MyError(ex, True)
        Finally
            ShapeExplorerBusy = False
        End Try
    End Function

    Public Function ChartExplorer(ByVal wbview As MyWorkbookView, ByRef ShapeExplorerBusy As Boolean) As Boolean
        ChartExplorer = False
        Try
            ShapeExplorerBusy = True
            If wbview.ShapeSelection Is Nothing Then Return False
            If wbview.ShapeSelection.Count <> 1 Then Return False
            Using chrtExplorer As New SpreadsheetGear.Windows.Forms.ChartExplorer(wbview.ActiveWorkbookSet)
                chrtExplorer.ShowDialog(wbview)
            End Using
            Return True
        Catch ex As Exception
            MyError(ex, True)
        Finally
            ShapeExplorerBusy = False
        End Try
    End Function

    Public Function DeleteShapes(ByVal wbview As MyWorkbookView) As Boolean
        DeleteShapes = False
        If wbview.ShapeSelection IsNot Nothing Then
            wbview.ShapeSelection.Delete()
            Return True
        End If
        Return False
    End Function
End Class
