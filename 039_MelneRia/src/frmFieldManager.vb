Imports SpreadsheetGear
Imports Ixdaza.CommonApi

''' <summary>
''' The field manager of the minutes: one row per field with its properties in the columns of Cols.
''' The fields are spread over five sheets (native fields, free fields, fields of macro sets and of
''' material or workforce sets, fields of field sets, fields of time frames). Changes stay in the
''' sheets until Apply writes them to the field definitions of the estimate (or of the article
''' database); MinutesFieldAdmin drives the same form without showing it, for the API.
''' </summary>
Partial Public Class frmFieldManager

    ''' <summary>
    ''' The columns of the sheets; column 0 keeps the mnemonic the field had when it was loaded
    ''' (empty for a field added since), so a field already in the estimate is found again.
    ''' </summary>
    Public Enum Cols
        OriginalMnemonic = 0
        Mnemonic = 1
        ShownName = 2
        ParentName = 3
        Comment = 4
        FieldType = 5
        ListboxData = 6
        Formula = 7
        ConditionalFormula = 8
        Replacement = 9
        ShowInTotal = 10
        DefaultValue = 11
        ShowDefaultValue = 12
        IsPartOf = 13
        TakeHostingRow = 14
        ReplaceWhenUpdating = 15
        UniqueField = 16
        ProgressField = 17
        ProgressLevel = 18
        ShowInGroup = 19
        FormulaOnGroup = 20
        CopyAccrossGroup = 21
        CopyAccrossSet = 22
        VisibleInEstimate = 23
        VisibleInProgress = 24
        Allowed = 25
        AllowEntry = 26
        Visible = 27
        SetOfFields = 28
        ForNomenOnly = 31
        DifferentiatorForArticles = 32
        SharedField = 34
        ShownNameFull = 35
        ParentNameFull = 36
    End Enum

    ''' <summary>
    ''' The background of a property the field cannot change; MinutesFieldProperties refuses to write
    ''' such a cell.
    ''' </summary>
    Public Shared ReadOnly HideColor As System.Drawing.Color = System.Drawing.Color.FromArgb(217, 217, 217)

    Private Const SheetNative As Integer = 0
    Private Const SheetFree As Integer = 1
    Private Const SheetMacroSets As Integer = 2
    Private Const SheetFieldSets As Integer = 3
    Private Const SheetTimeFrames As Integer = 4
    Private Const LastColumn As Integer = 36

    Private qdvApi As QDAPI.Common
    Private estimate As QDAPI.Estimate
    Private articleDatabase As QDAPI.QDVDatabase
    Private setOfFields As String
    Private followPlanner As Boolean
    Private forAPI As Boolean

    Private fieldsWorkbook As IWorkbook
    Private definitions As Dictionary(Of String, QDAPI.ColumnDefiner)
    Private deletedFields As New List(Of String)
    Private addedSets As New List(Of Tuple(Of String, String, SetOfFieldType))
    Private deletedSets As New List(Of String)

    ''' <summary>
    ''' After Apply: "" when everything was written, otherwise the reason, with the sheet (0 to 4),
    ''' the mnemonic and the column of the first wrong entry.
    ''' </summary>
    Public ErrorText As String = ""
    Public ErrorSheet As Integer = -1
    Public ErrorMnemonic As String = ""
    Public ErrorColumn As Cols = Cols.Mnemonic

    ''' <summary>
    ''' The fields of an estimate, or of one of its sets when setOfFields is given. A time frame that
    ''' follows the planner gets its periods from the planner, so its formulas cannot be changed.
    ''' </summary>
    Public Sub New(api As QDAPI.Common, estimate As QDAPI.Estimate, setOfFields As String, followPlanner As Boolean, forAPI As Boolean)
        InitializeComponent()
        Me.qdvApi = api
        Me.estimate = estimate
        Me.setOfFields = If(setOfFields, "")
        Me.followPlanner = followPlanner
        Me.forAPI = forAPI
        Me.Text = My.Resources.FieldManager_Caption
    End Sub

    ''' <summary>
    ''' The fields of an article or set database.
    ''' </summary>
    Public Sub New(api As QDAPI.Common, articleDatabase As QDAPI.QDVDatabase, setOfFields As String)
        InitializeComponent()
        Me.qdvApi = api
        Me.articleDatabase = articleDatabase
        Me.setOfFields = If(setOfFields, "")
        Me.Text = My.Resources.FieldManager_Caption
    End Sub

    Private Sub frmFieldManager_Load(sender As Object, e As EventArgs) Handles Me.Load
        btnAdd.Text = My.Resources.Fieldmanager_Msg_FieldsAdd
        btnDelete.Text = My.Resources.Fieldmanager_Msg_FieldsDelete
        btnApply.Text = My.Resources.Fieldmanager_Msg_FieldsChange
        btnOK.Text = My.Resources.BUTTON_OK
        btnCancel.Text = My.Resources.BUTTON_CANCEL
        If fieldsWorkbook Is Nothing Then LoadFields()
        wbView.ActiveWorkbook = fieldsWorkbook
    End Sub

    Private Function CurrentDefinitions() As Dictionary(Of String, QDAPI.ColumnDefiner)
        If estimate IsNot Nothing Then
            Return estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.AllColumns, False, "")
        End If
        Return New Dictionary(Of String, QDAPI.ColumnDefiner)(articleDatabase.GetColumnDefinitionMap(True), StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Reads the fields into the sheets; pending additions and deletions are forgotten.
    ''' </summary>
    Public Sub LoadFields()
        definitions = CurrentDefinitions()
        deletedFields.Clear()
        addedSets.Clear()
        deletedSets.Clear()
        fieldsWorkbook = Factory.GetWorkbook(System.Globalization.CultureInfo.CurrentCulture)
        Dim tabs As String() = {My.Resources.FieldManager_TabNativeFields, My.Resources.FieldManager_TabFreeFields, My.Resources.FieldManager_TabMTSetOfFields,
                                My.Resources.FieldManager_TabFieldsFromSet, My.Resources.FieldManager_TabPlannerFields}
        While fieldsWorkbook.Worksheets.Count < tabs.Length
            fieldsWorkbook.Worksheets.Add()
        End While
        For i As Integer = 0 To tabs.Length - 1
            fieldsWorkbook.Worksheets(i).Name = Strings.Left(tabs(i), 31)
            WriteTitles(fieldsWorkbook.Worksheets(i))
        Next
        For Each definition In definitions.Values.OrderBy(Function(d) d.SetOfFields).ThenBy(Function(d) d.PositionOfField)
            If setOfFields <> "" AndAlso Not String.Equals(definition.SetOfFields, setOfFields, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim sheet As IWorksheet = fieldsWorkbook.Worksheets(SheetOf(definition))
            WriteRow(sheet, NextFreeRow(sheet), definition)
        Next
        For Each sheet As IWorksheet In fieldsWorkbook.Worksheets
            sheet.Cells(0, 0, 0, LastColumn).Font.Bold = True
            sheet.Cells(0, Cols.OriginalMnemonic).EntireColumn.Hidden = True
            sheet.Cells(0, 1, 0, LastColumn).EntireColumn.ColumnWidth = 16
        Next
        fieldsWorkbook.Worksheets(If(setOfFields = "", SheetNative, SheetMacroSets)).Select()
    End Sub

    ''' <summary>
    ''' The fields of all sheets, keyed by mnemonic (case ignored).
    ''' </summary>
    Public Function GetFields() As Dictionary(Of String, MinutesFieldProperties)
        Dim result As New Dictionary(Of String, MinutesFieldProperties)(StringComparer.OrdinalIgnoreCase)
        For Each sheet As IWorksheet In fieldsWorkbook.Worksheets
            For row As Integer = 1 To NextFreeRow(sheet) - 1
                Dim mnemonic As String = sheet.Cells(row, Cols.Mnemonic).Text
                If mnemonic <> "" AndAlso Not result.ContainsKey(mnemonic) Then result.Add(mnemonic, New MinutesFieldProperties(sheet, row, qdvApi))
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' The sheet a field is shown in (the numbering ApplyChanges reports in ErrorSheet).
    ''' </summary>
    Private Function SheetOf(definition As QDAPI.ColumnDefiner) As Integer
        Select Case definition.FromWhichTable
            Case QDAPI.FromWhichTableEnum.TimeFrameFromOrganizer
                Return SheetMacroSets
            Case QDAPI.FromWhichTableEnum.Fields
                Return SheetFieldSets
            Case QDAPI.FromWhichTableEnum.EstimateLevelUsersDefinedTimeFrame, QDAPI.FromWhichTableEnum.DataMinutesPL
                Return SheetTimeFrames
        End Select
        If definition.SetOfFields <> "" Then Return SheetMacroSets
        If definition.ReservedForSystem OrElse definition.FromWhichTable = QDAPI.FromWhichTableEnum.Minutes Then Return SheetNative
        Return SheetFree
    End Function

    Private Shared Function NextFreeRow(sheet As IWorksheet) As Integer
        Dim row As Integer = 1
        While sheet.Cells(row, Cols.Mnemonic).Text <> "" OrElse sheet.Cells(row, Cols.OriginalMnemonic).Text <> ""
            row += 1
        End While
        Return row
    End Function

    Private Function FindRow(mnemonic As String, ByRef sheet As IWorksheet) As Integer
        For Each ws As IWorksheet In fieldsWorkbook.Worksheets
            For row As Integer = 1 To NextFreeRow(ws) - 1
                If String.Equals(ws.Cells(row, Cols.Mnemonic).Text, mnemonic, StringComparison.OrdinalIgnoreCase) Then
                    sheet = ws
                    Return row
                End If
            Next
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Also run by MinutesFieldAdmin.ApplyChanges, which reads ErrorText afterwards.
    ''' </summary>
    Friend Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        ApplyChanges()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If ApplyChanges() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Dim mnemonic As String
        Using frm As New frmEnterText(My.Resources.Fieldmanager_TitlesMnemonic, My.Resources.Fieldmanager_Msg_FieldsAdd)
            If frm.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            mnemonic = frm.Result.Trim
        End Using
        If mnemonic = "" Then Exit Sub
        If AddField(mnemonic.ToUpper, mnemonic) Is Nothing Then
            MsgBox(MnemonicError(mnemonic.ToUpper, Nothing), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        End If
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim sheet As IWorksheet = wbView.ActiveWorksheet
        Dim row As Integer = wbView.ActiveCell.Row
        If row < 1 OrElse sheet.Cells(row, Cols.Mnemonic).Text = "" Then Exit Sub
        If MsgBox(My.Resources.Fieldmanager_Msg_RowDelete, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Question) = MsgBoxResult.Yes Then
            DeleteField(sheet.Cells(row, Cols.Mnemonic).Text)
        End If
    End Sub

End Class
