''' <summary>
''' Lets the user pick one built-in action for a SpreadsheetGear button shape and stores it in the
''' shape's own text as a caption, a blank line and a pipe-delimited command such as
''' "|[QDV_COPYPASTEVALUE]|R:A1|B2|FORMATSTOO|F1|ACK". The constructor fills the action list
''' according to the context string and selects the first entry. Load then parses any existing
''' command back into the controls, and ComboboxSelect_SelectedIndexChanged shows the controls for
''' the chosen action. BtnOK_Click writes the rebuilt text back to the shape and disposes the form.
''' Box1Checked and Box2Checked carry the two "reference in cell" choices across action switches.
''' </summary>
Public Class frmBuiltInFunctions
    ''' <summary>
    ''' Shape being edited: Load reads its text and BtnOK_Click overwrites it, so it must be
    ''' non-null before the form loads.
    ''' </summary>
    Dim MyButton As SpreadsheetGear.Shapes.IShape = Nothing
    ''' <summary>
    ''' Context string from the caller; the constructor checks it against "_OVERHEAD" and
    ''' "_INROWWORKBOOK" to decide which actions appear.
    ''' </summary>
    Dim MyContext As String = ""
    ''' <summary>
    ''' Workbook scanned for time frame sheets when the time frame action is laid out, so it must be
    ''' set whenever that action can be chosen.
    ''' </summary>
    Dim CallingWorkbook As SpreadsheetGear.IWorkbook = Nothing
    ''' <summary>
    ''' Last user choice for CheckBox1, restored whenever an action that lets the user change it is
    ''' laid out.
    ''' </summary>
    Dim Box1Checked As Boolean
    Dim Box2Checked As Boolean
    ''' <summary>
    ''' Maps an internal macro code (the key, which is what the button text stores) to its display
    ''' text (the value, which is what ComboBox7 shows); Nothing when the caller passes no macros.
    ''' </summary>
    Dim ListOfMacrosAndRequests As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Shows, hides and relabels controls for the selected action, and fills ComboBox5 or ComboBox7
    ''' where the action needs a list. Each case sets the visibility of nearly every shared control,
    ''' so switching from any action to any other leaves no stale layout. Load depends on this
    ''' handler running before it fills the fields.
    ''' </summary>
    Private Sub ComboboxSelect_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSelect.SelectedIndexChanged

        ' declarations moved at the beginning of the function
        Dim WbkWorkSheet As SpreadsheetGear.IWorksheet
        Dim sWorksheetName As String
        Dim sName As String
        Dim sSheetUpperCase As String
        ' end of declarations moved at the beginning

        Select Case ComboBoxSelect.SelectedItem
            ' Custom functions use TextBox5 for the function name, which BtnOK_Click writes as the
            ' last field.
            Case My.Resources.CustomFunctions
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = True
                LineShape5.Visible = True
                Label5.Text = My.Resources.Function_Name
                TextBox5.Visible = True
                Label1.Text = My.Resources.FunctionName
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = False
                Label6.Visible = False
                ComboBox5.Visible = False
                ComboBox7.Visible = False
                ComboBox6.Visible = False
                Label1.Visible = True
                Label1.Text = My.Resources.SourceRange
                TextBox1.Visible = True
                LineShape1.Visible = True
                CheckBox1.Visible = True
                CheckBox1.Enabled = True
                ' Restores the remembered choice rather than the box's current state, because the
                ' time frame action forces both boxes on.
                CheckBox1.Checked = Box1Checked
                CheckBox1.Text = My.Resources.RefInCell
                Label2.Visible = True
                Label2.Text = My.Resources.TargetRange
                TextBox2.Visible = True
                LineShape2.Visible = True
                CheckBox2.Visible = True
                CheckBox2.Enabled = True
                CheckBox2.Checked = Box2Checked
                CheckBox2.Text = My.Resources.RefInCell
                CheckBox3.Visible = False
                CheckBox5.Visible = False
                Label4.Visible = True
                TextBox4.Visible = True
                LabelMessage.Visible = True
                LineBlue5.Visible = True
                CheckBox4.Visible = True
                LineShape4.Visible = True
            ' Copy/paste is the only action that shows CheckBox3, which becomes the FORMATSTOO
            ' field.
            Case My.Resources.CopyPasteValues
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = False
                LineShape5.Visible = False
                TextBox5.Visible = False
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = False
                Label6.Visible = False
                ComboBox5.Visible = False
                ComboBox7.Visible = False
                ComboBox6.Visible = False
                Label1.Visible = True
                Label1.Text = My.Resources.SourceRange
                TextBox1.Visible = True
                LineShape1.Visible = True
                CheckBox1.Visible = True
                CheckBox1.Enabled = True
                CheckBox1.Checked = Box1Checked
                CheckBox1.Text = My.Resources.RefInCell
                Label2.Visible = True
                Label2.Text = My.Resources.TargetRange
                TextBox2.Visible = True
                LineShape2.Visible = True
                CheckBox2.Visible = True
                CheckBox2.Enabled = True
                CheckBox2.Checked = Box2Checked
                CheckBox2.Text = My.Resources.RefInCell
                ' The formats option is written as the fourth field (index 4 after splitting on
                ' the pipe) only for copy/paste.
                CheckBox3.Visible = True
                CheckBox3.Text = My.Resources.CopyAlsoFormats
                CheckBox5.Visible = True
                Label4.Visible = True
                TextBox4.Visible = True
                LabelMessage.Visible = True
                LineBlue5.Visible = True
                CheckBox4.Visible = True
                LineShape4.Visible = True
            ' Clearing has one range only, so the target-range controls are hidden.
            Case My.Resources.ClearValues
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = False
                LineShape5.Visible = False
                TextBox5.Visible = False
                ' PnlEraseValue and PnlModeCalcul are both placed at (4, 172); every case leaves
                ' at most one of them visible, so they never overlap.
                PnlEraseValue.Location = New System.Drawing.Point(4, 172)
                PnlEraseValue.Visible = True
                PnlModeCalcul.Visible = False
                Label6.Visible = False
                ComboBox5.Visible = False
                ComboBox7.Visible = False
                ComboBox6.Visible = False
                Label1.Visible = True
                ' Clearing takes its range and formats option from TextBox8, CheckBox8 and
                ' CheckBox9 (see BtnOK_Click), so those controls are relabelled here rather than
                ' Label1 and CheckBox3.
                Label8.Text = My.Resources.RangeToClear
                TextBox1.Visible = True
                LineShape1.Visible = True
                CheckBox1.Visible = True
                CheckBox1.Checked = Box1Checked
                ' CheckBox1 stays visible but locked; the clear command reads CheckBox8 for the
                ' reference flag.
                CheckBox1.Enabled = False
                CheckBox8.Text = My.Resources.RefInCell
                Label2.Visible = False
                TextBox2.Visible = False
                LineShape2.Visible = False
                CheckBox2.Visible = False
                CheckBox3.Visible = False
                CheckBox9.Text = My.Resources.ClearAlsoFormats
                CheckBox5.Visible = True
                Label4.Visible = True
                TextBox4.Visible = True
                LabelMessage.Visible = True
                LineBlue5.Visible = True
                CheckBox4.Visible = True
                LineShape4.Visible = True
            ' The currency rate source is written without an "R:" prefix, so CheckBox1 is hidden
            ' for this action.
            Case My.Resources.AssignCurrencyRate
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = False
                LineShape5.Visible = False
                TextBox5.Visible = False
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = False
                Label6.Visible = False
                ComboBox5.Visible = False
                ComboBox7.Visible = False
                ComboBox6.Visible = False
                Label1.Visible = True
                Label1.Text = My.Resources.SourceRange
                TextBox1.Visible = True
                LineShape1.Visible = True
                ' Hiding CheckBox1 keeps the user from setting a reference flag that BtnOK_Click
                ' would ignore for this action.
                CheckBox1.Visible = False
                Label2.Visible = False
                TextBox2.Visible = False
                LineShape2.Visible = False
                CheckBox2.Visible = False
                CheckBox3.Visible = False
                CheckBox5.Visible = True
                Label4.Visible = True
                TextBox4.Visible = True
                LabelMessage.Visible = True
                LineBlue5.Visible = True
                CheckBox4.Visible = True
                LineShape4.Visible = True
            ' The item order in ComboBox7 and ComboBox6 matters: BtnOK_Click turns SelectedIndex 0
            ' to 3 into fixed keywords, and Load maps them back to the same indexes.
            Case My.Resources.AssignCalculationMode
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = False
                LineShape5.Visible = False
                TextBox5.Visible = False
                PnlModeCalcul.Location = New System.Drawing.Point(4, 172)
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = True
                ComboBox5.Visible = False
                ' Items are cleared before adding so that switching back to this action never
                ' duplicates entries.
                ComboBox7.Items.Clear()
                ComboBox7.Items.Add(My.Resources.OverheadOnly)
                ComboBox7.Items.Add(My.Resources.OverheadFactors)
                ComboBox7.Items.Add(My.Resources.FixedFactors)
                ComboBox7.Items.Add(My.Resources.CalculatedFactors)
                ComboBox7.Visible = True
                ComboBox7.SelectedIndex = 0
                ' ComboBox6 index 0 to 3 becomes ASK, ALWAYS, NEVER or FORMULAS in the command.
                ComboBox6.Items.Clear()
                ComboBox6.Items.Add(My.Resources.PromptUser)
                ComboBox6.Items.Add(My.Resources.RestoreOldFactors)
                ComboBox6.Items.Add(My.Resources.OverwriteOldFactors)
                ComboBox6.Items.Add(My.Resources.RestoreFactorsHavingFormulasOnly)
                ComboBox6.Visible = True
                ComboBox6.SelectedIndex = 0
                Label1.Visible = True
                Label7.Text = My.Resources.CalculationMode
                TextBox1.Visible = False
                CheckBox1.Visible = False
                Label6.Text = My.Resources.Factors
                Label6.Visible = True
                Label2.Visible = False
                TextBox2.Visible = False
                CheckBox2.Visible = False
                CheckBox3.Visible = False
                CheckBox5.Visible = True
                Label4.Visible = True
                TextBox4.Visible = True
                LabelMessage.Visible = True
                LineBlue5.Visible = True
                CheckBox4.Visible = True
                LineShape4.Visible = True
            ' The target value flag reuses the calculation mode panel with only two choices: index
            ' 0 writes DONTUSETARGETVALUE and index 1 writes USETARGETVALUE.
            Case My.Resources.SetTargetValueFlag
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = False
                LineShape5.Visible = False
                TextBox5.Visible = False
                PnlModeCalcul.Location = New System.Drawing.Point(4, 172)
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = True
                ComboBox5.Visible = False
                ' Rebuilding the list resets any earlier selection; Load sets the stored choice
                ' afterwards.
                ComboBox7.Items.Clear()
                ComboBox7.Items.Add(My.Resources.General_No)
                ComboBox7.Items.Add(My.Resources.General_Yes)
                ComboBox7.Visible = True
                ComboBox7.SelectedIndex = 0
                ComboBox6.Items.Clear()
                ComboBox6.Visible = False
                Label1.Visible = True
                Label7.Text = My.Resources.useTargetValue
                TextBox1.Visible = False
                CheckBox1.Visible = False
                Label6.Visible = False
                Label2.Visible = False
                TextBox2.Visible = False
                CheckBox2.Visible = False
                CheckBox3.Visible = False
                CheckBox5.Visible = True
                Label4.Visible = True
                TextBox4.Visible = True
                LabelMessage.Visible = True
                LineBlue5.Visible = True
                CheckBox4.Visible = True
                LineShape4.Visible = True
            ' The time frame action lists candidate sheets in ComboBox5; the start date and period
            ' count cells are always cell references, so both check boxes are forced on below.
            Case My.Resources.AssignTimeFrame
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = True
                LineShape5.Visible = True
                Label5.Text = My.Resources.Time_Frame
                LineShape5.Visible = True
                TextBox5.Visible = False
                ComboBox5.Visible = True
                ' The blank first entry lets no sheet be chosen, which BtnOK_Click writes as an
                ' empty sheet field.
                ComboBox5.Items.Clear()
                ComboBox5.Items.Add("")
                ' Each worksheet counts as a time frame sheet only when cell IV2 reads exactly
                ' TIMEFRAMEM or TIMEFRAMEW.
                For Each WbkWorkSheet In CallingWorkbook.Worksheets
                    sWorksheetName = WbkWorkSheet.Cells("IV2").Text
                    If sWorksheetName = "TIMEFRAMEM" OrElse sWorksheetName = "TIMEFRAMEW" Then
                        sName = WbkWorkSheet.Name.Trim
                        sSheetUpperCase = sName.ToLower
                        ' Both sides are lowercased, so the two template sheets are skipped
                        ' whatever the case of their names.
                        If sSheetUpperCase <> "TimeFrameM_Template".ToLower AndAlso sSheetUpperCase <> "TimeFrameW_Template".ToLower Then
                            ' The entry reads "name (IV4 text)"; BtnOK_Click and Load both take
                            ' the text after the last "(" as the sheet's code, e.g. "Sheet3 (TF1)"
                            ' gives "TF1".
                            ComboBox5.Items.Add(sName + " (" + WbkWorkSheet.Cells("IV4").Text + ")")
                        End If
                    End If
                Next
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = False
                Label1.Visible = True
                Label1.Text = My.Resources.CellWStartDate
                TextBox1.Visible = True
                LineShape1.Visible = True
                CheckBox1.Visible = True
                ' Forced on and disabled; the CheckedChanged handlers skip this action so these
                ' forced values don't overwrite Box1Checked and Box2Checked.
                CheckBox1.Checked = True
                CheckBox1.Enabled = False
                CheckBox1.Text = My.Resources.ValueInCell
                Label2.Visible = True
                Label2.Text = My.Resources.CellwNumberOfPeriods
                TextBox2.Visible = True
                LineShape2.Visible = True
                CheckBox2.Visible = True
                CheckBox2.Checked = True
                CheckBox2.Enabled = False
                CheckBox2.Text = My.Resources.ValueInCell
                CheckBox3.Visible = False
                CheckBox5.Visible = True
                Label4.Visible = True
                TextBox4.Visible = True
                LabelMessage.Visible = True
                LineBlue5.Visible = True
                CheckBox4.Visible = True
                LineShape4.Visible = True
            ' The Excel list takes a window name and a file path, and writes no message or
            ' acknowledgement fields, so those controls are hidden.
            Case My.Resources.DisplayExcelList
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = False
                LineShape5.Visible = False
                Label5.Text = My.Resources.Time_Frame
                LineShape5.Visible = False
                TextBox5.Visible = False
                ComboBox5.Visible = False
                ComboBox5.Items.Clear()
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = False
                Label1.Visible = True
                Label1.Text = My.Resources.WindowName
                TextBox1.Visible = True
                LineShape1.Visible = True
                CheckBox1.Visible = False
                Label2.Visible = True
                Label2.Text = My.Resources.FilePath
                TextBox2.Visible = True
                LineShape2.Visible = True
                CheckBox2.Visible = True
                CheckBox2.Enabled = True
                CheckBox2.Checked = Box2Checked
                CheckBox2.Text = My.Resources.RefInCell
                CheckBox3.Visible = False
                ' CheckBox5 and the message controls are hidden because the Excel list command has
                ' no ACK or message field.
                CheckBox5.Visible = False
                Label4.Visible = False
                TextBox4.Visible = False
                LabelMessage.Visible = False
                LineBlue5.Visible = False
                CheckBox4.Visible = False
                LineShape4.Visible = False
            ' Compensation reuses ComboBox7: index 0, 1 and 2 become XX, X_ and _X in the command.
            Case My.Resources.SetCompensation
                TextBox6.Visible = False
                Label9.Visible = False
                Label5.Visible = False
                LineShape5.Visible = False
                TextBox5.Visible = False
                PnlModeCalcul.Location = New System.Drawing.Point(4, 172)
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = True
                ComboBox5.Visible = False
                ComboBox7.Items.Clear()
                ComboBox7.Items.Add(My.Resources.AllowBothWBSAndMinutes)
                ComboBox7.Items.Add(My.Resources.AllowWBSCompensation)
                ComboBox7.Items.Add(My.Resources.AllowMinutesCompensation)
                ComboBox7.Visible = True
                ComboBox7.SelectedIndex = 0
                ComboBox6.Items.Clear()
                ComboBox6.Visible = False
                Label1.Visible = True
                Label7.Text = My.Resources.AllowWhat
                TextBox1.Visible = False
                CheckBox1.Visible = False
                Label6.Visible = False
                Label2.Visible = False
                TextBox2.Visible = False
                CheckBox2.Visible = False
                CheckBox3.Visible = False
                CheckBox5.Visible = False
                Label4.Visible = False
                TextBox4.Visible = False
                LabelMessage.Visible = False
                LineBlue5.Visible = False
                CheckBox4.Visible = False
                LineShape4.Visible = True
                LineShape1.Visible = False
            ' Run macro lists the external entry first, then one entry per dictionary value;
            ' TextBox6 holds the external macro name.
            Case My.Resources.RunMacro
                Label5.Visible = False
                LineShape5.Visible = False
                TextBox5.Visible = False
                PnlModeCalcul.Location = New System.Drawing.Point(4, 172)
                PnlEraseValue.Visible = False
                PnlModeCalcul.Visible = True
                ComboBox5.Visible = False
                ComboBox7.Items.Clear()
                ComboBox7.Items.Add("{External Macro}")
                ' With no dictionary, ComboBox7 holds only the external entry, which is selected,
                ' and is disabled.
                If Not (IsNothing(ListOfMacrosAndRequests)) Then
                    ' Entries are added in the dictionary's enumeration order; the display value
                    ' is what is shown.
                    For Each kvp As KeyValuePair(Of String, String) In ListOfMacrosAndRequests
                        ' This reserved key is left out of the list, so it can't be chosen here.
                        If kvp.Key <> "#EVENTS#MACRORESERVEDNAMEFOREVENTS" Then
                            ComboBox7.Items.Add(kvp.Value.ToString)
                        End If
                    Next
                    ' Selecting index 0 raises ComboBox7_SelectedIndexChanged, which enables
                    ' TextBox6 because the first entry is the external macro.
                    If ComboBox7.Items.Count > 0 Then
                        ComboBox7.SelectedIndex = 0
                        ComboBox7.Enabled = True
                    Else
                        ComboBox7.Enabled = False
                    End If
                Else
                    ComboBox7.SelectedIndex = 0
                    ComboBox7.Enabled = False
                End If
                ComboBox7.Visible = True
                ComboBox6.Items.Clear()
                ComboBox6.Visible = False
                Label1.Visible = True
                ' TextBox6 and Label9 are shown only for this action;
                ' ComboBox7_SelectedIndexChanged then enables or disables them by entry.
                TextBox6.Visible = True
                TextBox6.Enabled = True
                Label9.Visible = True
                Label9.Enabled = True
                Label7.Text = My.Resources.AllowWhat
                TextBox1.Visible = False
                CheckBox1.Visible = False
                Label6.Visible = False
                Label2.Visible = False
                TextBox2.Visible = False
                CheckBox2.Visible = False
                CheckBox3.Visible = False
                CheckBox5.Visible = False
                Label4.Visible = False
                TextBox4.Visible = False
                LabelMessage.Visible = False
                LineBlue5.Visible = False
                CheckBox4.Visible = False
                LineShape4.Visible = True
                LineShape1.Visible = False
        End Select
        ' Updates the help text to match the action just laid out.
        SetProperComment()
    End Sub

    ''' <summary>
    ''' Remembers the user's reference flag for CheckBox1 so that it survives switching between
    ''' actions.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' The time frame action forces this box on; skipping it keeps that forced value out of
        ' Box1Checked.
        If ComboBoxSelect.SelectedItem = My.Resources.AssignTimeFrame Then
            Exit Sub
        End If
        Box1Checked = CheckBox1.Checked
    End Sub

    ''' <summary>
    ''' Same as CheckBox1_CheckedChanged, for the second reference flag.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If ComboBoxSelect.SelectedItem = My.Resources.AssignTimeFrame Then
            Exit Sub
        End If
        Box2Checked = CheckBox2.Checked
    End Sub

    ''' <summary>
    ''' Builds the command text for the selected action, writes it to the shape and closes. Fields
    ''' are joined by "|" in fixed positions that Load reads back by index after splitting on "|":
    ''' index 0 is the caption, 1 the tag, 2 and up the action's fields.
    ''' </summary>
    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The caption comes first, then two line breaks, then the opening pipe, so that Split
        ' gives the caption with its line breaks at index 0; Load strips the CrLf pairs.
        Dim NewFunction As String = Trim(TextBox3.Text) + vbNewLine + vbNewLine + "|"
        Select Case ComboBoxSelect.SelectedItem
            ' Custom function layout: index 2 source, 3 target, 4 empty, 5 TextBox4, 6 function
            ' name; Load requires at least 7 parts for this tag.
            Case My.Resources.CustomFunctions
                NewFunction += "[QDV_CUSTOMFUNCTIONS]"
                NewFunction += "|"
                If CheckBox1.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox1.Text)
                NewFunction += "|"
                If CheckBox2.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox2.Text)
                NewFunction += "|"
                ' This empty slot keeps the message at index 5 and the function name at index 6.
                NewFunction += "|"
                NewFunction += Trim(TextBox4.Text)
                NewFunction += "|"
                NewFunction += Trim(TextBox5.Text)
            ' Copy/paste layout: source, target, FORMATSTOO or empty, message (optionally "R:"),
            ' ACK or empty, at indexes 2 to 6.
            Case My.Resources.CopyPasteValues
                NewFunction += "[QDV_COPYPASTEVALUE]"
                NewFunction += "|"
                If CheckBox1.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox1.Text)
                NewFunction += "|"
                If CheckBox2.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox2.Text)
                NewFunction += "|"
                ' Only the exact word FORMATSTOO is recognised by Load; an unchecked box leaves
                ' the field empty.
                If CheckBox3.Checked Then NewFunction += "FORMATSTOO"
                NewFunction += "|"
                If CheckBox4.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox4.Text)
                NewFunction += "|"
                ' ACK is the last field; Load checks index 6 for exactly this word.
                If CheckBox5.Checked Then NewFunction += "ACK"
            ' Clear layout: index 2 range from TextBox8, index 3 empty, index 4 FORMATSTOO from
            ' CheckBox9, index 5 message, index 6 ACK.
            Case My.Resources.ClearValues
                NewFunction += "[QDV_DELETEAREA]"
                NewFunction += "|"
                If CheckBox8.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox8.Text)
                NewFunction += "|"
                ' Index 3 is empty here; Load resets TextBox2 and CheckBox2 for this tag.
                NewFunction += "|"
                If CheckBox9.Checked Then NewFunction += "FORMATSTOO"
                NewFunction += "|"
                If CheckBox4.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox4.Text)
                NewFunction += "|"
                If CheckBox5.Checked Then NewFunction += "ACK"
            ' Currency rate layout: index 2 source without any "R:" prefix, indexes 3 and 4 empty,
            ' index 5 message, index 6 ACK.
            Case My.Resources.AssignCurrencyRate
                NewFunction += "[QDV_SETCURRENCYRATE]"
                NewFunction += "|"
                NewFunction += Trim(TextBox1.Text)
                NewFunction += "|"
                NewFunction += "|"
                NewFunction += "|"
                If CheckBox4.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox4.Text)
                NewFunction += "|"
                If CheckBox5.Checked Then NewFunction += "ACK"
            ' Time frame layout: index 2 start date cell, index 3 period count cell, index 4 sheet
            ' code in upper case, index 5 message, index 6 ACK.
            Case My.Resources.AssignTimeFrame
                NewFunction += "[QDV_SETTIMEFRAME]"
                NewFunction += "|"
                NewFunction += Trim(TextBox1.Text)
                NewFunction += "|"
                NewFunction += Trim(TextBox2.Text)
                NewFunction += "|"
                ' InStrRev gives the 1-based position of the last "("; e.g. "Sheet3 (TF1)" gives
                ' 8, Mid from 9 gives "TF1)", and dropping the last character gives "TF1". The
                ' blank entry gives 0 and an empty code.
                Dim index As Integer = InStrRev(ComboBox5.Text.ToString(), "(")
                Dim sWorksheetName As String = ""
                If index > 0 Then
                    sWorksheetName = Mid(ComboBox5.Text.ToString(), index + 1)
                    sWorksheetName = Microsoft.VisualBasic.Left(sWorksheetName, Microsoft.VisualBasic.Len(sWorksheetName) - 1)
                End If
                NewFunction += sWorksheetName.ToUpper
                NewFunction += "|"
                If CheckBox4.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox4.Text)
                NewFunction += "|"
                If CheckBox5.Checked Then NewFunction += "ACK"
            ' Calculation mode layout: index 2 mode keyword, index 3 factor policy keyword, index
            ' 4 empty, index 5 message, index 6 ACK.
            Case My.Resources.AssignCalculationMode
                NewFunction += "[QDV_SETCALCULATIONMODE]"
                NewFunction += "|"
                ' A SelectedIndex outside 0 to 3 writes an empty keyword; Load maps any unknown
                ' keyword to index 0.
                If ComboBox7.SelectedIndex = 0 Then
                    NewFunction += "OVERHEADONLY"
                ElseIf ComboBox7.SelectedIndex = 1 Then
                    NewFunction += "OVERHEADFACTORS"
                ElseIf ComboBox7.SelectedIndex = 2 Then
                    NewFunction += "FIXEDFACTORS"
                ElseIf ComboBox7.SelectedIndex = 3 Then
                    NewFunction += "CALCULATEDFACTORS"
                End If
                NewFunction += "|"
                ' ComboBox6 index maps to ASK, ALWAYS, NEVER or FORMULAS, matching the order the
                ' layout handler adds them.
                If ComboBox6.SelectedIndex = 0 Then
                    NewFunction += "ASK"
                ElseIf ComboBox6.SelectedIndex = 1 Then
                    NewFunction += "ALWAYS"
                ElseIf ComboBox6.SelectedIndex = 2 Then
                    NewFunction += "NEVER"
                ElseIf ComboBox6.SelectedIndex = 3 Then
                    NewFunction += "FORMULAS"
                End If
                ' Empty index 4 keeps the message at index 5 as in the other actions.
                NewFunction += "|"
                NewFunction += "|"
                If CheckBox4.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox4.Text)
                NewFunction += "|"
                If CheckBox5.Checked Then NewFunction += "ACK"
            ' Target value layout: index 2 flag keyword, indexes 3 and 4 empty, index 5 message,
            ' index 6 ACK.
            Case My.Resources.SetTargetValueFlag
                NewFunction += "[QDV_SETTARGETVALUEFLAG]"
                NewFunction += "|"
                If ComboBox7.SelectedIndex = 0 Then
                    NewFunction += "DONTUSETARGETVALUE"
                ElseIf ComboBox7.SelectedIndex = 1 Then
                    NewFunction += "USETARGETVALUE"
                End If
                NewFunction += "|"
                NewFunction += "|"
                NewFunction += "|"
                If CheckBox4.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox4.Text)
                NewFunction += "|"
                If CheckBox5.Checked Then NewFunction += "ACK"
            ' Compensation layout: index 2 code, then four empty fields, giving 7 parts after
            ' splitting.
            Case My.Resources.SetCompensation
                NewFunction += "[QDV_SETCOMPENSATION]"
                NewFunction += "|"
                ' XX allows both, X_ only the first kind and _X only the second, in the order
                ' ComboBox7 lists them.
                If ComboBox7.SelectedIndex = 0 Then
                    NewFunction += "XX"
                ElseIf ComboBox7.SelectedIndex = 1 Then
                    NewFunction += "X_"
                ElseIf ComboBox7.SelectedIndex = 2 Then
                    NewFunction += "_X"
                End If
                NewFunction += "|"
                NewFunction += "|"
                NewFunction += "|"
                NewFunction += "|"
            ' Run macro stores the internal macro code at index 2; the external macro name follows
            ' at index 3 only when the external entry is chosen.
            Case My.Resources.RunMacro
                NewFunction += "[QDV_RUNMACRO]"
                NewFunction += "|"
                Dim InternalMacroCode As String = ""
                ' The external entry is matched on its literal text, so it must stay identical to
                ' the item added in the layout handler and checked in Load.
                If ComboBox7.Text.Trim = "{External Macro}" Then
                    InternalMacroCode = "{External Macro}"
                Else
                    If ComboBox7.Items.Count > 0 Then
                        If Not (IsNothing(ListOfMacrosAndRequests)) Then
                            ' Reverse lookup: the first key whose display value equals the shown
                            ' text wins; when none matches, the code field stays empty.
                            For Each kvp As KeyValuePair(Of String, String) In ListOfMacrosAndRequests
                                If kvp.Value.ToString = ComboBox7.Text Then
                                    InternalMacroCode = kvp.Key
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                ' For the external entry this gives "|{External Macro}|name||", 6 parts; for an
                ' internal code, "|code||||", 7 parts.
                NewFunction += InternalMacroCode
                NewFunction += "|"
                ' Only the external entry carries a macro name; an internal code gets an empty
                ' field instead.
                If InternalMacroCode = "{External Macro}" Then
                    NewFunction += TextBox6.Text.Trim
                Else
                    NewFunction += "|"
                End If
                NewFunction += "|"
                NewFunction += "|"
            ' Excel list layout: index 2 window name, index 3 file path (optionally "R:"), then
            ' three empty fields.
            Case My.Resources.DisplayExcelList
                NewFunction += "[QDV_EXCELLIST]"
                NewFunction += "|"
                NewFunction += Trim(TextBox1.Text)
                NewFunction += "|"
                If CheckBox2.Checked Then NewFunction += "R:"
                NewFunction += Trim(TextBox2.Text)
                NewFunction += "|"
                NewFunction += "|"
                NewFunction += "|"
        End Select
        ' Overwrites the whole shape text, caption included; if no case matched, only the caption,
        ' the line breaks and a pipe remain.
        MyButton.TextFrame.Characters.Text = NewFunction
        ' Disposing closes the dialog; any caller showing it modally gets control back after this.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Closes without touching the shape's text.
    ''' </summary>
    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Stores the caller's shape, context, workbook and macro map, then builds the action list. The
    ''' fields must be set before InitializeComponent and the SelectedIndex change below, because
    ''' that change runs the layout handler, which can read them.
    ''' </summary>
    Public Sub New(ByRef MyButton As SpreadsheetGear.Shapes.IShape, Context As String, CallingWorkbook As SpreadsheetGear.IWorkbook, Optional ListOfMacrosAndRequests As Dictionary(Of String, String) = Nothing)
        Me.MyButton = MyButton
        Me.MyContext = Context
        Me.CallingWorkbook = CallingWorkbook
        Me.ListOfMacrosAndRequests = ListOfMacrosAndRequests

        ' cet appel est requis par le concepteur.
        InitializeComponent()

        ' The first three actions are always offered; the order decides the default, since index 0
        ' is selected below.
        ComboBoxSelect.Items.Clear()
        ComboBoxSelect.Items.Add(My.Resources.CopyPasteValues)
        ComboBoxSelect.Items.Add(My.Resources.ClearValues)
        ComboBoxSelect.Items.Add(My.Resources.CustomFunctions)

        ' The overhead context adds six actions; elsewhere, Load can't select their items, and the
        ' Try blocks there swallow any resulting error.
        If MyContext = "_OVERHEAD" Then
            ComboBoxSelect.Items.Add(My.Resources.AssignCurrencyRate)
            ComboBoxSelect.Items.Add(My.Resources.AssignCalculationMode)
            ComboBoxSelect.Items.Add(My.Resources.SetTargetValueFlag)
            ComboBoxSelect.Items.Add(My.Resources.AssignTimeFrame)
            ComboBoxSelect.Items.Add(My.Resources.DisplayExcelList)
            ComboBoxSelect.Items.Add(My.Resources.SetCompensation)
        End If
        ' Run macro is offered in every context except "_INROWWORKBOOK".
        If MyContext <> "_INROWWORKBOOK" Then
            ComboBoxSelect.Items.Add(My.Resources.RunMacro)
        End If
        ' Selecting index 0 runs the layout handler for copy/paste before Load.
        ComboBoxSelect.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Parses any command already in the shape's text and fills the controls to match. Each branch
    ''' finds its tag between pipes, selects the action so that the layout handler builds the
    ''' matching controls and lists, then splits on "|" and reads fields by index. Text with no
    ''' known tag is taken whole as the caption.
    ''' </summary>
    Private Sub frmBuiltInFunctions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The tag must sit between two pipes, so a caption that merely contains the tag name
        ' doesn't match.
        If MyButton.TextFrame.Characters.Text.Contains("|[QDV_CUSTOMFUNCTIONS]|") Then
            ' Selecting the action raises the layout handler, so ComboBox7, ComboBox6 and
            ' ComboBox5 are filled before the lines below set their indexes; any error is ignored
            ' and the current layout remains.
            Try
                ComboBoxSelect.Text = My.Resources.CustomFunctions
            Catch
            End Try


            ' Split on "|": index 0 is the caption with line breaks, index 1 the tag, index 2
            ' onward the fields.
            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            Dim Range1 As String = ""
            Dim AbsoluteRef1 As Boolean = False
            Dim Range2 As String = ""
            Dim AbsoluteRef2 As Boolean = False
            Dim Factors As String = ""
            Dim AbsoluteRef3 As Boolean = False

            ' This branch reads indexes up to 6, so it needs at least 7 parts; shorter text leaves
            ' every field empty except the action choice.
            If ButtonText.Length >= 7 Then

                Range1 = ButtonText(2)
                ' Appending two spaces makes Left always return two characters; e.g. "R:A1" sets
                ' the reference flag and Mid(…, 3) leaves "A1".
                If Microsoft.VisualBasic.Left(Range1 + "  ", 2) = "R:" Then
                    AbsoluteRef1 = True
                    Range1 = Mid(Range1, 3)
                End If
                Range2 = ButtonText(3)
                If Microsoft.VisualBasic.Left(Range2 + "  ", 2) = "R:" Then
                    AbsoluteRef2 = True
                    Range2 = Mid(Range2, 3)
                End If
                ' Index 5 is the message; BtnOK_Click writes it without a prefix for this action,
                ' but a stored "R:" is still stripped and shown in CheckBox4.
                Factors = ButtonText(5)
                If Microsoft.VisualBasic.Left(Factors + "  ", 2) = "R:" Then
                    AbsoluteRef3 = True
                    Factors = Mid(Factors, 3)
                End If

                TextBox1.Text = Trim(Range1)
                CheckBox1.Checked = AbsoluteRef1
                TextBox2.Text = Trim(Range2)
                CheckBox2.Checked = AbsoluteRef2
                CheckBox3.Checked = False
                ' Removing the CrLf pairs written after the caption by BtnOK_Click restores the
                ' caption alone.
                TextBox3.Text = Trim(ButtonText(0).Replace(vbCrLf, ""))
                TextBox4.Text = Factors
                CheckBox4.Checked = AbsoluteRef3
                CheckBox5.Checked = False
                TextBox5.Text = ButtonText(6).Trim
            End If
        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_COPYPASTEVALUE]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.CopyPasteValues
            Catch

            End Try


            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            Dim Range1 As String = ""
            Dim AbsoluteRef1 As Boolean = False
            Dim Range2 As String = ""
            Dim AbsoluteRef2 As Boolean = False
            Dim FormatsToo As Boolean = False
            Dim Factors As String = ""
            Dim AbsoluteRef3 As Boolean = False
            ' Each field is read only when the split produced that many parts, so shorter commands
            ' leave the remaining controls at their defaults.
            If ButtonText.Length >= 3 Then
                Range1 = ButtonText(2)
                If Microsoft.VisualBasic.Left(Range1 + "  ", 2) = "R:" Then
                    AbsoluteRef1 = True
                    Range1 = Mid(Range1, 3)
                End If
            End If
            If ButtonText.Length >= 4 Then
                Range2 = ButtonText(3)
                If Microsoft.VisualBasic.Left(Range2 + "  ", 2) = "R:" Then
                    AbsoluteRef2 = True
                    Range2 = Mid(Range2, 3)
                End If
            End If
            If ButtonText.Length >= 5 Then
                ' Only the exact word FORMATSTOO checks the box; any other text unchecks it.
                FormatsToo = (ButtonText(4) = "FORMATSTOO")
            End If
            If ButtonText.Length >= 6 Then
                Factors = ButtonText(5)
                If Microsoft.VisualBasic.Left(Factors + "  ", 2) = "R:" Then
                    AbsoluteRef3 = True
                    Factors = Mid(Factors, 3)
                End If
            End If

            TextBox1.Text = Trim(Range1)
            CheckBox1.Checked = AbsoluteRef1
            TextBox2.Text = Trim(Range2)
            CheckBox2.Checked = AbsoluteRef2
            CheckBox3.Checked = FormatsToo
            TextBox3.Text = Trim(ButtonText(0).Replace(vbCrLf, ""))
            TextBox4.Text = Factors
            CheckBox4.Checked = AbsoluteRef3
            ' ACK defaults to off and is set only when index 6 exists and reads exactly ACK.
            CheckBox5.Checked = False
            If ButtonText.Length >= 7 Then
                If ButtonText(6) = "ACK" Then
                    CheckBox5.Checked = True
                End If
            End If
        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_EXCELLIST]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.DisplayExcelList
            Catch

            End Try


            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            Dim WindowName As String = ""
            Dim ExcelPath As String = ""
            Dim AbsoluteRefExcelPath As Boolean = False
            ' Window name and path are read from indexes 2 and 3; the path may carry the "R:"
            ' prefix, the window name never does.
            WindowName = ButtonText(2)
            ExcelPath = ButtonText(3)
            If Microsoft.VisualBasic.Left(ExcelPath + "  ", 2) = "R:" Then
                AbsoluteRefExcelPath = True
                ExcelPath = Mid(ExcelPath, 3)
            End If
            TextBox3.Text = Trim(ButtonText(0).Replace(vbCrLf, ""))
            TextBox1.Text = Trim(WindowName)
            ' CheckBox1 is hidden for this action, so it is simply reset.
            CheckBox1.Checked = False
            TextBox2.Text = Trim(ExcelPath)
            CheckBox2.Checked = AbsoluteRefExcelPath
        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_DELETEAREA]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.ClearValues
            Catch

            End Try


            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            Dim Range1 As String = ""
            Dim AbsoluteRef1 As Boolean = False
            Dim FormatsToo As Boolean = False
            Dim Factors As String = ""
            Dim AbsoluteRef3 As Boolean = False
            ' The clear command's range goes to TextBox8 and CheckBox8, matching what BtnOK_Click
            ' reads for this action.
            If ButtonText.Length >= 3 Then
                Range1 = ButtonText(2)
                If Microsoft.VisualBasic.Left(Range1 + "  ", 2) = "R:" Then
                    AbsoluteRef1 = True
                    Range1 = Mid(Range1, 3)
                End If
            End If
            If ButtonText.Length >= 5 Then
                FormatsToo = (ButtonText(4) = "FORMATSTOO")
            End If
            If ButtonText.Length >= 6 Then
                Factors = ButtonText(5)
                If Microsoft.VisualBasic.Left(Factors + "  ", 2) = "R:" Then
                    AbsoluteRef3 = True
                    Factors = Mid(Factors, 3)
                End If
            End If
            TextBox8.Text = Trim(Range1)
            CheckBox8.Checked = AbsoluteRef1
            ' TextBox2 and CheckBox2 are cleared because index 3 is always empty for this tag.
            TextBox2.Text = ""
            CheckBox2.Checked = False
            CheckBox9.Checked = FormatsToo
            TextBox4.Text = Factors
            CheckBox4.Checked = AbsoluteRef3
            TextBox3.Text = Trim(ButtonText(0).Replace(vbCrLf, ""))
            CheckBox5.Checked = False
            If ButtonText.Length >= 7 Then
                If ButtonText(6) = "ACK" Then
                    CheckBox5.Checked = True
                End If
            End If
        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_SETCURRENCYRATE]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.AssignCurrencyRate
            Catch

            End Try


            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            Dim Range1 As String = ""
            Dim Factors As String = ""
            Dim AbsoluteRef3 As Boolean = False
            ' The currency source has no "R:" handling, matching how BtnOK_Click writes it.
            If ButtonText.Length >= 3 Then
                Range1 = ButtonText(2)
            End If
            If ButtonText.Length >= 6 Then
                Factors = ButtonText(5)
                If Microsoft.VisualBasic.Left(Factors + "  ", 2) = "R:" Then
                    AbsoluteRef3 = True
                    Factors = Mid(Factors, 3)
                End If
            End If
            TextBox1.Text = Trim(Range1)
            TextBox3.Text = Trim(ButtonText(0).Replace(vbCrLf, ""))
            TextBox4.Text = Factors
            CheckBox4.Checked = AbsoluteRef3
            CheckBox5.Checked = False
            If ButtonText.Length >= 7 Then
                If ButtonText(6) = "ACK" Then
                    CheckBox5.Checked = True
                End If
            End If
        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_SETCALCULATIONMODE]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.AssignCalculationMode
            Catch

            End Try


            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            Dim SourceRange As String = ""
            Dim Factors As String = ""
            Dim AbsoluteRef As Boolean = False
            If ButtonText.Length >= 3 Then
                ' Maps the stored keyword back to the ComboBox7 index the layout handler just
                ' filled; an unknown keyword falls back to index 0.
                Select Case ButtonText(2)
                    Case "OVERHEADONLY"
                        ComboBox7.SelectedIndex = 0
                    Case "OVERHEADFACTORS"
                        ComboBox7.SelectedIndex = 1
                    Case "FIXEDFACTORS"
                        ComboBox7.SelectedIndex = 2
                    Case "CALCULATEDFACTORS"
                        ComboBox7.SelectedIndex = 3
                    Case Else
                        ComboBox7.SelectedIndex = 0
                End Select
            End If
            If ButtonText.Length >= 4 Then
                Select Case ButtonText(3)
                    Case "ASK"
                        ComboBox6.SelectedIndex = 0
                    Case "ALWAYS"
                        ComboBox6.SelectedIndex = 1
                    Case "NEVER"
                        ComboBox6.SelectedIndex = 2
                    Case "FORMULAS"
                        ComboBox6.SelectedIndex = 3
                    Case Else
                        ComboBox6.SelectedIndex = 0
                End Select
            End If
            If ButtonText.Length >= 6 Then
                Factors = ButtonText(5)
                If Microsoft.VisualBasic.Left(Factors + "  ", 2) = "R:" Then
                    AbsoluteRef = True
                    Factors = Mid(Factors, 3)
                End If
            End If
            ' SourceRange is never read from the text, so TextBox1 is set empty; this action hides
            ' TextBox1 anyway.
            TextBox1.Text = Trim(SourceRange)
            Dim AlternateText As String = ButtonText(0)
            TextBox3.Text = Trim(AlternateText.Replace(vbCrLf, ""))
            TextBox4.Text = Factors
            CheckBox4.Checked = AbsoluteRef
            CheckBox5.Checked = False
            If ButtonText.Length >= 7 Then
                If ButtonText(6) = "ACK" Then
                    CheckBox5.Checked = True
                End If
            End If
        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_SETTARGETVALUEFLAG]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.SetTargetValueFlag
            Catch

            End Try


            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            Dim SourceRange As String = ""
            Dim Factors As String = ""
            Dim AbsoluteRef As Boolean = False
            If ButtonText.Length >= 3 Then
                Select Case ButtonText(2)
                    Case "DONTUSETARGETVALUE"
                        ComboBox7.SelectedIndex = 0
                    Case "USETARGETVALUE"
                        ComboBox7.SelectedIndex = 1
                    Case Else
                        ComboBox7.SelectedIndex = 0
                End Select
            End If
            If ButtonText.Length >= 6 Then
                Factors = ButtonText(5)
                If Microsoft.VisualBasic.Left(Factors + "  ", 2) = "R:" Then
                    AbsoluteRef = True
                    Factors = Mid(Factors, 3)
                End If
            End If
            TextBox1.Text = Trim(SourceRange)
            Dim AlternateText As String = ButtonText(0)
            TextBox3.Text = Trim(AlternateText.Replace(vbCrLf, ""))
            TextBox4.Text = Factors
            CheckBox4.Checked = AbsoluteRef
            CheckBox5.Checked = False
            If ButtonText.Length >= 7 Then
                If ButtonText(6) = "ACK" Then
                    CheckBox5.Checked = True
                End If
            End If
        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_SETCOMPENSATION]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.SetCompensation
            Catch

            End Try


            ' Only the code at index 2 is read; the remaining empty fields carry nothing to
            ' restore.
            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            If ButtonText.Length >= 3 Then
                Select Case ButtonText(2)
                    Case "XX"
                        ComboBox7.SelectedIndex = 0
                    Case "X_"
                        ComboBox7.SelectedIndex = 1
                    Case "_X"
                        ComboBox7.SelectedIndex = 2
                    Case Else
                        ComboBox7.SelectedIndex = 0
                End Select
            End If

            TextBox3.Text = Trim(ButtonText(0).Replace(vbCrLf, ""))

        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_RUNMACRO]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.RunMacro
            Catch

            End Try


            ' Restores the macro choice from index 2 and, for the external entry, the macro name
            ' from index 3.
            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            If ButtonText.Length >= 3 Then
                Dim InternalMacroCode As String = ButtonText(2)
                Dim txtMacro As String = ""
                If ButtonText.Length >= 4 Then
                    txtMacro = ButtonText(3).Trim
                End If
                ' An empty code leaves ComboBox7 at the first entry selected by the layout
                ' handler.
                If InternalMacroCode <> "" Then
                    If InternalMacroCode = "{External Macro}" Then
                        ComboBox7.Text = "{External Macro}"
                        TextBox6.Text = txtMacro
                        TextBox6.Enabled = True
                        Label9.Enabled = True
                    Else
                        TextBox6.Text = ""
                        TextBox6.Enabled = False
                        Label9.Enabled = False
                        ' Finds the display text for the stored code; if the code isn't in the
                        ' map, or there is no map, ComboBox7 keeps its default selection.
                        If Not (IsNothing(ListOfMacrosAndRequests)) Then
                            For Each kvp As KeyValuePair(Of String, String) In ListOfMacrosAndRequests
                                If kvp.Key = InternalMacroCode Then
                                    Try
                                        ComboBox7.Text = kvp.Value.ToString
                                    Catch
                                    End Try
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            TextBox3.Text = Trim(ButtonText(0).Replace(vbCrLf, ""))
        ElseIf MyButton.TextFrame.Characters.Text.Contains("|[QDV_SETTIMEFRAME]|") Then
            Try
                ComboBoxSelect.Text = My.Resources.AssignTimeFrame
            Catch

            End Try


            Dim ButtonText() As String = Split(MyButton.TextFrame.Characters.Text, "|")
            Dim Range1 As String = ""
            Dim Range2 As String = ""
            Dim ChosenWorksheet As String = ""
            Dim SelectedText1 As String = ""
            Dim AbsoluteRef As Boolean = False
            If ButtonText.Length >= 3 Then
                Range1 = ButtonText(2)
            End If
            If ButtonText.Length >= 4 Then
                Range2 = ButtonText(3)
            End If
            ' Index 4 holds the sheet code; it is matched against the code in parentheses of each
            ' ComboBox5 entry.
            ChosenWorksheet = ButtonText(4).Trim
            Try
                ' Uses the same last-"(" parsing as BtnOK_Click, compared case-insensitively; any
                ' error leaves the blank entry selected.
                For i = 0 To ComboBox5.Items.Count - 1
                    Dim index As Integer = InStrRev(ComboBox5.Items(i).ToString(), "(")
                    Dim sWorksheetName As String = ""
                    If index > 0 Then
                        sWorksheetName = Mid(ComboBox5.Items(i).ToString(), index + 1)
                        sWorksheetName = Microsoft.VisualBasic.Left(sWorksheetName, Microsoft.VisualBasic.Len(sWorksheetName) - 1)
                    End If
                    ' e.g. a stored "TF1" matches "Sheet3 (TF1)", whose code parses to "TF1".
                    If sWorksheetName.ToUpper = ChosenWorksheet.ToUpper Then
                        ComboBox5.SelectedIndex = i
                        Exit For
                    End If
                Next
            Catch
            End Try

            If ButtonText.Length >= 6 Then
                SelectedText1 = ButtonText(5)
                If Microsoft.VisualBasic.Left(SelectedText1 + "  ", 2) = "R:" Then
                    AbsoluteRef = True
                    SelectedText1 = Mid(SelectedText1, 3)
                End If
            End If
            TextBox1.Text = Trim(Range1)
            ' Both boxes are forced on here because the time frame action always treats these
            ' fields as cell references.
            CheckBox1.Checked = True
            TextBox2.Text = Trim(Range2)
            CheckBox2.Checked = True
            CheckBox3.Checked = False
            TextBox3.Text = Trim(ButtonText(0).Replace(vbCrLf, ""))
            TextBox4.Text = SelectedText1
            CheckBox4.Checked = AbsoluteRef
            CheckBox5.Checked = False
            If ButtonText.Length >= 7 Then
                If ButtonText(6) = "ACK" Then
                    CheckBox5.Checked = True
                End If
            End If
        Else
            ' Text without a known tag keeps all of it as the caption, so pressing OK prepends it
            ' to a new command.
            TextBox3.Text = Trim(MyButton.TextFrame.Characters.Text)
        End If
        ' Refreshes the help text for the action selected above.
        SetProperComment()
    End Sub
    ''' <summary>
    ''' Shows the help text for the selected action in txtComment; with no matching action the text
    ''' is left unchanged.
    ''' </summary>
    Private Sub SetProperComment()
        Dim Selection As Object = ComboBoxSelect.SelectedItem
        Select Case Selection
            Case My.Resources.CustomFunctions
                txtComment.Text = My.Resources.CustomFunctionsComment
            Case My.Resources.CopyPasteValues
                txtComment.Text = My.Resources.CopyPasterValuesComment
            Case My.Resources.ClearValues
                txtComment.Text = My.Resources.ClearAreaComment
            Case My.Resources.AssignCurrencyRate
                txtComment.Text = My.Resources.SetCurrencyComment
            Case My.Resources.AssignCalculationMode
                txtComment.Text = My.Resources.SetCalculatonComment
            Case My.Resources.SetTargetValueFlag
                txtComment.Text = My.Resources.TargetValueFlagComment
            Case My.Resources.AssignTimeFrame
                txtComment.Text = My.Resources.SetTimeFrameComment
            Case My.Resources.DisplayExcelList
                txtComment.Text = My.Resources.DisplayExcelListComment
            Case My.Resources.SetCompensation
                txtComment.Text = My.Resources.SetCompensationComment
            Case My.Resources.RunMacro
                txtComment.Text = My.Resources.RunMacroComment
        End Select
    End Sub


    ''' <summary>
    ''' Enables the external macro name box only for the external entry. The handler fires for every
    ''' action that reuses ComboBox7, where TextBox6 is hidden.
    ''' </summary>
    Private Sub ComboBox7_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox7.SelectedIndexChanged
        If ComboBox7.Text = "{External Macro}" Then
            TextBox6.Enabled = True
            Label9.Enabled = True
        Else
            ' Clearing the name when an internal macro is chosen means BtnOK_Click never writes a
            ' leftover external name.
            TextBox6.Text = ""
            TextBox6.Enabled = False
            Label9.Enabled = False
        End If
    End Sub

End Class
