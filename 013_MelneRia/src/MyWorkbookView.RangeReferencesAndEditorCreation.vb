Option Explicit On
Imports System.IO
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports QDAPI

Partial Public Class MyWorkbookView
    Inherits WorkbookView

    ''' <summary>
    ''' Returns the summary sheet if existing or nothing.
    ''' </summary>
    Private Function GetSummarySheet() As IWorksheet
        For Each sheet As IWorksheet In ActiveWorkbook.Worksheets
            ' The summary sheet is recognised by the text "SUMMARY" in IV2, not by its name. The
            ' first such sheet is returned.
            If sheet.Cells("IV2").Text = "SUMMARY" Then Return sheet
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Empties ForeignWorkbook variable.
    ''' </summary>
    Private Sub ClearForeignWorkbooks()
        ' Only the references are dropped; no workbook is closed here.
        If Not IsNothing(ForeignWorkbook) Then
            For k = 0 To ForeignWorkbook.Length - 1
                ForeignWorkbook(k) = Nothing
            Next
        End If
        ForeignWorkbook = Nothing
    End Sub
    ''' <summary>
    ''' Asks the user to confirm the given text, or the text of the cell it references (R:...).
    ''' </summary>
    ''' <param name="StringGiven">String giving formula to check.</param>
    ''' <returns>True if confirmed by the user or nothing to check.</returns>
    Private Function CheckIfPrompt(StringGiven As String) As Boolean

        Dim StringArray As String = ""

        'following code arrangement allows for empty line skipping and multiline formula on prompt 
        If Trim(StringGiven) <> "" Then
            If StrComp(Strings.Left(Trim(StringGiven), 2), "R:") = 0 Then
                ' Once "R:" is removed, the remainder takes the direct branch of
                ' GetRangeFromReference unless the string began with "R:R:". The referenced cell's
                ' own text is then what is shown.
                StringGiven = Strings.Mid(Trim(StringGiven), 3)
                Dim DiffRangeBook As IWorkbook = Nothing
                Dim TheRange As IRange = GetRangeFromReference(StringGiven, DiffRangeBook)
                ' An unresolved reference returns False, the same as Cancel.
                If IsNothing(TheRange) Then Return False
                ' The reference must cover exactly one cell.
                If TheRange.ColumnCount <> 1 Or TheRange.RowCount <> 1 Then
                    Common.MsgBox(String.Format(My.Resources.RangeMustMatchOneCell, StringGiven), MsgBoxStyle.Exclamation, My.Resources.General_Information)
                    Return False
                End If
                StringArray = Trim(TheRange.Text)
            Else
                StringArray = Trim(StringGiven)
            End If
            ' If the referenced cell is empty, nothing is asked and True is returned.
            If StrComp(StringArray, "") <> 0 Then
                If Common.MsgBox(StringArray, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, My.Resources.General_Confirmation, MsgBoxResult.Ok) = MsgBoxResult.Ok Then
                    Return True
                Else
                    Return False
                End If
            End If
            Return True
        End If
        Return True
    End Function
    ''' <summary>
    ''' Transforms InitialRange with separation between workbook name and range address: one string for
    ''' range part and one other for workbook name. This function is used to decompose a range
    ''' reference as [MyWorkbook]Sheet3!A3
    ''' </summary>
    ''' <param name="InitRange">Range part in a string.</param>
    ''' <param name="WorkbookPath">Workbook part as string.</param>
    ''' <returns>Returns "" if input InitRange doesn'T include [] to enclose workbook name.</returns>
    Private Function RemoveWorkbookPart(InitRange As String, ByRef WorkbookPath As String) As String
        WorkbookPath = ""
        RemoveWorkbookPart = InitRange
        ' The added space keeps the test valid on empty input. Without a closing "]" the input
        ' comes back unchanged and WorkbookPath stays empty.
        If StrComp(Strings.Left(InitRange & " ", 1), "[") = 0 Then
            If InStr(InitRange, "]") > 1 Then
                ' For "[Book.xlsx]Sheet3!A3" the "]" is at position 11, so Mid(s, 2, 9) gives
                ' "Book.xlsx" and the rest becomes "Sheet3!A3".
                WorkbookPath = Trim(Strings.Mid(InitRange, 2, InStr(InitRange, "]") - 2))
                RemoveWorkbookPart = Trim(Strings.Mid(InitRange, InStr(InitRange, "]") + 1))
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns range with address in InitialRange from Workbook in WorkbookPart (that is an existing path to a file).
    '''  Sets ReturnedWorkbook by the workbook from which range is returned.
    ''' </summary>
    ''' <param name="WorkbookPart">Part of worbook.</param>
    ''' <param name="InitialRange">Range in worbook.</param>
    ''' <param name="ReturnedWorkbook">Workbook variable that will be set when specified sheet found in WorkbookPart.
    ''' Nothing if can't be read.</param>
    ''' <returns>Range from workbook in workbookpart or Nothing if couldn''t be read or no sheets in it.</returns>
    Private Function GetForeignWorkbookRange(WorkbookPart As String, InitialRange As String, ByRef ReturnedWorkbook As IWorkbook) As IRange
        ' A missing file shows a message, returns Nothing and clears ReturnedWorkbook. Read errors
        ' do the same in the Catch.
        If File.Exists(WorkbookPart) Then
            Try
                Dim MyCultureInfo As New System.Globalization.CultureInfo(My.Application.Culture.Name)
                Dim NewWorkbook As IWorkbook = Nothing
                If IsNothing(ForeignWorkbook) Then
                    ReDim ForeignWorkbook(0)
                    NewWorkbook = ForeignWorkbook(0)
                Else
                    For k = 0 To ForeignWorkbook.Length - 1
                        If Not IsNothing(ForeignWorkbook(k)) Then
                            If StrComp(ForeignWorkbook(k).FullName.ToLower.Trim, WorkbookPart.ToLower.Trim) = 0 Then
                                NewWorkbook = ForeignWorkbook(k)
                                Exit For
                            End If
                        End If
                    Next
                    If IsNothing(NewWorkbook) Then
                        ReDim Preserve ForeignWorkbook(ForeignWorkbook.Length)
                        NewWorkbook = ForeignWorkbook(ForeignWorkbook.Length - 1)
                    End If
                End If
                ' The file is read with a CultureInfo built from the application culture name, so
                ' numbers and separators in it are parsed as in the application.
                NewWorkbook = Factory.GetWorkbook(WorkbookPart, MyCultureInfo)
                ReturnedWorkbook = NewWorkbook
                Dim TheSheet As IWorksheet = Nothing
                TheSheet = GetSheetFromText(InitialRange, NewWorkbook)
                If IsNothing(TheSheet) Then Return Nothing
                Return TheSheet.Range(InitialRange)
            Catch ex As Exception
                Common.MsgBox(String.Format(My.Resources.UnableToReadFrom, WorkbookPart) & vbCrLf & vbCrLf & ex.Message, _
                       MsgBoxStyle.Exclamation, My.Resources.General_Information)
                ReturnedWorkbook = Nothing
                Return Nothing
            End Try
        Else
            Common.MsgBox(String.Format(My.Resources.FileIntReachable, WorkbookPart), MsgBoxStyle.Exclamation, My.Resources.General_Information)
            ReturnedWorkbook = Nothing
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns range specified as R:[MyBook]Sheet3!A3 from ActiveWorkbook or any other open workbook
    ''' or Nothing if it can't be read. Sets ReturnedWorkbook to the foreign workbook, if one.
    ''' </summary>
    ''' <param name="RangeAsText">R:[MyBook]Sheet3!A3 or print(A3:C22,MySheet).</param>
    ''' <param name="ReturnedWorkbook">Foreign Workbook only if the range is from a foreign workbook. Nothing
    ''' if workbook not found.</param>
    ''' <returns>Range referenced or Nothing if range isn't valid or workbook or sheet not existing. </returns>
    Private Function GetRangeFromReference(RangeAsText As String, ByRef ReturnedWorkbook As IWorkbook) As IRange
        Dim TheRange As IRange = Nothing
        ' With the R: prefix the reference is resolved twice, and the range named by the first
        ' cell's text is returned. "R:Sheet1!B2" where B2 reads "Sheet3!A3" yields Sheet3!A3.
        If StrComp(Strings.Left(RangeAsText & Space(2), 2), "R:") = 0 Then
            Dim RangeValue As String = ""
            Dim FullRange As IRange = Nothing
            Try
                Dim InitialRange As String = ""
                Dim TheWorkbook As IWorkbook
                Dim NewRangeAsText As String = Trim(Strings.Mid(RangeAsText, 3))
                ' InitialRange receives the workbook path here, and NewRangeAsText keeps only the
                ' sheet and address.
                NewRangeAsText = RemoveWorkbookPart(NewRangeAsText, InitialRange)
                If StrComp(InitialRange, "") = 0 Then
                    Dim TheSheet0 As IWorksheet = GetSheetFromText(NewRangeAsText, ActiveWorkbook)
                    If IsNothing(TheSheet0) Then Return Nothing
                    ' GetSheetFromText has stripped the sheet part from NewRangeAsText, so Range
                    ' receives the bare address.
                    FullRange = TheSheet0.Range(NewRangeAsText)
                Else
                    TheWorkbook = Nothing
                    FullRange = GetForeignWorkbookRange(InitialRange, NewRangeAsText, TheWorkbook)
                    If IsNothing(FullRange) Then Return Nothing
                End If
            Catch ex As Exception
                Common.MsgBox(String.Format(My.Resources.RangeIsNotValid, Trim(Strings.Mid(RangeAsText, 3))), MsgBoxStyle.Exclamation, _
                           My.Resources.General_Information)
                Return Nothing
            End Try
            Try
                Dim InitialRange As String = ""
                RangeValue = Trim(FullRange.Text)
                Dim TheWorkbook As IWorkbook
                RangeValue = RemoveWorkbookPart(RangeValue, InitialRange)
                If StrComp(InitialRange, "") = 0 Then
                    Dim TheSheet1 As IWorksheet = GetSheetFromText(RangeValue, ActiveWorkbook)
                    If IsNothing(TheSheet1) Then Return Nothing
                    TheRange = TheSheet1.Range(RangeValue)
                Else
                    TheWorkbook = Nothing
                    TheRange = GetForeignWorkbookRange(InitialRange, RangeValue, TheWorkbook)
                    If IsNothing(TheRange) Then Return Nothing
                    ' ReturnedWorkbook is set only when the final range lies in another file. For
                    ' the active workbook it keeps the value the caller passed in.
                    ReturnedWorkbook = TheWorkbook
                End If
            Catch ex As Exception
                Common.MsgBox(String.Format(My.Resources.RangeIsNotValid, RangeValue), MsgBoxStyle.Exclamation, _
                   My.Resources.General_Information)
                Return Nothing
            End Try
        Else
            Try
                Dim InitialRange As String = ""
                Dim TheWorkbook As IWorkbook
                Dim NewRangeAsText As String = RemoveWorkbookPart(RangeAsText, InitialRange)
                If StrComp(InitialRange, "") = 0 Then
                    Dim TheSheet As IWorksheet = GetSheetFromText(NewRangeAsText, ActiveWorkbook)
                    If IsNothing(TheSheet) Then Return Nothing
                    TheRange = TheSheet.Range(NewRangeAsText)
                Else
                    TheWorkbook = Nothing
                    TheRange = GetForeignWorkbookRange(InitialRange, NewRangeAsText, TheWorkbook)
                    If IsNothing(TheRange) Then Return Nothing
                    ReturnedWorkbook = TheWorkbook
                End If
            Catch ex As Exception
                Common.MsgBox(String.Format(My.Resources.RangeIsNotValid, RangeAsText), MsgBoxStyle.Exclamation, _
                       My.Resources.General_Information)
                Return Nothing
            End Try
        End If
        Return TheRange
    End Function
    ''' <summary>
    ''' Returns sheet from TextForRange if specified as ‘MySheet'!$A$4, Sheet2!B3:C2.
    ''' Sheet is searched in workbook TheWorkbook.
    ''' </summary>
    ''' <param name="TextForRange">Name of the sheet followed by ! and range address (it includes
    ''' rangeaddress; see examples above).
    ''' If successfull, TextForRange is returned. If not, range is unchanged.</param>
    ''' <param name="TheWorkbook">Workbook in which sheet is searched.</param>
    ''' <returns>Sheet if it is found in TheWorkbook, nothing if not.</returns>
    Private Function GetSheetFromText(ByRef TextForRange As String, TheWorkbook As IWorkbook) As IWorksheet
        GetSheetFromText = Nothing
        Dim CouldBeReturned As String = TextForRange
        Dim MySheetForRange As String = ""
        ' A "!" in the first position is not taken as a separator, so the whole text is used as an
        ' address on the active sheet.
        If InStr(CouldBeReturned, "!") > 1 Then
            MySheetForRange = Trim(Strings.Left(CouldBeReturned, InStr(CouldBeReturned, "!") - 1))
            ' Quotes are stripped from each end separately: "'My Sheet'!$A$4" gives sheet My Sheet
            ' and address $A$4.
            If StrComp(Strings.Left(MySheetForRange & " ", 1), "'") = 0 Then
                MySheetForRange = Trim(Strings.Mid(MySheetForRange, 2))
            End If
            If StrComp(Strings.Right(" " & MySheetForRange, 1), "'") = 0 Then
                MySheetForRange = Trim(Strings.Left(MySheetForRange, Len(MySheetForRange) - 1))
            End If
            CouldBeReturned = Trim(Strings.Mid(CouldBeReturned, InStr(CouldBeReturned, "!") + 1))
        End If
        ' Without a sheet name, the workbook's active sheet is used and TextForRange comes back
        ' unchanged.
        GetSheetFromText = TheWorkbook.ActiveSheet
        If StrComp(MySheetForRange, "") <> 0 Then
            GetSheetFromText = Nothing
            For Each mysheet As IWorksheet In TheWorkbook.Worksheets
                ' Names match ignoring case and surrounding spaces, and the first match wins.
                If StrComp(UCase(Trim(mysheet.Name)), UCase(Trim(MySheetForRange))) = 0 Then
                    GetSheetFromText = mysheet
                    Exit For
                End If
            Next
            If GetSheetFromText Is Nothing Then Common.MsgBox(String.Format(My.Resources.SheetWasNotFound, MySheetForRange), MsgBoxStyle.Exclamation, My.Resources.General_Information)
        End If
        ' The address part is written back even when the sheet was not found.
        TextForRange = CouldBeReturned
    End Function
    ''' <summary>
    ''' Creates textbox in active sheet and active cell for typing in an active cell.
    ''' Sets EditMode to True if created.
    ''' </summary>
    ''' <param name="text">First characters to be introduced in textbox.</param>
    Private Sub CreateMyTextbox(text As String)
        ' Only one in-cell editor can be open at a time. When one is open the textbox is not
        ' rebuilt, but the autocomplete part below still runs.
        If Not EditMode And Not ListMode Then
            Me.SuspendLayout()
            myText = New TextBox()
            Dim Style As FontStyle
            ProposedFields = GetAllowedEntries()
            Style = FontStyle.Regular
            If Me.ActiveCell.Font.Bold Then Style = Style Or FontStyle.Bold
            If Me.ActiveCell.Font.Italic Then Style = Style Or FontStyle.Italic
            If Me.ActiveCell.Font.Underline Then Style = Style Or FontStyle.Underline
            Dim MyFontSize As Single = Me.ActiveCell.Font.Size
            ' The font size follows the zoom: a 10 pt cell at 150% gives a 15 pt textbox font.
            MyFontSize = MyFontSize * Me.ActiveWorksheet.WindowInfo.Zoom / 100
            Dim MyFont As New Font(Me.ActiveCell.Font.Name, MyFontSize, Style, GraphicsUnit.Point, 0)
            myText.Font = MyFont
            ' Horizontal alignment of text, according text cell alignment (left, center or right).
            Select Case Me.ActiveCell.HorizontalAlignment
                Case HAlign.Left
                    myText.TextAlign = HorizontalAlignment.Left
                Case HAlign.Right
                    myText.TextAlign = HorizontalAlignment.Right
                Case HAlign.Center
                    myText.TextAlign = HorizontalAlignment.Center
            End Select
            ' Background color of cell, when not transparent.
            If Me.ActiveCell.Interior.Color <> SpreadsheetGear.Colors.Transparent Then
                myText.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(Me.ActiveCell.Interior.Color)
            End If
            myText.BorderStyle = BorderStyle.FixedSingle
            myText.Multiline = True
            myText.WordWrap = False
            ' The AcceptsReturn property is set to have the capacity of entering return inside the cell
            ' without being within an edit mode.
            myText.AcceptsReturn = True
            ' The AcceptsTab property is set to have the capacity of entering tab inside the cell
            ' without being within an edit mode.
            myText.AcceptsTab = True
            myText.Text = text
            ' The caret goes after the initial characters so that typing continues from there.
            myText.Select(text.Length, 0)
            If (AutoFillList Is Nothing) OrElse Not AutoFillList.ContainsKey(Me.ActiveCell.Column) Then
                Call Me.EditAutoComplete("")
            End If
            EnterEditMode(EditMode)
            Call RepaintTextBox()
            ' -1 means no column is set for this separator conversion.
            If QuantityFormulaColumnForEditOutsideUsingF2 > -1 Then
                If Me.ActiveCell.Column = QuantityFormulaColumnForEditOutsideUsingF2 Then
                    'following code adapts decimal separator used in QD and Excel.
                    Dim FinalText As String = CommonFunctions.AdaptComaAndSeparatorInFormula(myText.Text, ".", _
                                      ",", CStr(Common.DecimalSeparator), CStr(Common.ListSeparator))
                    myText.Text = FinalText
                    myText.Select(text.Length, 0)
                End If
            End If
            If VariablesForSetColumnForEditOutsideUsingF2 > -1 Then
                If Me.ActiveCell.Column = VariablesForSetColumnForEditOutsideUsingF2 Then
                    'following code adapts decimal separator used in QD and Excel.
                    Dim FinalText As String = CommonFunctions.AdaptComaAndSeparatorInFormula(myText.Text, ".", _
                                      ",", CStr(Common.DecimalSeparator), CStr(Common.ListSeparator))
                    myText.Text = FinalText
                    myText.Select(text.Length, 0)
                End If
            End If

            Me.Controls.Add(myText)
            Me.ResumeLayout(False)
            Me.PerformLayout()
            myText.Focus()

            ' The handlers are attached after the box is shown and focused, so these setup steps
            ' raise none of them.
            AddHandler myText.KeyPress, AddressOf EditKeyPress
            AddHandler myText.KeyDown, AddressOf EditKeyDown
            AddHandler myText.KeyUp, AddressOf EditKeyUp
            AddHandler myText.LostFocus, AddressOf EditLostFocus
            AddHandler myText.Disposed, AddressOf EditDisposed
            AddHandler myText.MouseClick, AddressOf EditMouseClick

        End If
        If Not (AutoFillList Is Nothing) AndAlso AutoFillList.ContainsKey(Me.ActiveCell.Column) Then
            Dim MySettings As QDVSettingsCommon = estimate.MyAPI.CommonSettings
            FastAccessPosition = MySettings.FastAccessPosition
            ' Positions below 999 must lie within FastOpenDbases, and an out-of-range one falls
            ' back to 0.
            If Not IsNothing(FastOpenDbases) AndAlso FastAccessPosition < 999 AndAlso FastAccessPosition > FastOpenDbases.Count - 1 Then
                FastAccessPosition = 0
            End If
            ' 1000 is kept only when the estimate has its own database.
            If Not estimate.DatabaseOfEstimate And FastAccessPosition = 1000 Then FastAccessPosition = 0
            If AutoFillList(Me.ActiveCell.Column).TableName = "ReferenceToInternalArticle" Then
                FastAccessPosition = 1001
            End If
            ' Stop then Start restarts the 200 ms countdown, so rapid calls give one tick after
            ' the last of them.
            MyAutolistTimer.Interval = 200
            MyAutolistTimer.Stop()
            MyAutolistTimer.Start()
        End If
    End Sub
    ''' <summary>
    ''' Creates listbox in active sheet and active cell for choosing a value from list.
    ''' Sets Listmode to True if created.
    ''' </summary>
    ''' <param name="text">First characters to be introduced in listbox.</param>
    Private Sub CreateMyListbox(text As String)
        If Not EditMode Then
            Me.SuspendLayout()
            myList = New ValidationListBoxInfo
            myList.ListBox = New ListBox()
            Dim MyInfo As ValidationListInfo = Nothing
            If (Not ValidationList Is Nothing) AndAlso ValidationList.ContainsKey(Me.ActiveCell.Column) Then
                MyInfo = ValidationList(Me.ActiveCell.Column)
                Select Case MyInfo.ListKind
                    Case ValidationListKind.MultiselectList
                        ' Multiselect lists swap the plain ListBox for a CheckedListBox before any
                        ' items are added.
                        myList.ListBox = New CheckedListBox()
                End Select
                Dim ListOfValues As List(Of String)
                myList.ValidationInfo = MyInfo
                ' A copy is taken so that removing the marker leaves MyInfo.ValidValues untouched.
                ListOfValues = New List(Of String)(MyInfo.ValidValues)
                ' "[FreeInput]" is not shown as a choice, and only its first occurrence is
                ' removed.
                If ListOfValues.Contains("[FreeInput]") Then ListOfValues.Remove("[FreeInput]")
                myList.ListBox.Items.AddRange(ListOfValues.ToArray)
            End If
            Dim Style As FontStyle
            Style = FontStyle.Regular
            If Me.ActiveCell.Font.Bold Then Style = Style Or FontStyle.Bold
            If Me.ActiveCell.Font.Italic Then Style = Style Or FontStyle.Italic
            If Me.ActiveCell.Font.Underline Then Style = Style Or FontStyle.Underline
            Dim MyFontSize As Single = Me.ActiveCell.Font.Size
            MyFontSize = MyFontSize * Me.ActiveWorksheet.WindowInfo.Zoom / 100
            Dim MyFont As New Font(Me.ActiveCell.Font.Name, MyFontSize, Style, GraphicsUnit.Point, 0)
            myList.ListBox.Font = MyFont
            myList.SelectItemsAccordingText(text)
            EnterEditMode(ListMode)
            Call RepaintTextBox()

            Me.Controls.Add(myList.ListBox)
            Me.ResumeLayout(False)
            Me.PerformLayout()
            myList.ListBox.Focus()
            AddHandler myList.ListBox.SelectedIndexChanged, AddressOf ListSelectedIndexChanged
            AddHandler myList.ListBox.LostFocus, AddressOf ListLostFocus
            AddHandler myList.ListBox.KeyDown, AddressOf ListKeyDown
            AddHandler myList.ListBox.MouseClick, AddressOf ListMouseClick
        End If
    End Sub
    ''' <summary>
    ''' Creates listbox of autofill current values in the Active Sheet and Cell for choosing a value 
    ''' from list.
    ''' </summary>
    ''' <param name="dict">Dictionary of current suggestions. Key is possible code and value is the
    ''' rsp. description.</param>
    Private Sub CreateMyAutoListBox(dict As Dictionary(Of String, String))
        AutoFillDict = dict
        ' The controls and their handlers are created once and reused, so later calls do not
        ' attach the handlers again.
        If myAutoList Is Nothing Then
            myAutoList = New ListBox()
            myLabel = New Label
            myPanel = New Panel
            myToolTip = New ToolTip()
            AddHandler myAutoList.SelectedIndexChanged, AddressOf AutoListSelectedIndexChanged
            AddHandler myLabel.MouseClick, AddressOf myLabelMouseClick
        End If
        Dim ListOfValues As New List(Of String)
        ' Items follow the key order of AutoFillDict. AutoListSelectedIndexChanged maps the
        ' selected index back through the same order, so the dictionary must not change while the
        ' list is shown.
        For Each key In AutoFillDict.Keys
            ListOfValues.Add(key & " - " & AutoFillDict(key))
        Next
        Me.SuspendLayout()
        myAutoList.Items.Clear()
        myAutoList.Items.AddRange(ListOfValues.ToArray)
        Dim Style As FontStyle
        ' This definition of Font has to be re-doen for every list. The Font object must be specific to
        ' every ListBox  in order to be correctly repainted, but it has to be distinct.
        Style = FontStyle.Regular
        ' The Bold / Italic / Underline is the same as for the active cell.
        If Me.ActiveCell.Font.Bold Then Style = Style Or FontStyle.Bold
        If Me.ActiveCell.Font.Italic Then Style = Style Or FontStyle.Italic
        If Me.ActiveCell.Font.Underline Then Style = Style Or FontStyle.Underline
        ' Font size is the same as the active cell.
        Dim MyFontSize As Single = Me.ActiveCell.Font.Size
        MyFontSize = MyFontSize * Me.ActiveWorksheet.WindowInfo.Zoom / 100
        Dim OldFont As Font = Nothing
        If Me.Controls.Contains(myAutoList) Then OldFont = myAutoList.Font
        Dim MyFont As New Font(Me.ActiveCell.Font.Name, MyFontSize, Style, GraphicsUnit.Point, 0)
        myAutoList.Font = MyFont
        myPanel.Controls.Add(myLabel)
        myLabel.Font = MyFont
        If OldFont IsNot Nothing AndAlso OldFont IsNot MyFont Then OldFont.Dispose()
        myLabel.AutoSize = True
        myLabel.BorderStyle = BorderStyle.Fixed3D
        myToolTip.SetToolTip(myLabel, My.Resources.CtrlTabForChange)
        myAutoList.Visible = True
        ' The controls are added to the view only once; later calls refill and repaint the
        ' existing ones.
        If Not Me.Controls.Contains(myAutoList) Then
            Me.Controls.Add(myAutoList)
            Me.Controls.Add(myPanel)
        End If
        Call RepaintAutoList()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    ''' <summary>
    ''' Called when selection in list box changed. Sets string to be used as text in textbox
    ''' populating according item with keyborad down arrow. Also handles movingcursor of textbox
    ''' as QD does
    ''' </summary>
    ''' <param name="sender">Sender object who triggers event.</param>
    ''' <param name="e">Event argument.</param>
    Private Sub ListSelectedIndexChanged(sender As Object, e As EventArgs)
        ' To be used Selectedindexchanged has to be activated either by mouseclick or by
        ' a key arrow down or up into the list.
        If myList.ValidationInfo.ListKind = ValidationListKind.List Then
            ' Only simple lists react, and only after a mouse click. Arrow-key moves and
            ' multiselect lists never call ListLostFocus here.
            If ListMouseClicked Then
                If ListLostFocus(sender, e) Then HandleMovingcursor()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets autofill selected item as text, in myText.
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Event argument.</param>
    Private Sub AutoListSelectedIndexChanged(sender As Object, e As EventArgs)
        ' Selection changes while AutoSelectBusy is set are ignored and leave the textbox text as
        ' it is.
        If Not AutoSelectBusy Then
            Dim key As String = AutoFillDict.Keys(myAutoList.SelectedIndex)
            myText.Text = key
            myText.Focus()
            EditLostFocus(Nothing, Nothing, True)
        End If
    End Sub
    ''' <summary>
    ''' Changes the array referring list of worksheets used in Autocomplete/validation.
    ''' </summary>
    Private Sub myLabelMouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If Not myPanel Is Nothing Then
            If Not FastOpenDbases Is Nothing Then
                If estimate.DatabaseOfEstimate Then
                    ' The last stop of the cycle (1000 with a database, 999 without) is first set
                    ' to -1, so the increment below restarts at 0.
                    If FastAccessPosition = 1000 Then
                        FastAccessPosition = -1
                    End If
                Else
                    If FastAccessPosition = 999 Then
                        FastAccessPosition = -1
                    End If
                End If
                ' Each click steps to the next position. With two entries in FastOpenDbases the
                ' cycle is 0, 1, 999, 0. When the estimate has its own database it is 0, 1, 999,
                ' 1000, 0.
                If FastAccessPosition < FastOpenDbases.Count Then
                    FastAccessPosition += 1
                End If
                If estimate.DatabaseOfEstimate And FastAccessPosition = 999 Then
                    FastAccessPosition = 1000
                End If
                If FastAccessPosition = FastOpenDbases.Count Then
                    FastAccessPosition = 999
                End If
                ' This table always uses 1001, whatever the cycle reached.
                If AutoFillList(Me.ActiveCell.Column).TableName = "ReferenceToInternalArticle" Then
                    FastAccessPosition = 1001
                End If
                If Not MyAutolistTimer Is Nothing Then
                    MyAutolistTimer.Stop()
                    MyAutolistTimer.Start()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces GetCoordinatesOfActive cell from workbookview and gives coordinates according page 
    ''' mode adaptation. In present QD version row and column headings are set off. But it has been
    ''' kept
    ''' </summary>
    ''' <param name="left">Horizontal left coordinate of active cell range area.</param>
    ''' <param name="right">Horizontal right coordinate of active cell range area.</param>
    ''' <param name="top">Vertical top coordinate of active cell range area.</param>
    ''' <param name="bottom">Vertical bottom coordinate of active cell range area.</param>
    Public Overloads Sub GetCoordinatesOfActivecell(ByRef left As Integer, ByRef right As Integer, ByRef top As Integer, ByRef bottom As Integer, Optional cell As IRange = Nothing)
        If cell Is Nothing Then cell = Me.ActiveCell
        Dim rownum As Integer = cell.Row
        Dim colnum As Integer = cell.Column
        Dim rownumber As Integer
        Dim columnnumber As Integer
        ' The scroll position is taken from the second of two panes or the fourth of four. Any
        ' other pane count leaves row and column at 0.
        Select Case Me.ActiveWorksheet.WindowInfo.Panes.Count
            Case 1
                rownumber = Me.ActiveWorksheet.WindowInfo.ScrollRow
                columnnumber = Me.ActiveWorksheet.WindowInfo.ScrollColumn
            Case 2
                rownumber = Me.ActiveWorksheet.WindowInfo.Panes(1).ScrollRow
                columnnumber = Me.ActiveWorksheet.WindowInfo.Panes(1).ScrollColumn
            Case 4
                rownumber = Me.ActiveWorksheet.WindowInfo.Panes(3).ScrollRow
                columnnumber = Me.ActiveWorksheet.WindowInfo.Panes(3).ScrollColumn
        End Select
        Dim splitrows As Integer = Me.ActiveWorksheet.WindowInfo.SplitRows
        Dim splitcolumns As Integer = Me.ActiveWorksheet.WindowInfo.SplitColumns
        Dim xpos1 As Double 'The horizontal left coordinate of the top left cell in panel, in screen pixels with zoom factor of 100%.
        Dim xPos2 As Double 'The horizontal left coordinate of the row and column defined by the majority of the actialcell.
        Dim xposSplit As Double 'The vertical top coordinate of the top left cell in panel, in screen pixels with zoom factor of 100%.
        Dim ypos1 As Double 'The vertical top coordinate of the actialcell (bottom right coordinate of the top left cell of the selection).
        Dim ypos2 As Double 'The vertical top coordinate of the upper left coordinate of the row and column defined by the majority of the actialcell.
        Dim ypossplit As Double 'The horizontal left coordinate of al row and column relevant for the range divided by the majority of the actialcell, in screen pixels with zoom factor of 100%.
        Dim xPos3 As Double
        Dim ypos3 As Double
        RangeToLocation(rownum, colnum, xPos2, ypos2)
        ' Measuring to the cell just past the merge area gives the full extent of a merged cell. A
        ' cell at row 5 merged over 3 rows yields a bottom at the top of row 8.
        RangeToLocation(rownum + cell.MergeArea.RowCount, colnum + cell.MergeArea.ColumnCount, xPos3, ypos3)
        'The nex line takes into account the zoom factor and adds the width of the heading row to the distance between the line and the up or left of the panel.
        RangeToLocation(rownumber, columnnumber, xpos1, ypos1)
        RangeToLocation(splitrows, splitcolumns, xposSplit, ypossplit)
        'if there are split panes and the majority of the active cell is NOT in the bottom or right panes, the hight or width must not be taken off.
        If splitrows = 0 Or rownum < splitrows Then
            ypos1 = 0
            ypossplit = 0
        End If
        If splitcolumns = 0 Or colnum < splitcolumns Then
            xpos1 = 0
            xposSplit = 0
        End If
        'This is the most important distance: the left coordinate of the row and column of the majority of the actialcell.
        left = CInt(xPos2 - xpos1 + xposSplit)
        right = CInt(xPos3 - xpos1 + xposSplit)
        top = CInt(ypos2 - ypos1 + ypossplit)
        bottom = CInt(ypos3 - ypos1 + ypossplit)
    End Sub
End Class
