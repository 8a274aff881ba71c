Imports System.Drawing.Imaging
Imports System.IO
Imports System.Linq
Imports Dispatcher
Imports Elegant.Ui
Imports Microsoft.Office.Interop
Imports QDVCommonLib
Imports LorsaTro
Imports MelneRia
Imports LorsaTroRoutines
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Shapes
Imports DCCommonLib = Dispatcher.DCCommonLib
Imports mdlGestionResources = LorsaTroGroupManager.mdlGestionResources
Imports mdlGestionArticles = SyveVik.mdlGestionArticles
Imports mdlCommonQDV = Dispatcher.mdlCommonQDV
Imports QDVCommonApi

Namespace Quick_Devis.NET
Partial Public MustInherit Class clReports
   Inherits clReportsBase
   Implements ISpecialCommands

   Private Sub WriteReportNameToGlobalVariables()

      If MultiReport.Reports.Count > 1 Then
         'Has to handle expanded reports
         estimate.WriteGlobalVariable("SYS_REPORT_PATH", Nothing, If(MultiReport.MultiReportSettings.CommonSettings.OriginalFileName <> "", Path.GetDirectoryName(MultiReport.MultiReportSettings.CommonSettings.OriginalFileName), ""))
         estimate.WriteGlobalVariable("SYS_REPORT_NAME", Nothing, If(MultiReport.MultiReportSettings.CommonSettings.OriginalFileName <> "", Path.GetFileName(MultiReport.MultiReportSettings.CommonSettings.OriginalFileName), ""))
      Else
         'Has to handle simple reports         
         estimate.WriteGlobalVariable("SYS_REPORT_PATH", Nothing, If(ReportSettings.OriginalFileName <> "", Path.GetDirectoryName(ReportSettings.OriginalFileName), ""))
         estimate.WriteGlobalVariable("SYS_REPORT_NAME", Nothing, If(ReportSettings.OriginalFileName <> "", Path.GetFileName(ReportSettings.OriginalFileName), ""))
      End If

   End Sub

   Friend Overrides Function ReFill(Optional ProfileFile As String = "", Optional KeepCurrentReportType As Boolean = True, Optional Complete As Boolean = False) As Boolean

      ShowPager(My.Resources.CurrentlyPagingPleaseWait, True)

      'If ProfileFile is empty 
      Dim KeepReportProfile As String = ProfileFile

      ' An empty profile falls back to the last used profile in the user path, only if that file
      ' exists; KeepReportProfile still holds the value passed in.
      If ProfileFile = "" Then
         Dim FullPath As String = MyAPI.GetUserPath() & LastUsedReportProfile
         If File.Exists(FullPath) Then
            ProfileFile = FullPath
         End If
      End If

      EngineVars.State = EFillState.Idle

      If wbView.ActiveWorkbookSet.Workbooks.Count > 2 Then

         ' Closes from the last index down to 2 so the remaining indices stay valid while closing,
         ' and the first two workbooks are kept; with 5 workbooks, indices 4, 3 and 2 are closed.
         For i = wbView.ActiveWorkbookSet.Workbooks.Count - 1 To 2 Step -1
            wbView.ActiveWorkbookSet.Workbooks(i).Close()
         Next
      End If

      If File.Exists(ProfileFile) Then
         Try
            Dim Workbook = wbView.ActiveWorkbookSet.Workbooks.Open(ProfileFile)
            Workbook.FullName = "ReportProfile"

            If Workbook.Names("SYS_Lang_UI") Is Nothing Then Workbook.Names.Add("SYS_Lang_UI", "=EN")
            If Workbook.Names("SYS_LANG_REPORT") Is Nothing Then Workbook.Names.Add("SYS_LANG_REPORT", "=EN")

            clPageBreak = New clPageBreak(wbView.ActiveWorkbookSet)
            Zoom(clPageBreak.HeaderSheet.WindowInfo.Zoom)


         If KeepCurrentReportType Then
            ReportSettings.LoadSettings(clPageBreak.SettingsSheet, WantedReportType,, KeepReportProfile)
         Else
               ' NotDefined lets the profile settings decide the report type, which then becomes
               ' the wanted type.
               ReportSettings.LoadSettings(clPageBreak.SettingsSheet, clReportSettings.ReportTypes.NotDefined,, KeepReportProfile)
               WantedReportType = ReportSettings.ReportType
               If Complete Then
                  If frmEstimate IsNot Nothing Then
                     If frmEstimate.EditEnabled Then
                        StartEditEndEdit(False)
                     End If
                  End If
                  ReportEditable = False
               End If

            End If
            ' Written before FillWorkBookWithGlobalVariables so the profile workbook receives the
            ' current report path and name.
            Call WriteReportNameToGlobalVariables()

            estimate.FillWorkBookWithGlobalVariables(Workbook)
            ' Overwrites the EN default added above with the report language as a quoted string.
            Workbook.Names.Add("SYS_LANG_REPORT", "=""" + ReportSettings.ReportLanguage + """")
         Catch ex As Exception
            MsgBox(String.Format(My.Resources.InvalidReportProfile, ProfileFile), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            ReportSettings.ReportType = WantedReportType
            ReportSettings.InitSettings()
            CreateDefaultTemplate()
         End Try
      Else
            ReportSettings.ReportType = WantedReportType
            ReportSettings.InitSettings()
            CreateDefaultTemplate()
      End If

      ' The recalculation and state change come before the timer is enabled, so the timer only
      ' starts once the state is Initialized.
      wbView.ActiveWorkbookSet.CalculateFullRebuild()
      AdaptRibbon()
      Initialized = True
      EngineVars.State = EFillState.Initialized
      EngineTimer.Enabled = True

      ' Returns True even when the default template was used.
      Return True
   End Function

   Friend Sub RepaintHeaders()
        'needs to call paint header
        ', need backup current selection
        Dim currentSel = wbView.RangeSelection
      clPageBreak.RepaintHeaders()
      ' Restores the selection that repainting the headers can move.
      wbView.RangeSelection = currentSel
   End Sub
   ''' <summary>
   ''' What that method has to do is write the current pagebreak. It corresponds to the second ..
   ''' phase of the state machine. We cimply use the sOption that we would be doing after 2 cycles ( a bit complicated for instance ...
   ''' </summary>
   ''' <remarks></remarks>
   Friend Sub RepaginateAll()
      Try
         Unprotect()
         WriteHiddenSheet()
         ' Field tables are only rebuilt when a current row in the expanded sheet is set.
         If FillVarsBase.CurrentRowInexpanded <> -1 Then
            InitFieldTables()
         End If
         Repaginate(True)
      Finally
         ' Reprotects in Finally so the sheet is protected again even when a step throws.
         Protect()
      End Try
   End Sub

   Protected Overridable Sub InitFieldTables()

   End Sub

   Friend Sub Repaginate(Optional AlsoMainHeader As Boolean = False, Optional RowInExpanded As Integer = 0)
      stopWatch = Stopwatch.StartNew()
      Try
         Unprotect()
         'first, drop the items that have been modified. This is a good thing actually because we'll have ...
         'to redo the pictures afterwards ... we are just interesting in the page settings (still make sure, ...
         'that we perform the headers at that time)
         Dim MaxRow As Integer = ExpandedWorksheet.UsedRange.RowCount
         ' When the bottom page is kept, cleanup stops just above it; with StartBottomPage 120,
         ' MaxRow is 119 and the bottom page pictures stay.
         If EngineVars.BottomMustBeReplaced = False AndAlso clPageBreak.Rows.StartBottomPage > 0 Then
            MaxRow = clPageBreak.Rows.StartBottomPage - 1
         End If

         Dim MaxFreeRow As Integer = clPageBreak.Rows.StartFreeArea
         Dim MaxFreeRowAtEnd As Integer = clPageBreak.Rows.EndFreeArea

         If AlsoMainHeader = True Then
            clPageBreak.RemovePictures(0, MaxRow, MaxFreeRow, MaxFreeRowAtEnd)
            'remove hyperlinks only, we wish to keep the formatting
            ' We have to update the hyperlinks too for subsequent repaginations.

            'backup selection first
            Dim originalSel = wbView.RangeSelection
            ' Selection is backed up because replacing the main header can move it.
            Dim NextIndex As Integer = clPageBreak.Rows.EndFirstHeader + clPageBreak.ReplaceMainheader(MaxCol)
            'restore selection
            Dim newSel = wbView.RangeSelection
            wbView.RangeSelection = originalSel

            'do autopagebreaks only there ( the pagebreaks at the bottom come from the first .... 
            'we have to ensure that the bottom header takes only one row.
            ApplyAutomaticPageBreaks(ExpandedWorksheet, True, True)
            'here we need something more tricky
            EngineVars.CurrentRepaginateRow = clPageBreak.PagerNext(NextIndex, clPageBreak.ETypeOfRows.MainHeader, ReportSettings)

            'we have to hide the past the empties ...
            EngineVars.StartRepaginateRow = 0
            EngineVars.MinimumRow = 0
         Else
            Dim NextIndex As Integer = clPageBreak.Rows.EndFirstHeader + 1
            'here we need something completely different that better    
            EngineVars.StartRepaginateRow = clPageBreak.PagerInitRepaginate(RowInExpanded, ReportSettings)
            EngineVars.CurrentRepaginateRow = EngineVars.StartRepaginateRow

            EngineVars.MinimumRow = RowInExpanded
            If EngineVars.StartRepaginateRow > NextIndex Then
               NextIndex = EngineVars.StartRepaginateRow - 1
               'Need to update new min row in case we repaginate from below
               For NextIndex = NextIndex To ExpandedWorksheet.UsedRange.RowCount - 1
                  Dim code As String = ExpandedWorksheet.Cells(NextIndex, 11).Text
                  If code = "<OPTION_HEADER>" OrElse
                     code = "<NORMAL_HEADER>" OrElse
                     code = "<SIMPLE_PAGE_BREAK>" OrElse
                     code = "<END_OPTION_HEADER>" OrElse
                     code = "<END_NORMAL_HEADER>" OrElse
                     code = "<OPTION_HEADER_NOBREAK>" Then
                     ' If no marker is found, the loop leaves NextIndex at the used row count, so
                     ' no rows are cleared.
                     NextIndex += 1
                     Exit For
                  End If
               Next NextIndex
            End If

            'keep it safe when repaginating everything ...
            clPageBreak.RemovePictures(NextIndex, MaxRow, MaxFreeRow, MaxFreeRowAtEnd)

         End If

         ' Remembers a running fill so it can be resumed after repaginating; an older filling
         ' state is kept, anything else becomes Ready.
         If (EngineVars.State = EFillState.FillingNormal Or EngineVars.State = EFillState.FillingOptions) Then
            EngineVars.OldFillState = EngineVars.State
         Else
            If (EngineVars.OldFillState <> EFillState.FillingNormal And EngineVars.OldFillState <> EFillState.FillingOptions) Then EngineVars.OldFillState = EFillState.Ready
         End If
         ' Set last so the repagination starts only once the rows and fill state above are ready.
         EngineVars.State = EFillState.Repaginating


      Finally
         Protect()
      End Try

   End Sub

   ''' <summary>
   ''' Is there any options that can be filled in the report?
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks>Only called from UI in order to adapt the UI to the current chapter. first returns for normal headers, second for options</remarks>
   Protected Overridable Function OptionsAvailable() As Boolean
      ' Base reports offer no options; derived reports override this.
      Return False
   End Function
   Friend Property ParentMultiReport As clMultiReports
      Get
         Return _ParentMultiReport
      End Get
      Set(value As clMultiReports)
         _ParentMultiReport = value
      End Set
   End Property

   Public Property ProcessingBusy As Boolean
      Get
         Return _ProcessingBusy
      End Get
      Private Set(value As Boolean)
         _ProcessingBusy = value
      End Set
   End Property

End Class
End Namespace
