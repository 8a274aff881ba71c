' Routes events from the estimate form's spreadsheet views to the controller that owns each view:
' range changes, drag-and-drop, mouse wheel, delete, end of cell edit, search-next and arrow keys.
' Every handler picks the controller by the sender's control Name, so renaming a view in the
' designer silently drops it into the empty Case Else. The controllers (clBoq, clMinutes, clNomen,
' clGantt, clWBSMinutes, clOverhead, clReports) do the work. Their results come back through the
' ByRef completed flag or the handled and cancel fields of the event parameters. The reports view
' has no name case and is matched by reference inside Case Else instead.
Imports SpreadsheetGear, SpreadsheetGear.Windows.Forms
Imports Quick_Devis.NET
Imports LorsaTro.Common
Imports MelneRia
Imports LorsaTro5.Analytics.EstimateAnalytics
Imports System.Deployment.Application
Imports LorsaTro.Data
Imports System.Data.SQLite
Imports LorsaTro.API.APIHelpers

Namespace Quick_Devis.NET
Partial Public Class frmEstimate


#Region "Protected Interface Implementations"


    ''' <summary>
    ''' Forwards the changed range to the matching controller. The reports view is checked by object
    ''' identity rather than by name, and any other sender is ignored.
    ''' </summary>
    Private Sub WorkbookView1_RangeChanged(sender As Object, e As RangeChangedEventArgs) Handles wbViewBoQ.RangeChanged, wbViewGantt.RangeChanged, wbViewMinutes.RangeChanged, wbViewNomen.RangeChanged, wbViewOverhead.RangeChanged, wbViewWBSMinutes.RangeChanged

        Select Case CType(sender, MyWorkbookView).Name
            Case "wbViewBoQ"
                clBoq.RangeChanged(e.Range)
            Case "wbViewMinutes"
                clMinutes.RangeChanged(e.Range)
            Case "wbViewNomen"
                clNomen.RangeChanged(e.Range)
            Case "wbViewGantt"
                clGantt.RangeChanged(e.Range)
            Case "wbViewWBSMinutes"
                clWBSMinutes.RangeChanged(e.Range)
            Case "wbViewOverhead"
                clOverhead.RangeChanged(e.Range)
            Case Else
                If sender Is wbViewReports Then
                    clReports.RangeChanged(e.Range)
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Lets the owning controller process a drop onto its view, and sets completed from that
    ''' controller's return value. Senders whose case is empty leave completed as it was passed in.
    ''' </summary>
    Private Sub WorkbookView1_MyDragDrop(sender As MyWorkbookView, data As System.Windows.Forms.IDataObject, range As IRange, ByRef completed As Boolean) Handles wbViewBoQ.MyDragDrop, wbViewMinutes.MyDragDrop, wbViewNomen.MyDragDrop


        Select Case sender.Name

            Case "wbViewBoQ"
                completed = clBoq.DragDrop(sender, data, range)

            Case "wbViewMinutes"
                ' Restarts the shared module stopwatch so timing covers the whole minutes drop.
                MdlCommonQDV.stopWatch = Stopwatch.StartNew()


                ' A minutes payload is handed to the BoQ controller when splitting it on the
                ' WBS_Item field gives at least one group. The AndAlso keeps the cast from running
                ' when the data holds no minutes format. Any payload with no WBS groups, or a drop
                ' of another format, goes to the minutes controller.
                If data.GetDataPresent(MelneRia.DragDrop.DragMinutes) AndAlso CType(data.GetData(MelneRia.DragDrop.DragMinutes), QDAPI.Estimate.ImportMinutesImage).SplitAccordingToField("WBS_Item").Count > 0 Then
                    ' minutes containing WBS items
                    completed = clBoq.DragDrop(sender, data, range)
                    ' The BoQ controller changed data shown in the minutes sheet, so that view is
                    ' repainted. The extra tree view is repainted only while the minutes view is
                    ' in Hat mode.
                    clMinutes.RepaintView()
                    If clMinutes.ActualViewType = clMinutes.ViewType.Hat Then RepaintTreeView4()
                Else
                    completed = clMinutes.DragDrop(sender, data, range)
                End If


            Case "wbViewNomen"

                completed = clNomen.DragDrop(sender, data, range)

            Case "wbViewOverhead"

            Case Else
                If sender Is wbViewReports Then
                    completed = clReports.DragDrop(sender, data, range)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Scrolls the matching controller by e.deltarows and marks the event handled for the five
    ''' named views. Overhead and unknown senders leave handled untouched.
    ''' </summary>
    Private Sub WorkbookView1_MyMouseWheel(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles wbViewBoQ.MyMouseWheel, wbViewGantt.MyMouseWheel, wbViewMinutes.MyMouseWheel, wbViewNomen.MyMouseWheel, wbViewWBSMinutes.MyMouseWheel

        Select Case sender.Name
            Case "wbViewBoQ"
                clBoq.Scroll(e.deltarows)
                e.handled = True
            Case "wbViewMinutes"
                clMinutes.Scroll(e.deltarows)
                e.handled = True
            Case "wbViewNomen"
                clNomen.Scroll(e.deltarows)
                e.handled = True
            Case "wbViewGantt"
                clGantt.Scroll(e.deltarows)
                e.handled = True
            Case "wbViewWBSMinutes"
                clWBSMinutes.Scroll(e.deltarows)
                e.handled = True
            Case "wbViewOverhead"

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Only the minutes view reacts to delete. handled takes DeleteButton's result, so a False
    ''' return leaves the event unhandled. The other named cases are empty.
    ''' </summary>
    Private Sub WorkbookView1_MyDelete(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles wbViewGantt.MyDelete, wbViewMinutes.MyDelete, wbViewNomen.MyDelete, wbViewWBSMinutes.MyDelete


        Select Case sender.Name

            Case "wbViewBoQ"

            Case "wbViewMinutes"
                e.handled = clMinutes.DeleteButton()

            Case "wbViewNomen"

            Case "wbViewOverhead"

            Case Else
        End Select


    End Sub

    ''' <summary>
    ''' Commits an in-cell edit through the owning controller. Setting cancel tells the view to
    ''' reject the entry.
    ''' </summary>
    Private Sub WorkbookView1_MyEndEdit(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles wbViewBoQ.MyEndEdit, wbViewGantt.MyEndEdit, wbViewMinutes.MyEndEdit, wbViewNomen.MyEndEdit, wbViewOverhead.MyEndEdit, wbViewWBSMinutes.MyEndEdit

        ' Restarts the shared stopwatch so it times the commit of this edit.
        MdlCommonQDV.stopWatch = Stopwatch.StartNew()

        Select Case sender.Name

            Case "wbViewBoQ"
                ' BeginUpdate is paired with EndUpdate in the Finally block, so sheet redraw
                ' resumes even if EndEditBOQ throws.
                clBoq.wbView.BeginUpdate()

                Try
                    ' EndEditBOQ receives the active cell's row and column plus e.cancel by
                    ' reference. It can veto the entry before anything is written to the cell.
                    clBoq.EndEditBOQ(clBoq.wbView.ActiveCell.Row, _
                                     clBoq.wbView.ActiveCell.Column, _
                                     e.entry, e.cancel, False, "", Nothing, False, False)

                    ' The entry is written only if the controller accepted it and the active cell
                    ' is unlocked. Text starting with "=" is set as a formula, and any other text
                    ' as a value.
                    If Not e.cancel AndAlso Not clBoq.wbView.ActiveCell.Locked Then
                        If e.entry.StartsWith("=") Then
                            ' An identical formula is not reassigned. For example, "=A1*2" typed
                            ' over the existing "=A1*2" causes no write.
                            If clBoq.wbView.ActiveCell.Formula <> e.entry Then
                                clBoq.wbView.ActiveCell.Formula = e.entry
                            End If
                        Else
                            clBoq.wbView.ActiveCell.Value = e.entry
                        End If
                    End If

                Finally
                    clBoq.wbView.EndUpdate()
                End Try


            Case "wbViewMinutes"
                ' The minutes, nomenclature, Gantt and WBS-minutes controllers return True to
                ' accept the entry, so cancel is the negation of that result.
                e.cancel = Not clMinutes.EndEdit(e.entry, False, e.AutoListValue)
            Case "wbViewNomen"
                e.cancel = Not clNomen.EndEdit(e.entry)
            Case "wbViewGantt"
                e.cancel = Not clGantt.EndEdit(e.entry)
            Case "wbViewWBSMinutes"
                e.cancel = Not clWBSMinutes.EndEdit(e.entry)
            Case "wbViewOverhead"
                ' The overhead controller sets e.cancel itself. If it accepts the entry, this
                ' handler writes it, skipping the write when the formula or the value's text
                ' already matches.
                clOverhead.EndEdit(wbViewOverhead.ActiveCell, e.entry, e.cancel)

                If Not e.cancel Then
                    If e.entry.StartsWith("=") Then
                        If wbViewOverhead.ActiveCell.Formula <> e.entry Then
                            wbViewOverhead.ActiveCell.Formula = e.entry
                        End If
                    Else
                        If wbViewOverhead.ActiveCell.Value.ToString <> e.entry Then
                            wbViewOverhead.ActiveCell.Value = e.entry
                        End If
                    End If
                End If

            Case Else

                ' A reports edit goes through the reports controller's EndEditBOQ. If accepted, it
                ' is always written, without checking for an unchanged formula or value.
                If sender Is wbViewReports Then
                    clReports.EndEditBOQ(clReports.wbView.ActiveCell.Row, _
                                         clReports.wbView.ActiveCell.Column, _
                                         e.entry, e.cancel)

                    If Not e.cancel Then
                        If e.entry.StartsWith("=") Then
                            clReports.wbView.ActiveCell.Formula = e.entry
                        Else
                            clReports.wbView.ActiveCell.Value = e.entry
                        End If
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Asks the matching controller to move to its next search hit. Overhead and unknown senders do
    ''' nothing.
    ''' </summary>
    Private Sub WorkbookView1_MySearchNext(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles wbViewBoQ.MySearchNext, wbViewGantt.MySearchNext, wbViewMinutes.MySearchNext, wbViewNomen.MySearchNext, wbViewWBSMinutes.MySearchNext

        Select Case sender.Name

            Case "wbViewBoQ"
                clBoq.SearchNext()
            Case "wbViewMinutes"
                clMinutes.SearchNext()
            Case "wbViewNomen"
                clNomen.SearchNext()
            Case "wbViewGantt"
                clGantt.SearchNext()
            Case "wbViewWBSMinutes"
                clWBSMinutes.SearchNext()
            Case "wbViewOverhead"

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Maps eight navigation keys (Up, Down, Right, Left, PageUp, PageDown, Home, End) to the
    ''' controller method of the same name for the minutes, nomenclature, Gantt and WBS-minutes
    ''' views. handled takes the method's result. Other keys and views leave handled unchanged.
    ''' </summary>
    Private Sub WorkbookView1_MyArrowHandling(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles wbViewGantt.MyArrowHandling, wbViewMinutes.MyArrowHandling, wbViewNomen.MyArrowHandling, wbViewWBSMinutes.MyArrowHandling

        Try
            Select Case sender.Name
                Case "wbViewBoQ"


                Case "wbViewMinutes"

                    Select Case e.keyeventargs.KeyCode
                        Case Keys.Up
                            e.handled = clMinutes.ArrowUp(e.keyeventargs)
                        Case Keys.Down
                            e.handled = clMinutes.ArrowDown(e.keyeventargs)
                        Case Keys.Right
                            e.handled = clMinutes.ArrowRight(e.keyeventargs)
                        Case Keys.Left
                            e.handled = clMinutes.ArrowLeft(e.keyeventargs)
                        Case Keys.PageUp
                            e.handled = clMinutes.ArrowPageUp(e.keyeventargs)
                        Case Keys.PageDown
                            e.handled = clMinutes.ArrowPageDown(e.keyeventargs)
                        Case Keys.Home
                            e.handled = clMinutes.ArrowHome(e.keyeventargs)
                        Case Keys.End
                            e.handled = clMinutes.ArrowEnd(e.keyeventargs)
                        Case Else
                    End Select


                Case "wbViewNomen"
                    Select Case e.keyeventargs.KeyCode
                        Case Keys.Up
                            e.handled = clNomen.ArrowUp(e.keyeventargs)
                        Case Keys.Down
                            e.handled = clNomen.ArrowDown(e.keyeventargs)
                        Case Keys.Right
                            e.handled = clNomen.ArrowRight(e.keyeventargs)
                        Case Keys.Left
                            e.handled = clNomen.ArrowLeft(e.keyeventargs)
                        Case Keys.PageUp
                            e.handled = clNomen.ArrowPageUp(e.keyeventargs)
                        Case Keys.PageDown
                            e.handled = clNomen.ArrowPageDown(e.keyeventargs)
                        Case Keys.Home
                            e.handled = clNomen.ArrowHome(e.keyeventargs)
                        Case Keys.End
                            e.handled = clNomen.ArrowEnd(e.keyeventargs)
                        Case Else
                    End Select
                Case "wbViewGantt"

                    Select Case e.keyeventargs.KeyCode
                        Case Keys.Up
                            e.handled = clGantt.ArrowUp(e.keyeventargs)
                        Case Keys.Down
                            e.handled = clGantt.ArrowDown(e.keyeventargs)
                        Case Keys.Right
                            e.handled = clGantt.ArrowRight(e.keyeventargs)
                        Case Keys.Left
                            e.handled = clGantt.ArrowLeft(e.keyeventargs)
                        Case Keys.PageUp
                            e.handled = clGantt.ArrowPageUp(e.keyeventargs)
                        Case Keys.PageDown
                            e.handled = clGantt.ArrowPageDown(e.keyeventargs)
                        Case Keys.Home
                            e.handled = clGantt.ArrowHome(e.keyeventargs)
                        Case Keys.End
                            e.handled = clGantt.ArrowEnd(e.keyeventargs)
                        Case Else
                    End Select

                Case "wbViewWBSMinutes"

                    Select Case e.keyeventargs.KeyCode
                        Case Keys.Up
                            e.handled = clWBSMinutes.ArrowUp(e.keyeventargs)
                        Case Keys.Down
                            e.handled = clWBSMinutes.ArrowDown(e.keyeventargs)
                        Case Keys.Right
                            e.handled = clWBSMinutes.ArrowRight(e.keyeventargs)
                        Case Keys.Left
                            e.handled = clWBSMinutes.ArrowLeft(e.keyeventargs)
                        Case Keys.PageUp
                            e.handled = clWBSMinutes.ArrowPageUp(e.keyeventargs)
                        Case Keys.PageDown
                            e.handled = clWBSMinutes.ArrowPageDown(e.keyeventargs)
                        Case Keys.Home
                            e.handled = clWBSMinutes.ArrowHome(e.keyeventargs)
                        Case Keys.End
                            e.handled = clWBSMinutes.ArrowEnd(e.keyeventargs)
                        Case Else
                    End Select

                Case "wbViewOverhead"
            End Select
        Catch ex As Exception
            ' Any exception from a controller is reported through MyError and not rethrown, so the
            ' key event still completes.
            MyError(ex)
        End Try


    End Sub

#End Region


End Class
End Namespace
