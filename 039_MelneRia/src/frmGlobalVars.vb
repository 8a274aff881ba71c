' Shows and edits estimate variables in a spreadsheet grid loaded from a template workbook, in one
' of two modes: global variables read from the estimate's GlobalVars table, or WBS variables
' belonging to one branch or task. The constructor opens the workbook and hides or locks columns
' for the mode. The Load handler then fills the rows, sorts, protects and finally sets
' Initialized, after which the cell-change handlers start retyping values as the user edits.
' saveChanges reads the grid back row by row inside one transaction, writes each variable and
' deletes those that disappeared, and rolls back on the first invalid row. Editing an inherited
' WBS row opens a nested child instance of this form, which never touches the shared window
' settings.
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

Public Class frmGlobalVars
    ''' <summary>
    ''' Column indices of the grid, in sheet order from 0 to 7. The Resize handler addresses the
    ''' same columns by literal number, so reordering members here must be matched there.
    ''' </summary>
    Enum Cols
        Type1 = 0
        Name
        Type2
        Value
        Access
        WrittenFrom
        BelongsTo
        WrittenFromWorkbook
    End Enum
    Dim estimate As QDAPI.Estimate
    ''' <summary>
    ''' True when nothing may be saved; Load can also switch it on when the user may not edit this
    ''' id's WBS variables.
    ''' </summary>
    Dim ViewOnly As Boolean
    ''' <summary>
    ''' Selects WBS mode, in which rows come from the estimate's WBS variables instead of the
    ''' GlobalVars table.
    ''' </summary>
    Dim forWBSVariables As Boolean
    ''' <summary>
    ''' Id of the branch or task whose WBS variables are shown. Rows whose WrittenFrom text equals
    ''' it are local and editable; all other rows are inherited.
    ''' </summary>
    Dim hexIDofWBSForLocalVars As String
    ''' <summary>
    ''' Name of the row to select after filling. A leading browser marker prefix makes a missing
    ''' name show a message. focusOnVar clears it after one use.
    ''' </summary>
    Dim varToFocusOn As String = ""
    Dim wsheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' True for a window opened from another instance. Such windows never read or store sizes or
    ''' the sort column, and Settings stays Nothing for them.
    ''' </summary>
    Dim isChildWindows As Boolean = False

    ''' <summary>
    ''' Parameters are stored before the workbook is opened because Localize and the caption code
    ''' below read them. The tree, image list and main form are only passed on to the heading
    ''' workbook dialog and to nested child windows.
    ''' </summary>
    Sub New(ByRef estimate As QDAPI.Estimate, ByVal ViewOnly As Boolean,
            Optional forWBSVariables As Boolean = False, Optional hexIDofWBSForLocalVars As String = "",
            Optional isChildWindows As Boolean = False, Optional varToFocusOn As String = "",
            Optional ByRef treeViewWBS As TreeView = Nothing, Optional ByRef imageListForTree As ImageList = Nothing,
            Optional ByRef MainForm As Elegant.Ui.MainForm = Nothing)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.estimate = estimate
        Me.ViewOnly = ViewOnly
        Me.forWBSVariables = forWBSVariables
        Me.hexIDofWBSForLocalVars = hexIDofWBSForLocalVars
        Me.isChildWindows = isChildWindows
        Me.varToFocusOn = varToFocusOn

        Me.imageListForTree = imageListForTree
        Me.treeViewWBS = treeViewWBS
        Me._MainForm = MainForm

        ' Any workbook already open in the view is closed before the template beside the
        ' executable is opened, so ActiveWorksheet below is that template's sheet.
        MyWorkbookView1.BackgroundCalculation = False
        MyWorkbookView1.ActiveWorkbookSet.Workbooks.Close()
        MyWorkbookView1.ActiveWorkbookSet.Workbooks.Open(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\frmGlobalVars.xlsx")
        MyWorkbookView1.ContextMenuStrip = Nothing

        wsheet = MyWorkbookView1.ActiveWorksheet
        ' Values gives raw cell access. It is used to write names while filling and to read names
        ' and numbers in saveChanges.
        Values = wsheet
        wsheet.Unprotect("")
        ' BelongsTo only has meaning for WBS variables. In that mode it is locked because its text
        ' is derived from the outline, not typed.
        If forWBSVariables = False Then
            wsheet.Cells(0, Cols.BelongsTo).EntireColumn.Hidden = True
        Else
            wsheet.Cells(0, Cols.BelongsTo).EntireColumn.Locked = True
        End If

        ' The workbook-writer column stays visible only when WBS mode is on and the estimate
        ' supports workbooks writing WBS variables; in every other case it is hidden.
        If forWBSVariables = False Or estimate.mustHandleWorkbookWrittingToWBSVariables = False Then
            wsheet.Cells(0, Cols.WrittenFromWorkbook).EntireColumn.Hidden = True
        Else
            wsheet.Cells(0, Cols.WrittenFromWorkbook).EntireColumn.Locked = True
        End If

        Localize()

        ' Get Settings
        If Not isChildWindows Then
            ' Child windows skip this, which is why every later use of Settings is guarded by the
            ' same isChildWindows test.
            Settings = estimate.MyAPI.QDVModuleSettings
        End If

        'If forWBSVariables We will modify the caption of the form to show the name of the wbsvar to which the variables in the grid belong
        If forWBSVariables Then
            ' Finds the caption by scanning the first sheet of the WBS workbook from row 2 for the
            ' row whose column 220 text equals the id. Columns 0 and 1 form the caption, and the
            ' column 221 value chooses between task and branch wording.
            Dim wsheetWBS As SpreadsheetGear.IWorksheet = estimate.GetWBSWorkbook().Worksheets(0)
            Dim wbsCaption As String = ""
            Dim gPLevel As Integer = 0
            For i As Integer = 2 To wsheetWBS.UsedRange.RowCount - 1
                If wsheetWBS.Cells(i, 220).Text = hexIDofWBSForLocalVars Then
                    wbsCaption = wsheetWBS.Cells(i, 0).Text & " - " & wsheetWBS.Cells(i, 1).Text
                    gPLevel = wsheetWBS.Cells(i, 221).Value
                    ' Example: a 130-character caption keeps its first 100 characters plus three
                    ' dots, 103 characters in total.
                    If wbsCaption.Length > 100 Then
                        wbsCaption = wbsCaption.Substring(0, 100) & "..."
                    End If
                    Exit For
                End If
            Next
            ' If no row matches, gPLevel stays 0 and the caption is empty, so the task wording is
            ' used.
            If gPLevel = 0 Then
                Me.Text = My.Resources.WBSVariablesForTask & " " & wbsCaption
            Else
                Me.Text = My.Resources.WBSVariablesForBranch & " " & wbsCaption
            End If
        End If

        ' Sizes are stored separately for view-only and editing windows. A value of -1 in a
        ' setting means none has been saved yet, so the designer size is kept.
        If ViewOnly Then
            If Not isChildWindows Then
                Me.Width = If(Settings.GlobalVarsVOWidth <> -1, Settings.GlobalVarsVOWidth, Me.Width)
            End If
            If Not isChildWindows Then
                Me.Height = If(Settings.GlobalVarsVOHeight <> -1, Settings.GlobalVarsVOHeight, Me.Height)
            End If
        Else
            ' In edit mode the category, access and writer columns are hidden, and Resize then
            ' only sizes columns 1 to 3 and the WBS columns.
            wsheet.Cells(0, Cols.Type1).EntireColumn.Hidden = True
            wsheet.Cells(0, Cols.Access).EntireColumn.Hidden = True
            wsheet.Cells(0, Cols.WrittenFrom).EntireColumn.Hidden = True
            If forWBSVariables = False Then
                wsheet.Cells(0, Cols.BelongsTo).EntireColumn.Hidden = True
            End If

            If forWBSVariables = False Or estimate.mustHandleWorkbookWrittingToWBSVariables = False Then
                wsheet.Cells(0, Cols.WrittenFromWorkbook).EntireColumn.Hidden = True
            End If

            If Not isChildWindows Then
                Me.Width = If(Settings.GlobalVarsWidth <> -1, Settings.GlobalVarsWidth, Me.Width)
            End If
            If Not isChildWindows Then
                Me.Height = If(Settings.GlobalVarsHeight <> -1, Settings.GlobalVarsHeight, Me.Height)
            End If

            ' The list validation on Type2 takes its items as one string joined with the list
            ' separator: the Double, Date and Text names, in that order.
            Dim formula As String = ""
            formula &= My.Resources.FieldManager_FieldTypeDouble
            formula &= QDAPI.Common.ListSeparator & My.Resources.FieldManager_FieldTypeDate
            formula &= QDAPI.Common.ListSeparator & My.Resources.FieldManager_FieldTypeText

            ' Validation covers rows 1 to 1000 only. With the Information alert style, a typed
            ' value outside the list can still be accepted, which is why saveChanges rechecks
            ' every type.
            wsheet.Cells(1, Cols.Type2, 1000, Cols.Type2).Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Information, SpreadsheetGear.ValidationOperator.Between, formula, Nothing)
        End If

        ' The extra info panel shows only for global variables when the quantity-formula and
        ' sets-variables features are both on. The grid loses 30 pixels to make room for it.
        If forWBSVariables = False AndAlso estimate.mustHandleFormulaOnQuantity AndAlso estimate.mustHandleVariablesForSets Then
            MyWorkbookView1.Height -= 30
            Label1.Visible = True
            BtnInfo2.Visible = True
            Panel2.Visible = True
        End If
        ' Runs last so that the saved or designer size is pulled back onto the visible screen.
        Me.Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Me.Bounds)
    End Sub
    ''' <summary>
    ''' Stores the final size into the setting pair for the current mode. Child windows skip this
    ''' because Settings was never loaded for them.
    ''' </summary>
    Private Sub frmGlobalVars_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Not isChildWindows Then
            If ViewOnly Then
                Settings.GlobalVarsVOWidth = Me.Width
                Settings.GlobalVarsVOHeight = Me.Height
            Else
                Settings.GlobalVarsWidth = Me.Width
                Settings.GlobalVarsHeight = Me.Height
            End If
        End If
    End Sub 'frmGlobalVars_FormClosed
    ''' <summary>
    ''' Rebuilds the WBS grid from the estimate: every variable visible at this id, sorted by key,
    ''' one row per variable starting at row 1. It also rebuilds
    ''' currentVarsDisplayedAtLastReadOperation with the lower-cased names of the local rows, which
    ''' saveChanges uses to detect deletions. It is called at load, after a child window is
    ''' confirmed, and around the heading workbook dialog.
    ''' </summary>
    Private Sub FillTheWorksheet()
        currentVarsDisplayedAtLastReadOperation = New List(Of String)
        ' The second argument is True only when the id is the fixed all-Z id. Both outline
        ' dictionaries are fetched for the fixed id passed here; they serve as lookups for the
        ' BelongsTo and writer columns.
        Dim varsDico As Dictionary(Of String, QDAPI.Estimate.WBSVarInfo) = estimate.GetWBSVariablesForBranchOrTask(hexIDofWBSForLocalVars, If(hexIDofWBSForLocalVars = "ZZZZZZZZZZZZZZZZZZZZZZZZ", True, False), -1, True)
        Dim accumulatedOutLines As Dictionary(Of String, String) = estimate.GetAllItemsForBranchByGUIDs("001000000000000000000000")
        Dim wbsOutLinesByIds As Dictionary(Of String, String) = estimate.GetAllItemsForBranchByHexIndexes("001000000000000000000000")

        ' Rows are written in sorted key order, but SortDataAndLock reorders them afterwards by
        ' the saved sort column.
        Dim sortedKeyList As List(Of String) = varsDico.Keys.ToList
        sortedKeyList.Sort()
        Dim VarName As String = ""

        wsheet.Unprotect("")
        ' Clears from row 1, column 1 to the last used cell and keeps the header row. The bounds
        ' are forced to at least 1 so that an empty sheet still yields a valid range.
        With wsheet.Range(1, 1, If(wsheet.UsedRange.RowCount - 1 < 1, 1, wsheet.UsedRange.RowCount - 1), If(wsheet.UsedRange.ColumnCount - 1 < 1, 1, wsheet.UsedRange.ColumnCount - 1))
            .ClearContents()
            .ClearFormats()
            .Font.Color = SpreadsheetGear.Color.FromArgb(System.Drawing.Color.Black.ToArgb())
            .EntireRow.Font.Bold = False
            .ClearFormats()
        End With
        ' Everything is unlocked first so that rows become editable again. The two derived columns
        ' are then relocked, and inherited or workbook-written rows are locked further down.
        wsheet.Cells.Locked = False
        Dim i As Integer = 1
        wsheet.Cells(0, Cols.BelongsTo).EntireColumn.Locked = True
        wsheet.Cells(0, Cols.WrittenFromWorkbook).EntireColumn.Locked = True
        For Each VarName In sortedKeyList
            Dim var As QDAPI.Estimate.WBSVarInfo = varsDico.Item(VarName)
            Values.SetText(i, Cols.Name, var.VarName)
            ' Only WBV_-prefixed names get the user-defined category and read-write access labels.
            If var.VarName.StartsWith("WBV_") Then
                wsheet.Cells(i, Cols.Type1).Value = My.Resources.Globalvars_UserDefined
                wsheet.Cells(i, Cols.Access).Value = My.Resources.Globalvars_ReadWrite
            End If
            Select Case var.VarType
                Case QDAPI.Estimate.EGlobalVarType.String
                    ' A numeric-looking string is stored with a leading apostrophe so the grid
                    ' keeps it as text instead of converting it; for example, "42" stays text.
                    If IsNumeric(var.Value) Then
                        wsheet.Cells(i, Cols.Value).Value = "'" & var.Value.ToString
                    Else
                        wsheet.Cells(i, Cols.Value).Value = var.Value.ToString
                    End If
                    wsheet.Cells(i, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeText
                Case QDAPI.Estimate.EGlobalVarType.Double
                    wsheet.Cells(i, Cols.Value).Value = CDbl(var.Value)
                    wsheet.Cells(i, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeDouble
                Case QDAPI.Estimate.EGlobalVarType.Date
                    ' Dates are stored as OLE Automation serial numbers and shown through the
                    ' default date-time format, which is why RangeChanged and saveChanges treat
                    ' date cells as numbers.
                    wsheet.Cells(i, Cols.Value).Value = CDate(var.Value).ToOADate
                    wsheet.Cells(i, Cols.Value).NumberFormat = QDAPI.CommonFunctions.GetDefaultDateTimeFormat
                    wsheet.Cells(i, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeDate
            End Select
            ' The apostrophe keeps the id as text. saveChanges, CheckEnableEditBranchButton and
            ' ButtonFocusQtyEval all compare this cell's text with hexIDofWBSForLocalVars.
            wsheet.Cells(i, Cols.WrittenFrom).Value = "'" & var.HexIDItBelongs

            ' A variable defined at another id is inherited: its whole row is locked and drawn
            ' blue and bold. It is left out of the snapshot, so saving from this window never
            ' deletes it.
            If var.HexIDItBelongs <> hexIDofWBSForLocalVars Then
                wsheet.Cells(i, Cols.Name).EntireRow.Locked = True
                wsheet.Cells(i, Cols.Type1).EntireRow.Font.Color = SpreadsheetGear.Color.FromArgb(System.Drawing.Color.Blue.ToArgb())
                wsheet.Cells(i, Cols.Type1).EntireRow.Font.Bold = True
            Else
                currentVarsDisplayedAtLastReadOperation.Add(var.VarName.ToLower)
            End If

            ' The evaluated-quantity variable is highlighted in gold only when that feature is on.
            If estimate.mustHandleEvaluatedQuantity AndAlso VarName.ToUpper.Trim = "WBV_QEVAL" Then
                wsheet.Cells(i, Cols.Type1).EntireRow.Interior.Color = Colors.Gold
            End If

            ' BelongsTo shows the outline of the id that defines the variable; ids missing from
            ' the dictionary leave the cell blank.
            If wbsOutLinesByIds.ContainsKey(var.HexIDItBelongs) Then
                wsheet.Cells(i, Cols.BelongsTo).Value = wbsOutLinesByIds(var.HexIDItBelongs).Trim
            End If


            ' A non-empty address means a workbook writes this variable. The cell shows that
            ' workbook's outline, or nothing if its id is not in the dictionary, followed by the
            ' address in brackets, for example "1.2 [A1]". The row is then locked.
            If var.addressWrittingIt <> "" Then
                Dim bookPath As String = var.gUIDOFWorkbookWrittingIt
                Dim outLine As String = ""
                If accumulatedOutLines.ContainsKey(bookPath) Then
                    outLine = accumulatedOutLines.Item(bookPath)
                End If
                wsheet.Cells(i, Cols.WrittenFromWorkbook).Value = outLine.Trim & " [" & var.addressWrittingIt & "]"
                wsheet.Cells(i, Cols.Name).EntireRow.Locked = True
            End If

            i += 1
        Next 'VarName
        ' Selection happens after every row exists, so a name anywhere in the grid can be found.
        focusOnVar()
    End Sub
    ''' <summary>
    ''' Selects the Value cell of the row whose name matches varToFocusOn, ignoring case; if several
    ''' rows match, the last one stays selected. A leading browser marker is stripped first, and
    ''' only in that case does a miss show a message. varToFocusOn is cleared at the end so that
    ''' later refills do not select again.
    ''' </summary>
    Private Sub focusOnVar()
        If varToFocusOn <> "" Then
            Dim varSuplied As Boolean = False
            If varToFocusOn.StartsWith("{From_QDV_Browser}") Then
                varToFocusOn = varToFocusOn.Replace("{From_QDV_Browser}", "")
                varSuplied = True
            End If
            Dim located As Boolean = False
            For i As Integer = 1 To wsheet.UsedRange.RowCount - 1
                If wsheet.Cells(i, Cols.Name).Text.ToLower = varToFocusOn.ToLower Then
                    wsheet.Cells(i, Cols.Value).Select()
                    located = True
                End If
            Next
            If varSuplied AndAlso Not located Then
                MsgBox(String.Format(My.Resources.CannotFindVariableToFocusOn, varToFocusOn), MsgBoxStyle.Exclamation, "", Nothing)
            End If
        End If
        varToFocusOn = ""
    End Sub
    ''' <summary>
    ''' Fills the grid for the chosen mode, then sorts, locks and checks ownership. Initialized is
    ''' set last, so the change handlers ignore every cell write made during loading.
    ''' </summary>
    Private Sub frmGlobalVars_Load(ByVal sender As Object, ByVal e As EventArgs) _
    Handles MyBase.Load

        If forWBSVariables Then
            FillTheWorksheet()
            ButtonEditBranch.Visible = True
            ButtonWorkbook.Visible = False
            If estimate.mustHandleWorkbookWrittingToWBSVariables Then
                ButtonWorkbook.Visible = True
            End If
            If Not ButtonWorkbook.Visible Then
                ' When the workbook button is hidden, the evaluated-quantity button takes its
                ' place.
                ButtonFocusQtyEval.Left = ButtonWorkbook.Left
            End If
            If estimate.mustHandleEvaluatedQuantity Then
                ButtonFocusQtyEval.Visible = True
            Else
                ButtonFocusQtyEval.Visible = False
            End If
        Else
            ButtonEditBranch.Visible = False
            ButtonWorkbook.Visible = False
            ButtonFocusQtyEval.Visible = False
            ' In view-only mode every variable of the current progress statement is listed. When
            ' editing, only GLV_ names are listed, so system and management variables never enter
            ' an editable grid.
            Dim command As SQLiteCommand
            If ViewOnly Then
                command = New SQLiteCommand("Select * from GlobalVars Where ProgressStatementItBelongs = @ProgressStatement ORDER BY VarName", estimate.EstimateConnection)
            Else
                command = New SQLiteCommand("Select * from GlobalVars Where ProgressStatementItBelongs = @ProgressStatement AND VarName Like 'GLV_%' ORDER BY VarName", estimate.EstimateConnection)
            End If
            ' The progress statement is bound as a parameter rather than pasted into the SQL text.
            command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
            Dim adapter As New SQLiteDataAdapter(command)
            dt = New DataTable
            ' The adapter and command are disposed once the table is filled; the rows are then
            ' read from dt alone.
            adapter.Fill(dt)
            adapter.Dispose()
            command.Dispose()
            wsheet.Unprotect("")
            ' The overhead workbook's defined names are scanned after the rows exist, so that the
            ' writer address can be attached to them.
            Dim wbGLV As SpreadsheetGear.IWorkbook = estimate.GetOverheadWorkbook

            For i As Integer = 0 To dt.Rows.Count - 1
                With dt.Rows(i)
                    ' Table row i goes to sheet row i+1 because row 0 holds the headers. ORDER BY
                    ' VarName gives the initial order before Sort applies the saved column.
                    Dim row As Integer = i + 1
                    Dim VarName As String = .Item("VarName").ToString
                    Values.SetText(row, Cols.Name, VarName)

                    If VarName.StartsWith("GLV_") Then
                        wsheet.Cells(row, Cols.Type1).Value = My.Resources.Globalvars_UserDefined
                    ElseIf VarName.StartsWith("SYS_") Then
                        wsheet.Cells(row, Cols.Type1).Value = My.Resources.Globalvars_System
                        ' Among system variables only these two names are shown as read-write.
                        ' Every other SYS_ name is shown read-only, whatever access is stored for
                        ' it.
                        If VarName = "SYS_Prevent_From_Merging" OrElse VarName = "SYS_Status_Bar_Custom_Label" Then
                            wsheet.Cells(row, Cols.Access).Value = My.Resources.Globalvars_ReadWrite
                        Else
                            wsheet.Cells(row, Cols.Access).Value = My.Resources.Globalvars_Read
                        End If
                    ElseIf VarName.StartsWith("PMP_") OrElse VarName.StartsWith("MGT_") Then
                        wsheet.Cells(row, Cols.Type1).Value = My.Resources.Globalvars_Management
                    End If

                    ' Stored access is shown only for non-system names; a value matching no case
                    ' leaves the Access cell blank.
                    Dim access As QDAPI.Estimate.EGlobalVarAccess = CInt(.Item("Access"))
                    If Not VarName.StartsWith("SYS_") Then
                        Select Case access
                            Case QDAPI.Estimate.EGlobalVarAccess.Read_Write
                                wsheet.Cells(row, Cols.Access).Value = My.Resources.Globalvars_ReadWrite
                            Case QDAPI.Estimate.EGlobalVarAccess.Read
                                wsheet.Cells(row, Cols.Access).Value = My.Resources.Globalvars_Read
                            Case QDAPI.Estimate.EGlobalVarAccess.Write
                                wsheet.Cells(row, Cols.Access).Value = My.Resources.Globalvars_Write
                        End Select
                    End If
                    Select Case CInt(.Item("Type"))
                        Case QDAPI.Estimate.EGlobalVarType.String
                            ' A numeric-looking string gets an apostrophe so it stays text in the
                            ' grid, as in FillTheWorksheet.
                            If IsNumeric(.Item("StringValue")) Then
                                wsheet.Cells(row, Cols.Value).Value = "'" & .Item("StringValue").ToString
                            Else
                                wsheet.Cells(row, Cols.Value).Value = .Item("StringValue").ToString
                            End If
                            wsheet.Cells(row, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeText
                        Case QDAPI.Estimate.EGlobalVarType.Double
                            wsheet.Cells(row, Cols.Value).Value = .Item("DoubleValue")
                            wsheet.Cells(row, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeDouble
                        ' Dates come from the DoubleValue column, the same serial number used for
                        ' doubles; only the number format differs.
                        Case QDAPI.Estimate.EGlobalVarType.Date
                            wsheet.Cells(row, Cols.Value).Value = .Item("DoubleValue")
                            wsheet.Cells(row, Cols.Value).NumberFormat = QDAPI.CommonFunctions.GetDefaultDateTimeFormat
                            wsheet.Cells(row, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeDate
                    End Select
                End With
            Next

            ' A defined name whose prefix carries OUT_ marks a variable written by the overhead
            ' workbook. For example, GLVOUT_Rate maps to the row GLV_Rate, whose WrittenFrom then
            ' shows the range address, or the formula text without its leading equal sign when the
            ' name has no range.
            For Each myName As IName In wbGLV.Names
                Dim sName As String = myName.Name
                Dim isRead As Boolean = False
                If myName.Name.StartsWith("GLVOUT_") Then
                    sName = sName.Replace("GLVOUT_", "GLV_")
                    isRead = True
                ElseIf myName.Name.StartsWith("PMPOUT_") Then
                    sName = sName.Replace("PMPOUT_", "PMP_")
                    isRead = True
                ElseIf myName.Name.StartsWith("MGTOUT_") Then
                    sName = sName.Replace("MGTOUT_", "MGT_")
                    isRead = True
                ElseIf myName.Name.StartsWith("SYSOUT_") Then
                    sName = sName.Replace("SYSOUT_", "SYS_")
                    isRead = True
                End If
                If isRead Then
                    For i As Integer = 0 To wsheet.UsedRange.RowCount - 1
                        ' Matching ignores case. Names without one of the four OUT_ prefixes never
                        ' reach this loop.
                        If wsheet.Cells(i, Cols.Name).Text.ToUpper = sName.ToUpper Then
                            If Not myName.RefersToRange Is Nothing Then
                                wsheet.Cells(i, Cols.WrittenFrom).Value = myName.RefersToRange.ToString
                            Else
                                wsheet.Cells(i, Cols.WrittenFrom).Value = myName.RefersTo.TrimStart("=")
                            End If
                            ' User-defined variables written this way are relabelled Read; system
                            ' and management rows keep their labels.
                            If wsheet.Cells(i, Cols.Type1).Value = My.Resources.Globalvars_UserDefined Then
                                wsheet.Cells(i, Cols.Access).Value = My.Resources.Globalvars_Read
                            End If
                        End If
                    Next
                End If
            Next
        End If

        ' Sorting and protection run for both modes, after all rows and labels are in place.
        SortDataAndLock()
        CheckEnableEditBranchButton()
        ' If the user may not edit this id's WBS variables, the whole sheet is locked and the form
        ' turns view-only. A timer shows the explanation once, after Load has returned.
        If forWBSVariables AndAlso Not estimate.CanEditWBSVariablesForTask(hexIDofWBSForLocalVars) Then
            wsheet.Unprotect("")
            wsheet.Cells.Locked = True
            ViewOnly = True
            wsheet.Protect("")
            Timer1.Enabled = True
        End If

        'If we come from QDV Browser we need to put the keyboard focus on varName to be modified or seen
        If ViewOnly AndAlso varToFocusOn.StartsWith("{From_QDV_Browser}") Then
            ' In WBS mode focusOnVar has already run from FillTheWorksheet and cleared the name,
            ' so in practice this acts only for global variables.
            focusOnVar()
        End If

        ' From here on, RangeChanged, CellEndEdit and CheckEnableEditBranchButton react to the
        ' user's edits and selections.
        Initialized = True
    End Sub 'frmGlobalVars_Load
    ''' <summary>
    ''' Locks the header row and protects the sheet when it is view-only or in WBS mode, so that the
    ''' cell locks take effect. It then restores the saved sort column for the current mode and
    ''' sorts; child windows keep the current SortCol.
    ''' </summary>
    Private Sub SortDataAndLock()
        wsheet.Cells(0, Cols.Type1).EntireRow.Locked = True


        If ViewOnly Or forWBSVariables Then
            wsheet.Protect("")
        End If

        If Not isChildWindows Then
            If ViewOnly Then
                SortCol = Settings.GlobalVarsSortColView
            Else
                SortCol = Settings.GlobalVarsSortColEdit
            End If
        End If
        Sort()

    End Sub
    ''' <summary>
    ''' EndEdit commits a cell that is still being typed so saveChanges can read it. The form closes
    ''' only when saving succeeds, and okButtonPressed then tells a parent window to refill.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If ViewOnly Then
            allowClosing = True
            Me.Close()
            Return
        End If

        MyWorkbookView1.EndEdit()
        If saveChanges() Then
            allowClosing = True
            okButtonPressed = True
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns True after committing every row to the estimate. It returns False after any rejected
    ''' row or error, with the transaction rolled back and, where known, the offending cell
    ''' activated. A first pass checks reserved QEval names before any transaction is opened.
    ''' </summary>
    Private Function saveChanges() As Boolean
        If forWBSVariables = False Then
            estimate.namesInBottomViewOfMinutesMightBeWrong = True
        End If

        Dim counter As Integer
        For counter = 1 To wsheet.UsedRange.RowCount - 1
            Dim varName As String = ""
            If Not Values.Item(counter, Cols.Name) Is Nothing AndAlso Not Values.Item(counter, Cols.Name).Text Is Nothing Then
                varName = Values.Item(counter, Cols.Name).Text
            End If
            If varName <> "" Then
                ' Each spelling of QEval, with or without a prefix, is refused unless all three
                ' features are on, and even then it must be typed Double; for example, WBV_QEval
                ' typed Text fails here.
                If varName.ToUpper.Trim = "QEVAL" OrElse varName.ToUpper.Trim = "WBV_QEVAL" OrElse varName.ToUpper.Trim = ".QEVAL" OrElse varName.ToUpper.Trim = "GLV_QEVAL" OrElse varName.ToUpper.Trim = "GLV_.QEVAL" Then
                    If Not estimate.mustHandleEvaluatedQuantity OrElse Not estimate.mustHandleFormulaOnQuantity OrElse Not estimate.mustHandleVariablesForSets Then
                        MsgBox(My.Resources.QEvalIsAreservedWord, MsgBoxStyle.Exclamation, My.Resources.QEvalIsAreservedWordTitle, Nothing)
                        Return False
                    ElseIf wsheet.Cells(counter, Cols.Type2).Text <> My.Resources.FieldManager_FieldTypeDouble Then
                        MsgBox(My.Resources.QEvalMustBeNumeric, MsgBoxStyle.Exclamation, My.Resources.QEvalMustBENumericTitle, Nothing)
                        Return False
                    End If
                End If
            End If
        Next

        ' counter is reset so that an exception thrown before the row loop activates the header
        ' row in the handlers below.
        counter = 0
        Try
            If forWBSVariables Then
                estimate.BeginTransaction("frmGlobalVars2", False)
                ' varNames holds upper-cased names for the duplicate check. varReaded holds the
                ' lower-cased names actually written, which are later compared with the snapshot
                ' to find deletions.
                Dim varNames As New List(Of String)
                Dim varReaded As New List(Of String)
                For counter = 1 To wsheet.UsedRange.RowCount - 1
                    Dim varName As String = ""
                    Dim varValue As Object = Nothing
                    Dim varBelongsTo As String = ""
                    Dim varType As QDAPI.Estimate.EGlobalVarType = QDAPI.Estimate.EGlobalVarType.String

                    If Not Values.Item(counter, Cols.WrittenFrom) Is Nothing AndAlso Not Values.Item(counter, Cols.WrittenFrom).Text Is Nothing Then
                        varBelongsTo = Values.Item(counter, Cols.WrittenFrom).Text
                    End If
                    ' Only local rows are written. An empty WrittenFrom means a new row, and one
                    ' equal to the id means an existing local row; inherited rows are skipped.
                    If varBelongsTo = "" OrElse varBelongsTo = hexIDofWBSForLocalVars Then
                        If Not Values.Item(counter, Cols.Name) Is Nothing AndAlso Not Values.Item(counter, Cols.Name).Text Is Nothing Then
                            varName = Values.Item(counter, Cols.Name).Text
                        End If
                        If varName <> "" Then
                            Dim varTypeString As String = wsheet.Cells(counter, Cols.Type2).Text
                            ' The type is mapped from the displayed Type2 text. Any other text
                            ' rolls back and activates the type cell.
                            If varTypeString = My.Resources.FieldManager_FieldTypeDate Then
                                varType = QDAPI.Estimate.EGlobalVarType.Date
                            ElseIf varTypeString = My.Resources.FieldManager_FieldTypeText Then
                                varType = QDAPI.Estimate.EGlobalVarType.String
                            ElseIf varTypeString = My.Resources.FieldManager_FieldTypeDouble Then
                                varType = QDAPI.Estimate.EGlobalVarType.Double
                            Else
                                estimate.RollbackTransaction(False)
                                wsheet.Cells(counter, Cols.Type2).Activate()
                                MsgBox(My.Resources.ValidTypeMustBeProvided, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                                Return False
                            End If
                            ' A Double or Date cell that does not hold a number leaves varValue as
                            ' Nothing rather than failing. A date number outside the OLE date
                            ' range makes FromOADate throw, and that is reported as an invalid
                            ' date.
                            If Not Values.Item(counter, Cols.Value) Is Nothing Then
                                Select Case varType
                                    Case QDAPI.Estimate.EGlobalVarType.Double
                                        If Values.Item(counter, Cols.Value).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                            varValue = (Values.Item(counter, Cols.Value).Number)
                                        End If
                                    Case QDAPI.Estimate.EGlobalVarType.String
                                        varValue = (wsheet.Cells(counter, Cols.Value).Text)
                                    Case QDAPI.Estimate.EGlobalVarType.Date
                                        If Values.Item(counter, Cols.Value).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                            varValue = (Values.Item(counter, Cols.Value).Number)
                                            Try
                                                varValue = Date.FromOADate(CDbl(varValue))
                                            Catch ex As Exception
                                                estimate.RollbackTransaction(False)
                                                wsheet.Cells(counter, Cols.Value).Activate()
                                                MsgBox(My.Resources.NoValidDate, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                                                Return False

                                            End Try
                                        End If
                                    Case Else
                                        estimate.RollbackTransaction(False)
                                        wsheet.Cells(counter, Cols.Type2).Activate()
                                        MsgBox(My.Resources.ValidTypeMustBeProvided, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                                        Return False
                                End Select
                            End If

                            ' Names are normalised to the WBV_ prefix before the duplicate check,
                            ' so Rate and WBV_Rate collide, and upper-casing makes the check
                            ' ignore case.
                            If Not varName.StartsWith("WBV_") Then
                                varName = "WBV_" & varName
                            End If

                            If varNames.Contains(varName.ToUpper) Then
                                estimate.RollbackTransaction(False)
                                wsheet.Cells(counter, Cols.Name).Activate()
                                MsgBox(My.Resources.GlobalVars_NamesMustBeUnique, MsgBoxStyle.Exclamation, My.Resources.General_Information, Nothing)
                                Return False
                            End If
                            varNames.Add(varName.ToUpper)


                            Dim errored As Boolean = False
                            Dim newVar As New QDAPI.Estimate.WBSVarInfo With {.VarName = varName, .VarType = varType, .Value = varValue}
                            Try
                                Dim userCanceled As Boolean = False
                                ' The writer can report that the user cancelled, which rolls back
                                ' everything written so far in this save.
                                estimate.WriteWBSVariableToBranchOrTask(newVar, hexIDofWBSForLocalVars, True, userCanceled)
                                If userCanceled Then
                                    estimate.RollbackTransaction(False)
                                    wsheet.Cells(counter, Cols.Name).Activate()
                                    Return False
                                End If
                            Catch ex As Exception
                                ' The error is shown, and the row is then activated after the
                                ' rollback below.
                                Utility.MyError(ex, True)
                                errored = True
                            End Try
                            If errored Then
                                estimate.RollbackTransaction(False)
                                wsheet.Cells(counter, Cols.Name).Activate()
                                Return False
                            End If
                            varReaded.Add(varName.ToLower)
                        End If
                    End If
                Next

                ' Both lists hold lower-cased names, so changing only the case of a name does not
                ' delete it. Renaming a row deletes the old name and writes the new one.
                For Each varName As String In currentVarsDisplayedAtLastReadOperation
                    'We consider that a variables has been DELETED only when it was shown before and is no more

                    If Not varReaded.Contains(varName) Then
                        estimate.RemoveWBSVariableFromBranchOrTask(varName, hexIDofWBSForLocalVars)
                    End If
                Next

                estimate.CommitTransaction(False, False)
                ' After the commit, the snapshot becomes the set just written. A later save from
                ' the same window, such as the one before opening the heading workbook, therefore
                ' compares against the saved state.
                currentVarsDisplayedAtLastReadOperation = New List(Of String)
                For Each varName As String In varReaded
                    currentVarsDisplayedAtLastReadOperation.Add(varName)
                Next

            Else
                ' Existing GLV_ names are captured before the transaction. Each row written
                ' removes its name, and whatever remains is deleted; for example, if GLV_A and
                ' GLV_B exist and only GLV_A is in the grid, GLV_B is deleted.
                Dim varNames As New List(Of String)
                Dim varsGLVUserDefined As New List(Of String)
                Dim GLVUserDefined As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = estimate.GetGlobalVariables(-1)
                For Each VarName As String In GLVUserDefined.Keys
                    If VarName.ToUpper.StartsWith("GLV_") Then
                        varsGLVUserDefined.Add(VarName)
                    End If
                Next
                estimate.BeginTransaction("frmGlobalVars1", False)
                For counter = 1 To wsheet.UsedRange.RowCount - 1
                    Dim varName As String = ""
                    Dim varValue As Object = Nothing
                    Dim varType As QDAPI.Estimate.EGlobalVarType = QDAPI.Estimate.EGlobalVarType.String
                    If Not Values.Item(counter, Cols.Name) Is Nothing AndAlso Not Values.Item(counter, Cols.Name).Text Is Nothing Then
                        varName = Values.Item(counter, Cols.Name).Text
                    End If
                    If varName <> "" Then
                        Dim varTypeString As String = wsheet.Cells(counter, Cols.Type2).Text
                        If varTypeString = My.Resources.FieldManager_FieldTypeDate Then
                            varType = QDAPI.Estimate.EGlobalVarType.Date
                        ElseIf varTypeString = My.Resources.FieldManager_FieldTypeText Then
                            varType = QDAPI.Estimate.EGlobalVarType.String
                        ElseIf varTypeString = My.Resources.FieldManager_FieldTypeDouble Then
                            varType = QDAPI.Estimate.EGlobalVarType.Double
                        Else
                            estimate.RollbackTransaction(False)
                            ' In this branch GlobalVarsChanged is called after every rollback as
                            ' well as after the commit.
                            estimate.GlobalVarsChanged()
                            wsheet.Cells(counter, Cols.Type2).Activate()
                            MsgBox(My.Resources.ValidTypeMustBeProvided, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                            Return False
                        End If
                        If Not Values.Item(counter, Cols.Value) Is Nothing Then
                            Select Case varType
                                Case QDAPI.Estimate.EGlobalVarType.Double
                                    If Values.Item(counter, Cols.Value).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                        varValue = (Values.Item(counter, Cols.Value).Number)
                                    End If
                                Case QDAPI.Estimate.EGlobalVarType.String
                                    varValue = (wsheet.Cells(counter, Cols.Value).Text)
                                Case QDAPI.Estimate.EGlobalVarType.Date
                                    If Values.Item(counter, Cols.Value).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                        varValue = (Values.Item(counter, Cols.Value).Number)
                                        Try
                                            varValue = Date.FromOADate(CDbl(varValue))
                                        Catch ex As Exception
                                            estimate.RollbackTransaction(False)
                                            estimate.GlobalVarsChanged()
                                            wsheet.Cells(counter, Cols.Value).Activate()
                                            MsgBox(My.Resources.NoValidDate, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                                            Return False

                                        End Try
                                    End If
                            End Select
                        End If

                        ' Missing prefixes are added, so a typed name Rate is stored as GLV_Rate
                        ' and is checked for duplicates under that name.
                        If Not varName.StartsWith("GLV_") Then
                            varName = "GLV_" & varName
                        End If

                        If varNames.Contains(varName.ToUpper) Then
                            estimate.RollbackTransaction(False)
                            estimate.GlobalVarsChanged()
                            wsheet.Cells(counter, Cols.Name).Activate()
                            MsgBox(My.Resources.GlobalVars_NamesMustBeUnique, MsgBoxStyle.Exclamation, My.Resources.General_Information, Nothing)
                            Return False
                        End If

                        varNames.Add(varName.ToUpper)

                        Dim errored As Boolean = False
                        ' Reset access is passed for every row. The call reports failure through
                        ' errored, and that rolls back the whole save.
                        estimate.WriteGlobalVariable(varName, varType, varValue, QDAPI.Estimate.EGlobalVarAccess.Reset, False, True, False, errored)
                        If errored Then
                            estimate.RollbackTransaction(False)
                            estimate.GlobalVarsChanged()
                            wsheet.Cells(counter, Cols.Name).Activate()
                            Return False

                        End If
                        If varsGLVUserDefined.Contains(varName) Then
                            varsGLVUserDefined.Remove(varName)
                        End If
                    End If
                Next
                For Each varName As String In varsGLVUserDefined
                    estimate.DeleteGlobalVariable(varName)
                Next

                estimate.CommitTransaction(False, False)
                estimate.GlobalVarsChanged()

            End If
            Return True
        Catch excdb As DBConcurrencyException
            estimate.RollbackTransaction(False)
            If forWBSVariables = False Then
                estimate.GlobalVarsChanged()
            End If
            wsheet.Cells(counter, Cols.Name).Activate()
            MsgBox(My.Resources.GlobalVars_NamesMustBeUnique, MsgBoxStyle.Exclamation, My.Resources.General_Information, Nothing)
        Catch ex As Exception
            estimate.RollbackTransaction(False)
            If forWBSVariables = False Then
                estimate.GlobalVarsChanged()
            End If
            Utility.MyError(ex, True)
        End Try
        Return False
    End Function 'saveChanges
    ''' <summary>
    ''' allowClosing lets the FormClosing handler accept this close.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnCancel.Click
        allowClosing = True
        Me.Close()
    End Sub 'btnCancel_Click
    ''' <summary>
    ''' Writes the form caption, the button texts and the header cells from resources; both type
    ''' columns share one heading. In WBS mode the constructor overwrites this caption afterwards.
    ''' </summary>
    Private Sub Localize()
        Me.Text = My.Resources.GlobalVars_Caption
        btnOK.Text = My.Resources.General_OK
        btnCancel.Text = My.Resources.General_Cancel

        wsheet.Cells(0, Cols.Type1).Value = My.Resources.GlobalVars_Type
        wsheet.Cells(0, Cols.Type2).Value = My.Resources.GlobalVars_Type
        wsheet.Cells(0, Cols.Name).Value = My.Resources.GlobalVars_Name
        wsheet.Cells(0, Cols.Value).Value = My.Resources.GlobalVars_Value
        wsheet.Cells(0, Cols.Access).Value = My.Resources.GlobalVars_Access
        wsheet.Cells(0, Cols.BelongsTo).Value = My.Resources.GlobalVars_BelongsTo
        wsheet.Cells(0, Cols.WrittenFromWorkbook).Value = My.Resources.GlobalVars_WrittenFromWorkbook

    End Sub 'Localize
    ''' <summary>
    ''' When the decimal separator is a comma, the keypad decimal key is reported as the comma key
    ''' and KeysDecimal is set, so OnKeyUp and OnKeyPress can rewrite the matching events; the
    ''' keypad then enters a comma in the cell.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Decimal And My.Application.Culture.NumberFormat.NumberDecimalSeparator = "," Then
            Dim newevent As New KeyEventArgs(Keys.Oemcomma)
            KeysDecimal = True
            MyBase.OnKeyDown(newevent)
            Exit Sub
        End If
        KeysDecimal = False
        ' Handle all other keys normally
        MyBase.OnKeyDown(e)
    End Sub 'OnKeyDown
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Only a decimal key whose key-down was rewritten gets its key-up rewritten, keeping the
        ' down and up events paired.
        If e.KeyCode = Keys.Decimal And KeysDecimal Then
            Dim newevent As New KeyEventArgs(Keys.Oemcomma)
            MyBase.OnKeyUp(newevent)
            Exit Sub
        End If
        ' Handle all other keys normally
        MyBase.OnKeyUp(e)
    End Sub 'OnKeyUp
    ''' <summary>
    ''' Set by OnKeyDown for a keypad decimal under a comma culture, and read by OnKeyUp and
    ''' OnKeyPress for the same keystroke.
    ''' </summary>
    Private KeysDecimal As Boolean = False
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' The character is swapped only for a keypad decimal press, so the period key on the main
        ' keyboard still types a period.
        If e.KeyChar = "." And KeysDecimal Then
            e.KeyChar = ","c
        End If
        ' Handle all other keys normally
        MyBase.OnKeyPress(e)
    End Sub 'OnKeyPress
    ''' <summary>
    ''' Raw cell access bound to wsheet in the constructor.
    ''' </summary>
    Private Values As SpreadsheetGear.Advanced.Cells.IValues
    ''' <summary>
    ''' Result of the last global-variable query, kept after Load.
    ''' </summary>
    Private dt As System.Data.DataTable
    ''' <summary>
    ''' Runs only after Load, and only for single-cell edits. A change in the type column converts
    ''' the row's value to fit the new type; a change in the value column applies that row's format
    ''' and clears input that does not match it.
    ''' </summary>
    Private Sub MyWorkbookView1_RangeChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles MyWorkbookView1.RangeChanged
        If Initialized Then
            If e.Range.CellCount = 1 AndAlso e.Range.Column = Cols.Type2 Then
                Dim VarType As String = e.Range.Text
                If VarType = My.Resources.FieldManager_FieldTypeText Then
                    ' Setting the Text format and writing the displayed text back turns a number
                    ' into its text, so 3.5 becomes the string "3.5".
                    wsheet.Cells(e.Range.Row, Cols.Value).NumberFormat = "@"
                    wsheet.Cells(e.Range.Row, Cols.Value).Value = wsheet.Cells(e.Range.Row, Cols.Value).Text
                ElseIf VarType = My.Resources.FieldManager_FieldTypeDouble Then
                    ' Rewriting the value stores it again under the General format; non-numeric
                    ' content is cleared.
                    If (IsNumeric(wsheet.Cells(e.Range.Row, Cols.Value).Value)) Then
                        wsheet.Cells(e.Range.Row, Cols.Value).Value = wsheet.Cells(e.Range.Row, Cols.Value).Value
                    Else
                        wsheet.Cells(e.Range.Row, Cols.Value).ClearContents()
                    End If
                    wsheet.Cells(e.Range.Row, Cols.Value).NumberFormat = "General"
                ElseIf VarType = My.Resources.FieldManager_FieldTypeDate Then
                    If (IsNumeric(wsheet.Cells(e.Range.Row, Cols.Value).Value)) Then
                        wsheet.Cells(e.Range.Row, Cols.Value).Value = wsheet.Cells(e.Range.Row, Cols.Value).Value
                        ' A zero serial number is treated as no date and cleared.
                        If wsheet.Cells(e.Range.Row, Cols.Value).Value = 0 Then
                            wsheet.Cells(e.Range.Row, Cols.Value).ClearContents()
                        End If
                    Else
                        wsheet.Cells(e.Range.Row, Cols.Value).ClearContents()
                    End If
                    wsheet.Cells(e.Range.Row, Cols.Value).NumberFormat = QDAPI.CommonFunctions.GetDefaultDateTimeFormat
                End If
            ElseIf e.Range.CellCount = 1 AndAlso e.Range.Column = Cols.Value Then
                Dim VarType As String = wsheet.Cells(e.Range.Row, Cols.Type2).Text
                If VarType = My.Resources.FieldManager_FieldTypeText Then
                    e.Range.NumberFormat = "@"
                ElseIf VarType = My.Resources.FieldManager_FieldTypeDouble Then
                    e.Range.NumberFormat = "General"
                    ' Empty is allowed, so clearing a cell does not trigger the message.
                    If e.Range.ValueType <> SpreadsheetGear.ValueType.Number AndAlso e.Range.ValueType <> SpreadsheetGear.ValueType.Empty Then
                        MsgBox(My.Resources.NoValidNumber, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                        e.Range.ClearContents()
                    End If
                ElseIf VarType = My.Resources.FieldManager_FieldTypeDate Then
                    e.Range.NumberFormat = QDAPI.CommonFunctions.GetDefaultDateTimeFormat
                    If e.Range.ValueType <> SpreadsheetGear.ValueType.Number AndAlso e.Range.ValueType <> SpreadsheetGear.ValueType.Empty Then
                        MsgBox(My.Resources.NoValidDate, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                        e.Range.ClearContents()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Column used by Sort, starting at 1, which is the Name column. It is overwritten from
    ''' Settings for non-child windows.
    ''' </summary>
    Private SortCol As Integer = 1
    ''' <summary>
    ''' Selecting a single header cell sorts by that column and, outside child windows, remembers
    ''' the choice for the current mode. The edit button state is recomputed on every selection
    ''' change.
    ''' </summary>
    Private Sub MyWorkbookView1_RangeSelectionChanged(ByVal sender As System.Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles MyWorkbookView1.RangeSelectionChanged
        If MyWorkbookView1.RangeSelection.CellCount = 1 Then
            If MyWorkbookView1.ActiveCell.Row = 0 Then
                SortCol = MyWorkbookView1.ActiveCell.Column
                Sort()
                If Not isChildWindows Then
                    If ViewOnly Then
                        Settings.GlobalVarsSortColView = SortCol
                    Else
                        Settings.GlobalVarsSortColEdit = SortCol
                    End If
                End If
            End If
        End If
        CheckEnableEditBranchButton()
    End Sub
    ''' <summary>
    ''' Shows both WBS buttons disabled for any id other than the fixed all-Z id, then enables them
    ''' case by case; in all other cases both are hidden.
    ''' </summary>
    Private Sub CheckEnableEditBranchButton()
        If forWBSVariables AndAlso Not hexIDofWBSForLocalVars = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
            ButtonEditBranch.Visible = True
            ButtonEditBranch.Enabled = False
            ButtonFocusQtyEval.Visible = True
            ButtonFocusQtyEval.Enabled = False

            ' The selection must be one row below the header.
            If Initialized AndAlso MyWorkbookView1.RangeSelection.Row > 0 AndAlso MyWorkbookView1.RangeSelection.RowCount = 1 Then
                Dim gUIDToEdit As String = wsheet.Cells(MyWorkbookView1.ActiveCell.Row, Cols.WrittenFrom).Text
                ' A 24-character WrittenFrom that differs from this id names another branch, which
                ' the edit button can open.
                If Len(gUIDToEdit) = 24 AndAlso gUIDToEdit <> hexIDofWBSForLocalVars Then
                    ButtonEditBranch.Enabled = True
                End If
            End If
            ' The evaluated-quantity button is enabled only when the feature is on and this id
            ' does not match a branch.
            If estimate.mustHandleEvaluatedQuantity AndAlso Not estimate.hexIDMatchesABranch(hexIDofWBSForLocalVars) Then
                ButtonFocusQtyEval.Enabled = True
            End If

        Else
            ButtonEditBranch.Visible = False
            ButtonFocusQtyEval.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Sorts data rows 1 to the last used row by SortCol in ascending order, treating numeric text
    ''' as numbers, and moves whole rows so the columns stay together. Fewer than two data rows
    ''' leave the sheet untouched. Protection is reapplied under the same condition as in
    ''' SortDataAndLock.
    ''' </summary>
    Private Sub Sort()
        wsheet.Unprotect("")
        Dim SortKey1 As New SortKey(SortCol, SortOrder.Ascending, SortDataOption.TextAsNumbers)
        If wsheet.UsedRange.RowCount > 2 Then
            wsheet.Cells(1, 0, wsheet.UsedRange.RowCount - 1, 0).EntireRow.Sort(SortOrientation.Rows, False, SortKey1)
        End If
        If ViewOnly Or forWBSVariables Then
            wsheet.Protect("")
        End If
    End Sub
    ''' <summary>
    ''' Loaded only for non-child windows; it holds the window sizes and sort columns per mode.
    ''' </summary>
    Dim Settings As QDAPI.QDVSettingsMain
    ''' <summary>
    ''' Stays False until Load finishes; change and selection handlers check it before acting.
    ''' </summary>
    Dim Initialized As Boolean = False
    ''' <summary>
    ''' Scales column widths with the view width using a damped logarithmic factor. Example: a view
    ''' 517 wide gives 500, log10 of 500 minus 2.6 is about 0.099, and 500 divided by 8.201 is about
    ''' 60.97. Divided by 14 in global view-only mode, that gives narrow columns about 4.35 and wide
    ''' columns about 13.07.
    ''' </summary>
    Private Sub frmGlobalVars_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        If Not wsheet Is Nothing Then
            wsheet.Unprotect("")
            Dim logBase As Double
            logBase = Math.Log10(MyWorkbookView1.Width - 17) - 2.6
            ' Views narrower than about 415 clamp the factor to 0, so the divisor becomes 8.3; for
            ' example, width 217 gives 200/8.3, about 24.1.
            If logBase < 0 Then
                logBase = 0
            End If
            logBase = (MyWorkbookView1.Width - 17) / (8.3 - logBase)
            Dim v2 As Boolean = estimate.mustHandleWorkbookWrittingToWBSVariables
            If ViewOnly Then
                ' The divisor grows with each visible extra column: 14 for global variables, 17
                ' for WBS and 20 with the writer column; the name, value and writer columns take
                ' three units and the narrow ones one.
                Dim ColWidth2 As Double = logBase * 1 / If(forWBSVariables, If(estimate.mustHandleWorkbookWrittingToWBSVariables, 20, 17), 14)
                Dim ColWidth1 As Double = logBase * 3 / If(forWBSVariables, If(estimate.mustHandleWorkbookWrittingToWBSVariables, 20, 17), 14)
                wsheet.Cells(1, 0).ColumnWidth = ColWidth1
                wsheet.Cells(1, 1).ColumnWidth = ColWidth1
                wsheet.Cells(1, 2).ColumnWidth = ColWidth2
                wsheet.Cells(1, 3).ColumnWidth = ColWidth1
                wsheet.Cells(1, 4).ColumnWidth = ColWidth2
                wsheet.Cells(1, 5).ColumnWidth = ColWidth1
                If forWBSVariables Then
                    wsheet.Cells(1, 6).ColumnWidth = ColWidth2
                    If estimate.mustHandleWorkbookWrittingToWBSVariables Then
                        wsheet.Cells(1, 7).ColumnWidth = ColWidth1
                    End If
                End If
                wsheet.Protect("")
            Else
                ' Edit mode uses smaller divisors because the category, access and writer columns
                ' are hidden, leaving more width per column.
                Dim ColWidth2 As Double = logBase * 1 / If(forWBSVariables, If(estimate.mustHandleWorkbookWrittingToWBSVariables, 11, 9), 7)
                Dim ColWidth1 As Double = logBase * 3 / If(forWBSVariables, If(estimate.mustHandleWorkbookWrittingToWBSVariables, 11, 9), 7)
                wsheet.Cells(1, 1).ColumnWidth = ColWidth1
                wsheet.Cells(1, 3).ColumnWidth = ColWidth1
                wsheet.Cells(1, 2).ColumnWidth = ColWidth2
                If forWBSVariables Then
                    wsheet.Cells(1, 6).ColumnWidth = ColWidth2
                    If estimate.mustHandleWorkbookWrittingToWBSVariables Then
                        wsheet.Cells(1, 7).ColumnWidth = ColWidth1
                    End If
                End If
                ' Edit mode protects only WBS grids, matching SortDataAndLock; the global edit
                ' grid stays unprotected.
                If forWBSVariables Then
                    wsheet.Protect("")
                End If


            End If
        End If
    End Sub
    ''' <summary>
    ''' Lower-cased names of the local rows shown at the last fill or save, used by saveChanges to
    ''' decide which variables were deleted.
    ''' </summary>
    Private currentVarsDisplayedAtLastReadOperation As List(Of String) = Nothing
    ''' <summary>
    ''' Places the help label 25 pixels right of the info button and down by the grid height, less
    ''' the label height plus 8, then shows it until the mouse leaves.
    ''' </summary>
    Private Sub btnInfo2_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnInfo2.MouseHover
        Dim location As Point
        location.X = Me.BtnInfo2.Location.X + 25
        location.Y = Me.BtnInfo2.Location.Y + MyWorkbookView1.Height - lblText.Height + 8
        lblText.Location = location
        lblText.Visible = True
    End Sub
    Private Sub btnInfo2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnInfo2.MouseLeave
        lblText.Visible = False
    End Sub 'btnInfo2_MouseLeave
    ''' <summary>
    ''' Opens the help topic for global variables and marks the event handled so no further help
    ''' handling runs.
    ''' </summary>
    Private Sub frmGlobalVars_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "Global_Variables", "")
        hlpevent.Handled = True
    End Sub
    Private Sub ButtonEditBranch_Click(sender As Object, e As EventArgs) Handles ButtonEditBranch.Click
        EditAboveBranch()
    End Sub
    ''' <summary>
    ''' Opens a nested, editable WBS window for the id in the active row's WrittenFrom, focused on
    ''' that row's variable name and at this window's size. The nested window is a child window, so
    ''' it leaves Settings alone. If it was closed with OK, the grid is refilled and re-sorted.
    ''' </summary>
    Private Sub EditAboveBranch()
        Dim gUIDToEdit As String = wsheet.Cells(_MyWorkbookView1.ActiveCell.Row, Cols.WrittenFrom).Text
        Dim varToFocusOn As String = wsheet.Cells(_MyWorkbookView1.ActiveCell.Row, Cols.Name).Text
        If gUIDToEdit.Length = 24 Then
            Dim form As New frmGlobalVars(estimate, False, True, gUIDToEdit, True, varToFocusOn, treeViewWBS, imageListForTree, _MainForm)
            form.Width = Me.Width
            form.Height = Me.Height
            form.StartPosition = FormStartPosition.WindowsDefaultLocation
            form.ShowDialog(Me)
            If form.okButtonPressed Then
                FillTheWorksheet()
                SortDataAndLock()
            End If
            If Not IsNothing(form) Then form.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Set by OK and Cancel so the FormClosing handler accepts the close.
    ''' </summary>
    Private allowClosing As Boolean = False
    ''' <summary>
    ''' A close with reason None is cancelled unless OK or Cancel set allowClosing; closes with any
    ''' other reason, such as the user closing the window, pass.
    ''' </summary>
    Private Sub frmGlobalVars_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.None And Not allowClosing Then
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Every grid error is marked handled, so the view's own error dialog never appears. A
    ''' locked-cell edit shows a message only for global variables, and the other locked-operation
    ''' error just beeps.
    ''' </summary>
    Private Sub MyWorkbookView1_ShowError(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles MyWorkbookView1.ShowError
        If e.Message.ToLower.Contains("locked cells cannot be modified") Then
            If Not forWBSVariables Then
                MsgBox(My.Resources.CannotModifyVariables, MsgBoxStyle.Exclamation, "", Nothing)
            End If
        ElseIf e.Message.ToLower.Contains("operation is not valid on locked") Then
            Beep()
        End If
        e.Handled = True
    End Sub


    ''' <summary>
    ''' The button state is recomputed first because a double-click may land on a row that the last
    ''' selection check did not cover.
    ''' </summary>
    Private Sub MyWorkbookView1_DoubleClick(sender As Object, e As EventArgs) Handles MyWorkbookView1.DoubleClick
        If forWBSVariables Then
            CheckEnableEditBranchButton()
            If Me.ButtonEditBranch.Enabled Then
                EditAboveBranch()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only in WBS mode after Load.
    ''' </summary>
    Private Sub MyWorkbookView1_CellEndEdit(sender As Object, e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles MyWorkbookView1.CellEndEdit
        If Initialized AndAlso forWBSVariables Then
            ' Check if the name and the type are provided. If only the name is supllied, set the type to double (default mode as it is the most common mode)
            Try
                ' Any exception from reading the active cell is swallowed, so finishing an edit
                ' never raises.
                If MyWorkbookView1.ActiveCell.Column = Cols.Name Then
                    If MyWorkbookView1.ActiveWorksheet.Cells(MyWorkbookView1.ActiveCell.Row, Cols.Type2).Text = "" Then
                        MyWorkbookView1.ActiveWorksheet.Cells(MyWorkbookView1.ActiveCell.Row, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeDouble
                    End If
                End If
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The timer is disabled before the message box, so the message appears only once.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        MsgBox(My.Resources.CannotEditLocalVarsForNotOwnedBranches, MsgBoxStyle.Exclamation, My.Resources.CannotEditNowOwnedLocalVars, Nothing)
    End Sub

    ''' <summary>
    ''' Finds the local QEval row, meaning one whose WrittenFrom equals this id, and sets it to
    ''' Double with Read access. If none exists, it writes a new WBV_QEval row with value 1 into the
    ''' first empty name row. Either way the row is stored only by a later save, and the value cell
    ''' is activated and scrolled into view.
    ''' </summary>
    Private Sub ButtonFocusQtyEval_Click(sender As Object, e As EventArgs) Handles ButtonFocusQtyEval.Click
        Dim IndexRowLocalQEval As Integer = 0
        For i As Integer = 1 To MyWorkbookView1.ActiveWorksheet.UsedRange.RowCount - 1
            Dim zVarName As String = wsheet.Cells(i, Cols.Name).Text.Trim.ToUpper
            If zVarName = "QEVAL" OrElse zVarName = "WBV_QEVAL" Then
                If wsheet.Cells(i, Cols.WrittenFrom).Text.Trim = hexIDofWBSForLocalVars Then
                    IndexRowLocalQEval = i
                    Exit For
                End If
            End If
        Next
        If IndexRowLocalQEval > 0 Then
            wsheet.Cells(IndexRowLocalQEval, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeDouble
            wsheet.Cells(IndexRowLocalQEval, Cols.Access).Value = My.Resources.Globalvars_Read
            wsheet.Cells(IndexRowLocalQEval, Cols.Value).Activate()
        Else 'No variable local QEval Exists
            IndexRowLocalQEval = 0
            'We look for an empty row
            For i As Integer = 1 To MyWorkbookView1.ActiveWorksheet.UsedRange.RowCount
                If wsheet.Cells(i, Cols.Name).Text.Trim = "" Then
                    IndexRowLocalQEval = i
                    Exit For
                End If
            Next
            wsheet.Cells(IndexRowLocalQEval, Cols.Name).Value = "WBV_QEval"
            wsheet.Cells(IndexRowLocalQEval, Cols.Value).Value = 1
            wsheet.Cells(IndexRowLocalQEval, Cols.Access).Value = My.Resources.Globalvars_Read
            wsheet.Cells(IndexRowLocalQEval, Cols.Type2).Value = My.Resources.FieldManager_FieldTypeDouble
            ' The apostrophe keeps the id as text, so the new row counts as local for saveChanges
            ' and for the search above.
            wsheet.Cells(IndexRowLocalQEval, Cols.WrittenFrom).Value = "'" & hexIDofWBSForLocalVars
            wsheet.Cells(IndexRowLocalQEval, Cols.Value).Activate()
        End If

        ' Sums the row heights from the first visible row to just above the target. If they exceed
        ' the view height, the target row is scrolled to the top; if the target lies above the
        ' first visible row, it becomes the first visible row.
        Dim ScrollRow = MyWorkbookView1.ActiveWorksheetWindowInfo.ScrollRow
        'Scroll the worksheet if needed
        If IndexRowLocalQEval > ScrollRow Then
            Dim Height As Integer = 0
            For i As Integer = ScrollRow To IndexRowLocalQEval - 1
                Height += wsheet.Cells(i, 0).EntireRow.Height
            Next
            If Height > MyWorkbookView1.Height Then
                MyWorkbookView1.ActiveWorksheetWindowInfo.ScrollRow = IndexRowLocalQEval
            End If
        ElseIf IndexRowLocalQEval < ScrollRow Then
            MyWorkbookView1.ActiveWorksheetWindowInfo.ScrollRow = IndexRowLocalQEval
        End If
        MyWorkbookView1.Select()
    End Sub

    ''' <summary>
    ''' Set only when OK saved successfully; EditAboveBranch reads it on a child window to decide
    ''' whether to refill.
    ''' </summary>
    Public okButtonPressed As Boolean = False
    Private imageListForTree As ImageList = Nothing
    Private treeViewWBS As TreeView = Nothing
    Private _MainForm As Elegant.Ui.MainForm


    ''' <summary>
    ''' Requires the main form. It saves the grid first and stops if saving fails, then refills
    ''' while keeping the selection and opens the heading workbook dialog for this id.
    ''' </summary>
    Private Sub ButtonWorkbook_Click(sender As Object, e As EventArgs) Handles ButtonWorkbook.Click
        If IsNothing(_MainForm) Then
            Exit Sub
        End If
        If Not saveChanges() Then
            Exit Sub
        End If

        ' The selection is captured before refilling because FillTheWorksheet may change it, and
        ' it is put back afterwards.
        Dim origionalRange As IRange = MyWorkbookView1.RangeSelection

        FillTheWorksheet()
        If Not IsNothing(origionalRange) Then
            MyWorkbookView1.RangeSelection = origionalRange
        End If


        Dim frmHeading_Workbook As frmHeadingWorkbook = New frmHeadingWorkbook(estimate, treeViewWBS, imageListForTree, hexIDofWBSForLocalVars, _MainForm)
        ' The dialog is registered with the estimate's interface while it is shown, and the
        ' Finally block always unregisters it, even when the dialog fails.
        estimate._InterfaceFrmEstimate.AssignFormToEditUnderExcel(frmHeading_Workbook)
        Try
            frmHeading_Workbook.ShowDialog()
            If Not IsNothing(frmHeading_Workbook) Then
                ' Only a dialog that reports changes triggers a second refill, again keeping the
                ' selection.
                If frmHeading_Workbook.changesMade Then
                    origionalRange = MyWorkbookView1.RangeSelection
                    FillTheWorksheet()
                    If Not IsNothing(origionalRange) Then
                        MyWorkbookView1.RangeSelection = origionalRange
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Error: " & ex.Message & "!", MsgBoxStyle.Critical, "", Nothing)
        Finally
            If Not IsNothing(frmHeading_Workbook) Then
                frmHeading_Workbook.Dispose()
            End If

            estimate._InterfaceFrmEstimate.AssignFormToEditUnderExcel(Nothing)
        End Try

    End Sub
End Class
