' Ribbon command handlers for the estimate form. They cover profile reset, compacting, encryption
' and settings import, view toggles such as spacing, delimiter rows, gridlines, headers, formula
' bar, VAT, bottom view and colour marks, and column editing. Most toggle handlers return at once
' while MDIChildHandler.AdaptRibbonBusy is True, convert the command data to Boolean and call a
' public method. That method dispatches on the code returned by WhereAmI(False, False) to the
' matching view object: clBoq, clMinutes, clReports, clOverhead, clNomen, clGantt or clWBSMinutes.
' A view code with no matching Case does nothing, so a command is silently ignored in views that
' do not support it.
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports System.Data.SQLite
Imports Microsoft.Office.Interop.MSProject
Imports PdfLibrary
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports SpreadsheetGear
Imports LorsaTro.Common
Imports Dispatcher
Imports MelneRia


Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

#Region "User profile"
    ''' <summary>
    ''' Runs only for a named profile other than "Admin" and only after the user confirms. It
    ''' removes that profile's rows from MincolsFormatting, WbsFieldsFormatting, GlobalOptions and
    ''' HiddenColumns in the estimate's SQLite database, then flags the estimate and reindexes.
    ''' </summary>
    Public Sub ResetProfile()
        If clUserProfile.ProfileID <> "" AndAlso clUserProfile.ProfileID <> "Admin" Then
            If MsgBox(String.Format(My.Resources.AllSpecificSettingsWillBeRemoved, clUserProfile.ProfileID, vbCrLf), vbYesNo + vbQuestion, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                ' One command object serves every delete below. Only its CommandText is swapped,
                ' so the @Profile parameter added once stays bound for each statement.
                Dim cmd = New SQLiteCommand("Delete From MincolsFormatting Where User = @Profile", MatchingEstimate.EstimateConnection)
                cmd.Parameters.AddWithValue("@Profile", clUserProfile.ProfileID)
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Delete From WbsFieldsFormatting Where User = @Profile"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Delete From GlobalOptions Where Profile = @Profile"
                cmd.ExecuteNonQuery()
                ' The prefix is compared exactly, including case, so this removes every row whose
                ' User starts with the profile ID followed by a literal underscore. For profile
                ' "Sales" it removes "Sales_1" but not "Salesman".
                cmd.CommandText = "Delete From MincolsFormatting Where substr(User, 1, length(@Profile) + 1) = @Profile || '_'"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Delete From HiddenColumns Where User = @Profile"
                cmd.ExecuteNonQuery()
                cmd.Dispose()
                ' The record flag is set and Reindex(True) is called only after every delete has
                ' run, so the rebuild sees the profile's settings already gone.
                MatchingEstimate.mustrecord = True
                Reindex(True)
                MsgBox(My.Resources.ProfileSettingsRemoved, vbInformation, My.Resources.General_Information)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Delegates straight to ClearEstimate, with no AdaptRibbonBusy check.
    ''' </summary>
    Private Sub ClearEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        ClearEstimate()
    End Sub

    ''' <summary>
    ''' Opens the encryption dialog modally on the current estimate. AdaptRibbonDelayed runs after
    ''' the dialog closes so the ribbon can pick up any changed state.
    ''' </summary>
    Private Sub Encrypt_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Dim frm As New frmEncrypt(MatchingEstimate, False, "")
        frm.ShowDialog()
        AdaptRibbonDelayed()
    End Sub

    Private Sub CompactEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        CompactEstimate()
    End Sub

    ''' <summary>
    ''' Any answer other than No goes ahead. MatchingEstimate.CompactEstimate returns the reduction
    ''' as a percentage number, which is divided by 100 for the "0.00%" format; a return of 25 shows
    ''' as "25.00%". Any exception is passed to MyError(ex, True) instead of propagating.
    ''' </summary>
    Public Sub CompactEstimate()
        Dim Confirm As MsgBoxResult
        Confirm = MsgBox(My.Resources.TheEstimateWillBeSavedForCompacting, vbYesNo + vbQuestion, My.Resources.General_Question, MsgBoxResult.Yes)
        If Confirm <> MsgBoxResult.No Then
            Try
                Dim psize As Double
                psize = MatchingEstimate.CompactEstimate()
                MsgBox(String.Format(My.Resources.SizeCouldBeReduced, (Format(psize / 100, "0.00%"))), vbInformation, My.Resources.General_Information)
            Catch ex As Exception
                MyError(ex, True)
            End Try
        End If

    End Sub

    Private Sub RepairEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        MsgBox("Not implemented yet", vbExclamation, My.Resources.General_Warning)
    End Sub

    ''' <summary>
    ''' After the settings dialog closes, the bottom-view names of the minutes are marked as
    ''' possibly stale. CheckmustHandleWorkbookWrittingToWBSVariables then re-evaluates workbook
    ''' writing, because imported settings may have changed either.
    ''' </summary>
    Private Sub GetSettingsFromOtherEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim frm As New LoadSettings(Me, False)
        frm.ShowDialog()
        If Not IsNothing(frm) Then frm.Dispose()
        MatchingEstimate.namesInBottomViewOfMinutesMightBeWrong = True
        MatchingEstimate.CheckmustHandleWorkbookWrittingToWBSVariables()
    End Sub

    Private Sub BoQSpacing_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Spacing()
    End Sub

#Region "Spacing"

    ''' <summary>
    ''' Space defaults to -1 and is passed through unchanged to the BoQ or report object. Views "A"
    ''' and "M" are listed but take no action.
    ''' </summary>
    Public Sub Spacing(Optional ByVal Space As Integer = -1)
        Select Case WhereAmI(False, False)
            Case "A"
            Case "B"
                clBoq.SetSpacing(Space)
            Case "M"
            Case "R"
                clReports.Spacing(Space)
        End Select
    End Sub
#End Region

#Region "Delimiters"
    ''' <summary>
    ''' Command data is the toggle state. CBool throws if the data cannot be converted to Boolean.
    ''' </summary>
    Private Sub ShowAllRows_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ShowAllRows(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' Only the minutes ("M") and reports ("R") views have delimiter rows to show. "A" and "B" exit
    ''' explicitly, and every other code falls through without action.
    ''' </summary>
    Public Sub ShowAllRows(ByVal Show As Boolean)
        Dim id As String = WhereAmI(False, False)
        If id = "A" OrElse id = "B" Then
            Exit Sub
        ElseIf id = "M" Then
            clMinutes.ShowAllLines(Show)
        ElseIf id = "R" Then
            clReports.ShowAllLines(Show)
        End If
    End Sub

    Private Sub ShowFirstRows_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ShowFirstRows(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' Same dispatch as ShowAllRows, controlling the first row instead of all rows.
    ''' </summary>
    Public Sub ShowFirstRows(ByVal Show As Boolean)
        Dim id As String = WhereAmI(False, False)
        If id = "A" OrElse id = "B" Then
            Exit Sub
        ElseIf id = "M" Then
            clMinutes.ShowFirstRow(Show)
        ElseIf id = "R" Then
            clReports.ShowFirstRow(Show)
        End If
    End Sub

    Private Sub ShowTotalRows_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ShowTotalRows(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' Same dispatch as ShowAllRows, controlling total rows.
    ''' </summary>
    Public Sub ShowTotalRows(ByVal Show As Boolean)
        Dim id As String = WhereAmI(False, False)
        If id = "A" OrElse id = "B" Then
            Exit Sub
        ElseIf id = "M" Then
            clMinutes.ShowTotals(Show)
        ElseIf id = "R" Then
            clReports.ShowTotals(Show)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Acts only in the minutes view; the command is ignored everywhere else.
    ''' </summary>
    Private Sub SetDetails_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Select Case WhereAmI(False, False)
            Case "M"
                clMinutes.SetDetails()
        End Select
    End Sub

    Private Sub Gridlines_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        SetShowGridlines(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' The overhead view ("O") is always handled by clOverhead, even when a connector is active.
    ''' For other views CurrentConnector takes priority when set, and the per-view objects are used
    ''' only when no connector exists.
    ''' </summary>
    Public Sub SetShowGridlines(ByVal ShowGridlines As Boolean)
        Select Case WhereAmI(False, False)
            Case "O" : clOverhead.ShowGridlines(ShowGridlines)
            Case Else
                If Not CurrentConnector Is Nothing Then
                    CurrentConnector.SetShowGridlines(ShowGridlines)
                Else
                    ' WhereAmI is evaluated a second time here. Views not listed, such as "C1",
                    ' get no gridline change when there is no connector.
                    Select Case WhereAmI(False, False)
                        Case "A", "B" : clBoq.ShowGridlines(ShowGridlines)
                        Case "C2" : clWBSMinutes.ShowGridlines(ShowGridlines)
                        Case "M" : clMinutes.ShowGridlines(ShowGridlines)
                        Case "N" : clNomen.ShowGridlines(ShowGridlines)
                        Case "P2" : clGantt.ShowGridlines(ShowGridlines)
                        Case "R" : clReports.ShowGridlines(ShowGridlines)
                    End Select
                End If

        End Select
    End Sub
#Region "Description"
    Private Sub ShowDescription_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ShowDescriptionInTree(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' The BoQ, "C1", minutes and nomenclature views all route to clBoq.ShowDescription, so the
    ''' description setting lives in the BoQ tree object for all four.
    ''' </summary>
    Public Sub ShowDescriptionInTree(ByVal Show As Boolean)
        Select Case WhereAmI(False, False)
            Case "B", "C1", "M", "N" : clBoq.ShowDescription(Show)
        End Select
    End Sub
#End Region

    Private Sub GroupDetails_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ' The sender is cast to a ribbon Command, and a disabled command is ignored. A sender of
        ' another type would throw InvalidCastException here.
        If CType(sender, Elegant.Ui.Command).Enabled = False Then Exit Sub
        Select Case WhereAmI(False, False)
            Case "M" : clMinutes.RepaintGroupedOrUngrouped(CBool(e.Command.Data))
            ' Reports receive the original sender and event args and apply the grouping change
            ' themselves.
            Case "R" : Me.clReports.ReportGroupsContents_DataChanged(sender, e)
        End Select
    End Sub

#Region "Headers"
    Private Sub Headers_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ShowHeader(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' Only the overhead view has a header toggle; it is ignored elsewhere.
    ''' </summary>
    Public Sub ShowHeader(ByVal Show As Boolean)
        Select Case WhereAmI(False, False)
            Case "O" : clOverhead.ShowHeader(Show)
        End Select
    End Sub
#End Region
#Region "FormulaBar"
    Private Sub FormulaBar_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ShowFormulaBar(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' Only the overhead view has a formula bar toggle.
    ''' </summary>
    Public Sub ShowFormulaBar(ByVal Show As Boolean)
        Select Case WhereAmI(False, False)
            Case "O" : clOverhead.ShowFormulaBar(Show)
        End Select
    End Sub

#End Region
    Private Sub ShowVAT_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ShowVAT(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' VAT display exists only in the BoQ view ("B").
    ''' </summary>
    Public Sub ShowVAT(ByVal Show As Boolean)
        Select Case WhereAmI(False, False)
            Case "B" : clBoq.ShowVAT(Show)
        End Select
    End Sub

    ''' <summary>
    ''' In minutes the state goes through chkOverview.Checked. For nomenclature, Gantt and WBS
    ''' minutes the view's checkbox is set, the choice is stored in MyAPI.MainSettings and
    ''' AdaptControlsToSelectedTab relays out the tab.
    ''' </summary>
    Private Sub ShowBottomView_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Select Case WhereAmI(False, False)
            Case "M"
                Me.chkOverview.Checked = CType(e.Command.Data, Boolean)
            Case "N"
                Me.wbViewNomen.SetCheckBox(CType(e.Command.Data, Boolean))
                Me.MyAPI.MainSettings.OverviewInNomen = CType(e.Command.Data, Boolean)
                AdaptControlsToSelectedTab()
            Case "P2"
                Me.wbViewGantt.SetCheckBox(CType(e.Command.Data, Boolean))
                Me.MyAPI.MainSettings.OverviewInGantt = CType(e.Command.Data, Boolean)
                AdaptControlsToSelectedTab()
            Case "C2"
                Me.wbViewWBSMinutes.SetCheckBox(CType(e.Command.Data, Boolean))
                Me.MyAPI.MainSettings.OverviewInWBSMinutes = CType(e.Command.Data, Boolean)
                AdaptControlsToSelectedTab()
        End Select
    End Sub

    Private Sub ShowColorMarks_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        ShowColorMarkers(CBool(e.Command.Data))
    End Sub

    ''' <summary>
    ''' Not view-specific: it sets the form-wide ShowColorMarks flag and raises a database-changed
    ''' event with WhatIsChanged.NOTHING. It then repaints the current view, so listeners and the
    ''' display both pick up the new flag. It has no AdaptRibbonBusy check itself; only the ribbon
    ''' handler above has one.
    ''' </summary>
    Public Sub ShowColorMarkers(ByVal Show As Boolean)
        ShowColorMarks = Show
        MatchingEstimate.RaiseDbaseChangedEvent(QDAPI.Estimate.WhatIsChanged.NOTHING, "", 0)
        RepaintCurrentView(False, False, True)
    End Sub

    Private Sub HatInNomenclatures_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        HatInNomenclatures(CBool(e.Command.Data))
    End Sub


    ''' <summary>
    ''' In reports the call applies only when clReports is a clReportsNomen; other report types
    ''' ignore it.
    ''' </summary>
    Public Sub HatInNomenclatures(ByVal TakeHatIntoAccount As Boolean)
        Select Case WhereAmI(False, False)
            Case "N"
                clNomen.HatInNomenclatures(TakeHatIntoAccount)
            Case "R"
                If TypeOf clReports Is clReportsNomen Then
                    CType(clReports, clReportsNomen).HatInNomenclatures(TakeHatIntoAccount)
                End If
        End Select
    End Sub

    Private Sub InsertFreeField_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        InsertFreeField()
    End Sub

    ''' <summary>
    ''' An empty string asks reports for a plain free column. The underscore-prefixed strings used
    ''' by the handlers below pick special column kinds. Overheads use their own InsertFreeColumn,
    ''' and "A" and "B" do nothing.
    ''' </summary>
    Public Sub InsertFreeField()
        Select Case WhereAmI(False, False)
            Case "A", "B"
            Case "R"
                clReports.InsertColumns("")
            Case "O"
                clOverhead.InsertFreeColumn()
        End Select
    End Sub

    ''' <summary>
    ''' Each special-column handler acts only in reports, passing its own kind string to
    ''' clReports.InsertColumns. "B" is listed but does nothing.
    ''' </summary>
    Private Sub InsertSpecialColumnDocument_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "B"
            Case "R"
                clReports.InsertColumns("_Document")
        End Select
    End Sub
    Private Sub InsertSpecialColumnWorkbook_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "B"
            Case "R"
                clReports.InsertColumns("_Workbook")
        End Select
    End Sub
    Private Sub InsertSpecialColumnLanguages_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "B"
            Case "R"
                clReports.InsertColumns("_Special")
        End Select
    End Sub
    Private Sub InsertSpecialColumnMergeID_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "B"
            Case "R"
                clReports.InsertColumns("_MergeId")
        End Select
    End Sub
    Private Sub InsertSpecialColumnMergingDate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "B"
            Case "R"
                clReports.InsertColumns("_MergingDate")
        End Select
    End Sub
    Private Sub InsertSpecialColumnOwner_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "B"
            Case "R"
                clReports.InsertColumns("_Owner")
        End Select
    End Sub
    Private Sub InsertSpecialColumnSourceFile_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "B"
            Case "R"
                clReports.InsertColumns("_SourceFile")
        End Select
    End Sub

    ''' <summary>
    ''' Minutes, nomenclature, Gantt and WBS minutes share the form-level InsertColumnsInternal,
    ''' while overheads and reports insert columns with their own breakdown logic. "B" is a no-op.
    ''' </summary>
    Private Sub AddColumns_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "B"
            Case "M", "N", "P2", "C2" : InsertColumnsInternal()
            Case "O"
                clOverhead.InsertColumnsWithBreakdown()
            Case "R"
                clReports.InsertColumnsWithBreakdown()
        End Select
    End Sub

    ''' <summary>
    ''' A return column with factors exists only in overheads.
    ''' </summary>
    Private Sub AddReturnColumn_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "O"
                clOverhead.InsertSingleColumnWithFactors()
        End Select
    End Sub

    ''' <summary>
    ''' Same split as AddColumns: four grid views share InsertSetOfFields and overheads use their
    ''' own. BoQ and reports do nothing.
    ''' </summary>
    Private Sub AddSetOfFields_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(False, False)
            Case "M", "N", "P2", "C2"
                InsertSetOfFields()
            Case "O"
                clOverhead.InsertSetOfFields()
        End Select
    End Sub

    Private Sub PasteColumn_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        PasteColumns()
    End Sub

    Private Sub DeleteSelectedColumns_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        DeleteSelectedColumns()
    End Sub

    ''' <summary>
    ''' Overheads get -1 as the field argument to DeleteSelectedFields; reports take no argument.
    ''' The four shared grid views use the form-level RemoveColumns.
    ''' </summary>
    Public Sub DeleteSelectedColumns()
        Select Case WhereAmI(False, False)
            Case "B"
            Case "M", "N", "P2", "C2" : RemoveColumns()
            Case "O"
                clOverhead.DeleteSelectedFields(-1)
            Case "R"
                clReports.DeleteSelectedFields()
        End Select
    End Sub

    ''' <summary>
    ''' These column handlers call form methods directly, without an AdaptRibbonBusy or view check
    ''' in the handler itself.
    ''' </summary>
    Private Sub CutSelectedColumns_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        CutColumns()
    End Sub

    Private Sub MoveSelectedColumnRight_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        MoveColumnRight()
    End Sub

    Private Sub MoveSelectedColumnLeft_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        MoveColumnLeft()
    End Sub

    ''' <summary>
    ''' Restores the default column set through DefaultColumns, with no view check here.
    ''' </summary>
    Private Sub DefaultLayout_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        DefaultColumns()
    End Sub

    Private Sub DefaultColumnTitles_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        DefaultColumnTitles()
    End Sub

    ''' <summary>
    ''' Save, reset and load of the column layout are each forwarded unchanged to the form method of
    ''' the same name.
    ''' </summary>
    Private Sub SaveColumnLayout_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        SaveColumnLayout()
    End Sub

    Private Sub ResetColumnLayout_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        ResetColumnLayout()
    End Sub

    Private Sub LoadColumnLayout_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        LoadColumnLayout()
    End Sub
End Class
End Namespace
