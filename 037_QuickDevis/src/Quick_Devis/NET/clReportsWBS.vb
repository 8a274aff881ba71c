' Builds the WBS report on top of `clReports`, reading from the estimate's WBS workbook, whose
' first sheet is held as the condensed view and whose second sheet is held as the expanded view.
' `Initialize` must run first: it trims the workbook set, points the engine at the WBS load state
' and binds the sheets and value interfaces. `FillUserFields` and `FillWBSFields` then write one
' expanded row at a time, looking up the DataTable row whose key is the screen position. They use
' header rows 6 to 9 of the expanded sheet as markers that decide whether a value is scaled by
' quantity. `OptionsAvailable` separately checks the estimate database for option items.
Imports MelneRia
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports System.Data.SQLite

Namespace Quick_Devis.NET

    Partial Public Class clReportsWBS
        Inherits clReports
        Implements IEditColumns

        ''' <summary>
        ''' Set in Initialize to sheet 0 of the WBS workbook; CondensedValues is the same sheet seen
        ''' through the low-level values interface.
        ''' </summary>
        Private CondensedWorksheet As IWorksheet
        Private CondensedValues As SpreadsheetGear.Advanced.Cells.IValues
        ''' <summary>
        ''' Set in Initialize to sheet 1, the same sheet that is assigned to the inherited
        ''' ExpandedWorksheet, so writes through either reach one sheet.
        ''' </summary>
        Private ExpandedWBSWorksheet As IWorksheet
        Private ExpandedWBSValues As SpreadsheetGear.Advanced.Cells.IValues
        Private MarketWithCoefficients As Boolean = True
        Private ParentTaskIndex As String = ""
        Private ParentRow As Integer
        Private RowInfoWBS As RowInfo
        ''' <summary>
        ''' Keys are expanded-sheet column indexes; FillUserFields loops over them and needs a
        ''' matching entry in UserfieldsView for every key.
        ''' </summary>
        Private Userfields As New SortedList(Of Integer, String)
        ''' <summary>
        ''' Maps a user-field column to the index of the UserFieldsDatatable array that holds its
        ''' values, read without a key check in FillUserFields.
        ''' </summary>
        Private UserfieldsView As New Dictionary(Of Integer, Integer)
        ''' <summary>
        ''' Keys are the expanded-sheet columns that FillWBSFields writes from WBSFieldsDatatable.
        ''' </summary>
        Private WBSFields As New SortedList(Of Integer, String)
        ''' <summary>
        ''' Each table is searched with Rows.Find by screen position, so each needs a primary key on
        ''' that value.
        ''' </summary>
        Private UserFieldsDatatable() As DataTable
        Private WBSFieldsDatatable As DataTable
        Private TreeStructureSheet As IWorksheet
        Private TreeStructureDic As SortedList(Of String, String)
        Private AllowedPosOnScreens As List(Of Integer)
        Private frmTreeview As frmTreeViewReport
        Private FirstMinuteRow As Integer = 0
        Private SimulatedRowInCondensed As Integer = -100000
        Private CondensedRefs As SortedList(Of Integer, Integer)
        Private ExpandedRefs As List(Of ExpandedRefInfo)
        Private SellingUnitTotalPairs As Dictionary(Of Integer, Integer)
        Private ExpandedProgressStatements As Dictionary(Of Integer, IWorkbook)

        Private CondensedHeaderCols() As Integer = {2, 3, 4, 5, 7, 8, 15, 16, 18, 19, 20, 21, 22, 23, 24,
            25, 26, 27, 220, 221, 222, 223, 224, 225, 229, 6, 9, 10, 11, 12, 13, 14}
        Private CondensedPricesCols() As Integer = {4, 5, 7, 8, 15, 16, 18, 19, 20, 21, 22, 23, 24,
            25, 26, 27}
        Private CondensedGrandTotalCols() As Integer = {2, 3, 4, 5, 7, 8, 15, 16, 19, 21, 23, 25, 27}
        Private CondensedKeepColsOnBranch() As Integer = {0, 1, 220, 221, 222, 223, 224, 225, 226, 229}

        Private NotAllowedCols As Dictionary(Of Integer, String)
        Private AllowedFieldsInWBS As New List(Of String)
        ''' <summary>
        ''' Column indexes start at -1 so an unassigned column is distinguishable from column 0.
        ''' </summary>
        Private ColumnItem As Integer = -1
        Private ColumnDesc As Integer = -1
        Private ColumnUnit As Integer = -1
        Private ColumnQty As Integer = -1
        Private ColumnOwner As Integer = -1
        Private ColumnGuid As Integer = -1
        Private ColumnMergingDate As Integer = -1
        Private ColumnSourceFile As Integer = -1
        Private ColumnDocument As Integer = -1
        Private ColumnWorkbook As Integer = -1
        Private ColumnHasWBSVariables As Integer = -1
        Private ColumnVariablesWorkbook As Integer = -1


        Private ColumnSellingUnit As Integer = -1
        Private ColumnSellingTotal As Integer = -1
        Private ColumnDescLanguages As New Dictionary(Of Integer, String)
        Private ColumnUnitLanguages As New Dictionary(Of Integer, String)
        Private ColumnItems As New Dictionary(Of Integer, Integer)
        Private ColumnDescs As New Dictionary(Of Integer, Integer)
        Private ColumnUnits As New Dictionary(Of Integer, Integer)
        Private ColumnQtys As New Dictionary(Of Integer, Integer)
        Private ColumnDescLanguagesProgress As New Dictionary(Of Integer, Dictionary(Of Integer, String))
        Private ColumnUnitLanguagesProgress As New Dictionary(Of Integer, Dictionary(Of Integer, String))
        Private FillVars As FillVariables
        Private Fields As Dictionary(Of String, Dictionary(Of Integer, Object))
        Private TotalFields As Dictionary(Of Integer, String)
        Private VisibleTotalFields As Dictionary(Of Integer, String)
        Private TotalFieldsIncludingQty As Dictionary(Of Integer, String)
        Private QtyFields As Dictionary(Of Integer, String)
        Private SortingColumns As List(Of Integer)
        Private FamilyCoefficients As Dictionary(Of String, Double())
        Private NameCoefficients(4) As String
        Friend VarColsMinutes As Dictionary(Of String, QDAPI.ColumnDefiner)
        Friend VarInfoOnPosition As SortedList(Of Integer, MelneRia.VarInfo)
        Private ActualViewType As clMinutes.ViewType = clMinutes.ViewType.Normal
        Private UserCols As New List(Of Integer)
        Private ProgressExtensions As Dictionary(Of Integer, String)
        Private ExtensionsProgress As Dictionary(Of String, Integer)
        Private DescriptionFields As New Dictionary(Of Integer, String)
        Private UnitFields As New Dictionary(Of Integer, String)
        Private Const HeaderRow1 As Integer = 10
        Private Const HeaderRow2 As Integer = 11

        ''' <summary>
        ''' Constructors only forward their arguments to the matching clReports constructor; the
        ''' profile comes either from a file path or from a byte blob.
        ''' </summary>
        Friend Sub New(ByVal frmEstimate As frmEstimate, ByVal Reporttype As clReportSettings.ReportTypes, Optional ByVal ProfileFile As String = "")
            MyBase.New(frmEstimate, Reporttype, ProfileFile)
        End Sub

        Friend Sub New(ByVal frmEstimate As frmEstimate, ByVal Reporttype As clReportSettings.ReportTypes, ByVal ProfileBlob As Byte())
            MyBase.New(frmEstimate, Reporttype, ProfileBlob)
        End Sub

        Friend Sub New(ByVal MultiReport As clMultiReports, ByVal estimate As QDAPI.Estimate,
                       ByVal ProfileFile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing)
            MyBase.New(MultiReport, estimate, ProfileFile, ProfileInfo)
        End Sub

        Friend Sub New(ByVal MultiReport As clMultiReports, ByVal estimate As QDAPI.Estimate,
                       ByVal ProfileBlob As Byte(), Optional ProfileInfo As Dictionary(Of String, Object) = Nothing)
            MyBase.New(MultiReport, estimate, ProfileBlob, ProfileInfo)
        End Sub

        ''' <summary>
        ''' The checks run in order: CallOffContract reports, reports without the optional area, and
        ''' Minutes reports without detailed rows all return False without querying the database.
        ''' Otherwise the result is True only when at least one BoQ row of the current progress
        ''' statement has BOQIsAnOption above zero.
        ''' </summary>
        Protected Overrides Function OptionsAvailable() As Boolean
            If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                Return False
            ElseIf (Not ReportSettings.ReportOptionalArea) Then
                Return False
            ElseIf ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                If Not ReportSettings.MustReportDetailedrows Then
                    Return False
                End If
            End If
            ' Held as Object because ExecuteScalar can return Nothing or DBNull, both of which are
            ' checked before CInt is applied.
            Dim Ans As Object
            Using Cmd As New SQLiteCommand("Select Count(*) from BoQ where BOQIsAnOption > 0 and ProgressStatementItBelongs = @ProgressStatement",
                                        estimate.EstimateConnection)
                Cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                Ans = Cmd.ExecuteScalar
            End Using
            If Ans IsNot Nothing AndAlso Not IsDBNull(Ans) AndAlso CInt(Ans) > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Both cached values are set to Nothing here rather than being rebuilt, so anything
        ''' reading them later has to cope with Nothing.
        ''' </summary>
        Friend Overrides Sub WBS_StructureChanged()
            frmTreeview = Nothing
            AllowedPosOnScreens = Nothing
        End Sub

        ''' <summary>
        ''' The base class is initialised first, because wbView and the engine state used below come
        ''' from it.
        ''' </summary>
        Friend Overrides Sub Initialize()
            MyBase.Initialize()
            If wbView.ActiveWorkbookSet.Workbooks.Count >= 2 Then
                ' Closes every workbook except index 0, going downward so each close does not
                ' shift the indexes still to be visited.
                For i As Integer = wbView.ActiveWorkbookSet.Workbooks.Count - 1 To 1 Step -1
                    wbView.ActiveWorkbookSet.Workbooks(i).Close()
                Next
            End If
            ' The engine timer is started with the LoadWBS state only when exactly one workbook
            ' remains.
            If wbView.ActiveWorkbookSet.Workbooks.Count = 1 Then
                EngineVars.State = EFillState.LoadWBS
                EngineTimer.Enabled = True
            End If
            Try
                ' With any other workbook count, no sheets are bound and a message is shown
                ' instead; the sheet fields then keep their previous values.
                If wbView.ActiveWorkbookSet.Workbooks.Count = 1 Then
                    CondensedWorksheet = estimate.GetWBSWorkbook.Worksheets(0)
                    ExpandedWorksheet = estimate.GetWBSWorkbook.Worksheets(1)
                    ExpandedWBSWorksheet = estimate.GetWBSWorkbook.Worksheets(1)
                    ' Each values field is the worksheet itself viewed through the SpreadsheetGear
                    ' advanced values interface, which allows direct SetNumber and SetText writes.
                    CondensedValues = CondensedWorksheet
                    DetailedValues = ExpandedWorksheet
                    ExpandedWBSValues = ExpandedWBSWorksheet
                    ' The image covers rows 0 to 65535 and columns 0 to 1000 of the expanded
                    ' sheet.
                    CellsImageDetailed = ExpandedWorksheet.Range(0, 0, 65535, 1000)
                    RowInfoWBS = getLastRows()
                Else
                    MdlCommonQDV.MsgBox(My.Resources.Resources.WorkbooksetOfWBSContainsMoreThan1Workbook, vbExclamation, "", 0)
                End If
            Catch ex As Exception
                MyError(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Writes user-field values for one estimate position into one expanded row, taking each
        ''' column only from the table that UserfieldsView assigns to it. A position of -1 or a
        ''' missing table array writes nothing.
        ''' </summary>
        Private Sub FillUserFields(ByVal PosOnScreen As Integer, ByVal RowInExpanded As Integer)
            If PosOnScreen = -1 OrElse UserFieldsDatatable Is Nothing Then
                Exit Sub
            End If
            For i As Integer = 0 To UBound(UserFieldsDatatable)
                ' A position can be found in several tables; each table fills only the columns
                ' mapped to its own index.
                Dim Row As DataRow = UserFieldsDatatable(i).Rows.Find(PosOnScreen)
                If Row IsNot Nothing Then
                    For Each c As Integer In Userfields.Keys
                        If UserfieldsView(c) = i Then
                            ' Columns in NotAllowedCols get a grey criss-cross pattern and no
                            ' value.
                            If NotAllowedCols.ContainsKey(c) Then
                                ExpandedWorksheet.Cells(RowInExpanded, c).Interior.PatternColor = SpreadsheetGear.Colors.Gray
                                ExpandedWorksheet.Cells(RowInExpanded, c).Interior.Pattern = SpreadsheetGear.Pattern.CrissCross
                            ElseIf IsDBNull(Row.Item("Col" & c)) Then
                                DetailedValues.SetNumber(RowInExpanded, c, 0)
                            ElseIf ExpandedWorksheet.Cells(6, c).Text.Contains("W") Then
                                DetailedValues.SetNumber(RowInExpanded, c, Row.Item("Col" & c) * Row.Item("BOQQuantity"))
                            Else
                                DetailedValues.SetNumber(RowInExpanded, c, Row.Item("Col" & c))
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes WBS-field values for one position into one expanded row. Row 7 of the sheet gives
        ''' the field title, row 9 lists the column types that may be filled, row 6 holds the "W"
        ''' marker and row 8 the "E" marker. A value is written only when the column's type list
        ''' contains ColumnType, with the selling field as the one exception. Titles that match no
        ''' branch leave the cell untouched.
        ''' </summary>
        Private Sub FillWBSFields(ByVal PosOnScreen As Integer, ByVal RowInExpanded As Integer, ByVal ColumnType As String)
            If PosOnScreen = -1 Then
                Exit Sub
            End If
            ' When detailed rows are reported during normal filling, or when option details are
            ' reported, type "M" is handled as "B". For the selling field this means the later "M"
            ' branch is skipped and 0 is written.
            If ColumnType = "M" And ReportSettings.MustReportDetailedrows And (EngineVars.State = EFillState.FillingNormal Or ReportSettings.ReportDetailsOfOptions) Then
                ColumnType = "B"
            End If
            If WBSFieldsDatatable Is Nothing Then
                Exit Sub
            End If
            ' No matching row means the whole row is left unwritten, including the grey marking of
            ' disallowed columns.
            Dim Row As DataRow = WBSFieldsDatatable.Rows.Find(PosOnScreen)
            If Row Is Nothing Then
                Exit Sub
            End If
            For Each c As Integer In WBSFields.Keys
                If NotAllowedCols.ContainsKey(c) Then
                    ExpandedWorksheet.Cells(RowInExpanded, c).Interior.PatternColor = SpreadsheetGear.Colors.Gray
                    ExpandedWorksheet.Cells(RowInExpanded, c).Interior.Pattern = SpreadsheetGear.Pattern.CrissCross
                Else
                    Dim FieldTitle As String = ExpandedWorksheet.Cells(7, c).Text
                    ' The group selling total is read with the same rules as the selling data
                    ' taken from the minute.
                    If FieldTitle = "GroupSellingTotalPrice" Then FieldTitle = "BOQSellingDataFromMinute"
                    If ExpandedWorksheet.Cells(9, c).Text.ToUpper.Contains(ColumnType) OrElse FieldTitle = "BOQSellingDataFromMinute" Then
                        ' Fields defined in VarColsMinutes are written according to their declared
                        ' format. Any format other than decimal, currency, text or date writes
                        ' nothing.
                        If VarColsMinutes.ContainsKey(FieldTitle) Then
                            Dim ColumnDefinition As QDAPI.ColumnDefiner = VarColsMinutes.Item(FieldTitle)
                            Select Case ColumnDefinition.FieldFormat
                                Case Ixdaza.CommonApi.FieldFormat.Decimal, Ixdaza.CommonApi.FieldFormat.Currency
                                    ' A null value becomes 0. For a by-total item in a column
                                    ' without "W", marked "E" and not WBS-oriented, the value is
                                    ' divided by quantity: 120 with quantity 4 gives 30. For a
                                    ' unit-priced item in a "W" column that is not WBS-oriented,
                                    ' the value is multiplied: 30 with quantity 4 gives 120.
                                    ' Otherwise the value is written as stored.
                                    If IsDBNull(Row.Item("Col" & c)) Then
                                        DetailedValues.SetNumber(RowInExpanded, c, 0)
                                    ElseIf CBool(Row.Item("BOQByTotal")) _
                                        AndAlso Not ExpandedWorksheet.Cells(6, c).Text.Contains("W") _
                                        AndAlso Row.Item("BOQQuantity") <> 0 _
                                        AndAlso ExpandedWorksheet.Cells(8, c).Text.Contains("E") _
                                        AndAlso Not ColumnDefinition.WBSOrientedReturnField Then
                                        DetailedValues.SetNumber(RowInExpanded, c, Row.Item("Col" & c) / Row.Item("BOQQuantity"))
                                    ElseIf Not CBool(Row.Item("BOQByTotal")) _
                                        AndAlso ExpandedWorksheet.Cells(6, c).Text.Contains("W") AndAlso Not ColumnDefinition.WBSOrientedReturnField Then
                                        DetailedValues.SetNumber(RowInExpanded, c, Row.Item("Col" & c) * Row.Item("BOQQuantity"))
                                    Else
                                        DetailedValues.SetNumber(RowInExpanded, c, Row.Item("Col" & c))
                                    End If
                                Case Ixdaza.CommonApi.FieldFormat.TextBox
                                    DetailedValues.SetText(RowInExpanded, c, If(IsDBNull(Row.Item("Col" & c)), "", Row.Item("Col" & c).ToString))
                                Case Ixdaza.CommonApi.FieldFormat.DateBox
                                    If Not IsDBNull(Row.Item("Col" & c)) Then
                                        ' Values are stored as Julian day numbers; only dates
                                        ' after the year 1900 are written, as OLE Automation date
                                        ' numbers, and earlier results leave the cell unchanged.
                                        Dim netDate As Date = QDAPI.Common.DateTimeFromJulianDay(CDbl(Row.Item("Col" & c)), 0)
                                        If netDate.Year > 1900 Then
                                            Dim dateOADate As Double = netDate.ToOADate()
                                            DetailedValues.SetNumber(RowInExpanded, c, dateOADate)
                                        End If
                                    End If
                            End Select
                        Else
                            ' Built-in fields that are not in VarColsMinutes are recognised by
                            ' title, starting with the merging date, which is converted like the
                            ' date fields above.
                            If FieldTitle = "_MergingDate" Then
                                If Not IsDBNull(Row.Item("Col" & c)) Then
                                    Dim netDate As Date = QDAPI.Common.DateTimeFromJulianDay(CDbl(Row.Item("Col" & c)), 0)
                                    If netDate.Year > 1900 Then
                                        Dim dateOADate As Double = netDate.ToOADate()
                                        DetailedValues.SetNumber(RowInExpanded, c, dateOADate)
                                    End If
                                End If
                            ElseIf FieldTitle = "_SourceFile" OrElse FieldTitle = "_Document" OrElse FieldTitle = "_Workbook" _
                                OrElse FieldTitle = "_HasWBSVariables" OrElse FieldTitle = "_VariablesWorkbook" Then
                                DetailedValues.SetText(RowInExpanded, c, If(IsDBNull(Row.Item("Col" & c)), "", Row.Item("Col" & c).ToString))
                            ElseIf FieldTitle = "_TopDownHours" OrElse FieldTitle = "_TopDownCostOfLabor" OrElse FieldTitle = "_TopDownCostOfNonLabor" OrElse FieldTitle = "_TopDownTotalCost" Then
                                DetailedValues.SetNumber(RowInExpanded, c, If(IsDBNull(Row.Item("Col" & c)), 0, Row.Item("Col" & c)))
                            ElseIf FieldTitle = "BOQSellingDataFromMinute" Then
                                Dim Money As Double = If(IsDBNull(Row.Item("Col" & c)), 0, Row.Item("Col" & c))
                                If ColumnType = "M" Then
                                    If CBool(Row.Item("BOQBytotal")) AndAlso Not ExpandedWorksheet.Cells(6, c).Text.Contains("W") AndAlso Row.Item("BOQQuantity") <> 0 Then
                                        DetailedValues.SetNumber(RowInExpanded, c, Money / Row.Item("BOQQuantity"))
                                    ElseIf Not CBool(Row.Item("BOQBytotal")) AndAlso ExpandedWorksheet.Cells(6, c).Text.Contains("W") Then
                                        DetailedValues.SetNumber(RowInExpanded, c, Money * Row.Item("BOQQuantity"))
                                    Else
                                        DetailedValues.SetNumber(RowInExpanded, c, Money)
                                    End If
                                Else
                                    DetailedValues.SetNumber(RowInExpanded, c, 0)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End Sub

    End Class

End Namespace
