' Routes ribbon commands for an estimate window to its planner, minutes or nomenclature control,
' depending on the view code that WhereAmI returns, and ignores them in any other view. It also
' switches the user profile, saves the estimate with a fallback Save As prompt, and pushes ribbon
' state and drop-down lists to the parent main form. Apart from AdaptColorButtons, each method
' that updates the ribbon first saves MelneRia.MDIChildHandler.AdaptRibbonBusy, then sets it True,
' and restores the saved value in a Finally. Restoring the saved value rather than False keeps an
' outer caller's busy state when these calls nest. Dispose releases the BOQ and minutes controls
' before the base form.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Path
Imports Quick_Devis.NET.QDAPI
Imports MelneRia
Imports Microsoft.VisualBasic.FileIO
Imports SpreadsheetGear


Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider
#Region "Variables"
    ''' <summary>
    ''' Like most Gantt commands below, this acts only when WhereAmI returns P1, PRC, PR or PSK. In
    ''' any other view the command does nothing and gives no message.
    ''' </summary>
    Private Sub SetGanttASAP_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.SetGanttASAP_Executed(sender, e)
        End If
    End Sub
    Private Sub SetCalendar_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.SetCalendar_Executed(sender, e)
        End If
    End Sub
    Private Sub MSProject_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.MSProject_Executed(sender, e)
        End If
    End Sub
    Private Sub GanttImage_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.GanttImage_Executed(sender, e)
        End If
    End Sub
    Private Sub ExportMSProject_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.ExportMsProject_Executed(sender, e)
        End If
    End Sub
    Private Sub ImportMSProject_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.ImportMsProject_Executed(sender, e)
        End If
    End Sub
    Private Sub GanttSettings_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.GanttSettings_Executed(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Passes the ribbon event arguments straight through to the planner handler of the same name.
    ''' </summary>
    Private Sub GanttAdjustResources_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.GanttAdjustResources_Executed(sender, e)
        End If
    End Sub

    Private Sub GanttXML_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.GanttXML_Executed(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the handlers above, the planner delete call takes no sender or event arguments.
    ''' </summary>
    Private Sub DeleteInGantt_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.DeleteInGantt()
        End If
    End Sub
    ''' <summary>
    ''' Group insertion is narrower than the other Gantt commands: it runs only in view P1, not in
    ''' PRC, PR or PSK.
    ''' </summary>
    Private Sub InsertGroupInGantt_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" Then
            Me.clPlanner.InsertGroupInGantt()
        End If
    End Sub
    ''' <summary>
    ''' Task insertion is limited to view P1, the same as group insertion.
    ''' </summary>
    Private Sub InsertTaskInGantt_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" Then
            Me.clPlanner.InsertTaskInGantt()
        End If
    End Sub
    ''' <summary>
    ''' Select All is shared by two views. Planner views go to clPlanner and view M goes to
    ''' clMinutes; every other view ignores the command.
    ''' </summary>
    Private Sub SelectAll_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.SelectAll()
        ElseIf tmplView = "M" Then
            Me.clMinutes.SelectAll()
        End If
    End Sub
    ''' <summary>
    ''' Unlike Select All, inverse selection has no minutes branch and works only in the planner
    ''' views.
    ''' </summary>
    Private Sub InverseSelection_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Dim tmplView As String = WhereAmI()
        If tmplView = "P1" OrElse tmplView = "PRC" OrElse tmplView = "PR" OrElse tmplView = "PSK" Then
            Me.clPlanner.InverseSelection()
        End If
    End Sub
    Private Sub ChangeUserProfile_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Me.UserSettings.Save_settings(Me)
        Dim NewProfile As QDAPI.UserProfile = clEstimateHandler.SelectUserProfile(MatchingEstimate, True, False)
        ' A Nothing result from the profile dialog leaves the profile, global variables and
        ' settings unchanged.
        If NewProfile IsNot Nothing Then
            clUserProfile = NewProfile
            MatchingEstimate.UserProfile = clUserProfile

            MatchingEstimate.WriteGlobalVariable("SYS_ProfileID", QDAPI.Estimate.EGlobalVarType.eText, clUserProfile.ProfileID.ToString, QDAPI.Estimate.EGlobalVarAccess.eVariable)
            ' Only a profile whose ID equals "Admin" is marked ADMIN; every other ID, including
            ' other administrative-looking names, is written as USER.
            If clUserProfile.ProfileID = "Admin" Then
                MatchingEstimate.WriteGlobalVariable("SYS_ProfileType", QDAPI.Estimate.EGlobalVarType.eText, "ADMIN", QDAPI.Estimate.EGlobalVarAccess.eVariable)
            Else
                MatchingEstimate.WriteGlobalVariable("SYS_ProfileType", QDAPI.Estimate.EGlobalVarType.eText, "USER", QDAPI.Estimate.EGlobalVarAccess.eVariable)
            End If
            If MainForm IsNot Nothing Then
                MainForm.UserProfileLabel.Text = clUserProfile.FullName
            End If

            Me.UserSettings = New UserSettings(MatchingEstimate, NewProfile.ProfileID)
            MyUserSettings = Me.UserSettings.hu
            HideOrShowTabPages()
            MatchingEstimate.FillWorkBookWithGlobalVariables(MatchingEstimate.GetOverheadWorkbook())
            MatchingEstimate.ShowHideInUserColumns(MatchingEstimate.GetOverheadWorkbook())
            Reindex(True)
        End If
    End Sub



    Public Function SaveEstimate(filename As String) As Boolean Implements QDAPI.IMacrosFrmEstimate.SaveEstimate
        ' If the before-save user event returns True, the save is cancelled. The method returns
        ' False, SaveCounter is not reset and the after-save event does not fire.
        If FireUserEvent("On_Before_Save_Estimate") Then Return False

        SaveCounter = 0 ' => this variable is used to check if the estimate was saved 
        Dim myresult As Boolean = False
        If MatchingEstimate.SaveEstimate(filename) Then
            myresult = True
        End If

        ' On a failed save the user may choose another location. Answering Yes returns the SaveAs
        ' result at once and skips On_After_Save_Estimate. Answering No still fires that event and
        ' returns False.
        If Not myresult Then
            If MsgBox("IMPORTANT WARNING: YOUR FILE WAS NOT SAVED!" & vbNewLine & vbNewLine & "Due to some reasons mentioned in previous messages, QDV was not able to safely save your file. We highly recommend that you save it under another location." & vbNewLine & "Do you want to save to another location?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "SAVE NOT POSSIBLE") = MsgBoxResult.Yes Then
                Return SaveAs()
            End If
        End If

        ' Raise event so user macros can change the saved project automatically if necessary
        FireUserEvent("On_After_Save_Estimate")

        Return myresult
    End Function

    'Copy articles to nomenclature or minutes view as replacement for default operation
    Public Sub DetailCopyArticles(sender As Object, data As QDAPI.ArticleDatabase.ArticlesImage, Overwrite As Boolean, ByRef completed As Boolean)
        ' Reset first, so the caller sees False whenever the current view is neither M nor N,
        ' including after the warning is shown.
        completed = False
        Select Case WhereAmI()
            Case "M"
                ' The two empty arguments leave CopyArticles' optional parameters at their
                ' defaults; only Overwrite is passed through.
                completed = clMinutes.CopyArticles(data, , , Overwrite)
            Case "N"
                completed = clNomen.CopyArticles(data)
            Case Else
                ' The warning is shown for every view other than M and N, such as the planner
                ' views.
                MsgBox(My.Resources.Estimate_Msg_CopyArticlesOnlyInMinutesView, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        End Select
    End Sub

    ''' <summary>
    ''' Groups can be created only in view M. View N gets the same warning as any other view, unlike
    ''' DetailCopyArticles, which accepts N.
    ''' </summary>
    Public Sub DetailInsertGroups(sender As LorsaTroGroupManager.frmSetManager, Groupimage As QDAPI.ArticleDatabase.ArticlesImage, Overwrite As Boolean, ByRef completed As Boolean)
        completed = False
        Select Case WhereAmI()
            Case "M"
                completed = clMinutes.CreateGroups(Groupimage, Overwrite:=Overwrite)
            Case Else
                MsgBox(My.Resources.Estimate_Msg_CopyArticlesOnlyInMinutesView, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        End Select
    End Sub

    ''' <summary>
    ''' Update ribbon states for current sheet
    ''' </summary>
    ''' <param name="CurrentRange">Current cell range selection</param>
    Friend Sub AdaptRibbon(ByVal CurrentRange As SpreadsheetGear.IRange, ByVal CellToCheck As SpreadsheetGear.IRange, ByVal context As QDAPI.Common.Context, Optional DisableControls As List(Of String) = Nothing, Optional context2 As QDAPI.Common.Context = QDAPI.Common.Context.Undefined_or_mixed, Optional ByVal ProfileInfo As List(Of String) = Nothing, Optional Spreading As String = "")
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        ' When the caller gives no profile info, the current user profile's list is used for
        ' enabling controls.
        If ProfileInfo Is Nothing Then ProfileInfo = clUserProfile.ProfileInfo
        Try
            ' Set to False before the inner Try, so an exception while reading the estimate
            ' information leaves the file unlocked for parent rather than keeping a stale value.
            CurrentSettings.FileLockedForParent = False
            ' Encryption is flagged whenever the estimate has a non-empty password.
            CurrentSettings.Encrypted = If(MatchingEstimate.PassWord = "", False, True)

            Try
                ' The lock is set only when UserPath is non-empty and ChildEstimateIsProtected is
                ' false. For example, an estimate with no UserPath is never locked here, whatever
                ' the protection value. Any exception is swallowed.
                If MatchingEstimate.UserPath = "" OrElse MatchingEstimate.GetInformationValue("ChildEstimateIsProtected") Then CurrentSettings.FileLockedForParent = False Else CurrentSettings.FileLockedForParent = True
            Catch ex As Exception
            End Try

            ' An undefined or mixed context enables controls for ALL_SHEETS and passes no
            ' Spreading value. Otherwise the current view from GetView is used, Spreading is
            ' forwarded, and MyAPI_for_web is assigned to the main form before the call.
            If context = QDAPI.Common.Context.Undefined_or_mixed Then
                MyAPI.Mainform.EnableDisableControls(CurrentRange, CellToCheck, QDAPI.Common.QDVView.ALL_SHEETS, context, CurrentSettings, DisableControls, context2, MatchingEstimate.UserPath, MatchingEstimate.Transparency, MatchingEstimate.ProgressStatement, ProfileInfo)
            Else
                MyAPI.Mainform.MyAPI_for_web = MyAPI
                Dim view As QDAPI.Common.QDVView = GetView()
                MyAPI.Mainform.EnableDisableControls(CurrentRange, CellToCheck, view, context, CurrentSettings, DisableControls, context2, MatchingEstimate.UserPath, MatchingEstimate.Transparency, MatchingEstimate.ProgressStatement, ProfileInfo, Spreading)
            End If
        Finally
            ' Runs even if enabling controls throws, so the busy flag is never left set by this
            ' method.
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub

    Friend Sub EnablePasteBranch(enable As Boolean, Optional checked As Boolean = False)
    End Sub
    Friend Sub EnableRenumber(enable As Boolean, Optional checked As Boolean = False)
    End Sub
    ''' <summary>
    ''' The zoom value is forwarded only when a main form exists; otherwise only the busy flag is
    ''' touched and then restored.
    ''' </summary>
    Friend Sub SetSliderValue(ZoomFactor As Integer, Optional enabled As Boolean = True)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            If MainForm IsNot Nothing Then
                MainForm.SetZoomValue(ZoomFactor, enabled)
            End If
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub

    ''' <summary>
    ''' Both colour arrays are computed even when there is no main form. This method does not change
    ''' the ribbon busy flag, unlike the Fill methods.
    ''' </summary>
    Friend Sub AdaptColorButtons()
        Dim tmpArray() As System.Drawing.Color
        tmpArray = GetCustomColorBackground()
        If Not MainForm Is Nothing Then
            MainForm.FillBackColors(tmpArray)
        End If

        tmpArray = GetCustomColorForeground()
        If Not MainForm Is Nothing Then
            MainForm.FillForeColors(tmpArray)
        End If
    End Sub

    Public Sub FillNomenGroupBy(selection As String)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            ' Uses TryCast on MdiParent rather than the MainForm property. If the window has no
            ' MDI parent of type Elegant.Ui.MainForm, the list is silently not filled.
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillNomenGroupBy(MatchingEstimate.GroupbySortedList, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub

    Public Sub FillNomenSortBy(selection As String)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillNomenSortBy(MatchingEstimate.SortBySortedList, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub

    ''' <summary>
    ''' Fills the same ribbon list as FillNomenSortBy but from the estimate's report sort list, so
    ''' the two calls overwrite each other's items.
    ''' </summary>
    Public Sub FillNomenSortByForReport(selection As String)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillNomenSortBy(MatchingEstimate.SortBySortedListReport, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub


    Public Sub FillNomenColor(selection As Integer)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillNomenColor(MatchingEstimate.ColorSortedList, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the nomenclature lists, the curve list comes from the caller, not from
    ''' MatchingEstimate.
    ''' </summary>
    Public Sub FillSelectCurve(CurveList As SortedList(Of String, String), selection As String)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillSelectCurve(CurveList, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub
    Public Sub FillNomenFilter(selection As Integer)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillNomenFilter(MatchingEstimate.Filter1SortedList, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub
    Public Sub FillNomenMode(selection As Integer)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillNomenMode(MatchingEstimate.ModeList, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub
    ''' <summary>
    ''' Report types arrive from the caller as name-to-integer pairs, and the selection is one of
    ''' those integer values.
    ''' </summary>
    Public Sub FillReportTypes(ReportTypesList As SortedList(Of String, Integer), selection As Integer)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillReportTypes(ReportTypesList, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub

    ''' <summary>
    ''' The report parts are selected by position in the list (selectedindex), not by value.
    ''' </summary>
    Public Sub FillReportParts(ReportParts As List(Of String), selectedindex As Integer)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillReportParts(ReportParts, selectedindex)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub
    ''' <summary>
    ''' The hide-totals options always come from the estimate's HideTotalsList; the caller supplies
    ''' only the selection.
    ''' </summary>
    Public Sub FillHideTotals(selection As Integer)
        Dim tmpBusy As Boolean = MelneRia.MDIChildHandler.AdaptRibbonBusy
        MelneRia.MDIChildHandler.AdaptRibbonBusy = True
        Try
            Dim tmpMainForm As Elegant.Ui.MainForm = TryCast(MdiParent, Elegant.Ui.MainForm)
            If tmpMainForm IsNot Nothing Then tmpMainForm.FillHideTotals(MatchingEstimate.HideTotalsList, selection)
        Finally
            MelneRia.MDIChildHandler.AdaptRibbonBusy = tmpBusy
        End Try
    End Sub


    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' MyDisposing is set before any child control is released, so it is already True while the
        ' controls below are disposed.
        MyDisposing = True
        Try
            If Me.clBoq IsNot Nothing Then
                ' The BOQ control is released before the designer components, and the minutes
                ' control after them.
                Me.clBoq.dispose()
            End If

            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If Me.clMinutes IsNot Nothing Then
                Me.clMinutes.dispose()
            End If
        Finally

            ' Placed in Finally so the base form is disposed even if releasing a child control
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region
End Class
End Namespace
