Imports System.IO
Imports SpreadsheetGear

Namespace Quick_Devis.NET
''' <summary>
''' The WBS tab of the estimate ("C1"): the customer BoQ (the BoQ as it is sent, with its own
''' layout) shown in wbViewWBS. Its cells are linked to the estimate by the formulas the formula
''' editor writes (the WBS entries, shown in light green); the view itself is not typed into. The
''' customer BoQ is kept in the estimate (Environ, #WBSBOQ_Formatted#).
''' </summary>
Public Class clWBS

    ''' <summary>The blob of the estimate that holds the customer BoQ (Estimate.GetCustomerBoQs reads it).</summary>
    Private Const CustomerBoQBlobID As String = "#WBSBOQ_Formatted#"

    Private ReadOnly frmEstimate As frmEstimate
    Private estimate As QDAPI.Estimate
    Private wbView As MelneRia.MyWorkbookView
    Private EditMode As Boolean

    ''' <summary>The customer BoQ is loaded in the view.</summary>
    Friend Initialized As Boolean

    Friend Sub New(frmEstimate As frmEstimate)
        Me.frmEstimate = frmEstimate
    End Sub

#Region "Loading and formatting"
    ''' <summary>
    ''' Loads the customer BoQ of the version into the view, the first time, when Reload is asked
    ''' or when the estimate says it must be refreshed.
    ''' </summary>
    Friend Sub Initialize(Reload As Boolean)
        estimate = frmEstimate.MatchingEstimate
        wbView = frmEstimate.wbViewWBS
        If Initialized AndAlso Not Reload AndAlso Not estimate.MustReFreshCustomerBoQ Then Exit Sub
        wbView.ActiveWorkbookSet = estimate.GetCustomerBoQs(False)
        estimate.MustReFreshCustomerBoQ = False
        Initialized = True
        FormatWorkingSheet()
    End Sub

    ''' <summary>
    ''' The cells linked to the estimate (WBS entries) are shown in light green. The sheets are
    ''' protected outside the editing mode.
    ''' </summary>
    Friend Sub FormatWorkingSheet()
        If Not Initialized OrElse wbView.ActiveWorkbook Is Nothing Then Exit Sub
        wbView.BeginUpdate()
        Try
            For Each Sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
                Sheet.Unprotect("")
                Dim Used As IRange = Sheet.UsedRange
                For Row As Integer = Used.Row To Used.Row + Used.RowCount - 1
                    For Column As Integer = Used.Column To Used.Column + Used.ColumnCount - 1
                        Dim Cell As IRange = Sheet.Cells(Row, Column)
                        If Cell.HasFormula AndAlso estimate.HasWBSEntry(Cell) Then Cell.MergeArea.Interior.Color = Colors.LightGreen
                    Next
                Next
                If Not EditMode Then Sheet.Protect("")
            Next
        Finally
            wbView.EndUpdate()
        End Try
    End Sub

    ''' <summary>Keeps the customer BoQ as the view shows it in the estimate.</summary>
    Private Sub StoreWorkbook()
        If Not Initialized OrElse wbView.ActiveWorkbook Is Nothing Then Exit Sub
        estimate.SaveBlobToEnviron(CustomerBoQBlobID, wbView.ActiveWorkbook.SaveToMemory(FileFormat.OpenXMLWorkbook), -1)
        estimate.mustrecord = True
    End Sub
#End Region

#Region "Editing"
    ''' <summary>The customer BoQ may be changed: editing is on and the profile lets the user edit the WBS tab.</summary>
    Friend Function IsEditEnabled() As Boolean
        Return frmEstimate.EditEnabled AndAlso frmEstimate.clUserProfile.GetSheetProfile("C", "C", "", "", False).EditAllowed
    End Function

    ''' <summary>
    ''' Enters or leaves the editing mode of the customer BoQ: its sheets are unprotected while
    ''' editing; leaving it keeps the workbook in the estimate.
    ''' </summary>
    Friend Sub StartEditEndEdit(Edit As Boolean)
        If Not Initialized Then Exit Sub
        If Edit AndAlso Not IsEditEnabled() Then Edit = False
        Dim WasEditing As Boolean = EditMode
        EditMode = Edit
        For Each Sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
            If Edit Then Sheet.Unprotect("") Else Sheet.Protect("")
        Next
        If WasEditing AndAlso Not Edit Then StoreWorkbook()
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' The selected cells take back the content of the BoQ received from the customer: their
    ''' links to the estimate go.
    ''' </summary>
    Friend Sub ResetCells()
        If Not Initialized OrElse wbView.RangeSelection Is Nothing OrElse Not IsEditEnabled() Then Exit Sub
        Dim Original As IWorkbook = estimate.GetOriginalBoQWorkbook(False)
        Dim Sheet As IWorksheet = wbView.ActiveWorksheet
        If Original Is Nothing OrElse Original.Worksheets.Count <= Sheet.Index Then Exit Sub
        Dim Source As IWorksheet = Original.Worksheets(Sheet.Index)
        Sheet.Unprotect("")
        Try
            For Each Area As IRange In wbView.RangeSelection.Areas
                Source.Cells(Area.Row, Area.Column, Area.Row + Area.RowCount - 1, Area.Column + Area.ColumnCount - 1).Copy(Area)
            Next
        Finally
            If Not EditMode Then Sheet.Protect("")
        End Try
        StoreWorkbook()
        AdaptRibbon()
    End Sub
#End Region

#Region "Views"
    ''' <summary>Goes from the customer BoQ to the rows its active cell sums, and back.</summary>
    Friend Sub SwitchView()
        frmEstimate.SwitchWBSView()
    End Sub

    ''' <summary>
    ''' Shows what the formula of the active cell sums: the minutes it reads, or the rows of the
    ''' WBS it refers to (in the minutes of the WBS).
    ''' </summary>
    Friend Sub ShowSourceOfCell()
        If Not Initialized OrElse wbView.ActiveCell Is Nothing Then Exit Sub
        Dim Formulas As List(Of QDAPI.Estimate.FormulaInfo) = estimate.ParseFormulaFromBoQ(wbView.ActiveCell)
        If Formulas.Count <> 1 Then Exit Sub
        If Formulas(0).FromWhere = QDAPI.Estimate.FormulaFrom.MINUTES Then
            frmEstimate.SwitchWBSView()
        Else
            If frmEstimate.clWBSMinutes Is Nothing Then frmEstimate.clWBSMinutes = New clNomen(frmEstimate, frmEstimate.wbViewWBSMinutes)
            frmEstimate.clWBSMinutes.Initialize(False)
            frmEstimate.clWBSMinutes.Openview(Formulas(0), False)
            frmEstimate.WBSView = 2
            frmEstimate.wbViewWBSMinutes.SelectAndBringToFront()
        End If
    End Sub

    ''' <summary>The state of the ribbon for the customer BoQ.</summary>
    Friend Sub AdaptRibbon()
        If Not Initialized OrElse wbView.ActiveCell Is Nothing Then Exit Sub
        If frmEstimate.WhereAmI(True, False) <> "C1" Then Exit Sub
        frmEstimate.CurrentSettings.EditMode = EditMode
        frmEstimate.CurrentSettings.ExcelDocumentWBS = True
        frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.ActiveCell, QDAPI.Common.Context.WBSWorkbook)
    End Sub
#End Region

#Region "Files"
    ''' <summary>
    ''' Takes an Excel workbook (asked for when no file is named) as the customer BoQ of the
    ''' estimate.
    ''' </summary>
    Friend Sub ImportFromExcel(Optional FileName As String = "")
        If FileName = "" Then
            Using Dialog As New OpenFileDialog
                Dialog.Filter = "Excel (*.xlsx;*.xls)|*.xlsx;*.xls"
                If Dialog.ShowDialog(frmEstimate) <> DialogResult.OK Then Exit Sub
                FileName = Dialog.FileName
            End Using
        End If
        Try
            Dim Workbook As IWorkbook = Factory.GetWorkbook(FileName, Globalization.CultureInfo.CurrentCulture)
            estimate.SaveBlobToEnviron(CustomerBoQBlobID, Workbook.SaveToMemory(FileFormat.OpenXMLWorkbook), -1)
            estimate.mustrecord = True
            Workbook.Close()
            Initialize(True)
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the customer BoQ as a file (asked for when no file is named): the final document with
    ''' its values, or with its formulas when WithFormulas. Returns "" when saved, else the reason.
    ''' </summary>
    Friend Function SaveBoqAs(Optional WithFormulas As Boolean = False, Optional FileName As String = "") As String
        If Not Initialized Then Initialize(False)
        If FileName = "" Then
            Using Dialog As New SaveFileDialog
                Dialog.Filter = "Excel (*.xlsx)|*.xlsx|Excel 97-2003 (*.xls)|*.xls"
                If Dialog.ShowDialog(frmEstimate) <> DialogResult.OK Then Return ""
                FileName = Dialog.FileName
            End Using
        End If
        Try
            Dim Copy As IWorkbook = Factory.GetWorkbookSet(Globalization.CultureInfo.CurrentCulture).Workbooks.OpenFromMemory(wbView.ActiveWorkbook.SaveToMemory(FileFormat.OpenXMLWorkbook))
            If Not WithFormulas Then
                For Each Sheet As IWorksheet In Copy.Worksheets
                    Sheet.Unprotect("")
                    Dim Used As IRange = Sheet.UsedRange
                    Used.Value = Used.Value
                Next
            End If
            Copy.SaveAs(FileName, If(FileName.ToLower.EndsWith(".xls"), FileFormat.Excel8, FileFormat.OpenXMLWorkbook))
            Copy.Close()
        Catch ex As Exception
            Return My.Resources.Resources.CannotCreateBOQ & vbCrLf & vbCrLf & ex.Message
        End Try
        If Not File.Exists(FileName) Then Return My.Resources.Resources.CannotCreateBOQ
        Return ""
    End Function

    ''' <summary>Opens a copy of the customer BoQ in Excel.</summary>
    Friend Sub EditUnderExcel()
        If Not Initialized Then Exit Sub
        Dim FileName As String = estimate.MyAPI.GetQdvTempFileName("xls", "XLBoQ_", True)
        Try
            File.Delete(FileName)
        Catch ex As Exception
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.General_Msg_FileInUse, FileName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Exit Sub
        End Try
        Dim Message As String = SaveBoqAs(True, FileName)
        If Message <> "" Then
            MdlCommonQDV.MsgBox(Message, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
        ElseIf Elegant.Ui.MainForm.ExcelVersion >= 11 Then
            If MdlCommonQDV.Mainform IsNot Nothing Then MdlCommonQDV.Mainform.EditFileInExcel(FileName, Nothing, True)
        Else
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.ExcelIsNotInstalledOrOld, ControlChars.NewLine, FileName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Error, CType(0, MsgBoxResult))
        End If
    End Sub
#End Region

    ''' <summary>Lets go of the customer BoQ: the next Initialize loads it again.</summary>
    Friend Sub dispose()
        Initialized = False
        EditMode = False
    End Sub

End Class
End Namespace
