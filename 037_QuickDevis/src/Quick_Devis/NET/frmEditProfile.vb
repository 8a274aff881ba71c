' Edits one user profile of an estimate through a spreadsheet view with two working sheets. The
' first sheet holds the profile's identity and a list of general switches, each marked x or left
' empty. The second holds a tree of tabs, sheets and columns at outline levels 1, 2 and 3, and
' each row carries Visible, Editable, Formatting and RowHandling marks. The constructor fills both
' sheets, giving an admin profile a reduced overhead-only tree, and then copies them into two
' snapshot sheets that keep the loaded values and lock states. Cell events toggle marks, restore
' locked cells from the snapshots and push a changed mark down the tree. OK writes the switches
' back and stores only the tree rows that differ from the snapshot, while a reset button deletes
' stored per-profile rows from the estimate's SQLite database.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports MelneRia
Imports QDAPI
Imports System.Data.SQLite
Imports LorsaTro.Common
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Public Class frmEditProfile
    ''' <summary>
    ''' Zero-based column indexes of the permissions sheet. Columns 1 to 7 form the visible tree and
    ''' its marks, and columns 12 to 18 hold the keys that btnOK puts into each saved profile. TabID
    ''' = 12 restarts the count, so SheetID1 is 13 and ColumnID3 is 18. Much of the code uses the
    ''' bare numbers instead: 4 Visible, 5 Editable, 6 Formatting, 7 RowHandling, 12 TabID, 13 to 15
    ''' SheetID1 to SheetID3 and 16 to 18 ColumnID1 to ColumnID3.
    ''' </summary>
    Enum cols
        tab = 1
        sheet
        Column
        Visible
        Editable
        Formatting
        RowHandling
        TabID = 12
        SheetID1
        SheetID2
        SheetID3
        ColumnID1
        ColumnID2
        ColumnID3
    End Enum
    ''' <summary>
    ''' The profile being edited. The constructor replaces Nothing with a new blank profile, and
    ''' btnOK writes the edited values straight into this object, so Cancel leaves it as it was.
    ''' </summary>
    Public UserProfile As UserProfile
    Dim currentEstimate As Estimate
    ''' <summary>
    ''' First tree row index on the permissions sheet. Rows 0 to 2 hold the title in B2 and the
    ''' column headers that Localize writes into row 3 in A1 terms. Both load methods start writing
    ''' here, and btnOK saves from here to MaxRow.
    ''' </summary>
    Dim StartRow As Integer = 3
    Dim wbview As MyWorkbookView
    ''' <summary>
    ''' wsheet1 and wsheet2 are the editable General and permissions sheets. wsheet3 and wsheet4 are
    ''' copies of them, made in the constructor after loading, so they hold the loaded values and
    ''' lock states that RangeChanged restores from and btnOK compares against.
    ''' </summary>
    Dim wsheet1, wsheet2, wsheet3, wsheet4 As IWorksheet
    ''' <summary>
    ''' Set while code writes cells, so RangeChanged returns at once. The constructor holds it
    ''' through the whole load, and RangeChanged holds it while it rewrites cells, which keeps it
    ''' from reacting to its own writes.
    ''' </summary>
    Dim busy As Boolean = False
    ''' <summary>
    ''' Index of the last filled tree row, set at the end of each load method. It bounds the
    ''' downward cascade in RangeChanged, the rows btnOK saves and the permissions range passed to
    ''' DisplayReference.
    ''' </summary>
    Dim MaxRow As Integer = 0
    ''' <summary>
    ''' Column definitions of the Minutes view, keyed by column ID and fetched once in the
    ''' constructor. They supply the Right Minutes and Rights rows and the captions of overhead WBS
    ''' columns, and they filter the multi-dimensional document fields.
    ''' </summary>
    Dim VarColsMinutes As Dictionary(Of String, ColumnDefiner)
    ''' <summary>
    ''' The arrays below are matched against the sheet type text that an overhead sheet holds in
    ''' IV2. When a type is listed, the overhead branch of the load methods adds the matching
    ''' pseudo-column row for that sheet. For example, a MATERIAL sheet gets a Negotiation row
    ''' because Negotiation lists MATERIAL.
    ''' </summary>
    Dim Mnemonics() As String = {"CURRENCIES", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"}
    ''' <summary>
    ''' Sheet types in DefinitionFixed get a Definition row whose Editable mark is locked, while
    ''' types in DefinitionEditable get one that stays editable. The admin tree only uses
    ''' DefinitionEditable.
    ''' </summary>
    Dim DefinitionFixed() As String = {"SUMMARY", "FAMILIES", "PLANNER", "CASHDATA", "MANUFACTURERS", "SUPPLIERS", "USER DEFINED FIELDS", "CUSTOM COLUMNS", "WBS"}
    Dim DefinitionEditable() As String = {"CURRENCIES", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"}
    Dim Rates() As String = {"CURRENCIES", "WORKFORCE", "TIMEFRAMEW"}
    Dim Costs() As String = {"SUMMARY", "CURRENCIES", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW"}
    Dim Selling() As String = {"SUMMARY", "CURRENCIES", "MATERIAL", "WORKFORCE"}
    Dim Negotiation() As String = {"MATERIAL"}
    Dim Efficiency() As String = {"WORKFORCE"}
    Dim SellingFactor() As String = {"MATERIAL", "WORKFORCE"}
    ''' <summary>
    ''' The Defaults, UnitOfTheList, StartDate and NrOfPeriods rows fix Visible to x and lock
    ''' Formatting and RowHandling, which leaves only Editable open.
    ''' </summary>
    Dim Defaults() As String = {"CURRENCIES", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW"}
    Dim UnitOfTheLists() As String = {"WORKFORCE", "TIMEFRAMEW"}
    Dim TimeFrames() As String = {"TIMEFRAMEM", "TIMEFRAMEW"}

    ''' <summary>
    ''' Order matters here. The sheets are named and filled while busy is True, and the snapshot
    ''' copies are taken only after filling, so they carry the loaded state. Any exception is
    ''' reported through MyError, and Finally clears busy, so the form still opens with whatever was
    ''' filled before the failure.
    ''' </summary>
    Public Sub New(ByVal frmestimate As frmEstimate, ByVal UserProfile As UserProfile)
        Me.frmestimate = frmestimate
        Me.currentEstimate = frmestimate.MatchingEstimate
        Me.UserProfile = UserProfile
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Try

            wbview = MyWorkbookView1
            ' Background calculation and the view's context menu are switched off for this view.
            wbview.BackgroundCalculation = False
            wbview.ContextMenuStrip = Nothing
            wbview.BeginUpdate()
            wsheet1 = wbview.ActiveWorkbook.Worksheets(0)
            wsheet2 = wbview.ActiveWorkbook.Worksheets(1)
            wsheet1.WindowInfo.DisplayGridlines = False
            wsheet2.WindowInfo.DisplayGridlines = False
            wsheet1.WindowInfo.DisplayHeadings = False
            wsheet2.WindowInfo.DisplayHeadings = False
            wsheet1.WindowInfo.DisplayOutline = False
            ' Only the permissions sheet shows its outline. Summary rows sit above their detail
            ' rows, so a tab or sheet row heads the rows grouped under it.
            wsheet2.WindowInfo.DisplayOutline = True
            wsheet2.Outline.SummaryRow = SummaryRow.Above
            wbview.EndUpdate()

            ' A missing profile becomes an empty, non-admin profile built on the current estimate,
            ' so the load code below always has an object to read.
            If Me.UserProfile Is Nothing Then Me.UserProfile = New UserProfile("", currentEstimate, False, "")
            VarColsMinutes = currentEstimate.GetColumnDefinitionMap(Estimate.View.Minutes, False, "")
            ' Set before the first cell write, so the load writes do not trigger the RangeChanged
            ' logic. Finally clears it.
            busy = True
            Localize()

            Dim sh As IRange
            ' ShowArea is a named range on the general sheet, and its address becomes the first
            ' part of DisplayReference below.
            sh = wsheet1.Cells("ShowArea")
            ' The profile ID Admin selects the reduced overhead tree and hides the rows of the
            ' HideAdmin range. Any other ID, including an empty one, gets the full tree.
            If Me.UserProfile.ProfileID = "Admin" Then
                LoadAdminProfile()
                sh.Cells("HideAdmin").EntireRow.Hidden = True
            Else
                LoadNormalProfile()
            End If
            ' NTGroup is locked, so CellBeginEdit refuses typing there and starts Timer1, which
            ' opens the group picker instead.
            wsheet1.Cells("NTGroup").Locked = True
            ' Collapses the tree so that only the level-1 tab rows show at first.
            wsheet2.Outline.ShowLevels(1, 1)
            wbview.InitThumbnails(False, 3)

            ' The copy of the general sheet lands at index 2, and the permissions sheet is then
            ' copied after it to index 3. Both copies take the values, formats and locks exactly
            ' as loaded, which is what the restore and change checks rely on.
            wsheet1.CopyAfter(wsheet2)
            wsheet3 = wbview.ActiveWorkbook.Worksheets(2)
            wsheet3.Visible = SheetVisibility.Visible
            wsheet2.CopyAfter(wsheet3)
            wsheet4 = wbview.ActiveWorkbook.Worksheets(3)
            wsheet4.Visible = SheetVisibility.Visible
            ' Returns focus to the general sheet, scrolled to its top-left corner, with C3
            ' selected.
            wbview.Select()
            wsheet1.Select()
            wsheet1.WindowInfo.DisplayHeadings = False
            wsheet1.WindowInfo.ScrollRow = 0
            wsheet1.WindowInfo.ScrollColumn = 0

            wsheet1.Cells("C3").Select()
            ' Builds a two-part reference: the ShowArea range, then permission rows 0 to MaxRow
            ' over columns A to I, joined with the list separator. The view receives it as its
            ' DisplayReference.
            Dim RefA1 As String = sh.GetAddress(True, True, ReferenceStyle.A1, True, Nothing)
            sh = wsheet2.Cells(0, 0, MaxRow, 8)
            RefA1 &= QDAPI.Common.ListSeparator & sh.GetAddress(True, True, ReferenceStyle.A1, True, Nothing)
            wbview.DisplayReference = RefA1
        Catch ex As Exception
            ' A failure while loading is shown to the user, and construction continues into
            ' Finally.
            MdlCommonQDV.MyError(ex, True)
        Finally
            busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Locks one permission cell and greys it. Callers run it after FillRowFromProfile, so the
    ''' default empty value replaces the stored mark, while passing x fixes the mark on instead.
    ''' CellBeginEdit refuses locked cells, RangeChanged copies the snapshot back over them, and the
    ''' downward cascade skips them.
    ''' </summary>
    Private Sub DisableCell(ByVal row As Integer, ByVal col As Integer, Optional ByVal value As String = "")
        wsheet2.Cells(row, col).Value = value
        wsheet2.Cells(row, col).Locked = True
        wsheet2.Cells(row, col).Interior.Color = Colors.LightGray
    End Sub

    ''' <summary>
    ''' Writes the four marks of a stored profile into columns 4 to 7, using x for True and empty
    ''' for False. btnOK reads the same encoding back.
    ''' </summary>
    Private Sub FillRowFromProfile(ByVal row As Integer, ByVal Profile As UserProfile.Profile)
        wsheet2.Cells(row, 4).Value = If(Profile.Visible, "x", "")
        wsheet2.Cells(row, 5).Value = If(Profile.Editable, "x", "")
        wsheet2.Cells(row, 6).Value = If(Profile.Formatting, "x", "")
        wsheet2.Cells(row, 7).Value = If(Profile.RowHandling, "x", "")
    End Sub

    ''' <summary>
    ''' Fills the tab, sheet and key cells of one overhead row. The tab name gets three spaces of
    ''' indent on sheet rows and six on column rows, and the sheet name gets three spaces on column
    ''' rows. User sheets and CASHDATA sheets are keyed by sheet name with SheetID3 set to USER.
    ''' Other sheets are keyed by their IV2, IV4 and IV3 cells, in that order, as SheetID1 to
    ''' SheetID3. Only sheet rows, where ForColumn is False, are set bold.
    ''' </summary>
    Private Sub FillOverheadSheet(ByVal Row As Integer, ByVal sheet As IWorksheet, ByVal TabName As String, ByVal TabID As String, Optional ForColumn As Boolean = False)
        wsheet2.Cells(Row, 1).Value = If(ForColumn, "      ", "   ") & TabName
        wsheet2.Cells(Row, 12).Value = TabID
        wsheet2.Cells(Row, 2).Value = If(ForColumn, "   ", "") & sheet.Name
        If clOverhead.IsUserSheet(sheet) OrElse sheet.Cells("IV2").Text = "CASHDATA" Then
            wsheet2.Cells(Row, cols.SheetID1).Value = sheet.Name
            wsheet2.Cells(Row, cols.SheetID3).Value = "USER"
        Else
            wsheet2.Cells(Row, cols.SheetID1).Value = sheet.Cells("IV2").Text
            wsheet2.Cells(Row, cols.SheetID2).Value = sheet.Cells("IV4").Text
            wsheet2.Cells(Row, cols.SheetID3).Value = sheet.Cells("IV3").Text
        End If
        If Not ForColumn Then wsheet2.Cells(Row, 0).EntireRow.Font.Bold = True
    End Sub


    ''' <summary>
    ''' Adds a level-3 pseudo-column row under an overhead sheet row. The caption comes from the
    ''' resource named Profile_ plus the ID, so Rates looks up Profile_Rates, and the raw ID is used
    ''' when no such resource exists. The profile lookup uses the sheet keys that FillOverheadSheet
    ''' has just written, with the ID as ColumnID1 and empty second and third column keys.
    ''' </summary>
    Private Sub FillOverheadColumn(ByVal Row As Integer, ByVal sheet As IWorksheet, ByVal TabName As String, ByVal TabID As String, ByVal ColumnID As String)
        FillOverheadSheet(Row, sheet, TabName, TabID, True)
        Dim s As String = My.Resources.Resources.ResourceManager.GetString("Profile_" & ColumnID, Nothing)
        If s Is Nothing Then s = ColumnID
        wsheet2.Cells(Row, cols.Column).Value = s
        wsheet2.Cells(Row, cols.ColumnID1).Value = ColumnID
        wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
        Dim Profile As UserProfile.Profile = UserProfile.GetColumnProfile(TabID, wsheet2.Cells(Row, cols.SheetID1).Text, wsheet2.Cells(Row, cols.SheetID2).Text, wsheet2.Cells(Row, cols.SheetID3).Text, ColumnID, "", "")
        FillRowFromProfile(Row, Profile)
    End Sub

    ''' <summary>
    ''' Appends one level-3 row per positioned column of the given view, in PositionOfField order,
    ''' starting at Row. Row is ByRef so the caller continues one past the last row written. The
    ''' local map shadows the VarColsMinutes field, so the View argument decides which columns
    ''' appear. Definers with a position of 0 or less are left out, and two definers with the same
    ''' position would make SortedList.Add throw.
    ''' </summary>
    Private Sub LoadNomenclaturesProfile(ByVal View As Estimate.View, ByVal TabID As String, ByVal TabName As String, ByRef Row As Integer)
        Dim VarColsMinutes As Dictionary(Of String, ColumnDefiner) = currentEstimate.GetColumnDefinitionMap(View, False, "")
        Dim VarColsList As New SortedList(Of Integer, ColumnDefiner)
        For Each ColDef As ColumnDefiner In VarColsMinutes.Values
            If ColDef.PositionOfField > 0 Then VarColsList.Add(ColDef.PositionOfField, ColDef)
        Next
        For Each ColDef As ColumnDefiner In VarColsList.Values
            ' Left Minutes rows, with the view NonDisplayed, hang directly under the tab row and
            ' so get the three-space indent of a sheet row. The other views indent six spaces and
            ' put their tab caption in the sheet column.
            wsheet2.Cells(Row, 1).Value = If(View <> Estimate.View.NonDisplayed, "      ", "   ") & TabName
            Select Case View
                Case Estimate.View.RightPlannerMinutes
                    wsheet2.Cells(Row, 2).Value = "   " & frmestimate.TabRightPlannerMinutes.Text
                Case Estimate.View.LeftBoQMinutes
                    wsheet2.Cells(Row, 2).Value = "   " & frmestimate.TabLeftMinutes.Text
            End Select
            wsheet2.Cells(Row, 12).Value = TabID
            wsheet2.Cells(Row, 3).Value = ColDef.ShownName("")
            wsheet2.Cells(Row, 16).Value = ColDef.ColumnId
            wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
            ' Keys are read back from columns 16 to 18, the same cells btnOK uses as ColumnID1 to
            ' ColumnID3, so loading and saving address the same stored entry.
            Dim columnProfile As UserProfile.Profile = UserProfile.GetColumnProfile(TabID, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
            FillRowFromProfile(Row, columnProfile)

            ' RowHandling is never offered on these columns. Editable is locked for columns with
            ' AllowEntry 0, except DatabasePath and DatabaseSource.
            DisableCell(Row, 7)
            If ColDef.AllowEntry = 0 AndAlso ColDef.ColumnId <> "DatabasePath" AndAlso ColDef.ColumnId <> "DatabaseSource" Then DisableCell(Row, 5)
            Row += 1
        Next
    End Sub

    ''' <summary>
    ''' Fills both sheets for an ordinary profile. The general switches are filled by named cell,
    ''' and then one tree section is built per tab page of the estimate form, in tab order, skipping
    ''' pages tagged D and H. Each section opens with a level-1 tab row, followed by sheet rows at
    ''' level 2 and column rows at level 3 as the tab's tag decides. The method ends by setting
    ''' MaxRow.
    ''' </summary>
    Private Sub LoadNormalProfile()
        ' Each named cell holds one profile property, with booleans stored as x for True and empty
        ' for False. btnOK reads the same names back, except that the full name is read as
        ' Full_Name.
        wsheet1.Cells("Mnemonic").Value = UserProfile.ProfileID
        wsheet1.Cells("Full_name").Value = UserProfile.FullName
        wsheet1.Cells("Password").Value = UserProfile.Password
        wsheet1.Cells("NTGroup").Value = UserProfile.NTGroup
        wsheet1.Cells("Breakdown").Value = If(UserProfile.Breakdown, "x", "")
        wsheet1.Cells("Links").Value = If(UserProfile.Links, "x", "")
        wsheet1.Cells("Model").Value = If(UserProfile.Model, "x", "")
        wsheet1.Cells("Numbering").Value = If(UserProfile.Numbering, "x", "")
        wsheet1.Cells("Prefix").Value = If(UserProfile.Prefix, "x", "")
        wsheet1.Cells("Scenarios").Value = If(UserProfile.Scenarios, "x", "")
        wsheet1.Cells("Sharing").Value = If(UserProfile.Sharing, "x", "")
        wsheet1.Cells("TechDoc").Value = If(UserProfile.TechDoc, "x", "")
        wsheet1.Cells("TechDocEditing").Value = If(UserProfile.TechDocEditing, "x", "")
        wsheet1.Cells("Versions").Value = If(UserProfile.Versions, "x", "")
        wsheet1.Cells("GlobalVars").Value = If(UserProfile.GlobalVars, "x", "")
        wsheet1.Cells("ForcedSellingWBS").Value = If(UserProfile.ForcedSellingWBS, "x", "")
        wsheet1.Cells("ForcedSellingMinutes").Value = If(UserProfile.ForcedSellingMinutes, "x", "")
        wsheet1.Cells("Permissions").Value = If(UserProfile.Permissions, "x", "")
        wsheet1.Cells("SetAsOption").Value = If(UserProfile.SetAsOption, "x", "")
        wsheet1.Cells("SetByTotal").Value = If(UserProfile.SetByTotal, "x", "")
        wsheet1.Cells("ProjectData").Value = If(UserProfile.ProjectData, "x", "")
        wsheet1.Cells("TruePlanning").Value = If(UserProfile.TruePlanning, "x", "")
        wsheet1.Cells("RunMacros").Value = If(UserProfile.RunMacros, "x", "")
        wsheet1.Cells("EditMacros").Value = If(UserProfile.EditMacros, "x", "")
        wsheet1.Cells("RunRequests").Value = If(UserProfile.RunRequests, "x", "")
        wsheet1.Cells("EditRequests").Value = If(UserProfile.EditRequests, "x", "")
        wsheet1.Cells("EditEvents").Value = If(UserProfile.EditEvents, "x", "")
        wsheet1.Cells("ExcelMacros").Value = If(UserProfile.ExcelMacros, "x", "")
        wsheet1.Cells("BuiltInFunctions").Value = If(UserProfile.BuiltInFunctions, "x", "")
        wsheet1.Cells("CreateAndEditCashCurves").Value = If(UserProfile.CreateAndEditCashCurves, "x", "")
        wsheet1.Cells("ExportOverhead").Value = If(UserProfile.ExportOverhead, "x", "")
        wsheet1.Cells("Roundings").Value = If(UserProfile.Roundings, "x", "")
        wsheet1.Cells("DbaseSettings").Value = If(UserProfile.DbaseSettings, "x", "")
        wsheet1.Cells("DisplayOptions").Value = If(UserProfile.DisplayOptions, "x", "")
        wsheet1.Cells("EditingOptions").Value = If(UserProfile.EditingOptions, "x", "")
        wsheet1.Cells("VAT").Value = If(UserProfile.VAT, "x", "")
        wsheet1.Cells("Curves").Value = If(UserProfile.Curves, "x", "")
        wsheet1.Cells("PageSettings").Value = If(UserProfile.PageSettings, "x", "")
        wsheet1.Cells("StorePassword").Value = If(UserProfile.StorePassWord, "x", "")
        wsheet1.Cells("ImportOverheadSheets").Value = If(UserProfile.ImportOverheadSheets, "x", "")
        wsheet1.Cells("EditAnalyticalReportsAndDataSources").Value = If(UserProfile.EditAnalyticalReportsAndDataSources, "x", "")

        ' Model and Permissions are locked, greyed and hidden for ordinary profiles. Their values
        ' are still loaded here and written back in btnOK.
        wsheet1.Cells("Model").Locked = True
        wsheet1.Cells("Model").Interior.Color = Colors.LightGray
        wsheet1.Cells("Permissions").Locked = True
        wsheet1.Cells("Permissions").Interior.Color = Colors.LightGray


        wsheet1.Cells("Model").EntireRow.Hidden = True
        wsheet1.Cells("Permissions").EntireRow.Hidden = True

        Dim Row As Integer = StartRow
        ' Tab rows come from the estimate form's tab control, so its order and captions decide the
        ' tree's order. Each page's tag is stored in column 12 as the TabID.
        For Each tp As TabPage In frmestimate.TabControl1.TabPages
            If tp.Tag <> "D" AndAlso tp.Tag <> "H" Then
                Dim tabname = tp.Text
                wsheet2.Cells(Row, 1).Value = tabname
                wsheet2.Cells(Row, 12).Value = tp.Tag
                wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 1
                wsheet2.Cells(Row, 0).EntireRow.Font.Bold = True
                Dim tabprofile As UserProfile.Profile = UserProfile.GetTabProfile(tp.Tag, False)
                FillRowFromProfile(Row, tabprofile)

                ' Restricts the tab row itself according to the tag. WBS and Rights lose
                ' Formatting, Left BoQ, Left Minutes and Rights lose RowHandling, and the other
                ' listed tags keep all four marks.
                Select Case tp.Tag
                    Case "A" 'WBS
                        DisableCell(Row, 6)
                    Case "B" 'Documents Tree
                    Case "C" 'Left BoQ
                        DisableCell(Row, 7)
                    Case "M" 'Right Minutes
                    Case "N" 'Left Minutes
                        DisableCell(Row, 7)
                    Case "O" 'Overheads
                    Case "R" 'Rights
                        DisableCell(Row, 6)
                        DisableCell(Row, 7)
                    Case "P" 'Right Planner
                End Select
                Row = Row + 1

                ' A second pass over the tag adds the tab's child rows directly below the tab row,
                ' moving Row forward.
                Select Case tp.Tag
                    Case "A" 'WBS
                        ' Adds one row per non-hidden column of the first WBS worksheet, keyed by
                        ' the column index as text, such as 3. In Batch or Mission IDIQ mode only
                        ' columns 0 to 8 are scanned, otherwise columns 0 to 16.
                        Dim wbsws As IWorksheet = currentEstimate.GetWBSWorkbook.Worksheets(0)
                        Dim lastcol As Integer
                        Select Case currentEstimate.IdiqMode
                            Case Estimate.IdiqModeKind.Batch, Estimate.IdiqModeKind.Mission
                                lastcol = 8
                            Case Else
                                lastcol = 16
                        End Select
                        For col As Integer = 0 To lastcol
                            If Not wbsws.Cells(0, col).EntireColumn.Hidden Then
                                wsheet2.Cells(Row, 1).Value = "   " & tabname
                                wsheet2.Cells(Row, cols.TabID).Value = tp.Tag
                                wsheet2.Cells(Row, cols.ColumnID1).Value = col.ToString
                                ' The caption joins the text of the top-left cell of the merge
                                ' area that holds row 0 of this column, which is the group header,
                                ' with the column's own row-1 text.
                                wsheet2.Cells(Row, 3).Value = wbsws.Cells(0, col).MergeArea.Cells(0, 0).Text & " " & wbsws.Cells(1, col).Text
                                wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                                Dim columnProfile As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, col.ToString, "", "")
                                FillRowFromProfile(Row, columnProfile)
                                ' WBS columns offer only Visible and Editable, and Editable is
                                ' also locked on column indexes 4, 5 and 14 to 17.
                                DisableCell(Row, 6)
                                DisableCell(Row, 7)
                                If col = 4 OrElse col = 5 OrElse (col >= 14 AndAlso col <= 17) Then DisableCell(Row, 5)
                                Row = Row + 1
                            End If
                        Next
                    Case "B" 'Documents Tree

                        ' Keys already emitted, in the form mnemonic_alternate-kind, so a field
                        ' repeated under the same key is listed once. The key is recorded before
                        ' the multi-dimensional filter below, so a field skipped there still
                        ' counts as emitted.
                        Dim ListColIDsDone As New List(Of String)
                        ' Fields are taken in their on-screen column order.
                        For Each fld In currentEstimate.WbsFieldsRepository.GetAllFields().OrderBy(Function(wbsField) wbsField.Formatting.ColumnPosition)
                            If Not fld.Formatting.HiddenByAdmin Then
                                Dim id1 As String = fld.Mnemonic
                                Dim id2 As String = currentEstimate.WbsFieldsRepository.GetFieldAlternateKind(fld)
                                If Not ListColIDsDone.Contains(id1 & "_" & id2) Then
                                    ListColIDsDone.Add(id1 & "_" & id2)

                                    ' A multi-dimensional field is left out when it is the master
                                    ' field of a multicolumn breakdown. It is also left out when
                                    ' the main field of its master breakdown has no column in the
                                    ' Minutes map.
                                    If fld.Kind = WbsFieldKind.Muldim Then
                                        If fld.IsMulticolumnBreakdownMasterField Then Continue For
                                        Dim mainfield As String = fld.BreakdownInfo.GetMasterField.BreakdownInfo.MasterBreakdown.BreakdownMainField
                                        If Not VarColsMinutes.ContainsKey(mainfield) Then Continue For
                                    End If

                                    wsheet2.Cells(Row, 1).Value = "   " & tabname
                                    wsheet2.Cells(Row, cols.TabID).Value = tp.Tag
                                    wsheet2.Cells(Row, cols.ColumnID1).Value = id1
                                    wsheet2.Cells(Row, cols.ColumnID2).Value = id2
                                    ' ColumnID3 is written empty explicitly, so the lookup and the
                                    ' later save both read an empty third key.
                                    wsheet2.Cells(Row, cols.ColumnID3).Value = ""
                                    wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                                    Dim columnProfile As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
                                    FillRowFromProfile(Row, columnProfile)
                                    DisableCell(Row, 7)
                                    ' Captions come from evaluating the field's localized name and
                                    ' sub-header formulas.
                                    Dim MainName As String = currentEstimate.WbsFieldsRepository.EvaluateLocalizedFormula(fld.FieldName)
                                    Dim subtitle As String = currentEstimate.WbsFieldsRepository.EvaluateLocalizedFormula(fld.SubHeader)
                                    ' How Editable is handled depends on the field kind. Normal
                                    ' fields keep it open except for numeric IDs 4, 5 and 14 to
                                    ' 17. Quest and Bool fields keep it open only when the field
                                    ' allows editing, and Muldim and Box fields never keep it.
                                    ' Muldim and Box fields also show their mnemonic in brackets.
                                    Select Case fld.Kind
                                        Case WbsFieldKind.Normal
                                            wsheet2.Cells(Row, cols.Column).Value = MainName & " " & subtitle
                                            Select Case fld.NumericID
                                                Case 4, 5, 14, 15, 16, 17
                                                    DisableCell(Row, 5)
                                            End Select
                                        Case WbsFieldKind.Muldim
                                            wsheet2.Cells(Row, cols.Column).Value = $"{MainName} {subtitle} ({fld.Mnemonic})"
                                            DisableCell(Row, 5)
                                        Case WbsFieldKind.Quest, WbsFieldKind.Bool
                                            wsheet2.Cells(Row, cols.Column).Value = MainName & " " & subtitle
                                            If Not fld.EditAllowed Then
                                                DisableCell(Row, 5)
                                            End If
                                        Case WbsFieldKind.Box
                                            wsheet2.Cells(Row, cols.Column).Value = $"{MainName} {subtitle} ({fld.Mnemonic})"
                                            DisableCell(Row, 5)
                                    End Select
                                    Row = Row + 1
                                End If
                            End If
                        Next

                        ' The fixed Document and Workbook rows are added unless a field has
                        ' already produced the same key. For example, a field with mnemonic
                        ' _Document and alternate kind User gives the key _Document_User, which
                        ' suppresses the first row.
                        If Not ListColIDsDone.Contains("_Document_User") Then
                            wsheet2.Cells(Row, 1).Value = "   " & tabname
                            wsheet2.Cells(Row, cols.TabID).Value = tp.Tag
                            wsheet2.Cells(Row, cols.Column).Value = My.Resources.Resources.BoQXLS_Document
                            wsheet2.Cells(Row, cols.ColumnID1).Value = "_Document"
                            wsheet2.Cells(Row, cols.ColumnID2).Value = "User"
                            wsheet2.Cells(Row, cols.ColumnID3).Value = ""
                            wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                            Dim Profile As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
                            FillRowFromProfile(Row, Profile)
                            DisableCell(Row, 7)
                            Row = Row + 1
                        End If

                        If Not ListColIDsDone.Contains("_Workbook_User") Then
                            wsheet2.Cells(Row, 1).Value = "   " & tabname
                            wsheet2.Cells(Row, cols.TabID).Value = tp.Tag
                            wsheet2.Cells(Row, cols.Column).Value = My.Resources.Resources.BoQXLS_Workbook
                            wsheet2.Cells(Row, 16).Value = "_Workbook"
                            wsheet2.Cells(Row, 17).Value = "User"
                            wsheet2.Cells(Row, 18).Value = ""
                            wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                            Dim Profile As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
                            FillRowFromProfile(Row, Profile)
                            DisableCell(Row, 7)
                            Row = Row + 1
                        End If

                        ' An always-present row for the free bottom area, keyed F, F and F. Its
                        ' Visible mark is locked and blank, so only Editable, Formatting and
                        ' RowHandling can be set.
                        wsheet2.Cells(Row, 1).Value = "   " & tabname
                        wsheet2.Cells(Row, cols.TabID).Value = tp.Tag
                        wsheet2.Cells(Row, cols.Column).Value = My.Resources.Resources.Profile_FreeBottomArea
                        wsheet2.Cells(Row, cols.ColumnID1).Value = "F"
                        wsheet2.Cells(Row, cols.ColumnID2).Value = "F"
                        wsheet2.Cells(Row, cols.ColumnID3).Value = "F"
                        wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                        Dim Profile2 As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
                        FillRowFromProfile(Row, Profile2)
                        DisableCell(Row, 4)
                        Row = Row + 1
                    Case "M" 'Right Minutes
                        ' Columns are sorted by field position. EmbeddedExcel and EmbeddedWord
                        ' have no position and get keys 1000 and 1001, so they follow every column
                        ' positioned below 1000, with Excel before Word.
                        Dim VarColsList As New SortedList(Of Integer, ColumnDefiner)
                        For Each ColDef As ColumnDefiner In VarColsMinutes.Values
                            If ColDef.PositionOfField > 0 Then
                                VarColsList.Add(ColDef.PositionOfField, ColDef)
                            ElseIf ColDef.ColumnId = "EmbeddedExcel" Then
                                VarColsList.Add(1000, ColDef)
                            ElseIf ColDef.ColumnId = "EmbeddedWord" Then
                                VarColsList.Add(1001, ColDef)
                            End If
                        Next
                        For Each ColDef As ColumnDefiner In VarColsList.Values
                            wsheet2.Cells(Row, 1).Value = "   " & tabname
                            wsheet2.Cells(Row, 12).Value = tp.Tag
                            wsheet2.Cells(Row, 3).Value = ColDef.ShownName("")
                            wsheet2.Cells(Row, 16).Value = ColDef.ColumnId
                            wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                            Dim Profile As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
                            FillRowFromProfile(Row, Profile)
                            DisableCell(Row, 7)
                            ' Editable is locked for progress columns, meaning those with a
                            ' nonzero ProgressLevel or a ProgressField. It is also locked for
                            ' columns with AllowEntry 0, except embedded documents, DatabasePath,
                            ' DatabaseSource and columns from the Extensions table.
                            If ColDef.ProgressLevel <> 0 OrElse ColDef.ProgressField <> "" OrElse (ColDef.AllowEntry = 0 AndAlso ColDef.ColumnId <> "EmbeddedExcel" AndAlso ColDef.ColumnId <> "EmbeddedWord" AndAlso ColDef.ColumnId <> "DatabasePath" AndAlso ColDef.ColumnId <> "DatabaseSource" AndAlso ColDef.FromWhichTable <> FromWhichTableEnum.Extensions) Then DisableCell(Row, 5)
                            Row = Row + 1
                        Next
                    Case "P" 'Right Planner

                        ' Planner sheet row. SheetID1 in column 13 holds the tab tag, which
                        ' matches the GetSheetProfile lookup, so the save addresses the same
                        ' entry. Visible and Formatting are locked on this row.
                        wsheet2.Cells(Row, 1).Value = "   " & tabname
                        wsheet2.Cells(Row, 12).Value = tp.Tag
                        wsheet2.Cells(Row, 2).Value = frmestimate.TabRightPlanner.Text
                        wsheet2.Cells(Row, 13).Value = tp.Tag
                        wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 2
                        wsheet2.Cells(Row, 0).EntireRow.Font.Bold = True
                        Dim sheetProfile As UserProfile.Profile = UserProfile.GetSheetProfile(tp.Tag, tp.Tag, "", "", False)
                        FillRowFromProfile(Row, sheetProfile)
                        DisableCell(Row, 4)
                        DisableCell(Row, 6)
                        Row = Row + 1

                        ' Planner minutes sheet row. It leaves SheetID1 empty, so both the lookup
                        ' and the save use an empty sheet key, and only RowHandling is locked. Its
                        ' column rows follow through LoadNomenclaturesProfile.
                        wsheet2.Cells(Row, 1).Value = "   " & tabname
                        wsheet2.Cells(Row, 12).Value = tp.Tag
                        wsheet2.Cells(Row, 2).Value = frmestimate.TabRightPlannerMinutes.Text
                        wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 2
                        wsheet2.Cells(Row, 0).EntireRow.Font.Bold = True
                        sheetProfile = UserProfile.GetSheetProfile(tp.Tag, "", "", "", False)
                        FillRowFromProfile(Row, sheetProfile)
                        DisableCell(Row, 7)
                        Row = Row + 1

                        LoadNomenclaturesProfile(Estimate.View.RightPlannerMinutes, tp.Tag, tabname, Row)

                    Case "C" 'Left BoQ

                        ' Left BoQ sheet row, keyed by the tag like the planner row, with only
                        ' Editable left open. The minutes sheet row after it has an empty
                        ' SheetID1, and the nomenclature columns follow.
                        wsheet2.Cells(Row, 1).Value = "   " & tabname
                        wsheet2.Cells(Row, 12).Value = tp.Tag
                        wsheet2.Cells(Row, 2).Value = frmestimate.TabLeftBoQ.Text
                        wsheet2.Cells(Row, 13).Value = tp.Tag
                        wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 2
                        wsheet2.Cells(Row, 0).EntireRow.Font.Bold = True
                        Dim sheetProfile As UserProfile.Profile = UserProfile.GetSheetProfile(tp.Tag, tp.Tag, "", "", False)
                        FillRowFromProfile(Row, sheetProfile)
                        DisableCell(Row, 4)
                        DisableCell(Row, 6)
                        DisableCell(Row, 7)
                        Row = Row + 1

                        wsheet2.Cells(Row, 1).Value = "   " & tabname
                        wsheet2.Cells(Row, 12).Value = tp.Tag
                        wsheet2.Cells(Row, 2).Value = frmestimate.TabLeftMinutes.Text
                        wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 2
                        wsheet2.Cells(Row, 0).EntireRow.Font.Bold = True
                        sheetProfile = UserProfile.GetSheetProfile(tp.Tag, "", "", "", False)
                        FillRowFromProfile(Row, sheetProfile)
                        DisableCell(Row, 7)
                        Row = Row + 1

                        LoadNomenclaturesProfile(Estimate.View.LeftBoQMinutes, tp.Tag, tabname, Row)

                    Case "N" 'Left Minutes
                        ' Left Minutes has no sheet rows, so its columns hang directly under the
                        ' tab row.
                        LoadNomenclaturesProfile(Estimate.View.NonDisplayed, tp.Tag, tabname, Row)

                    Case "O" 'overheads
                        ' Lists overhead sheets that are not set Visible in the workbook, or that
                        ' carry {HIDESHEET} in A1 or A2. LIST BOX sheets with text in IV5 are
                        ' skipped.
                        Dim wbToView As IWorkbook = currentEstimate.GetOverheadWorkbook
                        For Each ws As IWorksheet In wbToView.Worksheets
                            If ws.Visible <> SheetVisibility.Visible OrElse ws.Cells("A1").Text = "{HIDESHEET}" OrElse ws.Cells("A2").Text = "{HIDESHEET}" Then
                                If ws.Cells("IV2").Text <> "LIST BOX" OrElse ws.Cells("IV5").Text = "" Then
                                    FillOverheadSheet(Row, ws, tabname, tp.Tag)
                                    ' The sheet profile is keyed by the three sheet IDs that
                                    ' FillOverheadSheet stored in columns 13 to 15.
                                    Dim sheetProfile As UserProfile.Profile = UserProfile.GetSheetProfile(tp.Tag, wsheet2.Cells(Row, cols.SheetID1).Text, wsheet2.Cells(Row, cols.SheetID2).Text, wsheet2.Cells(Row, cols.SheetID3).Text, False)
                                    FillRowFromProfile(Row, sheetProfile)

                                    ' RowHandling stays open only on CASHDATA sheets that are not
                                    ' user sheets. CUSTOM COLUMNS sheets also lose Editable.
                                    If clOverhead.IsUserSheet(ws) Then
                                        DisableCell(Row, 7)
                                    Else
                                        Select Case ws.Cells("IV2").Text
                                            Case "CASHDATA"
                                            Case Else
                                                DisableCell(Row, 7)
                                        End Select
                                    End If
                                    If ws.Cells("IV2").Text = "CUSTOM COLUMNS" Then DisableCell(Row, 5)
                                    wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 2
                                    Row = Row + 1

                                    ' User sheets get no column rows, and neither do CUSTOM
                                    ' COLUMNS, CASHDATA, SUMMARY or NAMES sheets.
                                    If Not clOverhead.IsUserSheet(ws) Then
                                        Dim tp1 As String = ws.Cells("IV2").Text
                                        Select Case tp1
                                            Case "CUSTOM COLUMNS", "CASHDATA", "SUMMARY", "NAMES"
                                            Case "WBS"
                                                ' For WBS sheets, adds one row per distinct column
                                                ' ID found in row index 7, from column 1 to the last
                                                ' column. A #FreeField# column adds its row-8 text
                                                ' as a second key, so two free fields with different
                                                ' row-8 texts give two rows, while two plain columns
                                                ' with the same ID give one.
                                                Dim numcols As Integer = Estimate.GetLastColumn(ws)
                                                Dim lastrow As Integer = Estimate.GetLastRow(ws)
                                                Dim ListColIDsDone As New List(Of String)
                                                For i As Integer = 1 To numcols
                                                    Dim id1 As String = ws.Cells(7, i).Text
                                                    Dim id2 As String = If(id1 = "#FreeField#", ws.Cells(8, i).Text, "")
                                                    If Not ListColIDsDone.Contains(id1 & "_" & id2) Then
                                                        ListColIDsDone.Add(id1 & "_" & id2)
                                                        FillOverheadSheet(Row, ws, tabname, tp.Tag, True)
                                                        ' The caption is the Minutes column name when the ID
                                                        ' is known there, otherwise the sheet's own row-5
                                                        ' text.
                                                        If VarColsMinutes.ContainsKey(id1) Then
                                                            wsheet2.Cells(Row, 3).Value = VarColsMinutes.Item(id1).ShownName("")
                                                        Else
                                                            wsheet2.Cells(Row, 3).Value = ws.Cells(5, i).Text
                                                        End If
                                                        wsheet2.Cells(Row, 16).Value = id1
                                                        wsheet2.Cells(Row, 17).Value = id2
                                                        wsheet2.Cells(Row, 18).Value = ""
                                                        wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                                                        ' Looked up by all six keys: the tab, SheetID1 to
                                                        ' SheetID3 in columns 13 to 15, and ColumnID1 to
                                                        ' ColumnID3 in columns 16 to 18.
                                                        Dim Profile As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, wsheet2.Cells(Row, 13).Text, wsheet2.Cells(Row, 14).Text, wsheet2.Cells(Row, 15).Text, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
                                                        FillRowFromProfile(Row, Profile)
                                                        DisableCell(Row, 7)
                                                        ' Editable stays open only where the cell two rows
                                                        ' below the sheet's last row reads CAN EDIT.
                                                        If ws.Cells(lastrow + 2, i).Text <> "CAN EDIT" Then DisableCell(Row, 5)
                                                        Row = Row + 1

                                                    End If
                                                Next
                                            Case Else
                                                ' Other overhead types are handled here. Columns
                                                ' after the last non-removable column are classified
                                                ' by their tag, which sits nine rows below the last
                                                ' row. Known tags set flags for the fixed
                                                ' pseudo-column rows, empty tags are ignored, and
                                                ' every other tag is collected once, in first-seen
                                                ' order, to get its own row after the fixed ones.
                                                Dim title As String = ws.Cells("IV2").Text
                                                Dim numcols As Integer = Estimate.GetLastNonRemovableColumn(ws)
                                                Dim lastcol As Integer = Estimate.GetLastColumn(ws)
                                                Dim lastrow As Integer = Estimate.GetLastRow(ws)
                                                Dim CostsDone As Boolean = False
                                                Dim SellingDone As Boolean = False
                                                Dim CostFactorDone As Boolean = False
                                                Dim SellingFactorDone As Boolean = False
                                                Dim NegotiationDone As Boolean = False
                                                Dim EfficiencyDone As Boolean = False
                                                Dim SlaveListDone As Boolean = False
                                                Dim ListColIDsDone As New List(Of String)
                                                For col As Integer = numcols + 1 To lastcol
                                                    Dim id As String = ws.Cells(lastrow + 9, col).Text
                                                    Select Case id
                                                        Case "Costs"
                                                            CostsDone = True
                                                        Case "Selling"
                                                            SellingDone = True
                                                        Case "CostFactor"
                                                            CostFactorDone = True
                                                        ' A SellingFactor column whose row-7 ID is one of
                                                        ' the estimate's cost fields counts as a cost factor
                                                        ' instead.
                                                        Case "SellingFactor"
                                                            Dim id1 As String = ws.Cells(7, col).Text
                                                            If currentEstimate.CostFields.Contains(id1) Then
                                                                CostFactorDone = True
                                                            Else
                                                                SellingFactorDone = True
                                                            End If
                                                        Case "Negotiation"
                                                            NegotiationDone = True
                                                        Case "Efficiency"
                                                            EfficiencyDone = True
                                                        Case "SlaveList"
                                                            SlaveListDone = True
                                                        Case ""
                                                        Case Else
                                                            If Not ListColIDsDone.Contains(ws.Cells(lastrow + 9, col).Text) Then
                                                                ListColIDsDone.Add(ws.Cells(lastrow + 9, col).Text)
                                                            End If
                                                    End Select
                                                Next
                                                ' Fixed rows follow in this order, each added when
                                                ' the sheet type is in the matching array or the
                                                ' scan set its flag. A WORKFORCE sheet with no
                                                ' tagged columns gets nine rows: Mnemonics,
                                                ' Definition, Rates, Costs, Selling, Efficiency,
                                                ' SellingFactor, Defaults and UnitOfTheList.
                                                If Mnemonics.Contains(title) Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "Mnemonics")
                                                    ' The Mnemonics row has Visible fixed to x and
                                                    ' locked, and only Editable and Formatting are open.
                                                    DisableCell(Row, 4, "x")
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If
                                                ' The Definition row also fixes Visible to x.
                                                ' Editable is locked in addition for DefinitionFixed
                                                ' types.
                                                If DefinitionFixed.Contains(title) Or DefinitionEditable.Contains(title) Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "Definition")
                                                    DisableCell(Row, 4, "x")
                                                    If DefinitionFixed.Contains(title) Then DisableCell(Row, 5)
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If
                                                If Rates.Contains(title) Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "Rates")
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If
                                                ' Costs and Selling rows lock Editable and
                                                ' RowHandling, leaving Visible and Formatting.
                                                If Costs.Contains(title) Or CostsDone Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "Costs")
                                                    DisableCell(Row, 5)
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If
                                                If Selling.Contains(title) Or SellingDone Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "Selling")
                                                    DisableCell(Row, 5)
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If

                                                If Negotiation.Contains(title) Or NegotiationDone Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "Negotiation")
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If
                                                If Efficiency.Contains(title) Or EfficiencyDone Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "Efficiency")
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If
                                                ' CostFactor has no type list. It appears only when
                                                ' a column was tagged CostFactor, or when a
                                                ' SellingFactor column was tied to a cost field.
                                                If CostFactorDone Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "CostFactor")
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If

                                                If SellingFactor.Contains(title) Or SellingFactorDone Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "SellingFactor")
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If
                                                ' SlaveList likewise appears only from a tagged
                                                ' column.
                                                If SlaveListDone Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "SlaveList")
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                End If
                                                If Defaults.Contains(title) Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "Defaults")
                                                    DisableCell(Row, 7)
                                                    DisableCell(Row, 4, "x")
                                                    DisableCell(Row, 6)
                                                    Row += 1
                                                End If
                                                If UnitOfTheLists.Contains(title) Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "UnitOfTheList")
                                                    DisableCell(Row, 7)
                                                    DisableCell(Row, 4, "x")
                                                    DisableCell(Row, 6)
                                                    Row += 1
                                                End If
                                                ' Time frame sheets get two rows, StartDate and
                                                ' NrOfPeriods.
                                                If TimeFrames.Contains(title) Then
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "StartDate")
                                                    DisableCell(Row, 7)
                                                    DisableCell(Row, 4, "x")
                                                    DisableCell(Row, 6)
                                                    Row += 1

                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, "NrOfPeriods")
                                                    DisableCell(Row, 7)
                                                    DisableCell(Row, 4, "x")
                                                    DisableCell(Row, 6)
                                                    Row += 1
                                                End If

                                                ' The remaining tags from the scan each get their
                                                ' own row, with only RowHandling locked.
                                                For Each id As String In ListColIDsDone
                                                    FillOverheadColumn(Row, ws, tabname, tp.Tag, id)
                                                    DisableCell(Row, 7)
                                                    Row += 1
                                                Next
                                        End Select
                                    End If
                                End If
                            End If
                        Next

                    Case "R" 'Rights
                        ' Rights rows come from Minutes columns with AllowedDef 4, sorted and made
                        ' unique by shown name, so two definers with the same caption give one
                        ' row, the first one met. Only Visible can be changed on these rows.
                        Dim VarColsList As New SortedList(Of String, ColumnDefiner)
                        For Each ColDef As ColumnDefiner In VarColsMinutes.Values
                            If ColDef.AllowedDef = 4 AndAlso Not VarColsList.ContainsKey(ColDef.ShownName("")) Then VarColsList.Add(ColDef.ShownName(""), ColDef)
                        Next
                        For Each ColDef As ColumnDefiner In VarColsList.Values
                            wsheet2.Cells(Row, 1).Value = "   " & tabname
                            wsheet2.Cells(Row, 12).Value = tp.Tag
                            wsheet2.Cells(Row, 3).Value = ColDef.ShownName("")
                            wsheet2.Cells(Row, 16).Value = ColDef.ColumnId
                            wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                            Dim Profile As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
                            FillRowFromProfile(Row, Profile)
                            DisableCell(Row, 7)
                            DisableCell(Row, 5)
                            DisableCell(Row, 6)
                            Row = Row + 1
                        Next

                End Select
            End If
        Next
        ' Index of the last row written. It is StartRow - 1 when nothing was added.
        MaxRow = Row - 1
    End Sub

    ''' <summary>
    ''' Admin variant. The general switches are the same, but the tree covers only the overheads
    ''' tab, with the differences noted below. The locking at the end leaves C4:C5 and C9 as the
    ''' only open cells on the general sheet, and Editable as the only permission column left
    ''' visible.
    ''' </summary>
    Private Sub LoadAdminProfile()
        wsheet1.Cells("Mnemonic").Value = UserProfile.ProfileID
        wsheet1.Cells("Full_name").Value = UserProfile.FullName
        wsheet1.Cells("Password").Value = UserProfile.Password
        wsheet1.Cells("NTGroup").Value = UserProfile.NTGroup
        wsheet1.Cells("Breakdown").Value = If(UserProfile.Breakdown, "x", "")
        wsheet1.Cells("Links").Value = If(UserProfile.Links, "x", "")
        wsheet1.Cells("Model").Value = If(UserProfile.Model, "x", "")
        wsheet1.Cells("Numbering").Value = If(UserProfile.Numbering, "x", "")
        wsheet1.Cells("Prefix").Value = If(UserProfile.Prefix, "x", "")
        wsheet1.Cells("Scenarios").Value = If(UserProfile.Scenarios, "x", "")
        wsheet1.Cells("Sharing").Value = If(UserProfile.Sharing, "x", "")
        wsheet1.Cells("TechDoc").Value = If(UserProfile.TechDoc, "x", "")
        wsheet1.Cells("TechDocEditing").Value = If(UserProfile.TechDocEditing, "x", "")
        wsheet1.Cells("Versions").Value = If(UserProfile.Versions, "x", "")
        wsheet1.Cells("GlobalVars").Value = If(UserProfile.GlobalVars, "x", "")
        wsheet1.Cells("ForcedSellingWBS").Value = If(UserProfile.ForcedSellingWBS, "x", "")
        wsheet1.Cells("ForcedSellingMinutes").Value = If(UserProfile.ForcedSellingMinutes, "x", "")
        wsheet1.Cells("Permissions").Value = If(UserProfile.Permissions, "x", "")
        wsheet1.Cells("SetAsOption").Value = If(UserProfile.SetAsOption, "x", "")
        wsheet1.Cells("SetByTotal").Value = If(UserProfile.SetByTotal, "x", "")
        wsheet1.Cells("ProjectData").Value = If(UserProfile.ProjectData, "x", "")
        wsheet1.Cells("TruePlanning").Value = If(UserProfile.TruePlanning, "x", "")
        wsheet1.Cells("RunMacros").Value = If(UserProfile.RunMacros, "x", "")
        wsheet1.Cells("EditMacros").Value = If(UserProfile.EditMacros, "x", "")
        wsheet1.Cells("RunRequests").Value = If(UserProfile.RunRequests, "x", "")
        wsheet1.Cells("EditRequests").Value = If(UserProfile.EditRequests, "x", "")
        wsheet1.Cells("EditEvents").Value = If(UserProfile.EditEvents, "x", "")
        wsheet1.Cells("ExcelMacros").Value = If(UserProfile.ExcelMacros, "x", "")
        wsheet1.Cells("BuiltInFunctions").Value = If(UserProfile.BuiltInFunctions, "x", "")
        wsheet1.Cells("CreateAndEditCashCurves").Value = If(UserProfile.CreateAndEditCashCurves, "x", "")
        wsheet1.Cells("ExportOverhead").Value = If(UserProfile.ExportOverhead, "x", "")
        wsheet1.Cells("Roundings").Value = If(UserProfile.Roundings, "x", "")
        wsheet1.Cells("DbaseSettings").Value = If(UserProfile.DbaseSettings, "x", "")
        wsheet1.Cells("DisplayOptions").Value = If(UserProfile.DisplayOptions, "x", "")
        wsheet1.Cells("EditingOptions").Value = If(UserProfile.EditingOptions, "x", "")
        wsheet1.Cells("VAT").Value = If(UserProfile.VAT, "x", "")
        wsheet1.Cells("Curves").Value = If(UserProfile.Curves, "x", "")
        wsheet1.Cells("PageSettings").Value = If(UserProfile.PageSettings, "x", "")
        wsheet1.Cells("StorePassword").Value = If(UserProfile.StorePassWord, "x", "")
        wsheet1.Cells("ImportOverheadSheets").Value = If(UserProfile.ImportOverheadSheets, "x", "")
        wsheet1.Cells("EditAnalyticalReportsAndDataSources").Value = If(UserProfile.EditAnalyticalReportsAndDataSources, "x", "")

        Dim Row As Integer = StartRow
        For Each tp As TabPage In frmestimate.TabControl1.TabPages
            ' Taken together, the conditions only admit the tab tagged O.
            If tp.Tag <> "D" AndAlso tp.Tag <> "H" AndAlso tp.Tag = "O" Then
                Dim tabname = tp.Text
                wsheet2.Cells(Row, 1).Value = tabname
                wsheet2.Cells(Row, 12).Value = tp.Tag
                wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 1
                wsheet2.Cells(Row, 0).EntireRow.Font.Bold = True
                Dim tabprofile As UserProfile.Profile = UserProfile.GetTabProfile(tp.Tag, False)
                FillRowFromProfile(Row, tabprofile)
                Row = Row + 1

                For Each ws As IWorksheet In currentEstimate.GetOverheadWorkbook.Worksheets
                    ' Unlike the ordinary tree, only the workbook visibility decides here, and the
                    ' {HIDESHEET} marker is not checked.
                    If ws.Visible <> SheetVisibility.Visible Then
                        If ws.Cells("IV2").Text <> "LIST BOX" OrElse ws.Cells("IV5").Text = "" Then
                            FillOverheadSheet(Row, ws, tabname, tp.Tag)
                            Dim sheetProfile As UserProfile.Profile = UserProfile.GetSheetProfile(tp.Tag, wsheet2.Cells(Row, cols.SheetID1).Text, wsheet2.Cells(Row, cols.SheetID2).Text, wsheet2.Cells(Row, cols.SheetID3).Text, False)
                            FillRowFromProfile(Row, sheetProfile)
                            If clOverhead.IsUserSheet(ws) Then
                                DisableCell(Row, 7)
                            Else
                                Select Case ws.Cells("IV2").Text
                                    Case "CASHDATA"
                                    Case Else
                                        DisableCell(Row, 7)
                                End Select
                            End If
                            If ws.Cells("IV2").Text = "CUSTOM COLUMNS" Then DisableCell(Row, 5)
                            wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 2
                            Row = Row + 1

                            If Not clOverhead.IsUserSheet(ws) Then
                                Dim tp1 As String = ws.Cells("IV2").Text
                                Select Case tp1
                                    Case "CUSTOM COLUMNS", "CASHDATA", "SUMMARY", "NAMES"
                                    Case "WBS"
                                        Dim numcols As Integer = Estimate.GetLastColumn(ws)
                                        Dim lastrow As Integer = Estimate.GetLastRow(ws)
                                        Dim ListColIDsDone As New List(Of String)
                                        For col As Integer = 1 To numcols
                                            Dim id1 As String = ws.Cells(7, col).Text
                                            Dim id2 As String = If(id1 = "#FreeField#", ws.Cells(8, col).Text, "")
                                            If Not ListColIDsDone.Contains(id1 & "_" & id2) Then
                                                ListColIDsDone.Add(id1 & "_" & id2)
                                                FillOverheadSheet(Row, ws, tabname, tp.Tag, True)
                                                If VarColsMinutes.ContainsKey(id1) Then
                                                    wsheet2.Cells(Row, 3).Value = VarColsMinutes.Item(id1).ShownName("")
                                                Else
                                                    wsheet2.Cells(Row, 3).Value = ws.Cells(5, col).Text
                                                End If
                                                wsheet2.Cells(Row, 16).Value = id1
                                                wsheet2.Cells(Row, 17).Value = id2
                                                wsheet2.Cells(Row, 18).Value = ""
                                                wsheet2.Cells(Row, 0).EntireRow.OutlineLevel = 3
                                                Dim Profile As UserProfile.Profile = UserProfile.GetColumnProfile(tp.Tag, wsheet2.Cells(Row, 13).Text, wsheet2.Cells(Row, 14).Text, wsheet2.Cells(Row, 15).Text, wsheet2.Cells(Row, 16).Text, wsheet2.Cells(Row, 17).Text, wsheet2.Cells(Row, 18).Text)
                                                FillRowFromProfile(Row, Profile)
                                                DisableCell(Row, 7)
                                                If ws.Cells(lastrow + 2, col).Text <> "CAN EDIT" Then DisableCell(Row, 5)
                                                Row = Row + 1

                                            End If
                                        Next
                                    Case Else
                                        Dim title As String = ws.Cells("IV2").Text
                                        Dim numcols As Integer = Estimate.GetLastNonRemovableColumn(ws)
                                        Dim lastcol As Integer = Estimate.GetLastColumn(ws)
                                        Dim lastrow As Integer = Estimate.GetLastRow(ws)
                                        ' There are no Costs or Selling flags here. Those tags are
                                        ' matched but produce no row, and the Definition row is
                                        ' offered only for DefinitionEditable types.
                                        Dim CostFactorDone As Boolean = False
                                        Dim SellingFactorDone As Boolean = False
                                        Dim NegotiationDone As Boolean = False
                                        Dim EfficiencyDone As Boolean = False
                                        Dim SlaveListDone As Boolean = False
                                        Dim ListColIDsDone As New List(Of String)
                                        For col As Integer = numcols + 1 To lastcol
                                            Dim id As String = ws.Cells(lastrow + 9, col).Text
                                            Select Case id
                                                Case "Costs"
                                                Case "Selling"
                                                Case "CostFactor"
                                                    CostFactorDone = True
                                                Case "SellingFactor"
                                                    Dim id1 As String = ws.Cells(7, col).Text
                                                    If currentEstimate.CostFields.Contains(id1) Then
                                                        CostFactorDone = True
                                                    Else
                                                        SellingFactorDone = True
                                                    End If
                                                Case "Negotiation"
                                                    NegotiationDone = True
                                                Case "Efficiency"
                                                    EfficiencyDone = True
                                                Case "SlaveList"
                                                    SlaveListDone = True
                                                Case ""
                                                Case Else
                                                    If Not ListColIDsDone.Contains(ws.Cells(lastrow + 9, col).Text) Then
                                                        ListColIDsDone.Add(ws.Cells(lastrow + 9, col).Text)
                                                    End If
                                            End Select
                                        Next
                                        If Mnemonics.Contains(title) Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "Mnemonics")
                                            DisableCell(Row, 4, "x")
                                            DisableCell(Row, 7)
                                            Row += 1
                                        End If
                                        If DefinitionEditable.Contains(title) Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "Definition")
                                            DisableCell(Row, 4, "x")
                                            DisableCell(Row, 7)
                                            Row += 1
                                        End If
                                        If Rates.Contains(title) Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "Rates")
                                            DisableCell(Row, 7)
                                            Row += 1
                                        End If
                                        If Negotiation.Contains(title) Or NegotiationDone Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "Negotiation")
                                            DisableCell(Row, 7)
                                            Row += 1
                                        End If
                                        If Efficiency.Contains(title) Or EfficiencyDone Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "Efficiency")
                                            DisableCell(Row, 7)
                                            Row += 1
                                        End If
                                        If CostFactorDone Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "CostFactor")
                                            DisableCell(Row, 7)
                                            Row += 1
                                        End If
                                        If SellingFactor.Contains(title) Or SellingFactorDone Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "SellingFactor")
                                            DisableCell(Row, 7)
                                            Row += 1
                                        End If
                                        If SlaveListDone Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "SlaveList")
                                            DisableCell(Row, 7)
                                            Row += 1
                                        End If
                                        If Defaults.Contains(title) Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "Defaults")
                                            DisableCell(Row, 7)
                                            DisableCell(Row, 4, "x")
                                            DisableCell(Row, 6)
                                            Row += 1
                                        End If
                                        If UnitOfTheLists.Contains(title) Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "UnitOfTheList")
                                            DisableCell(Row, 7)
                                            DisableCell(Row, 4, "x")
                                            DisableCell(Row, 6)
                                            Row += 1
                                        End If
                                        If TimeFrames.Contains(title) Then
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "StartDate")
                                            DisableCell(Row, 7)
                                            DisableCell(Row, 4, "x")
                                            DisableCell(Row, 6)
                                            Row += 1

                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, "NrOfPeriods")
                                            DisableCell(Row, 7)
                                            DisableCell(Row, 4, "x")
                                            DisableCell(Row, 6)
                                            Row += 1
                                        End If

                                        For Each id As String In ListColIDsDone
                                            FillOverheadColumn(Row, ws, tabname, tp.Tag, id)
                                            DisableCell(Row, 7)
                                            Row += 1
                                        Next
                                End Select
                            End If
                        End If
                    End If
                Next


            End If
        Next
        ' Set here, before the locking below, so that MaxRow bounds the same rows as in the
        ' ordinary tree.
        MaxRow = Row - 1

        ' Locks everything on the general sheet, then reopens C4:C5 and C9, the cells beside the
        ' labels that Localize writes in B4, B5 and B9.
        wsheet1.Cells.Locked = True
        wsheet1.Cells("C4:C5").Locked = False
        wsheet1.Cells("C9").Locked = False

        ' Columns E, G and H hold Visible, Formatting and RowHandling. Hiding and locking them
        ' leaves only Editable, in column F, to change.
        wsheet2.Cells("E:E").EntireColumn.Hidden = True
        wsheet2.Cells("G:H").EntireColumn.Hidden = True
        wsheet2.Cells("E:E").EntireColumn.Locked = True
        wsheet2.Cells("G:H").EntireColumn.Locked = True

    End Sub

    ''' <summary>
    ''' Sets the form, button, sheet and label captions from resources. The constructor calls it
    ''' before the snapshot copies are made, so the copies carry these labels too.
    ''' </summary>
    Private Sub Localize()
        Me.Text = My.Resources.Resources.Profile_EditUserProfile
        btnCancel.Text = My.Resources.Resources.General_Cancel
        btnOK.Text = My.Resources.Resources.General_OK

        wsheet1.Name = My.Resources.Resources.Profile_General
        wsheet2.Name = My.Resources.Resources.Profile_TabsSheetsColumns

        wsheet1.Cells("B2").Value = My.Resources.Resources.Profile_ProfileInfo
        wsheet1.Cells("B3").Value = My.Resources.Resources.Profile_ProfileID
        wsheet1.Cells("B4").Value = My.Resources.Resources.Profile_FullName
        wsheet1.Cells("B5").Value = My.Resources.Resources.General_Password
        wsheet1.Cells("B6").Value = My.Resources.Resources.Profile_NTGroup

        wsheet1.Cells("B8").Value = My.Resources.Resources.Profile_GeneralSettings
        wsheet1.Cells("B9").Value = My.Resources.Resources.Profile_StorePassword
        wsheet1.Cells("B10").Value = My.Resources.Resources.Profile_Breakdown
        wsheet1.Cells("B11").Value = My.Resources.Resources.Profile_Links
        wsheet1.Cells("B12").Value = My.Resources.Resources.Profile_model
        wsheet1.Cells("B13").Value = My.Resources.Resources.Profile_Numbering
        wsheet1.Cells("B14").Value = My.Resources.Resources.Profile_Prefix
        wsheet1.Cells("B15").Value = My.Resources.Resources.Profile_Scenarios
        wsheet1.Cells("B16").Value = My.Resources.Resources.Profile_Sharing
        wsheet1.Cells("B17").Value = My.Resources.Resources.Profile_TechDoc
        wsheet1.Cells("B18").Value = My.Resources.Resources.Profile_TechDocEditing
        wsheet1.Cells("B19").Value = My.Resources.Resources.Profile_Versions
        wsheet1.Cells("B20").Value = My.Resources.Resources.Profile_ForcedSellingWBS
        wsheet1.Cells("B21").Value = My.Resources.Resources.Profile_ForcedSellingMinutes
        wsheet1.Cells("B22").Value = My.Resources.Resources.Profile_SetAsOption
        wsheet1.Cells("B23").Value = My.Resources.Resources.Profile_SetByTotal
        wsheet1.Cells("B24").Value = My.Resources.Resources.Profile_GlobalVariables
        wsheet1.Cells("B25").Value = My.Resources.Resources.Profile_ProjectData
        wsheet1.Cells("B26").Value = My.Resources.Resources.Profile_Permissions

        wsheet1.Cells("B27").Value = My.Resources.Resources.Profile_RunMacros
        wsheet1.Cells("B28").Value = My.Resources.Resources.Profile_EditMacros
        wsheet1.Cells("B29").Value = My.Resources.Resources.Profile_RunRequests
        wsheet1.Cells("B30").Value = My.Resources.Resources.Profile_EditRequests
        wsheet1.Cells("B31").Value = My.Resources.Resources.Profile_EditEvents
        wsheet1.Cells("B32").Value = My.Resources.Resources.Profile_ExcelMacros
        wsheet1.Cells("B33").Value = My.Resources.Resources.Profile_BuiltInFunctions
        wsheet1.Cells("B34").Value = My.Resources.Resources.Profile_CreateAndEditCashCurves
        wsheet1.Cells("B35").Value = My.Resources.Resources.Profile_PartnerApplications
        wsheet1.Cells("B36").Value = My.Resources.Resources.Profile_ExportOverheadWithFormulas
        wsheet1.Cells("B37").Value = My.Resources.Resources.Profile_Roundings
        wsheet1.Cells("B38").Value = My.Resources.Resources.Profile_DbaseSettings
        wsheet1.Cells("B39").Value = My.Resources.Resources.Profile_DisplayOptions
        wsheet1.Cells("B40").Value = My.Resources.Resources.Profile_EditingOptions
        ' The VAT label is formatted with the estimate form's short tax label.
        wsheet1.Cells("B41").Value = String.Format(My.Resources.Resources.Profile_VAT, frmestimate.TaxLabelSmall)
        wsheet1.Cells("B42").Value = My.Resources.Resources.Profile_CreateCurves
        wsheet1.Cells("B43").Value = My.Resources.Resources.Profile_PageSettings
        wsheet1.Cells("B44").Value = My.Resources.Resources.Profile_ImportOverheadSheets
        wsheet1.Cells("B45").Value = My.Resources.Resources.Profile_EditAnalyticalReportsAndDataSources

        wsheet1.Cells("B47").Value = My.Resources.Resources.Profile_ReportingSettings
        wsheet1.Cells("B48").Value = My.Resources.Resources.Profile_EditReports

        wsheet1.Cells("B49").Value = My.Resources.Resources.Profile_Languages
        wsheet1.Cells("B50").Value = My.Resources.Resources.Profile_ShowHide


        ' Headers go in row 3, index 2, and columns B to H match indexes 1 to 7 of the cols enum.
        wsheet2.Cells("B2").Value = My.Resources.Resources.Profile_PermissionsPerTab
        wsheet2.Cells("B3").Value = My.Resources.Resources.Profile_Tab
        wsheet2.Cells("C3").Value = My.Resources.Resources.Profile_Sheet
        wsheet2.Cells("D3").Value = My.Resources.Resources.Profile_Column
        wsheet2.Cells("E3").Value = My.Resources.Resources.Profile_Visible
        wsheet2.Cells("F3").Value = My.Resources.Resources.Profile_Editable
        wsheet2.Cells("G3").Value = My.Resources.Resources.Profile_Formatting
        wsheet2.Cells("H3").Value = My.Resources.Resources.Profile_RowHandling
    End Sub

    Private Sub frmEditProfile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If UserProfile.ProfileID <> "" AndAlso UserProfile.ProfileID <> "Admin" AndAlso frmestimate.clUserProfile.Model Then
        End If
    End Sub
    ''' <summary>
    ''' Turns a cell edit into a toggle rather than in-cell editing. Locked cells refuse editing,
    ''' and on the NTGroup cell Timer1 is also started, so the group picker opens after this handler
    ''' has returned and the edit is cancelled.
    ''' </summary>
    Private Sub MyWorkbookView1_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles MyWorkbookView1.CellBeginEdit
        If wbview.ActiveCell.Locked Then
            If wbview.ActiveWorksheet Is wsheet1 AndAlso wbview.ActiveCell.Address = wsheet1.Cells("NTGroup").Address Then
                Timer1.Enabled = True
            End If
            e.Cancel = True
            Exit Sub
        End If
        ' On the general sheet, rows 0 to 5 keep normal text editing. These are the rows of the
        ' profile ID, full name, password and NT group.
        If wbview.ActiveCell.Worksheet.Index = 0 AndAlso wbview.ActiveCell.Row < 6 Then Exit Sub
        ' Every other unlocked cell flips between x and empty, and the in-cell editor is
        ' cancelled, so a click acts as a checkbox.
        If wbview.ActiveCell.Text = "x" Then
            wbview.ActiveCell.Value = ""
        Else
            wbview.ActiveCell.Value = "x"
        End If
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Keeps the two working sheets consistent with their snapshots, and returns at once while busy
    ''' is set. On the general sheet, locked cells take back their snapshot content, except that
    ''' clearing the NT group is kept, and other text below row 6 becomes x. On the permissions
    ''' sheet, locked cells are restored, other text becomes x, and the mark of the last changed row
    ''' is pushed down to its child rows.
    ''' </summary>
    Private Sub MyWorkbookView1_RangeChanged(ByVal sender As System.Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles MyWorkbookView1.RangeChanged
        If busy Then Exit Sub
        busy = True
        If e.Range IsNot Nothing Then
            If e.Range.Worksheet.Index = 0 Then
                For Each cell As IRange In e.Range
                    ' Only single cells are handled, and merged cells are left as they are.
                    If cell.MergeArea.CellCount = 1 Then
                        ' The lock state comes from the snapshot, that is, as it was at load time.
                        If wsheet3.Cells(cell.Row, cell.Column).Locked Then
                            ' Clearing the NT group is allowed. The snapshot is cleared too, so
                            ' later restores keep the cell empty.
                            If cell.Address = wsheet1.Cells("NTGroup").Address And cell.Text = "" Then
                                wsheet3.Cells(cell.Row, cell.Column).Value = ""
                            Else
                                wsheet3.Cells(cell.Row, cell.Column).Copy(cell)
                            End If
                        Else
                            ' Rows after index 6 hold the switches, and any typed or pasted text
                            ' there becomes x.
                            If cell.Text <> "" And cell.Row > 6 Then cell.Value = "x"
                        End If
                        wsheet3.Cells(cell.Row, cell.Column).Copy(cell, CType(4, PasteType), PasteOperation.None, False, False)
                    End If
                Next
            End If
            If e.Range.Worksheet.Index = 1 Then
                For Each cell As IRange In e.Range
                    With wsheet4
                        Dim col As Integer = cell.Column
                        ' The permissions snapshot decides which cells count as locked.
                        If wsheet4.Cells(cell.Row, col).Locked Then
                            wsheet4.Cells(cell.Row, col).Copy(cell)
                        Else
                            If cell.Text <> "" Then cell.Value = "x"
                            wsheet4.Cells(cell.Row, col).Copy(cell, CType(4, PasteType), PasteOperation.None, False, False)
                            ' The cascade runs only for the bottom row of the changed range. Its
                            ' value is copied to the following rows until a row at the same or a
                            ' higher outline level, or MaxRow, is reached. Setting Visible on a
                            ' level-1 tab row marks every sheet and column row of that tab, a
                            ' level-2 sheet row reaches only its column rows, and a level-3 row
                            ' stops at once. Locked child cells keep their values.
                            If cell.Row = e.Range.Row + e.Range.RowCount - 1 Then
                                Dim CurrentLevel As Integer = cell.EntireRow.OutlineLevel
                                For i As Integer = cell.Row + 1 To MaxRow
                                    If wsheet2.Cells(i, 0).EntireRow.OutlineLevel <= CurrentLevel Then Exit For
                                    If Not wsheet2.Cells(i, cell.Column).Locked Then
                                        wsheet2.Cells(i, cell.Column).Value = cell.Value
                                    End If
                                Next
                            End If
                        End If
                    End With
                Next
            End If
        End If
        busy = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Commits a pending in-cell edit first, so the checks below read the final text.
        wbview.EndEdit()
        ' Validation stops the save without closing the form. It fails on an empty ID, an empty
        ' full name, or TechDocEditing ticked while TechDoc is not.
        If wsheet1.Cells("Mnemonic").Text = "" Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.ProfileIDIsMandatory, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Exit Sub
        End If
        If wsheet1.Cells("Full_Name").Text = "" Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.ProfileFullNameIsMandatory, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Exit Sub
        End If
        If wsheet1.Cells("TechDoc").Text = "" AndAlso wsheet1.Cells("TechDocEditing").Text = "x" Then
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.TechDocEditingNotPossible, My.Resources.Resources.Profile_TechDocEditing, My.Resources.Resources.Profile_TechDoc), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Exit Sub
        End If

        ' The identity and the general switches are copied back from the named cells, where x
        ' reads as True and anything else as False.
        UserProfile.ProfileID = wsheet1.Cells("Mnemonic").Text
        UserProfile.FullName = wsheet1.Cells("Full_Name").Text
        UserProfile.Password = wsheet1.Cells("Password").Text
        UserProfile.NTGroup = wsheet1.Cells("NTGroup").Text

        UserProfile.Model = If(wsheet1.Cells("Model").Text = "x", True, False)

        UserProfile.Breakdown = If(wsheet1.Cells("Breakdown").Text = "x", True, False)
        UserProfile.Links = If(wsheet1.Cells("Links").Text = "x", True, False)
        UserProfile.Numbering = If(wsheet1.Cells("Numbering").Text = "x", True, False)
        UserProfile.Prefix = If(wsheet1.Cells("Prefix").Text = "x", True, False)
        UserProfile.Scenarios = If(wsheet1.Cells("Scenarios").Text = "x", True, False)
        UserProfile.Sharing = If(wsheet1.Cells("Sharing").Text = "x", True, False)
        UserProfile.TechDoc = If(wsheet1.Cells("TechDoc").Text = "x", True, False)
        UserProfile.TechDocEditing = If(wsheet1.Cells("TechDocEditing").Text = "x", True, False)
        UserProfile.Versions = If(wsheet1.Cells("Versions").Text = "x", True, False)
        UserProfile.GlobalVars = If(wsheet1.Cells("GlobalVars").Text = "x", True, False)
        UserProfile.ForcedSellingWBS = If(wsheet1.Cells("ForcedSellingWBS").Text = "x", True, False)
        UserProfile.ForcedSellingMinutes = If(wsheet1.Cells("ForcedSellingMinutes").Text = "x", True, False)
        UserProfile.Permissions = If(wsheet1.Cells("Permissions").Text = "x", True, False)

        UserProfile.SetAsOption = If(wsheet1.Cells("SetAsOption").Text = "x", True, False)
        UserProfile.SetByTotal = If(wsheet1.Cells("SetByTotal").Text = "x", True, False)
        UserProfile.ProjectData = If(wsheet1.Cells("ProjectData").Text = "x", True, False)
        UserProfile.TruePlanning = If(wsheet1.Cells("TruePlanning").Text = "x", True, False)
        UserProfile.RunMacros = If(wsheet1.Cells("RunMacros").Text = "x", True, False)
        UserProfile.EditMacros = If(wsheet1.Cells("EditMacros").Text = "x", True, False)
        UserProfile.RunRequests = If(wsheet1.Cells("RunRequests").Text = "x", True, False)
        UserProfile.EditRequests = If(wsheet1.Cells("EditRequests").Text = "x", True, False)
        UserProfile.EditEvents = If(wsheet1.Cells("EditEvents").Text = "x", True, False)
        UserProfile.ExcelMacros = If(wsheet1.Cells("ExcelMacros").Text = "x", True, False)
        UserProfile.BuiltInFunctions = If(wsheet1.Cells("BuiltInFunctions").Text = "x", True, False)
        UserProfile.CreateAndEditCashCurves = If(wsheet1.Cells("CreateAndEditCashCurves").Text = "x", True, False)
        UserProfile.ExportOverhead = If(wsheet1.Cells("ExportOverhead").Text = "x", True, False)
        UserProfile.Roundings = If(wsheet1.Cells("Roundings").Text = "x", True, False)
        UserProfile.DbaseSettings = If(wsheet1.Cells("DbaseSettings").Text = "x", True, False)
        UserProfile.DisplayOptions = If(wsheet1.Cells("DisplayOptions").Text = "x", True, False)
        UserProfile.EditingOptions = If(wsheet1.Cells("EditingOptions").Text = "x", True, False)
        UserProfile.VAT = If(wsheet1.Cells("VAT").Text = "x", True, False)
        UserProfile.Curves = If(wsheet1.Cells("Curves").Text = "x", True, False)
        UserProfile.PageSettings = If(wsheet1.Cells("PageSettings").Text = "x", True, False)
        UserProfile.StorePassWord = If(wsheet1.Cells("StorePassword").Text = "x", True, False)
        UserProfile.ImportOverheadSheets = If(wsheet1.Cells("ImportOverheadSheets").Text = "x", True, False)
        UserProfile.EditAnalyticalReportsAndDataSources = If(wsheet1.Cells("EditAnalyticalReportsAndDataSources").Text = "x", True, False)

        ' Only rows whose four marks differ from the snapshot are stored, and no Set call is made
        ' for unchanged rows. The row's outline level picks the target: 1 is a tab, 2 a sheet and
        ' 3 a column. The keys come from columns 12 to 18, as written by the load methods.
        For Row As Integer = StartRow To MaxRow
            With wsheet2
                If .Cells(Row, cols.Editable).Text <> wsheet4.Cells(Row, cols.Editable).Text OrElse .Cells(Row, cols.Visible).Text <> wsheet4.Cells(Row, cols.Visible).Text OrElse .Cells(Row, cols.Formatting).Text <> wsheet4.Cells(Row, cols.Formatting).Text OrElse .Cells(Row, cols.RowHandling).Text <> wsheet4.Cells(Row, cols.RowHandling).Text Then
                    Dim rowProfile As New UserProfile.Profile
                    rowProfile.TabID = .Cells(Row, cols.TabID).Text
                    rowProfile.SheetID1 = .Cells(Row, cols.SheetID1).Text
                    rowProfile.SheetID2 = .Cells(Row, cols.SheetID2).Text
                    rowProfile.SheetID3 = .Cells(Row, cols.SheetID3).Text
                    rowProfile.ColumnID1 = .Cells(Row, cols.ColumnID1).Text
                    rowProfile.ColumnID2 = .Cells(Row, cols.ColumnID2).Text
                    rowProfile.ColumnID3 = .Cells(Row, cols.ColumnID3).Text
                    rowProfile.Editable = If(.Cells(Row, cols.Editable).Text = "x", True, False)
                    rowProfile.Visible = If(.Cells(Row, cols.Visible).Text = "x", True, False)
                    rowProfile.Formatting = If(.Cells(Row, cols.Formatting).Text = "x", True, False)
                    rowProfile.RowHandling = If(.Cells(Row, cols.RowHandling).Text = "x", True, False)
                    Select Case .Cells(Row, 0).EntireRow.OutlineLevel
                        Case 1
                            UserProfile.SetTabProfile(rowProfile)
                        Case 2
                            UserProfile.SetSheetProfile(rowProfile)
                        Case 3
                            UserProfile.SetColumnProfile(rowProfile)
                    End Select
                End If
            End With
        Next

        ' By this point the profile object already holds the edits, and the dialog closes with OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes with Cancel and writes nothing back, since values are copied into the profile only in
    ''' btnOK.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs once per click on the NT group cell. The timer is stopped first, and the active cell is
    ''' checked again in case the selection has moved. The chosen group is written to the snapshot
    ''' before the live cell, so any restore from the snapshot in RangeChanged gives the new group.
    ''' The search pattern typed in the dialog is kept in the main settings for the next time.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            Timer1.Enabled = False
            If wbview.ActiveWorksheet Is wsheet1 AndAlso wbview.ActiveCell.Address = wsheet1.Cells("NTGroup").Address Then

                ' The Admin profile picks from the current user's groups, while other profiles
                ' pick from the groups returned for the domain settings.
                Dim ntgroups As List(Of String) = If(UserProfile.ProfileID = "Admin", clActiveDirectory.GetCurrentUserNTGroups(currentEstimate.MyAPI.CommonSettings.DomainSettings), clActiveDirectory.GetNTGroups(currentEstimate.MyAPI.CommonSettings.DomainSettings))

                Dim sntgf As New SelectNTGroupDialog(ntgroups, "", currentEstimate.MyAPI.MainSettings.SearchNTGroupsPattern)


                If sntgf.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    wsheet3.Cells("NTGroup").Value = sntgf.SelectedNTGroupName
                    wsheet1.Cells("NTGroup").Value = sntgf.SelectedNTGroupName
                    currentEstimate.MyAPI.MainSettings.SearchNTGroupsPattern = sntgf.UserSearchPattern
                End If
            End If
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' After a Yes answer, deletes stored per-profile settings from the estimate database. With no
    ''' profile ID, the Admin profile, or when the estimate's current profile lacks Model, the rows
    ''' of every profile go, meaning any non-empty User or Profile. Otherwise only this profile's
    ''' rows are deleted. Either branch sets mustrecord on the estimate and shows a confirmation.
    ''' </summary>
    Private Sub btnResetProfile_Click(sender As Object, e As EventArgs) Handles btnResetProfile.Click

        If UserProfile.ProfileID = "" OrElse UserProfile.ProfileID = "Admin" OrElse Not frmestimate.clUserProfile.Model Then
            If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.AllSpecificSettingsWillBeRemoved2, vbCrLf), MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then


                ' The three deletes share one command, and each ExecuteNonQuery runs the
                ' CommandText set just before it.
                Dim cmd As New SQLiteCommand("Delete From MincolsFormatting Where User <> ''", currentEstimate.EstimateConnection)
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Delete From WbsFieldsFormatting Where User <> ''"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Delete From GlobalOptions Where Profile <> ''"
                cmd.ExecuteNonQuery()
                cmd.Dispose()
                currentEstimate.mustrecord = True

                MdlCommonQDV.MsgBox(My.Resources.Resources.ProfileSettingsRemoved, MsgBoxStyle.Information, My.Resources.Resources.General_Information, CType(0, MsgBoxResult))
            End If

        Else


            If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.AllSpecificSettingsWillBeRemoved, UserProfile.ProfileID, vbCrLf), MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then

                Dim cmd As New SQLiteCommand("Delete From MincolsFormatting Where User = @Profile", currentEstimate.EstimateConnection)
                ' The @Profile parameter is added once and stays on the command for each later
                ' CommandText.
                cmd.Parameters.AddWithValue("@Profile", UserProfile.ProfileID)
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Delete From WbsFieldsFormatting Where User = @Profile"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Delete From GlobalOptions Where Profile = @Profile"
                cmd.ExecuteNonQuery()

                ' Also removes MincolsFormatting rows whose User starts with the profile ID followed
                ' by an underscore.
                cmd.CommandText = "Delete From MincolsFormatting Where substr(User, 1, length(@Profile) + 1) = @Profile || '_'"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Delete From HiddenColumns Where User = @Profile"
                cmd.ExecuteNonQuery()

                cmd.Dispose()
                currentEstimate.mustrecord = True

                MdlCommonQDV.MsgBox(My.Resources.Resources.ProfileSettingsRemoved, MsgBoxStyle.Information, My.Resources.Resources.General_Information, CType(0, MsgBoxResult))
            End If

        End If
    End Sub

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        ' Places the info label to the left of the button with a 3-pixel gap, roughly centred on
        ' the button's top edge. With the button at X 400, Y 10 and a label 200 by 30, the label
        ' goes to 197, -2. Height / 2 is a floating-point division converted to Integer on
        ' assignment.
        Dim pt As Point
        pt.X = btnInfo.Location.X - lblInfo.Width - 3
        pt.Y = btnInfo.Location.Y - lblInfo.Height / 2 + 3
        lblInfo.Location = pt
        lblInfo.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblInfo.Visible = False
    End Sub
    Private Sub frmEditProfile_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        ' Opens the user profiles help topic and marks the event handled, so it is not passed on.
        clHelp.GetHelp(Me, "User _Profiles", "")
        hlpevent.Handled = True
    End Sub

    Private Sub MyWorkbookView1_ActiveTabChanged(sender As Object, e As ActiveTabChangedEventArgs) Handles MyWorkbookView1.ActiveTabChanged
        ' Tab index 1, the permissions sheet, gets a wide window, and the general sheet gets a
        ' tall, narrow one. The new bounds are then passed through ConstrainToScreen and applied.
        If e.TabIndex = 1 Then
            Me.Width = 1100
            Me.Height = 675
        Else
            Me.Width = 491
            Me.Height = 906
        End If
        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)
    End Sub
End Class
End Namespace
