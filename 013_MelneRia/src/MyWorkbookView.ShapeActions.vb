Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing.Point
Imports System.IO
Imports System.Runtime.InteropServices
Imports SpreadsheetGear
Imports SpreadsheetGear.Calculation
Imports SpreadsheetGear.Data
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Formatting
Imports SpreadsheetGear.Windows.Forms
Imports QDAPI

Partial Public Class MyWorkbookView
    Inherits WorkbookView

    ''' <summary>
    ''' Overrides the view's shape-action hook. Only Click actions on Button controls are
    ''' interpreted. Other action types and other controls fall through to the base call at the end,
    ''' while SetDepth shapes take a separate path that never makes the base call.
    ''' </summary>
    Protected Overrides Sub OnShapeAction(ByVal e As ShapeActionEventArgs)
        ' Reading e.Shape or its Name is guarded, so a missing shape, a missing name or an
        ' exception while reading them drops the event silently, without calling the base handler.
        Try
            If e.Shape Is Nothing OrElse e.Shape.Name Is Nothing Then
                Exit Sub
            End If
        Catch ex As Exception
            Exit Sub
        End Try

        ' A SetDepth shape turns the click into a cell selection: the screen cursor position is
        ' converted to client coordinates and then to the range under it. Whether or not a range
        ' is found, this path ends without MyBase.OnShapeAction, because that call sits only in
        ' the Else branch.
        If e.Shape.Name = "SetDepth" Then
            Dim TR As IRange = Nothing
            Dim MSP As Point = MyBase.PointToClient(Cursor.Position)
            TR = MyBase.LocationToRange(MSP)
            If TR IsNot Nothing Then
                TR.Select()
                Exit Sub
            End If
        Else
            ' Set to True by the branches whose seventh field, S(6), is exactly "ACK". It then
            ' makes those branches show a success message; the calculation-mode branch hands it to
            ' Cloverhead instead of showing the message itself.
            Dim MustAcknowledge As Boolean = False
            Select Case e.ShapeActionType
                Case ShapeActionType.Click
                    If TypeOf e.Control Is System.Windows.Forms.Button Then
                        ' A frozen estimate version refuses every button command with one warning,
                        ' whatever the tag; the click still reaches the base handler at the end.
                        If Estimate IsNot Nothing AndAlso Estimate.VersionFrozen Then
                            common.MsgBox(My.Resources.ControlsNotPossibleInFrozenEstimate, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                        Else
                            Dim B As System.Windows.Forms.Button = DirectCast(e.Control, System.Windows.Forms.Button)
                            ' BName is the button's visible label: the text before the first pipe,
                            ' e.g. "Clear|tag|A1:B3" gives "Clear", while text without a pipe is
                            ' used whole. It names the undo transactions opened below through the
                            ' My.Resources.Button format string.
                            Dim BName As String = B.Text
                            If BName.Contains("|") Then
                                'For some reason Functions buttons will sometimes want to display oly one part of the button Text => the ShowName part.
                                BName = BName.Substring(0, BName.IndexOf("|"))
                            End If

                            ' The command tag is found with Contains on the whole text, so the
                            ' ElseIf chain is order-sensitive and the first tag present wins. Each
                            ' branch splits the same text on pipes and reads its arguments by
                            ' position. Here S(2) is the input reference, S(3) an optional output
                            ' reference, S(5) the setting given to CheckIfPrompt and S(6) the
                            ' function name, so this branch has no "ACK" option.
                            If B.Text.Contains("|[QDV_CUSTOMFUNCTIONS]|") Then

                                Dim S() As String = Split(B.Text, "|")
                                Dim FName As String = ""
                                ' Fewer than seven fields skips the call entirely. For example
                                ' "Run|tag|A1:B2|D1:D2||p|Fn" splits into seven parts, giving
                                ' input A1:B2, output D1:D2 and FName "Fn".
                                If S.Length >= 7 Then
                                    FName = S(6).Trim

                                    ' Sheet1Range and Sheet2Range start as Nothing and are passed
                                    ' to GetRangeFromReference with each reference. Only
                                    ' Sheet2Range is looked at again: after a successful write it
                                    ' is saved if it is no longer Nothing.
                                    Dim Sheet1Range As IWorkbook = Nothing
                                    Dim InputRange As IRange = GetRangeFromReference(S(2), Sheet1Range)
                                    Dim Sheet2Range As IWorkbook = Nothing
                                    Dim OutputRange As IRange = Nothing
                                    Dim Sheet2Is_Invalid As Boolean = False
                                    ' A blank output field means the function only reads;
                                    ' OutputRange then stays Nothing and no cells are written
                                    ' back. An output on a sheet that IsUserSheet rejects blocks
                                    ' the whole call, not just the write-back.
                                    If S(3).Trim <> "" Then
                                        'This Function Supports and Output Range
                                        OutputRange = GetRangeFromReference(S(3), Sheet2Range)
                                        If OutputRange IsNot Nothing AndAlso Not QDAPI.Estimate.IsUserSheet(OutputRange.Worksheet) Then
                                            common.MsgBox(My.Resources.CannotWriteToNativeSheets, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                            Sheet2Is_Invalid = True
                                        End If
                                    End If

                                    ' A missing input range or a refused output sheet ends the
                                    ' branch before CheckIfPrompt, so the user is never prompted
                                    ' for a command that cannot run.
                                    If InputRange IsNot Nothing And Not Sheet2Is_Invalid Then

                                        If CheckIfPrompt(S(5)) Then
                                            ' The input is copied into a zero-based array shaped
                                            ' like the range, e.g. a 3x2 range gives indexes
                                            ' (0..2, 0..1). Empty cells become Nothing, values
                                            ' IsNumeric accepts pass as they are (a text "12"
                                            ' stays the string "12"), and any other value is
                                            ' wrapped in double quotes, so abc arrives with its
                                            ' quotes.
                                            Dim InputRangeValues(InputRange.RowCount - 1, InputRange.ColumnCount - 1) As Object

                                            For InputRowIDX As Integer = 0 To InputRange.RowCount - 1
                                                For InputColumnIDX As Integer = 0 To InputRange.ColumnCount - 1
                                                    If Not IsNothing(InputRange.Cells(InputRowIDX, InputColumnIDX)) Then
                                                        If IsNothing(InputRange.Cells(InputRowIDX, InputColumnIDX).Value) Then
                                                            InputRangeValues(InputRowIDX, InputColumnIDX) = Nothing
                                                        ElseIf IsNumeric(InputRange.Cells(InputRowIDX, InputColumnIDX).Value) Then
                                                            InputRangeValues(InputRowIDX, InputColumnIDX) = InputRange.Cells(InputRowIDX, InputColumnIDX).Value
                                                        Else
                                                            InputRangeValues(InputRowIDX, InputColumnIDX) = """" & InputRange.Cells(InputRowIDX, InputColumnIDX).Value.ToString & """"
                                                        End If
                                                    Else
                                                        InputRangeValues(InputRowIDX, InputColumnIDX) = Nothing
                                                    End If
                                                Next
                                            Next

                                            ' The output buffer exists only when an output range
                                            ' was given. It is sized to that range so the callee
                                            ' fills it by the same row and column indexes used
                                            ' when writing back.
                                            Dim OutputRangeValues(,) As Object = Nothing
                                            If OutputRange IsNot Nothing Then
                                                ReDim OutputRangeValues(OutputRange.RowCount - 1, OutputRange.ColumnCount - 1)
                                            End If

                                            'Executing externally defined Custom Functions.
                                            Dim RetMessage As String = ""
                                            Try
                                                ' qdv is typed Object, so CallCustomFunction is
                                                ' resolved at run time, which relies on Option
                                                ' Strict Off. An empty return means success, other
                                                ' text is an error to display, and "[CANCELED]"
                                                ' means stop quietly. An exception is shown once and
                                                ' turned into "[CANCELED]" so no second message and
                                                ' no write-back follow.
                                                Dim qdv As Object = QDAPI.Common.CustomFunctionsImageObject
                                                RetMessage = CStr(qdv.CallCustomFunction(FName, InputRangeValues, OutputRangeValues))
                                            Catch ex As Exception
                                                common.MsgBox("Unhandled error in 'CallCustomFunction' in Custom_Functions.dll!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                                                RetMessage = "[CANCELED]"
                                            End Try
                                            If RetMessage <> "[CANCELED]" Then
                                                If RetMessage <> "" Then
                                                    common.MsgBox(RetMessage, MsgBoxStyle.Critical)
                                                ElseIf Not IsNothing(OutputRange) Then
                                                    ' PW records whether the output sheet was protected
                                                    ' before it is unprotected, so protection is put
                                                    ' back only where it existed, both after the write
                                                    ' and in the Catch path.
                                                    Dim PW As Boolean = False
                                                    Try
                                                        PW = OutputRange.Worksheet.ProtectContents()
                                                        OutputRange.Worksheet.Unprotect("")
                                                        For OutputRowIDX As Integer = 0 To OutputRange.RowCount - 1

                                                            For OutputColumnIDX As Integer = 0 To OutputRange.ColumnCount - 1
                                                                ' Each buffer slot is written to the cell at the
                                                                ' same offset. A slot the function left as Nothing
                                                                ' clears its cell to an empty string, so every cell
                                                                ' of the output range is overwritten, not only the
                                                                ' ones the function filled.
                                                                If Not IsNothing(OutputRangeValues(OutputRowIDX, OutputColumnIDX)) Then
                                                                    If IsNumeric(OutputRangeValues(OutputRowIDX, OutputColumnIDX)) Then
                                                                        OutputRange.Cells(OutputRowIDX, OutputColumnIDX).Value = OutputRangeValues(OutputRowIDX, OutputColumnIDX)
                                                                    Else
                                                                        OutputRange.Cells(OutputRowIDX, OutputColumnIDX).Value = OutputRangeValues(OutputRowIDX, OutputColumnIDX)
                                                                    End If
                                                                Else
                                                                    OutputRange.Cells(OutputRowIDX, OutputColumnIDX).Value = ""
                                                                End If
                                                            Next
                                                        Next
                                                        If PW Then
                                                            OutputRange.Worksheet.Protect("")
                                                        End If
                                                        ' Saving happens only when Sheet2Range is no longer
                                                        ' Nothing. Writes into the view's own workbook are
                                                        ' neither saved here nor recorded as an undo step.
                                                        If Sheet2Range IsNot Nothing Then
                                                            Sheet2Range.Save()
                                                        End If

                                                    Catch ex As Exception
                                                        If PW Then
                                                            OutputRange.Worksheet.Protect("")
                                                        End If
                                                        ' An exception stops the write at the cell reached;
                                                        ' cells already written keep their new values, and
                                                        ' protection is restored before the message is
                                                        ' shown.
                                                        common.MsgBox(ex.Message, MsgBoxStyle.Critical)
                                                    End Try

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Called at the end of this branch on every path, including a
                                ' too-short button text, a failed call or a refused output sheet.
                                ClearForeignWorkbooks()
                            ElseIf B.Text.Contains("|[QDV_EXCELLIST]|") Then
                                ' The current calculation mode is captured before anything
                                ' changes. The Finally block further down restores it and forces a
                                ' full Calculate even if the dialog or the global-variable writes
                                ' throw.
                                Dim PreviousCalcMode As SpreadsheetGear.Calculation = ActiveWorkbookSet.Calculation

                                ' S(2) is the title for the list window and S(3) the file to open.
                                ' At least six fields are required even though only these two are
                                ' read in this branch.
                                Dim S() As String = Split(B.Text, "|")
                                If S.Length >= 6 Then
                                    Dim VisibleName As String = S(2).Trim
                                    Dim FileLocation As String = S(3).Trim

                                    Dim AccessBefore As Boolean = False
                                    ' A location starting with "R:" in any case is a cell
                                    ' reference into the overhead workbook whose text holds the
                                    ' file name; e.g. "r: B4" becomes "B4" after Mid and Trim, and
                                    ' the text of that cell is used. The two padding spaces make
                                    ' Left always return two characters, so a one-character
                                    ' location is treated as a path.
                                    If Strings.Left(FileLocation.ToUpper & "  ", 2) = "R:" Then
                                        'FileLocation is a cell reference location
                                        Dim CellLoc As String = Mid(FileLocation, 3).Trim
                                        Dim V As IRange = GetRangeFromReference(CellLoc, _CallingForm.MatchingEstimate.GetOverheadWorkbook)
                                        If Not IsNothing(V) Then
                                            ' If reading the referenced cell throws, AccessBefore
                                            ' stays False and the branch ends without any message;
                                            ' a reference that resolves to Nothing ends the same
                                            ' way.
                                            Try
                                                FileLocation = V.Text.Trim
                                                AccessBefore = True
                                            Catch
                                            End Try
                                        End If
                                    Else
                                        AccessBefore = True
                                    End If

                                    If AccessBefore Then
                                        'FileLocation is a filename
                                        Dim AccessAfter As Boolean = False
                                        ' File.Exists returns False instead of throwing for most
                                        ' bad or missing paths, so the Catch reports only
                                        ' unexpected access errors. In both failure cases the
                                        ' dialog is never opened and calculation is left
                                        ' untouched.
                                        Try
                                            If File.Exists(FileLocation) Then
                                                AccessAfter = True
                                            Else
                                                common.MsgBox(My.Resources.CannotFindFile & " " & FileLocation, MsgBoxStyle.Critical)
                                            End If
                                        Catch ex As Exception
                                            common.MsgBox(My.Resources.CannotAccessFile & " " & FileLocation & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                                        End Try

                                        If AccessAfter Then
                                            ' Repainting is suspended and calculation set to
                                            ' manual before the dialog, so the global-variable
                                            ' writes that may follow do not each cause a
                                            ' recalculation; the Finally block undoes both.
                                            MyBase.BeginUpdate()
                                            ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual

                                            ' The list window is shown modally over _CallingForm
                                            ' with its title and file taken from the button
                                            ' fields, and it is disposed in the Finally whatever
                                            ' happens.
                                            Dim frmCustomersList As New frmCustomersList
                                            Try
                                                frmCustomersList.WindowName = VisibleName
                                                frmCustomersList.FileToOpen = FileLocation
                                                frmCustomersList.ShowDialog(_CallingForm)
                                                ' ReturnedData is Nothing when the dialog produced
                                                ' nothing. Only keys whose trimmed, upper-cased text
                                                ' starts with "GLV_" are written, e.g. " glv_Client"
                                                ' qualifies while "Client" is ignored; Space(4) pads
                                                ' short keys so Left always returns four characters.
                                                ' The original, untrimmed key is what gets written.
                                                If Not IsNothing(frmCustomersList.ReturnedData) Then
                                                    Dim WeSetValues As Boolean = False
                                                    For Each it As KeyValuePair(Of String, frmCustomersList.ValueSG) In frmCustomersList.ReturnedData
                                                        If Strings.Left(UCase(Trim(it.Key)) & Space(4), 4) = "GLV_" Then
                                                            'This code borrowed from CLHRD_013
                                                            Dim pType As QDAPI.Estimate.EGlobalVarType = QDAPI.Estimate.EGlobalVarType.StringType
                                                            ' Only numeric cell values become numeric global
                                                            ' variables; empty, text, logical and any other
                                                            ' value types are stored as strings.
                                                            Select Case it.Value.ValueType
                                                                Case SpreadsheetGear.ValueType.Empty, SpreadsheetGear.ValueType.Text, SpreadsheetGear.ValueType.Logical
                                                                    pType = QDAPI.Estimate.EGlobalVarType.StringType
                                                                Case SpreadsheetGear.ValueType.Number
                                                                    pType = QDAPI.Estimate.EGlobalVarType.NumericType
                                                                Case Else
                                                                    pType = QDAPI.Estimate.EGlobalVarType.StringType
                                                            End Select

                                                            Dim pAccess As QDAPI.Estimate.EGlobalVarAccess = QDAPI.Estimate.EGlobalVarAccess.Editable

                                                            pAccess = QDAPI.Estimate.EGlobalVarAccess.Editable

                                                            ' Every imported variable is written as Editable.
                                                            ' The overhead workbook is refreshed once after the
                                                            ' loop rather than after each variable.
                                                            _CallingForm.MatchingEstimate.WriteGlobalVariable(it.Key, pType, it.Value.Value, pAccess, True)
                                                            WeSetValues = True

                                                        End If
                                                    Next

                                                    ' FillWorkBookWithGlobalVariables runs only if at
                                                    ' least one GLV_ key was written, so a selection
                                                    ' without such keys leaves the overhead workbook as
                                                    ' it was.
                                                    If WeSetValues Then
                                                        _CallingForm.MatchingEstimate.FillWorkBookWithGlobalVariables(_CallingForm.MatchingEstimate.GetOverheadWorkbook())
                                                    End If
                                                End If
                                            Finally
                                                ' Each cleanup step has its own Try, so a failing
                                                ' Dispose or EndUpdate cannot skip restoring the
                                                ' calculation mode and recalculating.
                                                Try
                                                    frmCustomersList.Dispose()
                                                Catch
                                                End Try

                                                Try
                                                    MyBase.EndUpdate()
                                                Catch ex As Exception
                                                End Try
                                                ActiveWorkbookSet.Calculation = PreviousCalcMode
                                                ActiveWorkbookSet.Calculate()
                                            End Try
                                        End If
                                    End If
                                End If
                            ElseIf B.Text.Contains("|[QDV_SETTIMEFRAME]|") Then
                                ' Unlike the list branch, updates are suspended and calculation
                                ' set to manual before any parsing, so the Finally block restores
                                ' them on every path, including early validation failures and a
                                ' too-short button text.
                                Dim PreviousCalcMode As SpreadsheetGear.Calculation = ActiveWorkbookSet.Calculation
                                MyBase.BeginUpdate()
                                ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                                Dim HasFailed As Boolean = False
                                Try
                                    Dim S() As String = Split(B.Text, "|")

                                    ' Fields: S(2) start-date cell, S(3) duration cell, S(4)
                                    ' time-frame name, S(5) prompt setting, and an optional S(6)
                                    ' "ACK".
                                    If S.Length >= 6 Then
                                        If S.Length >= 7 AndAlso S(6) = "ACK" Then
                                            MustAcknowledge = True
                                        End If
                                        Dim StartDate As Date = Nothing
                                        Dim Duration As Integer = 0
                                        Dim StartDateRange As IWorkbook = Nothing

                                        Dim TimeFrames As String = S(4).Trim
                                        Dim TimeFrameFound As Boolean = False
                                        If TimeFrames <> "" Then
                                            ' The time frame is looked up across sheets marked
                                            ' TIMEFRAMEM or TIMEFRAMEW in cell IV2, skipping the
                                            ' two template sheets by name in any case. The name in
                                            ' IV4 must match S(4) ignoring case. A blank S(4)
                                            ' skips the search and so always reports the time
                                            ' frame as not found.
                                            For Each ws As SpreadsheetGear.IWorksheet In ActiveWorkbook.Worksheets
                                                Dim typOfSheet As String = ws.Cells("IV2").Text
                                                If typOfSheet = "TIMEFRAMEM" OrElse typOfSheet = "TIMEFRAMEW" Then
                                                    Dim wsNameLower As String = ws.Name.ToLower

                                                    If wsNameLower <> "TimeFrameM_Template".ToLower AndAlso wsNameLower <> "TimeFrameW_Template".ToLower Then
                                                        Dim tfName As String = ws.Cells("IV4").Text
                                                        If TimeFrames.ToUpper = tfName.ToUpper Then
                                                            TimeFrameFound = True
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                        If Not TimeFrameFound Then
                                            common.MsgBox(String.Format(My.Resources.CannotFindTimeFrame, TimeFrames), MsgBoxStyle.Exclamation)
                                            HasFailed = True
                                        End If

                                        ' Either reference may be blank or unresolved, which
                                        ' simply leaves that value at its default; only a resolved
                                        ' range of more than one cell is an error.
                                        If Not HasFailed Then
                                            Dim SRange As IRange = GetRangeFromReference(S(2), StartDateRange)
                                            If SRange IsNot Nothing Then
                                                If SRange.ColumnCount <> 1 Or SRange.RowCount <> 1 Then
                                                    'More than one cell is not supported for StartDate
                                                    common.MsgBox(My.Resources.StartDateOneCell, MsgBoxStyle.Exclamation)
                                                    HasFailed = True
                                                Else
                                                    Try
                                                        ' The cell value is read as an OLE Automation serial
                                                        ' number. A value that cannot convert is ignored,
                                                        ' StartDate keeps its default, and later checks
                                                        ' treat it as no date.
                                                        StartDate = Date.FromOADate(SRange.Cells(0, 0).Value)
                                                    Catch
                                                    End Try
                                                End If
                                            End If

                                            Dim DurationRange As IWorkbook = Nothing
                                            Dim DR As IRange = GetRangeFromReference(S(3), DurationRange)
                                            If DR IsNot Nothing Then
                                                If DR.ColumnCount <> 1 Or DR.RowCount <> 1 Then
                                                    'More than one cell is not supported for Duration
                                                    common.MsgBox(My.Resources.DurationOneCell, MsgBoxStyle.Exclamation)
                                                    HasFailed = True
                                                Else
                                                    Try
                                                        ' CInt rounds to the nearest integer with ties to
                                                        ' even, e.g. 2.6 becomes 3 and 2.5 becomes 2. A
                                                        ' value that cannot convert is ignored and leaves
                                                        ' Duration at 0.
                                                        Duration = CInt(DR.Cells(0, 0).Value)
                                                    Catch

                                                    End Try
                                                End If
                                            End If

                                            ' This fails only when both values are still at their
                                            ' defaults; a usable start date or a non-zero duration
                                            ' on its own is enough to continue.
                                            If Duration = 0 And StartDate = Nothing Then
                                                'We need to have at least one of the two values defined for this operation
                                                common.MsgBox(My.Resources.MustProvideValidDateAndDuration, MsgBoxStyle.Exclamation)
                                                HasFailed = True
                                            End If

                                            ' The time-frame name is passed upper-cased. A start
                                            ' date is applied whenever one was read, but only a
                                            ' positive duration is applied, so a negative duration
                                            ' passes the check above and is then silently skipped.
                                            If Not HasFailed AndAlso CheckIfPrompt(S(5)) Then
                                                If StartDate <> Nothing Then
                                                    _CallingForm.Cloverhead.EditStartDateOfTimeFrame(StartDate, TimeFrames.ToUpper)
                                                End If
                                                If Duration > 0 Then
                                                    _CallingForm.Cloverhead.EditDurationOfTimeFrame(Duration, TimeFrames.ToUpper)
                                                End If

                                                If MustAcknowledge Then
                                                    common.MsgBox(My.Resources.OperationSucess, MsgBoxStyle.Information)
                                                End If
                                            End If
                                        End If
                                    Else
                                        common.MsgBox(My.Resources.CannotFindCurrencySheet, MsgBoxStyle.Critical, My.Resources.General_Warning)
                                    End If
                                    ClearForeignWorkbooks()
                                Finally
                                    Try
                                        MyBase.EndUpdate()
                                    Catch ex As Exception
                                    End Try
                                    ActiveWorkbookSet.Calculation = PreviousCalcMode
                                    ActiveWorkbookSet.Calculate()
                                End Try
                            ElseIf B.Text.Contains("|[QDV_DELETEAREA]|") Then
                                ' Fields: S(2) the range to clear, S(4) exactly "FORMATSTOO"
                                ' (case-sensitive) to clear formats as well, S(5) prompt setting,
                                ' and an optional S(6) "ACK".
                                Dim S() As String = Split(B.Text, "|")
                                If S.Length >= 6 Then
                                    If S.Length >= 7 AndAlso S(6) = "ACK" Then
                                        MustAcknowledge = True
                                    End If

                                    Dim Sheet1Range As IWorkbook = Nothing
                                    Dim InputRange As IRange = GetRangeFromReference(S(2), Sheet1Range)
                                    If InputRange IsNot Nothing Then
                                        ' A range on a sheet that IsUserSheet rejects is refused
                                        ' before any prompt.
                                        If Not QDAPI.Estimate.IsUserSheet(InputRange.Worksheet) Then
                                            common.MsgBox(My.Resources.CannotWriteToNativeSheets, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                        ElseIf CheckIfPrompt(S(5)) Then
                                            ' Protection is lifted for the whole clear and
                                            ' restored after both paths below whenever PW recorded
                                            ' it was on.
                                            Dim PW As Boolean = InputRange.Worksheet.ProtectContents()
                                            InputRange.Worksheet.Unprotect("")
                                            ' A range in another workbook, signalled by
                                            ' Sheet1Range no longer being Nothing, is cleared
                                            ' directly and that workbook saved, with no undo
                                            ' entry; contents are cleared first, then formats.
                                            If Sheet1Range IsNot Nothing Then
                                                Try
                                                    InputRange.ClearContents()

                                                    If S(4) = "FORMATSTOO" Then
                                                        InputRange.ClearFormats()
                                                    End If
                                                    If PW Then
                                                        InputRange.Worksheet.Protect("")
                                                    End If
                                                    Sheet1Range.Save()
                                                    If MustAcknowledge Then
                                                        common.MsgBox(My.Resources.OperationSucess, MsgBoxStyle.Information)
                                                    End If
                                                Catch ex As Exception
                                                    common.MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                                End Try
                                            Else
                                                ' In the view's own workbook the clear goes through
                                                ' CommandLauncher inside one undo transaction named
                                                ' after the button label, formats before contents.
                                                ' Without CommandLauncher the range is cleared
                                                ' directly and the change is not recorded for undo.
                                                Try
                                                    MyBase.BeginUpdate()
                                                    If CommandLauncher IsNot Nothing Then
                                                        If CommandLauncher.clundo IsNot Nothing Then
                                                            CommandLauncher.clundo.BeginTransaction(String.Format(My.Resources.Button, BName))
                                                        End If
                                                        If S(4) = "FORMATSTOO" Then
                                                            CommandLauncher.ExcelClearFormats(InputRange)
                                                        End If
                                                        CommandLauncher.ExcelClearContents(InputRange)
                                                        If CommandLauncher.clundo IsNot Nothing Then
                                                            CommandLauncher.clundo.CommitTransaction()
                                                        End If
                                                    Else
                                                        If S(4) = "FORMATSTOO" Then
                                                            InputRange.ClearFormats()
                                                        End If
                                                        InputRange.ClearContents()
                                                    End If
                                                    If MustAcknowledge Then
                                                        common.MsgBox(My.Resources.OperationSucess, MsgBoxStyle.Information)
                                                    End If

                                                Catch ex As Exception
                                                    common.MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                                Finally
                                                    MyBase.EndUpdate()
                                                End Try
                                            End If
                                            If PW Then
                                                InputRange.Worksheet.Protect("")
                                            End If

                                        End If
                                    End If
                                End If
                                ClearForeignWorkbooks()
                            ElseIf B.Text.Contains("|[QDV_SETCURRENCYRATE]|") Then
                                ' Calculation mode and repainting are saved and suspended before
                                ' parsing; the Finally block restores both and recalculates, even
                                ' after a validation stop or an exception.
                                Dim PreviousCalcMode As SpreadsheetGear.Calculation = ActiveWorkbookSet.Calculation
                                Try
                                    MyBase.BeginUpdate()
                                    ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual

                                    Dim S() As String = Split(B.Text, "|")
                                    If S.Length >= 6 Then
                                        If S.Length >= 7 AndAlso S(6) = "ACK" Then
                                            MustAcknowledge = True
                                        End If

                                        Dim Sheet1Range As IWorkbook = Nothing
                                        ' S(2) must be a two-column range: column 0 holds currency
                                        ' codes and column 1 their new rates, one currency per
                                        ' row.
                                        Dim InputRange As IRange = GetRangeFromReference(S(2), Sheet1Range)
                                        If InputRange IsNot Nothing Then
                                            If InputRange.ColumnCount <> 2 Or InputRange.RowCount < 0 Then
                                                'The InputRange should have 2 columns and at least one row
                                                common.MsgBox(My.Resources.SourceShouldHave2Columns, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                            Else
                                                ' The target is the first sheet that IsUserSheet
                                                ' rejects and that has "CURRENCIES" in IV2; user
                                                ' sheets are never considered, even with that
                                                ' marker.
                                                Dim CurrencySheet As IWorksheet = Nothing
                                                For i As Integer = 0 To ActiveWorkbook.Worksheets.Count - 1
                                                    If Not QDAPI.Estimate.IsUserSheet(ActiveWorkbook.Worksheets(i)) Then
                                                        If ActiveWorkbook.Worksheets(i).Cells("IV2").Text = "CURRENCIES" Then
                                                            CurrencySheet = ActiveWorkbook.Worksheets(i)
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                                If Not IsNothing(CurrencySheet) Then
                                                    Dim StopProcess As Boolean = False
                                                    ' Every row is validated before anything is written,
                                                    ' so one bad row stops the whole update. The code in
                                                    ' F3 of the currency sheet is the master currency,
                                                    ' whose rate must be exactly 1, e.g. a row EUR with
                                                    ' 1.1 fails when F3 reads eur. Other rates must be
                                                    ' above zero, and a rate CDbl cannot convert reports
                                                    ' RateIsWrong. An empty rate cell converts to 0, so
                                                    ' a blank row also stops the update.
                                                    For RowIDX As Integer = 0 To InputRange.RowCount - 1
                                                        Dim c As String = Trim(UCase(InputRange.Cells(RowIDX, 0).Text))
                                                        Dim d As Double = 0
                                                        Try
                                                            d = CDbl(InputRange.Cells(RowIDX, 1).Value)
                                                            If UCase(Trim(CurrencySheet.Cells("F3").Text)) = c And d <> 1 Then
                                                                common.MsgBox(String.Format(My.Resources.CannotSetRateToMaster, c), MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                                                StopProcess = True
                                                                Exit For
                                                            ElseIf d <= 0 Then
                                                                common.MsgBox(My.Resources.CurRateShouldBeGraterThanZero & " " & c, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                                                StopProcess = True
                                                                Exit For
                                                            End If
                                                        Catch
                                                            common.MsgBox(My.Resources.RateIsWrong & " " & c, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                                            StopProcess = True
                                                            Exit For
                                                        End Try
                                                    Next
                                                    If Not StopProcess AndAlso CheckIfPrompt(S(5)) Then
                                                        Dim PW As Boolean = CurrencySheet.ProtectContents()
                                                        CurrencySheet.Unprotect("")
                                                        ' For input in the view's own workbook the writes go
                                                        ' into one undo transaction. When the input came
                                                        ' from another workbook the undo stack is reset
                                                        ' instead, because those rates are then assigned
                                                        ' directly.
                                                        If IsNothing(Sheet1Range) Then
                                                            If CommandLauncher IsNot Nothing AndAlso CommandLauncher.clundo IsNot Nothing Then
                                                                CommandLauncher.clundo.BeginTransaction(String.Format(My.Resources.Button, BName))
                                                            End If
                                                        ElseIf CommandLauncher IsNot Nothing AndAlso CommandLauncher.clundo IsNot Nothing Then
                                                            CommandLauncher.clundo.InitUndoStack()
                                                        End If
                                                        For RowIDX As Integer = 0 To InputRange.RowCount - 1
                                                            Dim c As String = Trim(UCase(InputRange.Cells(RowIDX, 0).Text))
                                                            If c <> "" Then
                                                                ' Currency rows are scanned from zero-based row 11
                                                                ' (sheet row 12) until the row whose column IV
                                                                ' (index 255) reads "TOTAL CORE ESTIMATE", matching
                                                                ' the code in column A. The rate goes to column C
                                                                ' (index 2). Only the first matching row is updated,
                                                                ' and a code with no row is skipped without a
                                                                ' message.
                                                                For i As Integer = 11 To 65536
                                                                    If CurrencySheet.Cells(i, 255).Text = "TOTAL CORE ESTIMATE" Then
                                                                        Exit For
                                                                    ElseIf UCase(Trim(CurrencySheet.Cells(i, 0).Text)) = c Then
                                                                        Dim d As Double = CDbl(InputRange.Cells(RowIDX, 1).Value)

                                                                        ' With CommandLauncher and input from this workbook,
                                                                        ' the rate is copied and pasted as values so the
                                                                        ' change joins the undo transaction. Input from
                                                                        ' another workbook is assigned directly, and without
                                                                        ' CommandLauncher the validated Double is written.
                                                                        If CommandLauncher IsNot Nothing Then
                                                                            If IsNothing(Sheet1Range) Then
                                                                                CommandLauncher.ExcelCopy(InputRange.Cells(RowIDX, 1))
                                                                                CommandLauncher.ExcelPasteSpecial(CurrencySheet.Cells(i, 2), SpreadsheetGear.PasteType.Values)
                                                                            Else
                                                                                CurrencySheet.Cells(i, 2).Value = InputRange.Cells(RowIDX, 1).Value
                                                                            End If
                                                                        Else
                                                                            CurrencySheet.Cells(i, 2).Value = d
                                                                        End If
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                        ' The transaction is committed under the same
                                                        ' condition that opened it, so input from another
                                                        ' workbook never commits one.
                                                        If IsNothing(Sheet1Range) AndAlso CommandLauncher IsNot Nothing AndAlso CommandLauncher.clundo IsNot Nothing Then
                                                            CommandLauncher.clundo.CommitTransaction()
                                                        End If
                                                        If PW Then
                                                            CurrencySheet.Protect("")
                                                        End If
                                                        If MustAcknowledge Then
                                                            common.MsgBox(My.Resources.OperationSucess, MsgBoxStyle.Information)
                                                        End If
                                                    End If
                                                Else
                                                    common.MsgBox(My.Resources.CannotFindCurrencySheet, MsgBoxStyle.Critical, My.Resources.General_Warning)
                                                End If
                                            End If
                                        End If
                                    End If
                                    ClearForeignWorkbooks()
                                Finally
                                    Try
                                        MyBase.EndUpdate()
                                    Catch ex As Exception
                                    End Try
                                    ActiveWorkbookSet.Calculation = PreviousCalcMode
                                    ActiveWorkbookSet.Calculate()
                                End Try
                            ElseIf B.Text.Contains("|[QDV_SETCALCULATIONMODE]|") Then
                                Dim S() As String = Split(B.Text, "|")
                                If S.Length >= 6 Then
                                    If S.Length >= 7 AndAlso S(6) = "ACK" Then
                                        MustAcknowledge = True
                                    End If

                                    Dim HasFailed As Boolean = False
                                    ' Nothing below runs unless CheckIfPrompt returns True, so a
                                    ' declined prompt leaves O3 and the summary sheet untouched.
                                    If CheckIfPrompt(S(5)) Then
                                        Dim SummarySheet As IWorksheet = GetSummarySheet()
                                        'This type of Button will only operate when the focus is on the Summary Sheet
                                        Select Case S(2)
                                            Case "OVERHEADONLY"
                                                If SummarySheet.Range("O3").Value = 1 Then
                                                    'AlreadySetToOverhead
                                                    common.MsgBox(My.Resources.CurrentModeSetTo & " " & My.Resources.OVHXLS_OverheadOnly, MsgBoxStyle.Exclamation)
                                                    HasFailed = True
                                                Else
                                                    SummarySheet.Unprotect("")
                                                    SummarySheet.Range("O3").Value = 1
                                                    SummarySheet.Protect("")
                                                End If
                                            Case "OVERHEADFACTORS"
                                                If SummarySheet.Range("O3").Value = 2 Then
                                                    common.MsgBox(My.Resources.CurrentModeSetTo & " " & My.Resources.OVHXLS_Overhead_Factors, MsgBoxStyle.Exclamation)
                                                    HasFailed = True
                                                Else
                                                    SummarySheet.Unprotect("")
                                                    SummarySheet.Range("O3").Value = 2
                                                    SummarySheet.Protect("")
                                                End If
                                            Case "FIXEDFACTORS"
                                                If SummarySheet.Range("O3").Value = 3 Then
                                                    common.MsgBox(My.Resources.CurrentModeSetTo & " " & My.Resources.OVHXLS_FixedFactors, MsgBoxStyle.Exclamation)
                                                    HasFailed = True
                                                Else
                                                    SummarySheet.Unprotect("")
                                                    SummarySheet.Range("O3").Value = 3
                                                    SummarySheet.Protect("")
                                                End If
                                            Case "CALCULATEDFACTORS"
                                                If SummarySheet.Range("O3").Value = 4 Then
                                                    common.MsgBox(My.Resources.CurrentModeSetTo & " " & My.Resources.OVHXLS_CalculatedFactors, MsgBoxStyle.Exclamation)
                                                    HasFailed = True
                                                Else
                                                    SummarySheet.Unprotect("")
                                                    SummarySheet.Range("O3").Value = 4
                                                    SummarySheet.Protect("")
                                                End If
                                            Case Else
                                                common.MsgBox(My.Resources.CalcModeUnknown, MsgBoxStyle.Critical)
                                                HasFailed = True
                                        End Select
                                        If Not HasFailed Then

                                            Dim EstimatePropagation As Integer = 0
                                            ' S(3) maps to the propagation code handed to
                                            ' Cloverhead: ASK 0, ALWAYS 1, NEVER 2, FORMULAS 3.
                                            ' Any other text keeps 0, the same as ASK.
                                            Select Case S(3)
                                                Case "ASK"
                                                    EstimatePropagation = 0
                                                Case "ALWAYS"
                                                    EstimatePropagation = 1
                                                Case "NEVER"
                                                    EstimatePropagation = 2
                                                Case "FORMULAS"
                                                    EstimatePropagation = 3
                                            End Select

                                            ' This branch only writes O3 and arms the timer with a
                                            ' 100 ms interval, storing the propagation code and
                                            ' the acknowledgement flag on Cloverhead; it neither
                                            ' applies the mode change itself nor shows the success
                                            ' message.
                                            _CallingForm.Cloverhead.ChangeCalcModeTimer.Interval = 100
                                            'frmMain.ChangeCalcModeTimer.Enabled = False does Not work, it needs beta  frmMain.ChangeCalcModeTimer.Enabled = True Though.
                                            _CallingForm.Cloverhead.ChangeCalcModeTimer.Enabled = True
                                            _CallingForm.Cloverhead.CalledFromAdditionalShape = True 'Overrides the TIMER flag held AS TRUE. This prevents a double click of the button from messing up the Timer processing.
                                            _CallingForm.Cloverhead.FactorPropagation = EstimatePropagation
                                            _CallingForm.Cloverhead.MustPostAcknoledgeMessageOnFactorChange = MustAcknowledge
                                        End If
                                        ' The summary sheet is protected again on every path after
                                        ' the prompt, including failed selections that never
                                        ' unprotected it.
                                        SummarySheet.Protect("")
                                    End If
                                End If
                            ElseIf B.Text.Contains("|[QDV_SETTARGETVALUEFLAG]|") Then
                                Dim S() As String = Split(B.Text, "|")
                                If S.Length >= 6 Then
                                    If S.Length >= 7 AndAlso S(6) = "ACK" Then
                                        MustAcknowledge = True
                                    End If

                                    Dim HasFailed As Boolean = False
                                    If CheckIfPrompt(S(5)) Then
                                        Dim SummarySheet As IWorksheet = GetSummarySheet()
                                        'This type of Button will only operate when the focus is on the Summary Sheet
                                        Dim SetToTarget As Boolean = False
                                        ' Q3 holds the target-value flag: 2 for USETARGETVALUE and
                                        ' 1 for DONTUSETARGETVALUE. Choosing the value already
                                        ' set, or an unknown name, stops with a message; otherwise
                                        ' Q3 is written and EstimateCalc is told the new setting.
                                        Select Case S(2)
                                            Case "USETARGETVALUE"
                                                If SummarySheet.Range("Q3").Value = 2 Then
                                                    common.MsgBox(My.Resources.CurrentTargetValueFlagSetTo & " " & My.Resources.General_Yes, MsgBoxStyle.Exclamation)
                                                    HasFailed = True
                                                Else
                                                    SummarySheet.Unprotect("")
                                                    SummarySheet.Range("Q3").Value = 2
                                                    SummarySheet.Protect("")
                                                    SetToTarget = True
                                                End If
                                            Case "DONTUSETARGETVALUE"
                                                If SummarySheet.Range("Q3").Value = 1 Then
                                                    common.MsgBox(My.Resources.CurrentTargetValueFlagSetTo & " " & My.Resources.General_No, MsgBoxStyle.Exclamation)
                                                    HasFailed = True
                                                Else
                                                    SummarySheet.Unprotect("")
                                                    SummarySheet.Range("Q3").Value = 1
                                                    SummarySheet.Protect("")
                                                    SetToTarget = False
                                                End If
                                            Case Else
                                                common.MsgBox(My.Resources.WrongTargetValueMode, MsgBoxStyle.Critical)
                                                HasFailed = True
                                        End Select
                                        If Not HasFailed Then
                                            _CallingForm.EstimateCalc.SetMustHandleTargetValue(SetToTarget)
                                            If MustAcknowledge Then
                                                common.MsgBox(My.Resources.OperationSucess, MsgBoxStyle.Information)
                                            End If

                                        End If
                                        ' Like the calculation-mode branch, the summary sheet is
                                        ' reprotected on every path once the prompt was accepted.
                                        SummarySheet.Protect("")
                                    End If
                                End If
                            ElseIf B.Text.Contains("|[QDV_SETCOMPENSATION]|") Then
                                Dim S() As String = Split(B.Text, "|")
                                ' Only S(2) is read, so more than two fields suffice, and there is
                                ' no prompt or acknowledgement in this branch.
                                If S.Length > 2 Then
                                    Dim CM As String = S(2).Trim
                                    ' The first and second characters of S(2) set the first two
                                    ' flags when they are an upper-case "X", e.g. "X" gives True
                                    ' and False and "-X" gives False and True. The padding keeps
                                    ' both positions present for short strings, and the third flag
                                    ' is always passed as False.
                                    Dim MVF As Boolean = IIf(Mid(CM & "  ", 1, 1) = "X", True, False)
                                    Dim MVFC As Boolean = IIf(Mid(CM & "  ", 2, 1) = "X", True, False)
                                    Dim MVFT As Boolean = False
                                    _CallingForm.Cloverhead.PopUpCompensationModes(MVF, MVFC, MVFT)
                                End If
                            ElseIf B.Text.Contains("|[QDV_RUNMACRO]|") Then
                                Dim S() As String = Split(B.Text, "|")
                                If S.Length > 2 Then
                                    Dim MacroName As String = S(2).Trim
                                    ' A blank macro name does nothing. The placeholder "{External
                                    ' Macro}" is replaced by "#EXTERNAL#" plus the trimmed S(3),
                                    ' e.g. S(3) " Tools.Run " gives "#EXTERNAL#Tools.Run"; without
                                    ' S(3) the placeholder itself is passed on.
                                    If MacroName <> "" Then
                                        If MacroName = "{External Macro}" AndAlso S.Length > 3 Then
                                            MacroName = "#EXTERNAL#" & S(3).Trim
                                        End If
                                        _CallingForm.RunMacroFromFunctionButton(MacroName)
                                    End If

                                End If
                            ElseIf B.Text.Contains("|[QDV_COPYPASTEVALUE]|") Then
                                Dim S() As String = Split(B.Text, "|")
                                If S.Length >= 6 Then
                                    If S.Length >= 7 AndAlso S(6) = "ACK" Then
                                        MustAcknowledge = True
                                    End If

                                    ' Fields: S(2) source, S(3) destination, S(4) exactly
                                    ' "FORMATSTOO" to copy formats too, S(5) prompt setting, and
                                    ' an optional S(6) "ACK". Only the destination sheet is
                                    ' checked with IsUserSheet; the source may be on any sheet.
                                    Dim SourceWS As IWorkbook = Nothing
                                    Dim SRange As IRange = GetRangeFromReference(S(2), SourceWS)
                                    Dim DestinationWS As IWorkbook = Nothing
                                    Dim DRange As IRange = GetRangeFromReference(S(3), DestinationWS)
                                    If SRange IsNot Nothing AndAlso DRange IsNot Nothing Then
                                        If Not QDAPI.Estimate.IsUserSheet(DRange.Worksheet) Then
                                            common.MsgBox(My.Resources.CannotWriteToNativeSheets, MsgBoxStyle.Exclamation, My.Resources.General_Information)
                                        ElseIf CheckIfPrompt(S(5)) Then
                                            ' The destination's prior protection is kept in PW and
                                            ' restored after either path below. In the
                                            ' other-workbook path it is also restored before
                                            ' saving, so the saved workbook keeps its protection.
                                            Dim PW As Boolean = DRange.Worksheet.ProtectContents()
                                            DRange.Worksheet.Unprotect("")
                                            ' When either range is in another workbook, the copy
                                            ' is done directly with Range.Copy and is not recorded
                                            ' as an undo step. Values are pasted before formats
                                            ' here. If the destination is in this workbook, the
                                            ' undo stack is reset; otherwise the destination
                                            ' workbook is saved. In this path the
                                            ' partial-merged-cell error gets a translated warning;
                                            ' any other exception shows its own message.
                                            If SourceWS IsNot Nothing Or DestinationWS IsNot Nothing Then
                                                Try
                                                    SRange.Copy(DRange, SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                                                    If S(4) = "FORMATSTOO" Then
                                                        SRange.Copy(DRange, SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)
                                                    End If
                                                    If IsNothing(DestinationWS) Then
                                                        If CommandLauncher IsNot Nothing AndAlso CommandLauncher.clundo IsNot Nothing Then
                                                            CommandLauncher.clundo.InitUndoStack()
                                                        End If
                                                    Else
                                                        If PW Then
                                                            DRange.Worksheet.Protect("")
                                                        End If
                                                        DestinationWS.Save()
                                                    End If
                                                    If MustAcknowledge Then
                                                        common.MsgBox(My.Resources.OperationSucess, MsgBoxStyle.Information)
                                                    End If
                                                Catch Ex As Exception
                                                    If Ex.Message.Contains("Operation is not valid for a partial merged cell") Then
                                                        common.MsgBox(My.Resources.OperationNotValidOnMerged, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                                    Else
                                                        common.MsgBox(Ex.Message, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                                    End If
                                                End Try
                                            Else
                                                ' In the view's own workbook the copy goes through
                                                ' CommandLauncher as one undo transaction named
                                                ' after the button, pasting formats before values,
                                                ' the reverse of the order used for other workbooks.
                                                ' Without CommandLauncher, Range.Copy is used in the
                                                ' same formats-then-values order, with no undo
                                                ' entry.
                                                Try
                                                    MyBase.BeginUpdate()
                                                    If CommandLauncher IsNot Nothing Then
                                                        If CommandLauncher.clundo IsNot Nothing Then
                                                            CommandLauncher.clundo.BeginTransaction(String.Format(My.Resources.Button, BName))
                                                        End If
                                                        CommandLauncher.ExcelCopy(SRange)
                                                        If S(4) = "FORMATSTOO" Then
                                                            CommandLauncher.ExcelPasteSpecial(DRange, SpreadsheetGear.PasteType.Formats)
                                                        End If
                                                        CommandLauncher.ExcelPasteSpecial(DRange, SpreadsheetGear.PasteType.Values)
                                                        If CommandLauncher.clundo IsNot Nothing Then
                                                            CommandLauncher.clundo.CommitTransaction()
                                                        End If
                                                    Else
                                                        If S(4) = "FORMATSTOO" Then
                                                            SRange.Copy(DRange, SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)
                                                        End If
                                                        SRange.Copy(DRange, SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                                                    End If
                                                    If MustAcknowledge Then
                                                        common.MsgBox(My.Resources.OperationSucess, MsgBoxStyle.Information, My.Resources.General_Information)
                                                    End If
                                                Catch ex As Exception
                                                    common.MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                                Finally
                                                    MyBase.EndUpdate()
                                                End Try
                                            End If
                                            If PW Then
                                                DRange.Worksheet.Protect("")
                                            End If
                                        End If
                                    End If
                                End If
                                ' Called at the end of this branch on every path, including a
                                ' too-short button text or unresolved ranges.
                                ClearForeignWorkbooks()
                            End If
                        End If
                    End If

            End Select
            ' Reached after every non-SetDepth shape action, whether a button command ran, was
            ' refused or failed, so the base class still processes the event.
            MyBase.OnShapeAction(e)
        End If
    End Sub

End Class
