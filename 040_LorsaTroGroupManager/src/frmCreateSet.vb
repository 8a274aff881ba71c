' Turns a run of estimate rows into a new set stored in a group database file, through a dialog
' that shows the file's existing sets in a spreadsheet view. The constructor reads the rows
' between the two line numbers into ArticlesImage and collects the selectable extra columns. Load
' then checks the depth structure of those rows, lists the extra fields, opens the group database
' and fills the sheet. It also prepares an edit row that the user types into or fills by clicking
' an existing set. OK runs CreateTheSet inside a database transaction that is committed on success
' and rolled back otherwise. The sheet layout is shared by all methods: row 0 holds headers, row 1
' is the edit row, row 2 is a merged hint banner, and rows 3 to MaxRow hold the stored sets.
Option Explicit On

Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Shapes
Imports QDAPI
Imports System.Data.Common
Imports MelneRia
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.IO

''' <summary>
''' The constructor must run before Load, because Load relies on ArticlesImage, ColNames and the
''' worksheet references set up there.
''' </summary>
Public Class frmCreateSet
    Private filename As String
    Private myAPI As QDAPI.Common
    Private Settings As QDAPI.QDVSettingsMain
    Private ArticlesImage As QDAPI.ArticleDatabase.ArticlesImage
    Private GroupDB As QDAPI.GroupDatabase
    Private estimate As QDAPI.Estimate
    Private Mainform As Elegant.Ui.MainForm
    ''' <summary>
    ''' Becomes False in Load when the rows do not form one well-nested structure or the head row
    ''' comes from a .qdb database. In that case the keep-depths cell is forced to the text "N" and
    ''' no checkbox is added.
    ''' </summary>
    Private ValidSet As Boolean = True
    Public Structure GroupParams
        Public Description As String
        Public Reference As String
        Public Family As String
        Public UserField As String
        Public Manufacturer As String
        Public Unit As String
        Public KeepDepths As Boolean
    End Structure


    ''' <summary>
    ''' Zero-based sheet column indexes; ColRowID (column K) holds the database RowID of each listed
    ''' set and is left outside the displayed range.
    ''' </summary>
    Private ColQuantity As Integer = 1
    Private ColDescription As Integer = 2
    Private ColReference As Integer = 3
    Private ColFamily As Integer = 4
    Private ColUserField As Integer = 5
    Private ColManufacturer As Integer = 6
    Private ColUnit As Integer = 7
    Private ColForcedSellingPrice As Integer = 8
    Private ColKeepDepth As Integer = 9
    Private ColRowID As Integer = 10
    Private ColLast As Integer = 11
    ''' <summary>
    ''' Header column that is currently sorted and auto-fitted, with the width it had before
    ''' auto-fit; the first header click restores that column to cWidth.
    ''' </summary>
    Private ccol As Integer = 2
    Private cWidth As Double = 18.0#
    Private GroupSheet As IWorksheet
    Private GroupValues As IValues
    ''' <summary>
    ''' Last sheet row that holds a stored set; with an empty database it ends at 2, so no data row
    ''' exists.
    ''' </summary>
    Private MaxRow As Integer
    ''' <summary>
    ''' Sheet row the user edits; OpenGroupDatabase sets it to 1, so it must be opened before
    ''' SetCorrespondingToViewMode and ApplyCheckBox use it.
    ''' </summary>
    Private EditRow As Integer
    Private SortColumn As Integer = ColDescription
    Private GroupPars As GroupParams
    Private varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    Private ColNames As SortedList(Of String, String) = New SortedList(Of String, String)
    Private ValidationListSets As SortedList(Of Integer, List(Of String)) = New SortedList(Of Integer, List(Of String))
    ''' <summary>
    ''' Keeps the selection-changed handler idle until Load has finished building the sheet.
    ''' </summary>
    Private Initialized As Boolean = False
    ''' <summary>
    ''' Extra-field values of the first estimate row; when depths are kept they become group-level
    ''' column values in CreateTheSet.
    ''' </summary>
    Private fieldsReadFromTopRowOfSet As Dictionary(Of String, Object) = Nothing
    Dim _keepdepth As Boolean = False
    Private OnlyLevel As Integer

    Public ReadOnly Property Params As GroupParams
        Get
            Return GroupPars
        End Get
    End Property

    Public ReadOnly Property Level As Integer
        Get
            Return OnlyLevel
        End Get
    End Property

    Private _RowID As Long
    ''' <summary>
    ''' Database RowID of the set written by CreateTheSet; it stays 0 if no set was created.
    ''' </summary>
    Public ReadOnly Property RowID As Long
        Get
            Return _RowID
        End Get
    End Property

    ''' <summary>
    ''' Set only after the set info has been written, so a caller can read it once OK has succeeded.
    ''' </summary>
    Public ReadOnly Property KeepDepth As Boolean
        Get
            Return _keepdepth
        End Get
    End Property

    ''' <summary>
    ''' Builds ArticlesImage from estimate lines firstlinenr to lastlinenr of the task. QuantityRep
    ''' names the field whose value becomes each article's Quantity.
    ''' </summary>
    Public Sub New(myAPI As QDAPI.Common, Mainform As Elegant.Ui.MainForm, filename As String, estimate As QDAPI.Estimate,
                   taskindex As String, firstlinenr As Integer, lastlinenr As Integer, QuantityRep As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.myAPI = myAPI
        Me.filename = filename
        Me.Mainform = Mainform
        Me.estimate = estimate

        ' Taken again in Load, which also creates the API if none was passed in.
        Settings = CType(myAPI.QDVModuleSettings, QDAPI.QDVSettingsMain)

        WbView1.BackgroundCalculation = False
        WbView1.ContextMenuStrip = Nothing
        GroupSheet = WbView1.ActiveWorksheet()
        ' The worksheet is used through its IValues interface so that OpenGroupDatabase can write
        ' raw text cells with SetText.
        GroupValues = GroupSheet
        Me.varcols = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.ColumnView)
        ArticlesImage = New QDAPI.ArticleDatabase.ArticlesImage

        ' Get Column Name and Format
        Dim allfields As Dictionary(Of String, Object) = estimate.GetAllArticleFields()
        ' Makes sure every field read below is requested from GetRowInfo, even when
        ' GetAllArticleFields does not list it.
        If Not allfields.ContainsKey("Description") Then allfields.Add("Description", Nothing)
        If Not allfields.ContainsKey("Reference") Then allfields.Add("Reference", Nothing)
        If Not allfields.ContainsKey("Manufacturer") Then allfields.Add("Manufacturer", Nothing)
        If Not allfields.ContainsKey("Family") Then allfields.Add("Family", Nothing)
        If Not allfields.ContainsKey("UserDefinedField") Then allfields.Add("UserDefinedField", Nothing)
        If Not allfields.ContainsKey("DatabasePath") Then allfields.Add("DatabasePath", Nothing)
        If Not allfields.ContainsKey("DatabaseSource") Then allfields.Add("DatabaseSource", Nothing)
        If Not allfields.ContainsKey(QuantityRep) Then allfields.Add(QuantityRep, Nothing)
        If Not allfields.ContainsKey("QuantityPerUnit") Then allfields.Add("QuantityPerUnit", Nothing)
        If Not allfields.ContainsKey("Unit") Then allfields.Add("Unit", Nothing)
        If Not allfields.ContainsKey("SetDepth") Then allfields.Add("SetDepth", Nothing)

        ' ColNames maps a column's shown name to its field key, for every non-article column of
        ' the estimate view except the fixed fields. Its sorted keys become the checklist entries
        ' in Load.
        For Each key As String In allfields.Keys
            Select Case key
                Case "Description", "Reference", "Manufacturer", "Family", "UserDefinedField", "DatabasePath", "DatabaseSource", QuantityRep, "QuantityPerUnit", "Unit", "SetDepth", "RowID", "AlterDate"
                    Continue For
                Case Else
                    If Me.varcols.ContainsKey(key) Then
                        Dim varcol As QDAPI.ColumnDefiner = Me.varcols(key)
                        Dim ff As Ixdaza.CommonApi.FieldFormat = varcol.FieldFormat
                        If ff <> Ixdaza.CommonApi.FieldFormat.Article Then
                            If Not ColNames.ContainsKey(varcol.ShownName) Then
                                ColNames.Add(varcol.ShownName, key)
                            End If
                        End If
                    End If
            End Select
        Next

        ' Fill Articlesimage 
        Dim newallfields As Dictionary(Of String, Object) = New Dictionary(Of String, Object)(allfields)
        ' Each line gets a fresh copy of the field template, so values from one line never carry
        ' over to the next.
        For lia = firstlinenr To lastlinenr
            ' Get Row Info
            allfields = New Dictionary(Of String, Object)(newallfields)
            estimate.GetRowInfo(taskindex, lia, QDAPI.Estimate.GetRowInfoMode.ReturnOnlyRowIdAndLevel, allfields)
            Dim rowIdValue As Object = allfields("RowID")
            ' Reading stops at the first line with no RowID, so ArticlesImage can hold fewer
            ' articles than the requested range.
            If rowIdValue Is Nothing Then
                Exit For
            End If

            ' Copy all Articleinfo to Articlesimage
            Dim NewArt As New QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg
            ' CType of a Nothing value yields Nothing for strings and 0 for numbers, so fields
            ' missing on a line become empty or zero.
            NewArt.Description = CType(allfields("Description"), String)
            NewArt.Reference = CType(allfields("Reference"), String)
            NewArt.Manufacturer = CType(allfields("Manufacturer"), String)
            NewArt.Family = CType(allfields("Family"), String)
            NewArt.UserDefinedField = CType(allfields("UserDefinedField"), String)
            NewArt.Path = CType(allfields("DatabasePath"), Integer)
            NewArt.DatabaseName = CType(allfields("DatabaseSource"), String)
            NewArt.Quantity = CType(allfields(QuantityRep), Double)
            NewArt.QuantityPerUnit = CType(allfields("QuantityPerUnit"), Double)
            NewArt.Unit = CType(allfields("Unit"), String)
            NewArt.SetDepth = CType(allfields("SetDepth"), Integer)

            ' Extra Fields
            Dim extrafields As New Dictionary(Of String, Object)
            For Each key As String In allfields.Keys
                Select Case key
                    Case "Description", "Reference", "Manufacturer", "Family", "UserDefinedField", "DatabasePath", "DatabaseSource", QuantityRep, "QuantityPerUnit", "Unit", "SetDepth", "RowID", "AlterDate"
                        Continue For
                    Case Else
                        If Me.varcols.ContainsKey(key) Then
                            Dim varcol As QDAPI.ColumnDefiner = Me.varcols(key)
                            ' Only text, number, yes/no and date columns are copied as extra
                            ' fields; article and dimension columns are skipped.
                            Select Case varcol.FieldFormat
                                Case Ixdaza.CommonApi.FieldFormat.Article
                                    Continue For
                                Case Ixdaza.CommonApi.FieldFormat.Dimensions
                                    Continue For
                                Case Ixdaza.CommonApi.FieldFormat.Text, Ixdaza.CommonApi.FieldFormat.Number
                                    extrafields.Add(key, allfields(key))
                                Case Ixdaza.CommonApi.FieldFormat.YNBox
                                    extrafields.Add(key, allfields(key))
                                Case Ixdaza.CommonApi.FieldFormat.[Date]
                                    If TypeOf (allfields(key)) Is Date Then
                                        ' A Date in year 1900 is left out; a value that is not a
                                        ' Date at all is replaced by a fixed default date.
                                        If CDate(allfields(key)).Year <> 1900 Then extrafields.Add(key, allfields(key))
                                    Else
                                        extrafields.Add(key, CDate("2000.1.1"))
                                    End If
                                Case Else
                                    Continue For
                            End Select
                        End If
                End Select
            Next

            ' Fields stays as created by ArticlesImg when the line has no extra values.
            If extrafields.Count > 0 Then
                NewArt.Fields = extrafields
            End If

            ' Add Articles at the end
            ArticlesImage.Articles.Add(NewArt)

            ' The first line is the head of the set, so its extra values are kept separately for
            ' the group record.
            If lia = firstlinenr Then
                fieldsReadFromTopRowOfSet = New Dictionary(Of String, Object)(extrafields)
            End If
        Next

        ' Shows the checklist in three columns; the SizeChanged handler keeps this ratio when the
        ' list is resized.
        lstExtraFields.ColumnWidth = CInt(lstExtraFields.Width / 3)

        ' A stored size of -1 means none was saved, so the designer size is kept; the result is
        ' then kept on screen.
        Me.Width = If(Settings.CreateSetWidth <> -1, Settings.CreateSetWidth, Me.Width)
        Me.Height = If(Settings.CreateSetHeight <> -1, Settings.CreateSetHeight, Me.Height)
        Me.Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Me.Bounds)

    End Sub

    ''' <summary>
    ''' Stores the size for the next time the dialog opens, where the constructor reads it back.
    ''' </summary>
    Private Sub frmCreateSet_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Settings.CreateSetWidth = Me.Width
        Settings.CreateSetHeight = Me.Height
    End Sub

    ''' <summary>
    ''' Closes any previously opened database and loads every stored set into sheet rows from 3 on.
    ''' It then sorts them and returns True. When an error is reported, False is returned.
    ''' </summary>
    Private Function OpenGroupDatabase(filename As String) As Boolean
        If GroupDB IsNot Nothing Then
            GroupDB.Close()
        End If
        Try
            GroupDB = myAPI.OpenGroupDatabase(filename, False)
            Using cmd As DbCommand = GroupDB.GetNewCommand
            ' RowID is selected explicitly next to the other columns so each sheet row can later
            ' find its database record for deletion.
            cmd.CommandText = "select RowID,* from Groups"
            Using reader As DbDataReader = cmd.ExecuteReader
            Dim row As Integer = 3

            Do While reader.Read
                GroupValues.SetText(row, ColRowID, CStr(reader.GetInt64(reader.GetOrdinal("RowID"))))
                GroupValues.SetText(row, ColReference, reader.GetString(reader.GetOrdinal("Reference")))
                GroupValues.SetText(row, ColDescription, reader.GetString(reader.GetOrdinal("Description")))
                GroupValues.SetText(row, ColFamily, reader.GetString(reader.GetOrdinal("Family")))
                GroupValues.SetText(row, ColManufacturer, reader.GetString(reader.GetOrdinal("Manufacturer")))
                GroupValues.SetText(row, ColUnit, reader.GetString(reader.GetOrdinal("Unit")))
                GroupValues.SetText(row, ColUserField, reader.GetString(reader.GetOrdinal("UserDefinedField")))
                ' The integer KeepDepths column is shown as "Y" when it equals 1 and "N"
                ' otherwise; CopyToEditingRow converts this back to a checkbox value.
                GroupValues.SetText(row, ColKeepDepth, If(reader.GetInt32(reader.GetOrdinal("KeepDepths")) = 1, "Y", "N"))
                row += 1
            Loop
            ' For example, three records fill rows 3, 4 and 5, leaving row at 6 and MaxRow at 5.
            MaxRow = row - 1
            EditRow = 1
            SortGroups()
            End Using
            End Using
            Return True
        Catch ex As QDAPIException
            ' Error 30105 shows a warning message, 30111 is passed over silently, and any other
            ' API error goes to MyError. All three return False.
            If ex.ContainsErrorNumber(30105) Then
                QDAPI.Common.MsgBox(My.Resources.Resources.DatabaseOfSetsCreatedWithHigherVersion, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            ElseIf ex.ContainsErrorNumber(30111) Then
            Else
                Utility.MyError(ex, True)
            End If
            Return False

        Catch ex As Exception
            ' No Return follows here, so the function ends with the Boolean default False.
            Utility.MyError(ex, True)
        End Try

    End Function

    ''' <summary>
    ''' Releases the database when the form closes, whichever button or path closed it.
    ''' </summary>
    Private Sub frmCreateGroup_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If GroupDB IsNot Nothing Then
            GroupDB.Close()
            GroupDB = Nothing
        End If
    End Sub

    Public Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Lets the form run without a caller-supplied API by initializing one in spreadsheet-based
        ' mode.
        If Me.myAPI Is Nothing Then
            Me.myAPI = New QDAPI.Common
            myAPI.InitializeAPI("", "LorsaTroGroupManager", "1.0.0.0", "", "", "", "", QDAPI.Common.Usage.SpreadsheetBased, False, False, "")
        End If
        Settings = CType(myAPI.QDVModuleSettings, QDAPI.QDVSettingsMain)

        ' Header row 0 is locked, while the editable columns are opened up for the edit row.
        GroupSheet.Cells(0, ColQuantity, 0, ColManufacturer).EntireColumn.Locked = False
        GroupSheet.Cells(0, 0).EntireRow.Locked = True
        GroupSheet.Cells(0, 0, 0, ColLast).Font.Bold = True
        GroupSheet.Cells(1, 2).Activate()

        ' Check validity of the supposed Set
        Dim keeponlysubstructures As Boolean = Settings.KeepStructure
        Dim prevSetDepth As Integer = 0
        Dim currentSetDepth As Integer = 0

        For loA As Integer = 0 To ArticlesImage.Articles.Count - 1

            Dim article As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg = ArticlesImage.Articles(loA)

            If loA = 0 Then
                prevSetDepth = article.SetDepth
                currentSetDepth = article.SetDepth
                article.SetDepth = 1
            Else
                ' Each later row must be deeper than the head row and at most one level below the
                ' previous row. Depths are rebased so the head becomes 1. For example, 3,4,5,4
                ' becomes 1,2,3,2. Depths 3,3 or 3,5 mark the set as invalid.
                If article.SetDepth <= prevSetDepth Or article.SetDepth > currentSetDepth + 1 Then
                    ValidSet = False
                    Exit For
                Else
                    currentSetDepth = article.SetDepth
                    article.SetDepth -= (prevSetDepth - 1)
                End If
            End If

        Next


        ' Only the first article is examined: a head row whose source is a .qdb database
        ' invalidates the set.
        For loA As Integer = 0 To ArticlesImage.Articles.Count - 1

            Dim article As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg = ArticlesImage.Articles(loA)

            If loA = 0 Then
                If ValidSet Then
                    If article.DatabaseName.ToLower.EndsWith(".qdb") Then
                        ValidSet = False
                    End If
                End If
            End If
        Next

        ' Get Selected Fields
        Dim infotextid As String = "CreateSetFields_" & System.IO.Path.GetFileName(filename)
        ' The chosen extra fields are remembered per group file, as a comma-separated list of
        ' field keys kept in the estimate's information text. A read failure leaves the list
        ' empty.
        Dim fieldlist As String = ""
        Try
            fieldlist = estimate.GetInformationText(infotextid, False)
        Catch ex As Exception
        End Try

        Dim selectedfields As List(Of String) = fieldlist.Split(","c).ToList


        ' Add Columns to lstExtraFields
        For Each key As String In ColNames.Keys
            ' A checklist entry starts checked when its field key is in the stored list.
            If selectedfields.Contains(ColNames(key)) Then
                lstExtraFields.Items.Add(key, True)
            Else
                lstExtraFields.Items.Add(key, False)
            End If
        Next

        ' When the database cannot be opened, the form is closed instead of being shown.
        If (Not OpenGroupDatabase(filename)) Then
            Me.Close()
        End If

        SetCorrespondingToViewMode()

        If ValidSet Then
            ' The checkbox is linked to the edit row's keep-depths cell, which starts at the
            ' KeepStructure setting. The edit row is then prefilled from the head article.
            ApplyCheckBox(EditRow, keeponlysubstructures)

            ' Fill first row
            GroupSheet.Cells(EditRow, ColDescription).Value = ArticlesImage.Articles(0).Description
            GroupSheet.Cells(EditRow, ColFamily).Value = ArticlesImage.Articles(0).Family
            GroupSheet.Cells(EditRow, ColManufacturer).Value = ArticlesImage.Articles(0).Manufacturer
            GroupSheet.Cells(EditRow, ColReference).Value = ArticlesImage.Articles(0).Reference
            GroupSheet.Cells(EditRow, ColUserField).Value = ArticlesImage.Articles(0).UserDefinedField
            GroupSheet.Cells(EditRow, ColUnit).Value = ArticlesImage.Articles(0).Unit

            If keeponlysubstructures Then
                GroupSheet.Cells(EditRow, ColReference).Activate()
            Else
                GroupSheet.Cells(EditRow, ColKeepDepth).Activate()
            End If
        Else
            ' Without a valid set, the cell holds text rather than a Boolean, so CreateTheSet
            ' reads KeepDepths as False and CopyToEditingRow leaves it untouched.
            GroupSheet.Cells(EditRow, ColKeepDepth).Value = "N"
            GroupSheet.Cells(EditRow, ColKeepDepth).Locked = True
        End If

        ' The timer moves focus to the sheet once the form is shown; see Timer1_Tick.
        Timer1.Enabled = True
        Initialized = True

    End Sub

    Private Sub wbView1_RangeSelectionChanged(ByVal sender As System.Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles WbView1.RangeSelectionChanged
        ' Clicking a header cell sorts by that column. Clicking a stored set (row 3 or below)
        ' selects its whole row and copies its values to the edit row.
        If Initialized Then
            Dim row As Integer = WbView1.ActiveCell.Row
            Dim col As Integer = WbView1.ActiveCell.Column

            If row = 0 Then
                Dim cnWidth As Double = GroupSheet.Range(row, col).ColumnWidth
                Select Case col
                    Case ColDescription, ColReference, ColManufacturer, ColFamily, ColUserField, ColUnit, ColKeepDepth
                        SortColumn = col
                        SortGroups()
                        ' Before the newly sorted column is auto-fitted, the previously sorted
                        ' column gets back the width it had before its own auto-fit.
                        If ccol <> col Then
                            GroupSheet.Range(row, ccol).ColumnWidth = cWidth
                            ccol = col
                            cWidth = cnWidth
                        End If
                        GroupSheet.Range(row, col).EntireColumn.AutoFit()
                End Select
            ElseIf row > 2 Then
                If Not WbView1.RangeSelection.IsEntireRows Then
                    WbView1.RangeSelection = WbView1.RangeSelection.EntireRow
                End If
                CopyToEditingRow()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The primary key is the chosen column and the secondary key is Reference when sorting by
    ''' Description, otherwise Description. Columns 0 to 10 are sorted together, so the RowID in
    ''' column 10 moves with its row.
    ''' </summary>
    Private Sub SortGroups()
        Dim sortkeys(1) As SortKey
        sortkeys(0) = New SortKey(SortColumn, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortDataOption.TextAsNumbers)
        If SortColumn = ColDescription Then
            sortkeys(1) = New SortKey(ColReference, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortDataOption.TextAsNumbers)
        Else
            sortkeys(1) = New SortKey(ColDescription, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortDataOption.TextAsNumbers)
        End If
        ' With MaxRow 3 there is a single data row, so sorting only runs from two rows (MaxRow 4)
        ' upward.
        If MaxRow > 3 Then ' cannot sort with only one row!
            GroupSheet.Cells(3,
                            0, MaxRow,
                            10).Sort(SortOrientation.Rows, False, sortkeys)
        End If
        AdaptInteriorColorGroups()
    End Sub

    Private Sub AdaptInteriorColorGroups()
        If MaxRow >= 3 Then
            ' Clears the fill of all set rows, then marks the sort column in yellow.
            GroupSheet.Cells(3, 0,
                            MaxRow, ColLast).Interior.Color = Colors.Transparent
            ' Adapt interior color of sort column:
            GroupSheet.Cells(3, SortColumn,
                            MaxRow, SortColumn).Interior.Color = Colors.LightYellow
        End If

        ' Add sort arrows to header indicating sort column
        GroupSheet.Cells(0, ColDescription).Value = My.Resources.Resources.Field_Description & IIf(SortColumn = ColDescription, " >>", "")
        ' Each header is rebuilt from its resource text, and " >>" is appended only to the current
        ' sort column.
        GroupSheet.Cells(0, ColReference).Value = My.Resources.Resources.Field_Reference & IIf(SortColumn = ColReference, " >>", "")
        GroupSheet.Cells(0, ColManufacturer).Value = My.Resources.Resources.Field_Manufacturer & IIf(SortColumn = ColManufacturer, " >>", "")
        GroupSheet.Cells(0, ColUserField).Value = My.Resources.Resources.Field_UserDefinedField & IIf(SortColumn = ColUserField, " >>", "")
        GroupSheet.Cells(0, ColFamily).Value = My.Resources.Resources.Field_Family & IIf(SortColumn = ColFamily, " >>", "")
        GroupSheet.Cells(0, ColUnit).Value = My.Resources.Resources.Field_Unit & IIf(SortColumn = ColUnit, " >>", "")
        GroupSheet.Cells(0, ColKeepDepth).Value = My.Resources.Resources.Field_KeepDepths & IIf(SortColumn = ColKeepDepth, " >>", "")

    End Sub

    ''' <summary>
    ''' Sets the visible columns, the display range, the frozen panes and the look of the banner and
    ''' edit rows. It needs MaxRow and EditRow, so it runs after OpenGroupDatabase.
    ''' </summary>
    Private Sub SetCorrespondingToViewMode()
        GroupSheet.Cells(0, ColQuantity).EntireColumn.Hidden = True
        GroupSheet.Cells(0, ColDescription).EntireColumn.Hidden = False
        GroupSheet.Cells(0, ColReference).EntireColumn.Hidden = False
        GroupSheet.Cells(0, ColManufacturer).EntireColumn.Hidden = False
        GroupSheet.Cells(0, ColFamily).EntireColumn.Hidden = False
        GroupSheet.Cells(0, ColUserField).EntireColumn.Hidden = False
        GroupSheet.Cells(0, ColForcedSellingPrice).EntireColumn.Hidden = True
        GroupSheet.Cells(0, ColUnit).EntireColumn.Hidden = False
        GroupSheet.Cells(0, ColKeepDepth).EntireColumn.Hidden = False

        ' Shows columns A to J, leaving out the RowID column K, down to the last set. The +1
        ' converts the zero-based MaxRow to a one-based row, so MaxRow 7 gives $A$1:$J$8.
        WbView1.DisplayReference = "$A$1:$J$" & CType(MaxRow + 1, String)
        ' All columns are locked first; the edit row is unlocked again further down, so it is the
        ' only editable row.
        GroupSheet.Cells(0, 1, 0, ColLast).EntireColumn.Locked = True
        GroupSheet.Cells(2, ColDescription).EntireRow.Interior.Color = Colors.LightSteelBlue
        GroupSheet.Cells(2, 1, 2, ColLast).Merge()
        GroupSheet.Cells(2, 1).Value = "Edit fields above or select a row below to automatically copy values from it"
        GroupSheet.WindowInfo.FreezePanes = False
        ' Freezing with row 3 selected keeps the header, edit and banner rows fixed while the list
        ' of sets scrolls.
        GroupSheet.Cells(3, 0).EntireRow.Select()
        GroupSheet.WindowInfo.FreezePanes = True
        GroupSheet.Cells(EditRow, ColReference).Activate()

        GroupSheet.Cells(EditRow, ColDescription).EntireRow.Locked = False
        GroupSheet.Cells(EditRow, ColDescription).EntireRow.Borders.LineStyle = SpreadsheetGear.LineStyle.Continuous
        GroupSheet.Cells(EditRow, 0, EditRow, ColUnit).Interior.Color = Colors.LightGreen
    End Sub

    ''' <summary>
    ''' Places a checkbox form control inside the keep-depths cell of the given row. The workbook
    ''' lock is taken while shapes are added.
    ''' </summary>
    Private Sub ApplyCheckBox(ByVal RowInSheet As Integer, ByVal OwnerChecked As Boolean)
        WbView1.GetLock()
        Try
            Dim wsw As IWorksheetWindowInfo = GroupSheet.WindowInfo
            ' Fractional column and row positions place the box inside the cell: from 0.35 to 0.9
            ' of the column width and 0.1 to 0.9 of the row height.
            Dim xl As Double = wsw.ColumnToPoints(ColKeepDepth + 0.35)
            Dim yl As Double = wsw.RowToPoints(RowInSheet + 0.1)
            Dim xr As Double = wsw.ColumnToPoints(ColKeepDepth + 0.9)
            Dim yr As Double = wsw.RowToPoints(RowInSheet + 0.9)
            Dim width As Double = 35
            Dim height As Double = yr - yl
            Dim shape As IShape = GroupSheet.Shapes.AddFormControl(FormControlType.CheckBox, xl, yl, width, height)

            shape.Name = Str(RowInSheet)
            shape.Fill.Transparency = 0
            shape.TextFrame.Characters.Text = ""
            shape.Fill.ForeColor.RGB = Colors.Transparent
            shape.Fill.Solid()

            ' Links the box to the keep-depths cell in A1 form: column J is index 9, and the
            ' zero-based row becomes one-based, so row 1 links to J2.
            shape.ControlFormat.LinkedCell = "J" & Trim(CStr(Val(RowInSheet + 1)))
            ' Writing a Boolean makes the cell a logical value, which is the condition
            ' CreateTheSet and CopyToEditingRow check.
            GroupSheet.Cells(RowInSheet, ColKeepDepth).Value = OwnerChecked
        Finally
            WbView1.ReleaseLock()
        End Try


    End Sub

    ''' <summary>
    ''' Writes the set from the edit row and ArticlesImage into the open database. It returns False
    ''' when the user cancels or an error occurs, so btnOK_Click can roll back.
    ''' </summary>
    Private Function CreateTheSet() As Boolean

        ' Commits any edit still in progress so the cell texts read below are current.
        WbView1.EndEdit()

        GroupPars.Description = GroupSheet.Cells(EditRow, ColDescription).Text
        GroupPars.Reference = GroupSheet.Cells(EditRow, ColReference).Text
        GroupPars.Family = GroupSheet.Cells(EditRow, ColFamily).Text
        GroupPars.Manufacturer = GroupSheet.Cells(EditRow, ColManufacturer).Text
        GroupPars.UserField = GroupSheet.Cells(EditRow, ColUserField).Text
        GroupPars.Unit = GroupSheet.Cells(EditRow, ColUnit).Text
        ' KeepDepths is True only when the cell holds a logical True, as set by the linked
        ' checkbox.
        GroupPars.KeepDepths = (GroupSheet.Cells(EditRow, ColKeepDepth).ValueType = SpreadsheetGear.ValueType.Logical) _
                                AndAlso CBool(GroupSheet.Cells(EditRow, ColKeepDepth).Value = True)

        Try
            ' Verify if Set with the same reference doesn't already exist
            For i As Integer = 3 To MaxRow
                ' Only the first set with the same reference is offered for replacement. Its
                ' deletion happens inside the caller's transaction and is rolled back if anything
                ' later fails.
                If GroupSheet.Cells(i, ColReference).Text = GroupPars.Reference Then
                    Dim questiontext As String = String.Format(My.Resources.Resources.SetAlreadyExistsReplace, GroupPars.Reference)
                    Dim answer As MsgBoxResult = QDAPI.Common.MsgBox(questiontext, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.Resources.General_Question)
                    If Not answer = MsgBoxResult.Yes Then
                        Return False
                    Else
                        GroupDB.DeleteGroup(CLng(GroupSheet.Cells(i, ColRowID).Value))
                        Exit For
                    End If
                End If
            Next

            ' The user is asked at most once, for the first article that did not come from a .qdb
            ' or .grp database, and only when depths are not kept. Yes keeps such rows, No removes
            ' them, Cancel aborts.
            Dim keeponlysubstructures As Boolean = True
            ' Verify if only sub structures of other FOB's are not imported
            For loA As Integer = 0 To ArticlesImage.Articles.Count - 1

                Dim article As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg = ArticlesImage.Articles(loA)

                If (Not GroupPars.KeepDepths) _
                       AndAlso (Not article.DatabaseName.ToLower.EndsWith(".qdb")) _
                       AndAlso (Not article.DatabaseName.ToLower.EndsWith(".grp")) Then
                    Dim questiontext As String = String.Format(My.Resources.Resources.RowsNotComingFromDatabases1, vbNewLine)

                    Select Case QDAPI.Common.MsgBox(questiontext, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, My.Resources.Resources.General_Question, MsgBoxResult.Yes)
                        Case MsgBoxResult.Yes
                            keeponlysubstructures = True
                            Exit For
                        Case MsgBoxResult.No
                            keeponlysubstructures = False
                            Exit For
                        Case MsgBoxResult.Cancel
                            Return False
                    End Select
                End If

            Next

            ' Remove Not - Qdb Items in Articles
            If Not keeponlysubstructures Then
                ' Walks backwards so removing an article does not shift the ones still to be
                ' visited.
                For loA As Integer = ArticlesImage.Articles.Count - 1 To 0 Step -1
                    Dim article As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg = ArticlesImage.Articles(loA)

                    If (Not article.DatabaseName.ToLower.EndsWith(".grp")) AndAlso
                        (Not article.DatabaseName.ToLower.EndsWith(".qdb")) Then

                        ArticlesImage.Articles.Remove(article)
                    End If
                Next
            End If

            ' Fix SetDepth. If first item is a fob, the fob itself must have a hidden setdepth 0
            Dim currentDepth As Integer = 100
            ' With KeepDepths the head row at index 0 is skipped. For any other row, the rows
            ' below a .grp row that are deeper than it are dropped. For example, depths 1(.qdb),
            ' 2(.grp), 3, 3, 2 keep 1, 2 and the final 2. The value 100 stands for no enclosing
            ' .grp row.
            Dim artIdx As Integer = 0
            If GroupPars.KeepDepths Then artIdx = 1
            While artIdx < ArticlesImage.Articles.Count
                Dim article As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg = ArticlesImage.Articles(artIdx)
                If article.SetDepth > currentDepth Then
                    'remove subitems
                    ArticlesImage.Articles.Remove(article)
                Else
                    artIdx += 1
                    If article.DatabaseName.ToLower.EndsWith(".grp") Then
                        currentDepth = article.SetDepth
                    Else
                        currentDepth = 100
                    End If
                End If
            End While


            ' Chack if the Extra fields are Contained by the estimate. If not, add them
            '----------------
            ' Get Selected Fields
            Dim infotextid As String = "CreateSetFields_" & System.IO.Path.GetFileName(filename)
            ' Re-reads the stored field list so it can be brought in line with the checklist and
            ' saved again if it changed.
            Dim fieldlist As String = ""
            Try
                fieldlist = estimate.GetInformationText(infotextid, False)
            Catch ex As Exception
            End Try

            Dim selectedfields As List(Of String) = fieldlist.Split(","c).ToList
            Dim newx As Boolean = False

            ' take columns which dont exist
            Dim askednewcolumns As New List(Of String)

            ' Keys no longer present among the estimate's columns are dropped from the list, which
            ' also forces the list to be rewritten.
            For Each skey As String In selectedfields
                If Not varcols.ContainsKey(skey) Then
                    ' This column will be added to the set, because it didn't exist before
                    askednewcolumns.Add(skey)
                End If
            Next

            ' and remove the columns from selection wich are not needed anymore
            For Each oldskey As String In askednewcolumns
                newx = True
                selectedfields.Remove(oldskey)
            Next

            ' If extrafields are changed, Store them!
            For Each key As String In lstExtraFields.Items
                ' The checklist shows shown names; ColNames gives the field key, whose ColumnId is
                ' what the stored list holds.
                Dim skey As String = varcols(ColNames(key)).ColumnId

                If lstExtraFields.CheckedItems.Contains(key) Then
                    If Not selectedfields.Contains(skey) Then
                        newx = True
                        selectedfields.Add(skey)
                    End If
                Else
                    If selectedfields.Contains(skey) Then
                        newx = True
                        selectedfields.Remove(skey)
                    End If
                    ' Remove Extra values on Items in Articles
                    For loA As Integer = 0 To ArticlesImage.Articles.Count - 1
                        ' An unchecked field is also stripped from every article, so it never
                        ' reaches the set's workbook.
                        Dim article As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg = ArticlesImage.Articles(loA)
                        article.Fields.Remove(skey)
                    Next
                End If
            Next

            ' For example, keys A and B are written as "A,B"; the trailing comma added by the loop
            ' is trimmed.
            If newx Then
                Dim list As String = ""
                For Each nskey As String In selectedfields
                    list &= nskey & ","
                Next
                list = list.TrimEnd(","c)

                estimate.SetInformation(infotextid, 0, list, False, True)
            End If
            '----------------

            _RowID = GroupDB.CreateGroup(GroupPars.Reference, GroupPars.Description, GroupPars.Family,
                                         GroupPars.Manufacturer, GroupPars.UserField, GroupPars.KeepDepths)

            ' The article workbook is built and compressed, and the result is stored under
            ' SetImage in the group record created just above.
            Dim image() As Byte = clGroupSupport.CreateDefaultWbook(Me.ArticlesImage, lstExtraFields.CheckedItems.Count, GroupPars.KeepDepths, False, False)
            Dim compressedImage() As Byte = myAPI.CompressByteArray(image, "MyName")
            Dim Params As New Dictionary(Of String, Object)
            ' Only the RowID, an optional Unit and the SetImage are always written. The remaining
            ' group fields come from the head row, and only when depths are kept.
            Params.Add("RowID", _RowID)
            If GroupPars.Unit <> "" Then
                Params.Add("Unit", GroupPars.Unit)
            End If

            ' This is for new sets. The params are for OLD FOBs. For new, the Dimensions must be 0 1 2 3 bedroom salon cuisine etc
            ' This can be handles 'clGroupSupport.CreateDefaultWbook()' by the 4th parameter
            'If GroupPars.KeepDepths Then the readout of some fields of the first row are not used 
            If GroupPars.KeepDepths Then
                Dim groupcols As Dictionary(Of String, QDAPI.ColumnDefiner) = GroupDB.GetColumnDefinitionMap(False)
                For Each kvp As KeyValuePair(Of String, QDAPI.ColumnDefiner) In groupcols
                    ' Fixed group fields, already passed to CreateGroup or written here, are never
                    ' overwritten with values from the head row.
                    Select Case kvp.Value.ColumnId.ToLower
                    ' Dont fill in in the Group Parameters
                        Case "Description".ToLower, "Reference".ToLower, "Family".ToLower, "Manufacturer".ToLower, "UserDefinedField".ToLower _
                                , "RowID".ToLower, "KeepDepths".ToLower, "Unit".ToLower, "Reference".ToLower, "Quantity".ToLower, "ArticleDate".ToLower _
                                , "AlterDate".ToLower, "LastUserInformation".ToLower, "SetImage".ToLower, "EmbeddedExcel".ToLower, "EmbeddedWord".ToLower
                            Continue For
                    End Select

                    ' Field keys are matched case-insensitively between the head row's fields and
                    ' the group database columns.
                    For Each kvp3 As KeyValuePair(Of String, Object) In fieldsReadFromTopRowOfSet
                        If kvp3.Key.ToLower = kvp.Value.ColumnId.ToLower Then


                            ' Not add the Column which already exist
                            If Not Params.ContainsKey(kvp.Value.ColumnId) Then
                                Dim groupcol As QDAPI.ColumnDefiner = varcols(kvp.Value.ColumnId)
                                ' A value is copied only when the group column and the estimate
                                ' column share a format; any mismatch aborts the whole creation.
                                If kvp.Value.FieldFormat = groupcol.FieldFormat Then
                                    Params.Add(kvp.Value.ColumnId, kvp3.Value)
                                Else
                                    QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.FormatsDontMatch, kvp.Value.ColumnId), MsgBoxStyle.Exclamation, My.Resources.Resources.FormatsMismatch)
                                    Return False
                                End If
                            End If

                        End If
                    Next
                Next
            End If
            Params.Add("SetImage", compressedImage)
            GroupDB.WriteGroupInfo(Params)

            ' For GroupManager only. To go to Database and OK
            _keepdepth = GroupPars.KeepDepths

        Catch ex As QDAPIException
            ' Errors 30114, 30195 and 30196 show their own warnings. Each of these, like any other
            ' error, returns False so the transaction is rolled back.
            If ex.ContainsErrorNumber(30114) Then
                QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.ReferenceRequiredForX, filename), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
            ElseIf ex.ContainsErrorNumber(30195) Then
                QDAPI.Common.MsgBox(My.Resources.Resources.SetWithSameReferenceFieldsAlreadyExist, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
            ElseIf ex.ContainsErrorNumber(30196) Then
                QDAPI.Common.MsgBox(My.Resources.Resources.SetWithSameReferenceAlreadyExist & GroupPars.Reference, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
            Else
                Utility.MyError(ex, True)
                Return False
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
            Return False
        End Try

        Return True

    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The transaction covers the possible deletion of a replaced set as well as the new set
        ' and its info, so a failed or cancelled creation leaves the file unchanged.
        GroupDB.BeginTransaction()
        Try
            If CreateTheSet() Then
                GroupDB.CommitTransaction()
                Me.Close()
            Else
                GroupDB.RollbackTransaction()
            End If
        Catch ex As Exception
            GroupDB.RollbackTransaction()
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' One-shot: gives the sheet the focus once after Load, then disables itself.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        WbView1.Focus()
        Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Copies the descriptive fields of the selected stored set into the edit row, then returns the
    ''' cursor to the edit row's Reference cell.
    ''' </summary>
    Private Sub CopyToEditingRow()
        Dim row As Integer = WbView1.ActiveCell.Row
        Dim col As Integer = WbView1.ActiveCell.Column

        If row >= 3 And row <= MaxRow Then
            GroupSheet.Cells(EditRow, ColDescription).Value = GroupSheet.Cells(row, ColDescription).Value
            GroupSheet.Cells(EditRow, ColReference).Value = GroupSheet.Cells(row, ColReference).Value
            GroupSheet.Cells(EditRow, ColFamily).Value = GroupSheet.Cells(row, ColFamily).Value
            GroupSheet.Cells(EditRow, ColManufacturer).Value = GroupSheet.Cells(row, ColManufacturer).Value
            GroupSheet.Cells(EditRow, ColUserField).Value = GroupSheet.Cells(row, ColUserField).Value
            GroupSheet.Cells(EditRow, ColUnit).Value = GroupSheet.Cells(row, ColUnit).Value
            ' The keep-depths value is copied only when the edit row holds a checkbox Boolean. An
            ' invalid set's locked "N" text cell is never changed.
            If GroupSheet.Cells(EditRow, ColKeepDepth).ValueType = SpreadsheetGear.ValueType.Logical Then
                GroupSheet.Cells(EditRow, ColKeepDepth).Value = (GroupSheet.Cells(row, ColKeepDepth).Value = "Y")
            End If
        End If

        GroupSheet.Cells(EditRow, ColReference).Activate()

    End Sub

    Private Sub lstExtraFields_SizeChanged(sender As Object, e As EventArgs) Handles lstExtraFields.SizeChanged
        lstExtraFields.ColumnWidth = CInt(lstExtraFields.Width / 3)
    End Sub


    ''' <summary>
    ''' Typing is allowed only in the edit row. Its keep-depths cell is excluded there too, since
    ''' the linked checkbox sets that value.
    ''' </summary>
    Private Sub WbView1_CellBeginEdit(sender As Object, e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles WbView1.CellBeginEdit
        If Not WbView1.ActiveCell.Row = EditRow OrElse
           WbView1.ActiveCell.Column = ColKeepDepth Then
            e.Cancel = True
        End If
    End Sub

End Class
