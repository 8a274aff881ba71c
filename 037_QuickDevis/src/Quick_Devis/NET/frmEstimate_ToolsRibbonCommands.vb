' Ribbon command handlers for the estimate form that route each command by the location code
' returned by WhereAmI, so one button can reach this form's own ExportToExcel or clBoq, clMinutes,
' clOverhead, clWBS, clPlanner or clReports, and codes that are not listed do nothing. Most
' handlers catch exceptions and pass them to MyError. The summary window frmSum is form-level
' state: the first breakdown command creates and shows it, and later ones reuse it through Adapt.
' Convertor-based imports first call SaveEstimateForConvertor, so the estimate file on disk is
' current before its path goes to QDAPI.Common.OpenConverter.
Imports Elegant.Ui
Imports Microsoft.Office.Interop

Imports MelneRia
Imports System.IO
Imports SpreadsheetGear.Shapes

Namespace Quick_Devis.NET
Partial Public Class frmEstimate

    ''' <summary>
    ''' The summary source follows the location: "P1", "P2" and "PRC" map to GanttTask and every
    ''' other code to Selection. For example, a WhereAmI result of "A" gives Selection.
    ''' </summary>
    Private Sub Breakdown_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim source As frmSummary.type
        Select Case WhereAmI(True)
            Case "P1", "P2", "PRC" : source = Quick_Devis.NET.frmSummary.type.GanttTask
            Case Else : source = Quick_Devis.NET.frmSummary.type.Selection
        End Select

        ' The first call creates frmSum owned by this form and shows it; later calls keep that
        ' instance and only retarget it through Adapt.
        If frmSum Is Nothing Then
            frmSum = New Quick_Devis.NET.frmSummary(Me, source)
            frmSum.Show(Me)
        Else
            frmSum.Adapt(source)
        End If

    End Sub

    ''' <summary>
    ''' Uses the same create-or-adapt pattern as Breakdown_Executed, but always requests
    ''' EntireEstimate whatever the location.
    ''' </summary>
    Private Sub BreakdownEntireEstimate_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If frmSum Is Nothing Then
            frmSum = New Quick_Devis.NET.frmSummary(Me, Quick_Devis.NET.frmSummary.type.EntireEstimate)
            frmSum.Show(Me)
        Else
            frmSum.Adapt(Quick_Devis.NET.frmSummary.type.EntireEstimate)
        End If
    End Sub

    ''' <summary>
    ''' Because this reuses Breakdown_Executed, a planner location such as "P1" still gives
    ''' GanttTask rather than Selection.
    ''' </summary>
    Private Sub BreakdownSelection_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Breakdown_Executed(sender, e)
    End Sub

    Friend Sub ExportToExcel_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Select Case WhereAmI(True)
                ' These codes use the form's own ExportToExcel with False; the Complete and
                ' Formulas handlers pass True for the same codes.
                Case "A", "B", "M", "N", "P2", "C2", "R" : ExportToExcel(False)
                Case "O" : clOverhead.ExportToExcel(False)
                Case "C1" : clWBS.SaveBoqAs()
                ' Any other location leaves the command without effect.
                Case Else
            End Select
        Catch ex As Exception
            MyError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Acts only in location "R", where it does the same as the plain export.
    ''' </summary>
    Friend Sub ExportReportToExcel_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Select Case WhereAmI(True)
                Case "R" : ExportToExcel(False)
                Case Else
            End Select
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    Friend Sub ExportToExcelWithFormulas_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Select Case WhereAmI(True)
                Case "R" : clReports.ExportToExcelWithFormulas()
                Case Else
            End Select
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same routing as ExportToExcel_Executed with True passed, plus the planner codes "P1", "PRC",
    ''' "PR" and "PSK", which go to clPlanner.ExportToExcel.
    ''' </summary>
    Friend Sub ExportToExcelComplete_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Select Case WhereAmI(True)
                Case "A", "B", "M", "N", "P2", "C2", "R" : ExportToExcel(True)
                Case "O" : clOverhead.ExportToExcel(True)
                Case "C1" : clWBS.SaveBoqAs(True)
                Case "P1", "PRC", "PR", "PSK" : clPlanner.ExportToExcel()
                Case Else
            End Select
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Routes exactly like ExportToExcelComplete_Executed but without the planner codes, so in "P1"
    ''' it does nothing.
    ''' </summary>
    Friend Sub ExportToExcelFormulas_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        Try
            Select Case WhereAmI(True)
                Case "A", "B", "M", "N", "P2", "C2", "R" : ExportToExcel(True)
                Case "O" : clOverhead.ExportToExcel(True)
                Case "C1" : clWBS.SaveBoqAs(True)
                Case Else
            End Select
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Has no Try/Catch, so unlike its neighbours any exception reaches the caller instead of
    ''' MyError.
    ''' </summary>
    Friend Sub UpdateFromExcel_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        Select Case WhereAmI(True)
            Case "N"
                Dim frm = New frmUpdateFromExcel(Me)
                ' The dialog opens only if SelectFile returns True, and frm is disposed in both
                ' cases.
                If frm.SelectFile Then frm.ShowDialog(Me)
                frm.Dispose()
            Case Else
        End Select

    End Sub
    Private Sub EditUnderExcel_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Select Case WhereAmI(True)
                ' The codes in this first Case list take no action, just like Case Else.
                Case "A", "B", "M", "N", "P2", "C2", "R"
                Case "O" : clOverhead.EditUnderExcel()
                Case "C1" : clWBS.EditUnderExcel()
                Case Else
            End Select
        Catch ex As Exception
            ' WhereAmI is asked again here; in "O", a COMException with this ErrorCode shows a
            ' warning message instead of the general MyError report.
            If WhereAmI(True) = "O" AndAlso TypeOf (ex) Is System.Runtime.InteropServices.COMException AndAlso DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode = -2147021892 Then
                MsgBox(My.Resources.FileCannotBeOpenedForEditing, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Else
                MyError(ex)
            End If
        End Try
    End Sub
    Private Sub ImportFromExcel_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        Try
            Select Case WhereAmI(True)
                ' "A" and "B" import through the external convertor with context "ImportToWBS" and
                ' "M" with "ImportToMinutes"; the other codes import directly through their own
                ' objects.
                Case "A", "B" : ImportDataFromConvertor("ImportToWBS")
                Case "M" : ImportDataFromConvertor("ImportToMinutes")
                Case "O" : clOverhead.ImportFromExcel()
                Case "C1" : clWBS.ImportFromExcel()   'Import all estimate
                Case "P1" : clPlanner.ImportFromExcel()
                Case Else
            End Select

        Catch ex As Exception
            MyError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Saves if needed, asks for the source workbook, serializes the estimate DTO to a temporary
    ''' file, then hands the converter the estimate path, the source file and that temporary file.
    ''' </summary>
    Private Sub ImportDataFromConvertor(contextName As String)
        ' If the user refuses the save, nothing further happens and no file dialog appears.
        If SaveEstimateForConvertor() = False Then Exit Sub
        Dim f As New OpenFileDialog
        Dim filenametoimport As String = ""
        f.Title = "Open file to import from"
        f.Filter = My.Resources.XLS_XLSX_Filter
        f.CheckFileExists = True
        f.ShowDialog()
        ' The dialog result is not checked; an empty FileName is taken as a cancelled dialog.
        If f.FileName = "" Then
            f.Dispose()
            Exit Sub
        Else
            filenametoimport = f.FileName
            f.Dispose()
        End If
        Dim fName As String = Nothing
        Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(QDAPI.EstimateDTO))
        fName = LorsaTro.Common.CommonUtility.GetQdvTempFileName("tmp", "QDVTempFiles", "QDVtemp_", False)
        ' The Using block closes the writer before OpenConverter gets fName, so the serialized DTO
        ' is complete on disk.
        Using s As New StreamWriter(fName)
            xs.Serialize(s, MatchingEstimate.GetDTO())
        End Using
        QDAPI.Common.OpenConverter(contextName, MatchingEstimate.FullPathOnDisk, filenametoimport, fName)
    End Sub

    ''' <summary>
    ''' Unlike ImportDataFromConvertor, this checks DialogResult.OK and passes Nothing instead of a
    ''' DTO file.
    ''' </summary>
    Private Sub UpdateWithNewBoQ_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            If SaveEstimateForConvertor() = False Then Exit Sub
            Using f As New OpenFileDialog
                f.Title = "Open file with new BoQ"
                f.Filter = My.Resources.XLS_XLSX_Filter
                f.CheckFileExists = True
                If f.ShowDialog() = DialogResult.OK Then
                    QDAPI.Common.OpenConverter("UpdateWithNewBoQ", MatchingEstimate.FullPathOnDisk, f.FileName, Nothing)
                End If
            End Using
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False only when there are unsaved changes and the user answers No; otherwise it
    ''' saves if needed and returns True.
    ''' </summary>
    Private Function SaveEstimateForConvertor() As Boolean
        '=> Warn user that the estimate will be saved.
        If MatchingEstimate.mustrecord Then
            If MsgBox(String.Format(My.Resources.EstimateWillBeSaved, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question) = MsgBoxResult.No Then
                Return False
            Else
                ' StoreBlobs runs before SaveEstimate, so whatever it stores is in place when the
                ' estimate is written.
                StoreBlobs()
                SaveEstimate()
            End If
        End If
        Return True
    End Function
    Private Sub ReImportFromExcel_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            ' An open frmEditWorkbookForWBSVariables takes priority over the location, and
            ' e.Argument is passed through unchanged.
            If Not IsNothing(frmEditWorkbookForWBSVariables) Then
                frmEditWorkbookForWBSVariables.ReimportFromExcel(e.Argument)
            Else
                Select Case WhereAmI(True)
                    Case "O" : clOverhead.ImportFromExcel(e.Argument)
                    Case "C1" : clWBS.ImportFromExcel(e.Argument)   'Import all estimate
                    Case Else
                End Select
            End If

        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    Private Sub ReImportFromWord_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            ' Uses WhereAmI(False), and e.Argument must be indexable: two items for "A" or "B" and
            ' three for "M".
            Select Case WhereAmI(False)
                Case "A", "B" : clBoq.ReImportDocument(e.Argument(0), e.Argument(1))
                Case "M" : clMinutes.ReImportDocument(e.Argument(0), e.Argument(1), e.Argument(2))
                Case Else
            End Select
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    Private Sub ApplyScenario_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Select Case WhereAmI(True)
                Case "A", "B" : clBoq.ApplyScenario()
                Case Else
            End Select
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    Private Sub EditScenarios_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Select Case WhereAmI(True)
                Case "A", "B" : clBoq.EditScenarios()
                Case Else
            End Select
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    Private Sub EditExternalDocument_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' The Using block disposes the dialog even when the empty-name check exits early.
        Using fdlg As New OpenFileDialog

        fdlg.Title = "Select template document"
        fdlg.Filter = My.Resources.FILEDIALOG_WORD_FILTER
        fdlg.CheckFileExists = True
        fdlg.ShowDialog()

        If fdlg.FileName = "" Then Exit Sub

        ' The merge source is prepared only for an existing file; if MainForm is Nothing, it is
        ' prepared but never opened.
        If IO.File.Exists(fdlg.FileName) Then
            Dim filetotreat As String = fdlg.FileName
            Dim willbeprinted As String = Utility.PrepareMergingSourceFile(MyAPI, MatchingEstimate)
            If Not MainForm Is Nothing Then
                MainForm.EditFileInWord(filetotreat, "TechDoc", willbeprinted, True)
            End If
        End If
        End Using

    End Sub
    Private Sub CreateExternalDocument_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' Same as EditExternalDocument_Executed but with an empty template path, so Word starts
        ' from no template.
        Dim willbeprinted As String = Utility.PrepareMergingSourceFile(MyAPI, MatchingEstimate)
        If Not MainForm Is Nothing Then
            MainForm.EditFileInWord("", "TechDoc", willbeprinted, True)
        End If

    End Sub

    Private Sub CreateWorkbook_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Select Case WhereAmI(True)
            Case "A", "B"
                ' Here the Enabled state of the ribbon commands gates the call; for "A" and "B"
                ' the CreateInWBSWorkbook command decides whether clBoq.CreateInRowWorkbook runs.
                If ApplicationCommands.CreateInWBSWorkbook.Enabled Then clBoq.CreateInRowWorkbook()
            Case "M"
                ' In "M", the row workbook wins when its command is enabled; the minutes workbook
                ' is created only when the row command is disabled and the minutes command is
                ' enabled.
                If ApplicationCommands.CreateInRowWorkbook.Enabled Then
                    clMinutes.CreateInRowWorkbook()
                Else
                    If ApplicationCommands.CreateInMinutesWorkbook.Enabled Then clMinutes.CreateInMinutesWorkbook()
                End If
            Case Else
        End Select
    End Sub
    Private Sub CreateInRowWorkbook_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        CreateInRowWorkbook()
    End Sub
    ''' <summary>
    ''' Public so the row-workbook creation can run without ribbon event arguments; unlike
    ''' CreateWorkbook_Executed, it ignores the commands' Enabled state.
    ''' </summary>
    Public Sub CreateInRowWorkbook()

        Select Case WhereAmI(True)  'Sur la macro CreateIn
            Case "A", "B" : clBoq.CreateInRowWorkbook()
            Case "M" : clMinutes.CreateInRowWorkbook()
            Case Else
        End Select
    End Sub
    Private Sub CreateInMinutesWorkbook_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        CreateInMinutesWorkbook()
    End Sub
    ''' <summary>
    ''' Only the "M" location has a minutes workbook to create.
    ''' </summary>
    Public Sub CreateInMinutesWorkbook()
        Select Case WhereAmI(True)
            Case "M" : clMinutes.CreateInMinutesWorkbook()
            Case Else
        End Select
    End Sub

    Private Sub EditInRowWorkbook_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        EditInRowWorkbook()
    End Sub
    Public Sub EditInRowWorkbook()
        ' Uses WhereAmI(False) where the create methods pass True.
        Select Case WhereAmI(False) 'Sur la macro CreateIn
            Case "A", "B" : clBoq.EditInRowWorkbook()
            Case "M" : clMinutes.EditInRowWorkbook()
            Case Else
        End Select

    End Sub
    Private Sub DeleteInRowWorkbook_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' Delegates to DeleteInrowWorkbook with no location check in this handler.
        DeleteInrowWorkbook()
    End Sub
End Class
End Namespace
