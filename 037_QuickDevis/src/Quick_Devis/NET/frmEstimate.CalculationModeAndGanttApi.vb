' Exposes estimate operations to macro and API callers, reporting failures as a returned message
' string that is empty on success. Changing the calculation mode writes a mode code into the
' overhead summary sheet and then has clOverhead recompute. Gantt controls are handed out only
' after the planner is initialized. Documents are first produced by clGemBox and then, when a
' macro or Word rendering is needed, reopened through Word interop to update tables of contents,
' run the macro and export. A timer shows one deferred warning at a time, and disposal detaches
' the event handlers.
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
Implements IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider
    ''' <summary>
    ''' Returns an empty string both when the mode changes and when it is already set; an invalid
    ''' WhatToDoWithFactors is rejected before the sheet is touched, so cell O3 stays unchanged.
    ''' </summary>
    Public Function ChangeCalculationMode(CalculationMode As Integer, WhatToDoWithFactors As Integer) As String Implements QDAPI.IMacrosFrmEstimate.ChangeCalculationMode
        ' Runs before the sheet lookup and validation, so it takes effect even when the method
        ' then returns an error.
        clOverhead.Initialize(False)
        Dim OverheadSummary As SpreadsheetGear.IWorksheet = Nothing
        Dim OverheadWorkbook As SpreadsheetGear.IWorkbook = MatchingEstimate.GetOverheadWorkbook
        ' The summary sheet is found by the SUMMARY marker in cell IV2; the loop does not stop at
        ' a match, so if several sheets carry it the last one is used.
        For Each ws As SpreadsheetGear.IWorksheet In OverheadWorkbook.Worksheets
            Dim Title As String = ws.Cells("IV2").Text
            If Title = "SUMMARY" Then
                OverheadSummary = ws
            End If
        Next ws
        If IsNothing(OverheadSummary) Then Return "Cannot Get Summary Sheet In overhead workbook!"

        ' Maps the API values 0, 1 and 2 (keep, reset, propagate) to the 1, 2 and 3 that
        ' clOverhead.FactorPropagation receives; for example WhatToDoWithFactors = 2 stores 3.
        Dim FactorPropagation As Integer = 0
        Select Case WhatToDoWithFactors
            Case 0 ' keep factor
                FactorPropagation = 1
            Case 1 'reset factors to 1
                FactorPropagation = 2
            Case 2 'propagate factors
                FactorPropagation = 3
            Case Else
                Return "Wrong parameter passed. Valid values are 0, 1, 2"
        End Select

        ' Each mode is stored in O3 as CalculationMode + 1; for example Analytic (1) writes 2.
        ' When O3 already holds that value, the sheet is only re-protected and the method returns
        ' without recalculating. Otherwise the sheet is unprotected just long enough to write the
        ' cell.
        Select Case CalculationMode
            Case 0 'Simple
                If OverheadSummary.Range("O3").Value = 1 Then
                    OverheadSummary.Protect("")
                    Return ""
                Else
                    OverheadSummary.Unprotect("")
                    OverheadSummary.Range("O3").Value = 1
                    OverheadSummary.Protect("")

                End If
            Case 1 'Analytic
                If OverheadSummary.Range("O3").Value = 2 Then
                    OverheadSummary.Protect("")
                    Return ""
                Else
                    OverheadSummary.Unprotect("")
                    OverheadSummary.Range("O3").Value = 2
                    OverheadSummary.Protect("")
                End If
            Case 2 'Retro
                If OverheadSummary.Range("O3").Value = 3 Then
                    OverheadSummary.Protect("")
                    Return ""
                Else
                    OverheadSummary.Unprotect("")
                    OverheadSummary.Range("O3").Value = 3
                    OverheadSummary.Protect("")
                End If
            Case 3 'Retro Average
                If OverheadSummary.Range("O3").Value = 4 Then
                    OverheadSummary.Protect("")
                    Return ""
                Else
                    OverheadSummary.Unprotect("")
                    OverheadSummary.Range("O3").Value = 4
                    OverheadSummary.Protect("")
                End If
            ' An unknown mode leaves O3 as it was and re-protects the sheet before returning the
            ' error.
            Case Else
                OverheadSummary.Protect("")
                Return "Wrong parameter passed. Valid values are 0, 1, 2, 3"
        End Select

        ' These clOverhead properties are assigned before ChangeCalcMode is called, so that call
        ' runs with them in place. The acknowledgement message on factor change is switched off
        ' for this path.
        clOverhead.ChangeCalcModeTimer.Enabled = False
        clOverhead.CalledFromAdditionalShape = True
        clOverhead.FactorPropagation = FactorPropagation
        clOverhead.MustPostAcknoledgeMessageOnFactorChange = False
        clOverhead.ChangeCalcMode()

        ' Re-protects the summary sheet after the recalculation, so every path that reaches the
        ' mode switch leaves it protected.
        OverheadSummary.Protect("")

        Return ""
    End Function

    ''' <summary>
    ''' Passes both arguments to ForceAllSellingPrices and returns its result unchanged.
    ''' </summary>
    Private Function ForceSellingPrices(ForceWhat As QDAPI.Estimate.ForceWhat, NoMessageAndNoSave As Boolean) As Boolean Implements QDAPI.IMacrosFrmEstimate.ForceSellingPrices
        Return ForceAllSellingPrices(ForceWhat, NoMessageAndNoSave)
    End Function

    ''' <summary>
    ''' Builds a new clRunExcelMacros bound to this form on each call and returns its message string
    ''' as is.
    ''' </summary>
    Friend Function RunExcelMacro(MacroName As String, FullPath As String, RootPath As String) As String
        Dim clRunMacro As New clRunExcelMacros(Me)

        Return clRunMacro.RunMacro(MacroName, FullPath, RootPath)
    End Function


    Private Sub MessageTimer_Tick(sender As Object, e As EventArgs) Handles MessageTimer.Tick
        ' The timer is disabled before the modal box opens, so the warning shows once instead of
        ' being raised again on later ticks while the box is open.
        MessageTimer.Enabled = False
        MdlCommonQDV.MsgBox(MessageTimer.Tag, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
    End Sub
    Friend Sub DelayedMessage(msg As String)
        ' While a message is pending, later messages are dropped, so the first one queued is the
        ' one shown; the text waits in Tag until the tick.
        If MessageTimer.Enabled Then Return
        MessageTimer.Tag = msg
        MessageTimer.Enabled = True
    End Sub


    Private Sub EstimateChanged(sender As Object, e As QDAPI.Estimate.EstimateChangedEventArgs)
        ' Only WBS changes are acted on; every other changed part is ignored.
        Select Case e.ChangedPart
            Case QDAPI.Estimate.WhatIsChanged.WBS
                clMultiReports.WBS_structureChanged()
        End Select
    End Sub

    Private Sub frmEstimate_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches the handlers so the progress and estimate-changed events no longer call into
        ' the disposed form; MatchingEstimate is checked first because it can be Nothing.
        RemoveHandler QDAPI.Common.Progress, AddressOf ProgressEstimate
        If Not MatchingEstimate Is Nothing Then RemoveHandler MatchingEstimate.EstimateChanged, AddressOf EstimateChanged
    End Sub
    ''' <summary>
    ''' The planner is initialized before the control is returned; when clPlanner is Nothing the
    ''' control is returned without that step.
    ''' </summary>
    Public Function GetGanttDiagram() As KS.Gantt.Gantt Implements QDAPI.IMacrosFrmEstimate.GetGanttDiagram
        InitializeGanttForApi()
        Return Gantt1
    End Function
    Public Function GetGanttDataGrid() As KS.Gantt.GanttDataGrid Implements QDAPI.IMacrosFrmEstimate.GetGanttDataGrid
        InitializeGanttForApi()
        Return GanttDataGrid1
    End Function
    ''' <summary>
    ''' Shared by both Gantt getters so each returns controls prepared in the same way.
    ''' </summary>
    Private Sub InitializeGanttForApi()
        If Not clPlanner Is Nothing Then
            clPlanner.Initialize(False, True)
        End If
    End Sub

    Function CreateWordDocument(SourceFile As String, TargetFile As String, Optional RenderThroughWordAnyway As Boolean = False, Optional MacroToBeExecuted As String = "", Optional Version As Integer = 0) As String Implements QDAPI.IMacrosFrmEstimate.CreateWordDocument
        ' Only Version 0 is handled; any other value returns an error without creating a file.
        If Version <> 0 Then Return "Cannot print out a document from an old version yet!"

        ' Macros can only run through Word, so any macro name forces Word rendering.
        If MacroToBeExecuted <> "" Then RenderThroughWordAnyway = True
        'Check wether not to generate a pdf/xps with GemBoxDocument
        If Not RenderThroughWordAnyway Then
            ' Converting between the macro-enabled and plain Word formats, in either direction, is
            ' also routed through Word.
            If (System.IO.Path.GetExtension(TargetFile).ToLower = ".docx" And System.IO.Path.GetExtension(SourceFile).ToLower = ".docm") Or (System.IO.Path.GetExtension(TargetFile).ToLower = ".docm" And System.IO.Path.GetExtension(SourceFile).ToLower = ".docx") Then
                RenderThroughWordAnyway = True
            End If
        End If
        'obtain outputformat
        Dim OutputFormat As GemBoxProcess.OutputFormat = GemBoxProcess.OutputFormat.None
        ' The target extension, compared in lower case, selects the output format; any extension
        ' other than docx, docm, pdf or xps ends the call with an error.
        Select Case System.IO.Path.GetExtension(TargetFile).ToLower
            Case ".docx"
                OutputFormat = GemBoxProcess.OutputFormat.WordDocx
            Case ".docm"
                OutputFormat = GemBoxProcess.OutputFormat.WordDocm
            Case ".pdf"
                OutputFormat = GemBoxProcess.OutputFormat.Pdf
            Case ".xps"
                OutputFormat = GemBoxProcess.OutputFormat.Xps
            Case Else
                Return "Extension Of target file must be either docx, docm, pdf Or xps!"
        End Select

        'with Gembox, it is not possible to generate directly a docx/docx out of the docm (not supported by Word DLL)
        'In order to generate a pdf/xps document containing VBA macro, it is needed to generate first a .docx/.docm file that will be then
        'opened using Word DLL. The macro will be executed using full word dll and ThisDocument object on the word file.
        'this temporary file will then be used to generate the pdf/xps file.
        Dim WordIntermediateFormat As GemBoxProcess.OutputFormat = GemBoxProcess.OutputFormat.None
        ' For pdf, xps or a change of extension, the intermediate Word file follows the source
        ' type so a docm keeps its macros. For example, a .docm source with a .pdf target gives
        ' WordDocm. When the source and target extensions already match, the intermediate format
        ' is the output format itself.
        If RenderThroughWordAnyway Or MacroToBeExecuted <> "" Then
            If OutputFormat = GemBoxProcess.OutputFormat.Pdf Or OutputFormat = GemBoxProcess.OutputFormat.Xps Or System.IO.Path.GetExtension(SourceFile).ToLower <> System.IO.Path.GetExtension(TargetFile).ToLower Then
                Select Case System.IO.Path.GetExtension(SourceFile).ToLower
                    Case ".docm"
                        WordIntermediateFormat = GemBoxProcess.OutputFormat.WordDocm
                    Case Else
                        WordIntermediateFormat = GemBoxProcess.OutputFormat.WordDocx
                End Select
            Else
                WordIntermediateFormat = OutputFormat
            End If
        End If

        ' Strips the extension from the target path; for example C:\out\report.pdf becomes
        ' C:\out\report, and the extension is added again below.
        Dim NewTargetFile As String = System.IO.Path.GetDirectoryName(TargetFile) & "\" & System.IO.Path.GetFileNameWithoutExtension(TargetFile)
        Dim GemBoxCreatedTheTargetFile As Boolean = False

        clGemBox.InitializeGemBox(Me)
        ' GemBoxCreatedTheTargetFile is read after this call to decide what follows; a non-empty
        ' message aborts before Word is involved.
        Dim WordJobHasFailed As String = clGemBox.CreateGemBoxDocument(MyAPI, SourceFile, NewTargetFile, GemBoxCreatedTheTargetFile, RenderThroughWordAnyway, , WordIntermediateFormat)
        If WordJobHasFailed <> "" Then Return WordJobHasFailed

        Dim msgToBeReturned As String = "" 'set by word
        If GemBoxCreatedTheTargetFile Then 'if not only word conversion
            'Real Target Source - if word conversion or macro running, it will be the word file that Word DLL will open
            Dim RealTargetSource As String = NewTargetFile
            ' Rebuilds the name of the file GemBox is expected to have written: pdf or xps when it
            ' rendered directly, otherwise docx or docm after the source. For example, a .docm
            ' source with a .pdf target rendered through Word gives report.docm and allows the
            ' macro to run.
            Dim RealSourceFile As String = NewTargetFile 'could be pdf or xps for example

            Dim MacroToBeExecutedInRealSourceFile As Boolean = False
            If OutputFormat = GemBoxProcess.OutputFormat.Xps And Not RenderThroughWordAnyway Then
                RealSourceFile &= ".xps"
            ElseIf OutputFormat = GemBoxProcess.OutputFormat.Pdf And Not RenderThroughWordAnyway Then
                RealSourceFile &= ".pdf"
            ElseIf System.IO.Path.GetExtension(SourceFile).ToLower = ".docx" Then
                RealSourceFile &= ".docx"
            Else
                RealSourceFile &= ".docm"
                MacroToBeExecutedInRealSourceFile = True
            End If

            ' If that file is absent, nothing further happens and the method returns an empty
            ' string.
            If System.IO.File.Exists(RealSourceFile) Then
                ' Word is started only for Word rendering, or to run a macro in a .docm file.
                If RenderThroughWordAnyway Or (MacroToBeExecuted <> "" And MacroToBeExecutedInRealSourceFile) Then
                    Dim DocumentHasToc As Boolean = False

                    'Create a Word Document object
                    Dim winword As Microsoft.Office.Interop.Word.Application = Nothing
                    Dim doc As Microsoft.Office.Interop.Word.Document = Nothing
                    Try
                        winword = New Microsoft.Office.Interop.Word.Application
                        winword.Visible = False
                        ' Visible is set before and after opening so the Word instance runs
                        ' hidden.
                        doc = winword.Documents.Open(RealSourceFile)

                        winword.Visible = False

                        ' Update the table of contents.
                        For Each table As Microsoft.Office.Interop.Word.TableOfContents In doc.TablesOfContents
                            table.Update()
                        Next table
                        If MacroToBeExecuted <> "" Then winword.Run(MacroToBeExecuted)

                        'Save document in outputformat
                        If OutputFormat = GemBoxProcess.OutputFormat.Xps Then
                            'Save document into XPS Format
                            doc.ExportAsFixedFormat(RealTargetSource & ".xps", Microsoft.Office.Interop.Word.WdExportFormat.wdExportFormatXPS, False, Microsoft.Office.Interop.Word.WdExportOptimizeFor.wdExportOptimizeForPrint, Microsoft.Office.Interop.Word.WdExportRange.wdExportAllDocument, 1, 1, Microsoft.Office.Interop.Word.WdExportItem.wdExportDocumentContent, False, True, Microsoft.Office.Interop.Word.WdExportCreateBookmarks.wdExportCreateNoBookmarks, True, True, False)

                        ElseIf OutputFormat = GemBoxProcess.OutputFormat.Pdf Then
                            'Save document into PDF Format
                            doc.ExportAsFixedFormat(RealTargetSource & ".pdf", Microsoft.Office.Interop.Word.WdExportFormat.wdExportFormatPDF, False, Microsoft.Office.Interop.Word.WdExportOptimizeFor.wdExportOptimizeForPrint, Microsoft.Office.Interop.Word.WdExportRange.wdExportAllDocument, 1, 1, Microsoft.Office.Interop.Word.WdExportItem.wdExportDocumentContent, False, True, Microsoft.Office.Interop.Word.WdExportCreateBookmarks.wdExportCreateNoBookmarks, True, True, False)

                        ElseIf OutputFormat = GemBoxProcess.OutputFormat.WordDocx Then
                            ' Word formats are saved to TargetFile, which already carries its
                            ' extension, while the fixed formats above add the extension to the
                            ' extensionless path; both name the same file.
                            doc.SaveAs(TargetFile, 16)
                        Else 'docm
                            doc.SaveAs(TargetFile, 13)
                        End If
                    Catch exc As Exception
                        ' Any failure in opening, updating, running or saving is caught here; the
                        ' message gets the file path and then the DocHasTOC resource text appended
                        ' below.
                        DocumentHasToc = True
                        msgToBeReturned = exc.Message & " " & RealSourceFile
                    End Try

                    ' Each cleanup step has its own Try, so a failure in one, such as doc.Close
                    ' while doc is still Nothing, does not skip quitting Word or releasing the COM
                    ' objects.
                    If Not winword Is Nothing Then
                        'Close the Word document, then quit Word.
                        Try
                            doc.Close(False)
                        Catch

                        End Try
                        Try
                            winword.Quit(False)
                        Catch

                        End Try

                        Try
                            If Not doc Is Nothing Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(doc)
                        Catch
                        End Try

                        Try
                            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(winword)
                        Catch
                        End Try
                        winword = Nothing
                        ' Forces collection after the final release so no managed wrapper keeps
                        ' the Word instance referenced.
                        GC.Collect()
                    End If

                    If DocumentHasToc Then msgToBeReturned = msgToBeReturned & vbCrLf & My.Resources.Resources.DocHasTOC
                Else
                    ' The file exists but no Word step is required, so GemBox output is the result
                    ' and no message is returned.
                    msgToBeReturned = ""
                End If
            End If
        Else
            ' Reached only when clGemBox reported no error yet did not set the created flag.
            Return "Unable To create target file!"
        End If
        Return msgToBeReturned
    End Function

End Class
End Namespace
