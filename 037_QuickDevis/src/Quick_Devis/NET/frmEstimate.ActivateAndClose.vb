' Manages an estimate window while it is the active MDI child and when it closes. On activation it
' reconnects whichever component owns the ribbon: an embedded Minutes or BoQ workbook, a report
' header, the bottom panel, or the form itself. It then refreshes the main window's buttons and
' status labels and brings forward the workbook view of the current tab. On closing it lets
' embedded workbooks save or deactivate, asks whether to store changes, releases searches, reports
' and macros, closes the estimate and removes the form from EstimateHandler. ProtectBOQ and
' UnprotectBOQ share ProtectCounter so that nested pairs only change sheet protection at the
' outermost level.
#Region "IMPORTS"
Imports System.IO
Imports System.Runtime.InteropServices
Imports Elegant.Ui
Imports QDAPI.Estimate
Imports LorsaTro.Data
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports LorsaTro.Common
Imports SyveVik
Imports LorsaTroGroupManager

#End Region

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions
    Implements QDVUserAPI.IExecutionContextProvider
    Implements QDAPI.IMacrosFrmEstimate

    Public Sub Form_Activate(sender As Object, e As EventArgs) Handles Me.Activated

        ' Only MDI children take part; a form without an MDI parent skips all ribbon and status
        ' work.
        If Me.MdiParent Is Nothing Then Return

        stopWatch = System.Diagnostics.Stopwatch.StartNew

        ' The branches are exclusive and checked in this order: embedded Minutes, embedded BoQ,
        ' report header, bottom panel. Only when none applies does the form subscribe its own
        ' commands and refresh the undo buttons.
        If clMinutes IsNot Nothing AndAlso clMinutes.IsEmbeddedWorkbook Then
            clMinutes.clEmbed.ConnectToGUI()
        ElseIf clBoq IsNot Nothing AndAlso clBoq.IsEmbeddedWorkbook Then
            clBoq.clEmbed.ConnectToGUI()
        ElseIf clReports IsNot Nothing AndAlso clReports.IsHeader Then
            clReports.ConnectToGUI()
        Else
            If clBottom IsNot Nothing Then
                clBottom.ConnectToGUI()
            Else

                SubscribeCommandsEvents()
                clUndo.RefreshRibbon()
            End If
        End If
        WhereAmI(False, False)
        ' WhereAmI returns a short code for the current tab. The overhead GUI connector is
        ' connected only on tab "O" and only if it is not already connected, so repeated
        ' activations do not connect it twice.
        If Me.clOverhead IsNot Nothing AndAlso clOverhead.clGuiConnector IsNot Nothing AndAlso WhereAmI(False, False) = "O" AndAlso Not clOverhead.clGuiConnector.Connected Then clOverhead.clGuiConnector.ConnectAll(False)
        MDIChildHandler.AdaptWindowsSelection()

        AdaptColorButtons()
        AdaptFavoritesButtons(False)
        AdaptButtonUserMacro()
        AdaptManagerButtons()
        If MainForm IsNot Nothing Then
            ' Macro buttons 1 to 10 are fed from ButtonStatusForMacro entries 0 to 9. Each entry's
            ' Changed flag is cleared once its button has been adapted.
            For bt As Integer = 0 To 9
                MainForm.adaptButtonMacro(bt + 1, MatchingEstimate.ButtonStatusForMacro(bt))
                MatchingEstimate.ButtonStatusForMacro(bt).Changed = False
            Next
            ' A profile with an empty full name is shown with the admin profile label.
            If clUserProfile.FullName <> "" Then
                MainForm.UserProfileLabel.Text = clUserProfile.FullName
            Else
                MainForm.UserProfileLabel.Text = My.Resources.Resources.Profile_Admin
            End If
            ' The selection statistics labels are blanked so that values left by another window
            ' are not shown.
            MainForm.lblAverage.Text = ""
            MainForm.lblCount.Text = ""
            MainForm.lblSum.Text = ""

            ' GetGlobalVariables(-1) is keyed by variable name. Each system variable is applied
            ' only if present; an estimate lacking it leaves the free-text label or the version
            ' button untouched.
            Dim direct As Dictionary(Of String, GlobalVarInfo) = MatchingEstimate.GetGlobalVariables(-1)
            If direct.ContainsKey("SYS_Status_Bar_Custom_Label") Then
                MainForm.lblFreeText.Text = CStr(direct("SYS_Status_Bar_Custom_Label").Value)
            End If
            If direct.ContainsKey("SYS_CurrentProgressNumber") Then
                MainForm.UpdateBtnVersion(MatchingEstimate.GetVersionID(), CType(direct("SYS_CurrentProgressNumber").Value, Integer), MatchingEstimate.VersionFrozen)
            End If
        End If
        Try
            AdaptControlsToSelectedTab()
            ' While the bottom panel holds the ribbon, the tab-specific refresh below is skipped.
            If Me.clBottom IsNot Nothing Then Return
            ' Each tab code refreshes its range selection and brings its workbook view forward.
            ' BoQ and Minutes skip this when embedded, because the embedded view was connected
            ' above.
            Select Case WhereAmI(False, False)
                Case "A", "B" 'items quantity
                    If Not Me.clBoq.IsEmbeddedWorkbook Then
                        Me.clBoq.RangeSelectionChanged()
                        wbViewBoQ.SelectAndBringToFront()
                    End If
                Case "C1" 'wbs
                    Me.clWBS.AdaptRibbon()
                Case "C2" ' wbs and Minutes
                    clWBSMinutes.RangeSelectionChanged()
                    wbViewWBSMinutes.SelectAndBringToFront()
                Case "M" 'Minutes
                    If Not Me.clMinutes.IsEmbeddedWorkbook Then
                        Me.clMinutes.RangeSelectionChanged()
                        wbViewMinutes.SelectAndBringToFront()
                    End If
                Case "N" 'Nomenclatures
                    Me.clNomen.RangeSelectionChanged()
                    Me.clNomen.HandleNomenClaturesViewItems()
                    wbViewNomen.SelectAndBringToFront()
                ' The four planning codes share the same ribbon adaptation.
                Case "P1", "PRC", "PR", "PSK" 'Planning
                    Me.clPlanner.AdaptRibbon()
                Case "P2" 'Planning
                    clGantt.RangeSelectionChanged()
                    wbViewGantt.SelectAndBringToFront()
                Case "O" 'COSTS
                    Me.clOverhead.RangeSelectionChanged()
                    wbViewOverhead.SelectAndBringToFront()
                ' Only nomenclature reports have view items to handle; other report types do
                ' nothing here.
                Case "R"
                    If TypeOf Me.clReports Is clReportsNomen Then
                        CType(Me.clReports, clReportsNomen).HandleNomenClaturesViewItems()
                    End If
            End Select

            If MainForm IsNot Nothing Then MainForm.UpdateTglUnlockForParent(MatchingEstimate.Transparency)
        Catch ex As Exception
            ' Errors are reported through MyError instead of escaping the Activated event.
            MyError(ex, True)
        End Try
    End Sub

#Region "Protect/UnprotectBOQ"
    ''' <summary>
    ''' Decrements ProtectCounter, clamped at zero, and reprotects only when it reaches zero.
    ''' Example: two UnprotectBOQ calls move the counter 0→1→2; the first ProtectBOQ brings it to 1
    ''' and does nothing, the second brings it to 0 and protects. BoQ sheets 0 and 1 are always
    ''' protected; the other views only when a workbook is loaded.
    ''' </summary>
    Friend Sub ProtectBOQ()

        ProtectCounter -= 1
        If ProtectCounter < 0 Then ProtectCounter = 0
        If ProtectCounter = 0 Then
            wbViewBoQ.ActiveWorkbook.Worksheets(0).Protect("")
            wbViewBoQ.ActiveWorkbook.Worksheets(1).Protect("")
            If wbViewMinutes.ActiveWorkbook IsNot Nothing Then wbViewMinutes.ActiveWorkbook.Worksheets(0).Protect("")
            If wbViewNomen.ActiveWorkbook IsNot Nothing Then wbViewNomen.ActiveWorkbook.Worksheets(0).Protect("")
            If wbViewGantt.ActiveWorkbook IsNot Nothing Then wbViewGantt.ActiveWorkbook.Worksheets(0).Protect("")
            If wbViewWBSMinutes.ActiveWorkbook IsNot Nothing Then wbViewWBSMinutes.ActiveWorkbook.Worksheets(0).Protect("")
        End If
    End Sub

    ''' <summary>
    ''' Unprotects only when entering from counter 0, then increments, so inner calls of a nested
    ''' pair leave protection unchanged.
    ''' </summary>
    Friend Sub UnprotectBOQ()
        If ProtectCounter = 0 Then
            wbViewBoQ.ActiveWorkbook.Worksheets(0).Unprotect("")
            wbViewBoQ.ActiveWorkbook.Worksheets(1).Unprotect("")
            If wbViewMinutes.ActiveWorkbook IsNot Nothing Then wbViewMinutes.ActiveWorkbook.Worksheets(0).Unprotect("")
            If wbViewNomen.ActiveWorkbook IsNot Nothing Then wbViewNomen.ActiveWorkbook.Worksheets(0).Unprotect("")
            If wbViewGantt.ActiveWorkbook IsNot Nothing Then wbViewGantt.ActiveWorkbook.Worksheets(0).Unprotect("")
            If wbViewWBSMinutes.ActiveWorkbook IsNot Nothing Then wbViewWBSMinutes.ActiveWorkbook.Worksheets(0).Unprotect("")
        End If
        ProtectCounter += 1
    End Sub
#End Region

#Region "Clear Buffers"
    ''' <summary>
    ''' Collects undo levels from UndoRedoBuffer.boq index values starting with "x" and deletes
    ''' their BoQ buffers.
    ''' </summary>
    Friend Sub ClearUnusedBuffers()
        Dim l As Integer
        Dim dtReader As SQLite.SQLiteDataReader
        Dim strHex As String
        Dim blnIsXlevel(100) As Boolean
        Dim blnMustBeDeleted(99) As Boolean

        l = 0
        For l = 0 To 99
            blnIsXlevel(l) = False
        Next l
        ' Characters 2 and 3 of each index give the level. Example: "x05…" gives Mid = "05", CInt
        ' = 5. Non-numeric characters there make CInt throw.
        dtReader = MatchingEstimate.GetReader("select distinct `boqhexindex` from UndoRedoBuffer.boq where `boqhexindex` like 'x%'")
        strHex = ""
        For l = 0 To 99
            blnMustBeDeleted(l) = False
        Next l
        ' With no matching rows the reader is closed and nothing is deleted.
        If Not dtReader.HasRows Then
            dtReader.Close()
            Return
        End If
        While dtReader.Read
            strHex = dtReader.GetString(dtReader.GetOrdinal("boqhexindex"))
            If Not blnIsXlevel(CInt(Mid(strHex, 2, 2))) Then
                blnMustBeDeleted(CInt(Mid(strHex, 2, 2))) = True
            End If
        End While
        dtReader.Close()

        ' Deletion starts at level 2, so levels 0 and 1 are never removed here.
        For l = 2 To 99
            If blnMustBeDeleted(l) Then
                MatchingEstimate.DeleteFromBoqBuffer(l, True)
            End If
        Next l
    End Sub

#End Region

    ''' <summary>
    ''' Returns True when an embedded BoQ or Minutes workbook was active and has been handled. The
    ''' caller then cancels the form close, so the user stays in the estimate. Returns False when
    ''' nothing was embedded.
    ''' </summary>
    Private Function DeactivateEmbedding() As Boolean

        ' A pending cell edit is ended first so that its value counts in HasChanges.
        If wbViewEmbedded IsNot Nothing AndAlso wbViewEmbedded.IsEditing Then
            wbViewEmbedded.EndEdit()
        End If

        ' AndAlso binds tighter than OrElse, so this reads as "embedded BoQ with changes" or
        ' "embedded Minutes with changes".
        If clBoq IsNot Nothing AndAlso clBoq.IsEmbeddedWorkbook AndAlso
           clBoq.clEmbed.HasChanges() OrElse
           clMinutes IsNot Nothing AndAlso clMinutes.IsEmbeddedWorkbook AndAlso
           clMinutes.clEmbed.HasChanges() Then
            ' The default is No. Yes saves and closes the embedded workbook, No deactivates it
            ' without saving, and Cancel leaves it open. All three return True.
            Select Case MsgBox(String.Format(My.Resources.Resources.StoreChangesOfWorkbook, MatchingEstimate.FullPathOnDisk), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.No)
                Case MsgBoxResult.Yes
                    ' BoQ is tested first; otherwise the Minutes embedding is the one handled.
                    If clBoq.IsEmbeddedWorkbook Then
                        clBoq.clEmbed.SaveWorkbook()
                        clBoq.EmbeddedWorkbookSavedAndClosed(Nothing)
                    Else
                        clMinutes.clEmbed.SaveWorkbook()
                        clMinutes.EmbeddedWorkbookSavedAndClosed(Nothing)
                    End If
                Case MsgBoxResult.No
                    If clBoq.IsEmbeddedWorkbook Then
                        clBoq.EmbeddedDeactivate()
                    Else
                        clMinutes.EmbeddedDeactivate()
                    End If
                Case MsgBoxResult.Cancel
            End Select
            Return True
        ElseIf clBoq IsNot Nothing AndAlso clBoq.IsEmbeddedWorkbook OrElse
               clMinutes IsNot Nothing AndAlso clMinutes.IsEmbeddedWorkbook Then
            If clBoq.IsEmbeddedWorkbook Then
                clBoq.EmbeddedDeactivate()
            Else
                clMinutes.EmbeddedDeactivate()
            End If
            Return True
        End If
        Return False
    End Function

    Public Sub ESTIMATEForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' When the MDI parent itself is closing, this handler returns at once and none of the
            ' save or cleanup steps below run.
            If e IsNot Nothing AndAlso e.CloseReason = CloseReason.MdiFormClosing Then Return
            ' A close that only ends an embedding is cancelled; a later close then goes through
            ' the full path.
            If DeactivateEmbedding() Then
                If e IsNot Nothing Then
                    e.Cancel = True
                End If
                Return
            End If


            UserSettings.Save_settings(Me)

            If WhereAmI(False, False) = "R" Then
                Me.clReports.SaveProfileOrMultiProfile("")
            End If
            ' Reports are disposed before On_Close_Estimate fires, so they are already released
            ' even if that event cancels the close.
            If Me.clReports IsNot Nothing Then
                ' The report drops its command events before it is disposed, as when it is replaced:
                ' a window never deactivated (opened through the interface or a macro) still holds them.
                Me.clReports.UnSubscribeCommandEvents()
                Me.clReports.dispose()
            End If

            ' A True result from the user event cancels closing.
            If FireUserEvent("On_Close_Estimate") Then
                If e IsNot Nothing Then e.Cancel = True
                Return
            End If

            ' The prompt appears only when changes are pending and ProgressStatement is 0;
            ' otherwise the form is just marked as disposing.
            If MatchingEstimate.MustBeSaved And MatchingEstimate.ProgressStatement = 0 Then
                Dim myTempPath As String = System.IO.Path.GetTempPath().ToLower
                Dim reply As MsgBoxResult

                ' An estimate under the system temp folder (a lower-case substring match) gets the
                ' samples prompt with default No and is saved through SaveAs. Other estimates
                ' default to Yes and are saved in place.
                If MatchingEstimate.FullPathOnDisk.ToLower.Contains(myTempPath) Then
                    reply = MsgBox(String.Format(My.Resources.Resources.Estimate_Msg_RecordChangesSamples, MatchingEstimate.FullPathOnDisk), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.No)
                Else
                    reply = MsgBox(String.Format(My.Resources.Resources.Estimate_Msg_RecordChanges, MatchingEstimate.FullPathOnDisk), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes)
                End If

                Select Case reply
                    Case MsgBoxResult.Yes
                        StoreBlobs(True)
                        ' On the Minutes tab, a False from CloseView cancels the close before
                        ' anything is saved.
                        If WhereAmI(False, False) = "M" AndAlso clMinutes IsNot Nothing Then
                            If Not clMinutes.CloseView() Then
                                If e IsNot Nothing Then e.Cancel = True
                                Return
                            End If
                        End If

                        Me.MyDisposing = True
                        If MatchingEstimate.FullPathOnDisk.ToLower.Contains(myTempPath) Then
                            SaveAs()
                        Else
                            SaveEstimate("")
                        End If
                        ' Project data is written only on the Yes path, after the save.
                        EstimateCalc.WriteProjectData(AlroNia.EstimateCalculation.CodePoint.CurrentCode_99, False, Nothing)
                    Case MsgBoxResult.No
                        If WhereAmI(False, False) = "M" AndAlso clMinutes IsNot Nothing Then
                            If Not clMinutes.CloseView() Then
                                If e IsNot Nothing Then e.Cancel = True
                                Return
                            End If
                        End If

                        'even if the user has said that he will not save changes to the estimate
                        'we write our blobs since the next time loaded we want to see the factors in the columns
                        If StoreBlobs(True) Then
                            MatchingEstimate.StoreBlobs(True, True, True)
                        Else
                            ' When the form's blobs could not be stored, the estimate is flagged
                            ' for reindexing instead.
                            MatchingEstimate.MustReindex = True
                        End If
                        MatchingEstimate.SaveAndClose = False
                        Me.MyDisposing = True
                    Case MsgBoxResult.Cancel
                        If e IsNot Nothing Then
                            e.Cancel = True
                        End If
                        Return
                End Select
            Else
                Me.MyDisposing = True
            End If

            ' Each auxiliary window is disposed and its field set to Nothing, so a later close
            ' does not dispose it again.
            If MinutesSearch IsNot Nothing Then
                MinutesSearch.Dispose()
                MinutesSearch = Nothing
            End If
            If GeneralSearch IsNot Nothing Then
                GeneralSearch.Dispose()
                GeneralSearch = Nothing
            End If
            If Glossary IsNot Nothing Then
                Glossary.Dispose()
                Glossary = Nothing
            End If

            CloseMultiReportsWindow()
            CloseAllVersionsWindow()

            If MainForm IsNot Nothing Then
                Dim macroWorker As Ixdaza.EditorConnector.IEditorConnector = TryCast(MainForm.MacroEditorConnector, Ixdaza.EditorConnector.IEditorConnector)
                If macroWorker IsNot Nothing AndAlso macroWorker.IsEditorOpened Then
                    ' Macros owned by this estimate are closed only when the macro editor is open.
                    macroWorker.CloseAllMacrosInMacroOwner(Me.MacroOwner)
                End If
            End If


            CloseAutoFillDatabase()

            ' F7/F8 handling and the managers' active-estimate references are cleared before
            ' CloseEstimate, so nothing still points at the estimate being closed.
            clArticleManagement.AllowF7 = False
            clArticleManagement.AllowF8 = False
            clSetManagement.AllowF7F8 = False
            clSetManagement.ActiveEstimate = Nothing
            clArticleManagement.ActiveEstimate = Nothing
            EstimateHandler.ActiveEstimate = Nothing

            MatchingEstimate.CloseEstimate()

            wbViewMinutes.ActiveWorkbookSet.Workbooks.Close()
            wbViewNomen.ActiveWorkbookSet.Workbooks.Close()
            wbViewBoQ.ActiveWorkbookSet.Workbooks.Close()

            ' The main window buttons are adapted after the estimate and its workbook sets are
            ' closed, so they reflect its removal.
            AdaptButtonUserMacro()
            AdaptFavoritesButtons(True)
            AdaptManagerButtons()
            EstimateHandler.RemoveEstimate(Me)
        Catch ex As Exception
            ' An exception here is reported but does not set e.Cancel, so the form still closes.
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' A visible form closes through the normal Close path. A hidden one has the closing handler
    ''' called directly with Nothing, so no cancel flag can be set and Dispose always follows, even
    ''' when a step inside the handler returned early.
    ''' </summary>
    Public Sub CloseAndRelease() Implements QDAPI.IMacrosFrmEstimate.CloseAndRelease
        If Me.Visible Then
            Me.Close()
        Else
            ESTIMATEForm_FormClosing(Me, Nothing)
            MyBase.Dispose()
        End If
    End Sub

#Region "IMacrosFrmEstimate"
    Public Property DataSourceCallingReportFileName As String Implements QDAPI.IMacrosFrmEstimate.DataSourceCallingReportFileName

    Public Property DataSourceFileName As String Implements QDAPI.IMacrosFrmEstimate.DataSourceFileName

    Public Property DataSourceCaller As Ixdaza.UserApi.DataSourceOrigin Implements QDAPI.IMacrosFrmEstimate.DataSourceCaller

#End Region
End Class
End Namespace
