' Loads the selected set's stored workbook into the second view, prepares its article and data
' sheets, and handles sheet protection and saving the set database to a file. Timer1_Tick drives
' loading: it reads the row ID from the group sheet, gets the compressed workbook bytes from a
' pending ShowBlob or the Groups table, and opens them. It then runs LocalizeArticleWorkbook,
' FillInputFields and the layout routines, and finally raises AfterFillArticleSheet.
' ProtectWorkBooks and UnprotectWorkbooks share ProtectCounter as a nesting depth, so each
' unprotect must be paired with a later protect. The selection handler decides, per sheet and
' column, whether editing uses the view's own validation list.
Imports Elegant.Ui
Imports QDV_GUI
Imports MelneRia
Imports System.IO
Imports QDAPI
Imports LorsaTro.Data
Imports System.ComponentModel
Imports LorsaTro.Common
Imports SyveVik
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports QDV_VSConnector
Imports Ixdaza.EditorConnector
Imports LorsaTro.WorkbookView
Imports QDAPI.Common
Imports QDAPI.UserApi
Imports QDAPI.CommonApi

Partial Public Class frmSetManager
  Inherits System.Windows.Forms.Form

  Implements IEditColumns
  Implements IMultipleSets
  Implements QDVUserAPI.IExecutionContextProvider

  Private WithEvents splitterimageleft As clImageInSplitter

  ''' <summary>
  ''' Sets the view's own-edit mode and validation list from the selected sheet and column,
  ''' refreshes the ribbon, then applies a pending format-painter paste to the new selection.
  ''' </summary>
  Private Sub wbView2_RangeSelectionChanged(ByVal sender As Object, ByVal e As RangeSelectionChangedEventArgs) Handles wbView2.RangeSelectionChanged
    ' Selection changes are ignored while ShapeExplorerBusy is set, so behaviour and ribbon state
    ' stay as they were.
    If ShapeExplorerBusy Then
      Return
    End If
    ' The behaviour is a copy that only takes effect when it is passed back through SetBehavior
    ' after the branches.
    Dim m As MyWorkbookView.ViewBehavior = wbView2.GetBehavior
    If wbView2.ActiveWorksheet.Index = 0 Then
      ' And binds tighter than Or, so this matches column 14 or any column above 16 whose offset
      ' from 17 is a multiple of 3. Column 17 gives 0 Mod 3 = 0 and matches, 18 does not, and 20
      ' gives 3 Mod 3 = 0 and matches. These are the field-name columns written by
      ' LocalizeArticleWorkbook.
      If wbView2.ActiveCell.Column = 14 Or wbView2.ActiveCell.Column > 16 And (wbView2.ActiveCell.Column - 16 - 1) Mod 3 = 0 Then
        m.OwnEdit = True
        wbView2.ValidationList = MyWorkbookView.ConvertToValidationListInfos(ValidationListArticles)
      Else
        m.OwnEdit = False
      End If
      btnFindInDbase.Enabled = True
    ElseIf wbView2.ActiveWorksheet.Index = 1 And wbView2.ActiveCell.Column = 3 Then
      m.OwnEdit = True
      wbView2.ValidationList = MyWorkbookView.ConvertToValidationListInfos(ValidationListData)
      btnFindInDbase.Enabled = False
    Else
      m.OwnEdit = False
      btnFindInDbase.Enabled = False
    End If
    wbView2.SetBehavior(m)
    AdaptRibbon()

    ' A clicked format-painter cell switches the painter off, and the paste below still runs when
    ' the FormatPainter command data is set.
    If Elegant.Ui.MainForm.FormatPainterCellClicked Then
      Elegant.Ui.MainForm.FormatPainterActive = False
    End If
    If ApplicationCommands.FormatPainter.Data Then
      If Elegant.Ui.MainForm.FormatPainterCellClicked Then
        commandLauncher.ExcelPasteSpecial(wbView2.RangeSelection, PasteType.Formats, PasteOperation.None, False, False)
        AdaptRibbon()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Lowers the nesting counter, clamped at zero so an unmatched call cannot push it negative, and
  ''' protects sheets only when it reaches zero. For example, two unprotect calls raise it 0→1→2.
  ''' The first protect drops it to 1 and does nothing, and the second drops it to 0 and protects
  ''' every sheet of wbView1's workbook plus ArticleSheet and DataSheet.
  ''' </summary>
  Public Sub ProtectWorkBooks()
    ProtectCounter -= 1
    If ProtectCounter < 0 Then : ProtectCounter = 0 : End If
    If ProtectCounter = 0 Then
      Dim aw As IWorkbook = wbView1.ActiveWorkbook
      For i = 0 To aw.Worksheets.Count - 1
        aw.Worksheets(i).Protect("")
      Next
      ArticleSheet.Protect("")
      DataSheet.Protect("")
    End If
  End Sub

  ''' <summary>
  ''' Only the call made at depth zero unprotects; nested calls just raise the counter, so all
  ''' callers share one unprotected period.
  ''' </summary>
  Public Sub UnprotectWorkbooks()
    If ProtectCounter = 0 Then
      Dim aw As IWorkbook = wbView1.ActiveWorkbook
      For i = 0 To aw.Worksheets.Count - 1
        aw.Worksheets(i).Unprotect("")
      Next
      ArticleSheet.Unprotect("")
      DataSheet.Unprotect("")
    End If
    ProtectCounter += 1
  End Sub

  ''' <summary>
  ''' Works only for file-based group databases. It asks for a target file, starting in the folder
  ''' returned by GetDatabasePath(9, False, False) when that is set, confirms any overwrite, saves
  ''' the set database and resets undo. Errors are reported rather than thrown.
  ''' </summary>
  Private Sub SaveAs()
    Try
      If Not GroupDB.ConMgr.IsFileDatabase Then
        Return
      End If
      Dim newdlg As New SaveFileDialog
      Dim mySetDB As String = ""
      newdlg.Title = My.Resources.Resources.MDI_SetDatabaseSaveAs
      newdlg.Filter = My.Resources.Resources.Filter_SetDatabases
      If Me.myAPI.GetDatabasePath(9, False, False) <> "" Then
        newdlg.InitialDirectory = Me.myAPI.GetDatabasePath(9, False, False)
      End If
      newdlg.CheckPathExists = True
      newdlg.ShowDialog()
      ' When no file was chosen, nothing is saved.
      If newdlg.FileName = "" Then : Return : End If
      mySetDB = newdlg.FileName
      ' OrElse short-circuits, so the overwrite question appears only for an existing file; saving
      ' goes ahead for a new file or a Yes answer.
      If (Not File.Exists(mySetDB)) OrElse (Common.MsgBox(String.Format(My.Resources.Resources.MDI_Msg_FileAlreadyExists, mySetDB, vbCrLf), vbQuestion Or vbYesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes) Then
        GroupDB.SaveSetDatabase(mySetDB, True)
        clundo.InitUndoStack()
      End If
    Catch myex As Exception
      Utility.MyError(myex, True)
    End Try
  End Sub

  ''' <summary>
  ''' The timer fires once per selection: it is stopped at once. Painting is suspended with
  ''' BeginUpdate, and Finally resumes it whether loading succeeds, fails or exits early.
  ''' </summary>
  Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
    Try
      wbView2.BeginUpdate()
      Timer1.Stop()
      Dim MyGroupID As Int64 = -1
      ' A row ID is read only with a single-row selection and an existing ID cell; a non-numeric
      ' value yields -1.
      If wbView1.RangeSelection.RowCount = 1 And Not (GroupSheet.Cells(wbView1.ActiveCell.Row, ColRowID) Is Nothing) Then
        Dim c = GroupSheet.Cells(wbView1.ActiveCell.Row, ColRowID)
        MyGroupID = IIf(IsNumeric(c.Value), c.Value, -1)
      End If
      ' With no valid ID the current and stored IDs become -1 and the view is hidden. Exit Try
      ' still passes through Finally and the checks after the block.
      If MyGroupID = -1 Then
        'Ik ben er nog niet in geslaagd een lege workbook te openen.
        CurrentGroupID = MyGroupID
        StoredRowID = MyGroupID
        wbView2.Visible = False
        Exit Try
      End If
      wbView2.Visible = True
      Dim myBytes As Byte()
      Dim inflatedBytes As Byte()
      ' A pending article blob takes precedence over the database and is consumed here, so the
      ' next load reads the Groups table again.
      If ShowRowType = RowType.Article And Not ShowBlob Is Nothing Then
        myBytes = ShowBlob
        inflatedBytes = myAPI.InflateByteArray(myBytes)
        ShowBlob = Nothing
        ShowRowType = RowType.NoType
      Else
        Dim obj As Object = GroupDB.ConMgr.CreateCommand("Select SetImage From Groups Where RowID = " & MyGroupID).ExecuteScalar
        If Not IsDBNull(obj) AndAlso obj IsNot Nothing Then
          ' A SetImage value returned as a string is decoded as Base64 before it is inflated.
          If TypeOf obj Is String Then
            obj = Convert.FromBase64String(CStr(obj))
          End If
          myBytes = obj
          inflatedBytes = myAPI.InflateByteArray(myBytes)
        Else
          ' When the row has no image, a warning is shown and a default workbook is built so the
          ' view still opens.
          Common.MsgBox(My.Resources.Resources.SelectedSetDoesNotLongerExist, vbExclamation, My.Resources.Resources.General_Warning, 0)
          inflatedBytes = clGroupSupport.CreateDefaultWbook(Nothing, 0, False, False, False)
        End If
      End If
      ' The zoom of the outgoing sheets is captured before the workbooks close, so the new sheets
      ' keep the user's zoom.
      Dim ArticleZoom As Integer = ArticleSheet.WindowInfo.Zoom
      Dim DataZoom As Integer = DataSheet.WindowInfo.Zoom
      wbView2.ActiveWorkbookSet.Workbooks.Close()
      wbView2.Visible = True
      wbView2.ActiveWorkbookSet.Workbooks.OpenFromMemory(inflatedBytes)
      Try
        ' The two function objects are added to the workbook set; any failure is swallowed so
        ' loading continues without them.
        wbView2.ActiveWorkbookSet.Add(New MultiLang(myAPI))    'Onderstaande 2 functies moeten in de workbookset beschikbaar zijn, 
        wbView2.ActiveWorkbookSet.Add(New Num2Words(myAPI))
      Catch ex As Exception
        'Might give trouble
      End Try
      wbView2.ActiveWorkbookSet.ReferenceStyle = ReferenceStyle.R1C1
      wbView2.ActiveWorkbook = wbView2.ActiveWorkbookSet.Workbooks(0)
      ' Worksheet 0 is taken as the article sheet and worksheet 1 as the data sheet; ArticleValues
      ' gives raw value access to the same sheet.
      ArticleSheet = wbView2.ActiveWorkbook.Worksheets(0)
      ArticleValues = CType(ArticleSheet, SpreadsheetGear.Advanced.Cells.IValues)
      DataSheet = wbView2.ActiveWorkbook.Worksheets(1)
      ArticleSheet.WindowInfo.ScrollColumn = 0 '1 in GroupDB
      ArticleSheet.WindowInfo.DisplayZeros = True
      ArticleSheet.WindowInfo.Zoom = ArticleZoom
      DataSheet.WindowInfo.DisplayZeros = True
      DataSheet.WindowInfo.Zoom = DataZoom
      ListOfSpinnerAndScrollControls = Utility.GetListOfSpinnerAndScrollControls(wbView2.ActiveWorkbook)
      ShowAndHide()
      ' Forcing the counter to zero makes the next call really unprotect the freshly opened
      ' sheets, whatever depth was pending. ProtectWorkBooks below closes this pair.
      ProtectCounter = 0
      UnprotectWorkbooks()
      LocalizeArticleWorkbook()
      ' Row 0, columns 0 to 16, is styled as a header, and column 15 is hidden.
      ArticleSheet.Cells(0, 0, 0, 16).Interior.Color = Colors.LightSteelBlue
      ArticleSheet.Cells(0, 0, 0, 16).Font.Bold = True
      ArticleSheet.Range(0, 15).EntireColumn.Hidden = True
      ' In database view every cell except the first two rows stays editable after reprotection;
      ' in other modes the whole sheet is locked.
      If CurrentViewMode = ViewMode.DatabaseView Then
        ArticleSheet.Cells.Locked = False
        ArticleSheet.Cells(0, 0, 1, 0).EntireRow.Locked = True
      Else
        ArticleSheet.Cells.Locked = True
      End If
      ' Column 8 is shown only when the group row's keep-depth cell is exactly "Y".
      Dim myKeepDepth As Integer = If(GroupSheet.Cells(wbView1.ActiveCell.Row, ColKeepDepth).Value = "Y", 1, 0)
      ArticleSheet.Cells(0, 8).EntireColumn.Hidden = myKeepDepth = 0
      ProtectWorkBooks()
      ' For the Alternative, Detail, Settings and Variable row types, a pending blob fills and
      ' stores the input fields and is then consumed. Otherwise FillInputFields runs without a
      ' blob.
      If ShowRowType = RowType.Alternative And Not ShowBlob Is Nothing Then 'Then We are doming from the ArticleManager
        FillInputFields(ShowBlob, ShowRowType)
        StoreInputFields()
        ShowBlob = Nothing
        ShowRowType = RowType.NoType
      ElseIf ShowRowType = RowType.Detail And Not ShowBlob Is Nothing Then 'Then We are doming from the ArticleManager
        FillInputFields(ShowBlob, ShowRowType)
        StoreInputFields()
        ShowBlob = Nothing
        ShowRowType = RowType.NoType
      ElseIf ShowRowType = RowType.Settings And Not ShowBlob Is Nothing Then 'Then We are doming from the ArticleManager
        FillInputFields(ShowBlob, ShowRowType)
        StoreInputFields()
        ShowBlob = Nothing
        ShowRowType = RowType.NoType
      ElseIf ShowRowType = RowType.Variable And Not ShowBlob Is Nothing Then 'Then We are doming from the ArticleManager
        FillInputFields(ShowBlob, ShowRowType)
        StoreInputFields()
        ShowBlob = Nothing
        ShowRowType = RowType.NoType
      Else
        FillInputFields()
      End If
      wbView2.DisplayReference = ""
      wbView2.ActiveTabIndex = 0
      ' MaxRow2 is the last used row index, at least 1. A used range of one row gives Max(2, 1) -
      ' 1 = 1, and ten rows give 9.
      MaxRow2 = Math.Max(2, ArticleSheet.UsedRange.RowCount) - 1
      AdaptToNrFields()
      If CurrentViewMode <> ViewMode.DatabaseView Then AdaptToVisibleArea()
      ' The IDs are recorded only after a full load; the Catch below resets them to -1.
      CurrentGroupID = MyGroupID
      StoredRowID = MyGroupID
      AdaptDisplayReference()
      ShowAndHide()
      Dim handled As Boolean = False
      TriggerUserEvent("On_Open_Set", GroupSheet.Cells(wbView1.ActiveCell.Row, ColReference).Text, MyGroupID, wbView2.ActiveWorkbook, handled)
    Catch myex As Exception
      ' Any failure while loading leaves no current set and reports the error.
      CurrentGroupID = -1
      StoredRowID = -1
      Utility.MyError(myex, True)
    Finally
      wbView2.EndUpdate()
    End Try

    ' When the database is not yet flagged and the data sheet's row 0, column 2 text is exactly
    ' two spaces, the database must be encrypted, of kind PUBLIC and from provider GALTENEX.
    ' Otherwise a message is shown and the form closes, skipping AfterFillArticleSheet. When
    ' accepted, the flag is set and the editing-view and export buttons are disabled.
    If Not FullDatabaseIsPublicAndLocked AndAlso Not IsNothing(wbView2) AndAlso Not IsNothing(wbView2.ActiveWorkbook) AndAlso wbView2.ActiveWorkbook.Sheets.Count >= 2 _
    AndAlso wbView2.ActiveWorkbook.Worksheets(1).Range(0, 2).Cells(0, 0).Text.ToString = "  " Then
      If Not GroupDB.IsEncrypted OrElse GroupDB.KindOfBase <> "PUBLIC" OrElse GroupDB.DatabaseProvider <> "GALTENEX" Then
        Common.MsgBox(My.Resources.Resources.DatabaseNotProperlyEncrypted, vbCritical, "", 0)
        Me.Close()
        Return
      End If
      FullDatabaseIsPublicAndLocked = True
      btnEditingView.Enabled = False
      btnExport.Enabled = False
    End If
    OnAfterFillArticleSheet()
  End Sub

  ''' <summary>
  ''' Notifies subscribers that a load attempt has finished, whatever its outcome.
  ''' </summary>
  Private Sub OnAfterFillArticleSheet()
    RaiseEvent AfterFillArticleSheet(Me, System.EventArgs.Empty)
  End Sub

  ''' <summary>
  ''' Gives the two sheets their localized names and renames any clashing sheet. It writes localized
  ''' headers, sets defined names from the estimate or the set, and in database view restores
  ''' data-sheet defaults and mnemonic texts.
  ''' </summary>
  Private Sub LocalizeArticleWorkbook()
    Dim myWb As IWorkbook = wbView2.ActiveWorkbook
    Dim DoWarn As Boolean = False
    If ArticleSheet.Name <> My.Resources.Resources.SheetNameArticles Then
      ' A sheet already holding the localized name gets its two-digit index appended, so the sheet
      ' at index 3 becomes the name plus "03". Names of 30 or more characters are cut to 29 first,
      ' keeping the result within 31 characters.
      If myWb.Worksheets(My.Resources.Resources.SheetNameArticles) IsNot Nothing Then
        Dim newArticleSheetname As String = ""
        If My.Resources.Resources.SheetNameArticles.Length < 30 Then
          newArticleSheetname = My.Resources.Resources.SheetNameArticles & Format(myWb.Worksheets(My.Resources.Resources.SheetNameArticles).Index, "00")
        Else
          newArticleSheetname = My.Resources.Resources.SheetNameArticles.Substring(0, 29) & Format(myWb.Worksheets(My.Resources.Resources.SheetNameArticles).Index, "00")
        End If
        myWb.Worksheets(My.Resources.Resources.SheetNameArticles).Name = newArticleSheetname
        DoWarn = True
      End If
      ArticleSheet.Name = My.Resources.Resources.SheetNameArticles
    End If
    If DataSheet.Name <> My.Resources.Resources.SheetNameData Then
      If myWb.Worksheets(My.Resources.Resources.SheetNameData) IsNot Nothing Then
        Dim newDatasheetname As String = ""
        If My.Resources.Resources.SheetNameData.Length < 30 Then
          newDatasheetname = My.Resources.Resources.SheetNameData & Format(myWb.Worksheets(My.Resources.Resources.SheetNameData).Index, "00")
        Else
          newDatasheetname = My.Resources.Resources.SheetNameData.Substring(0, 29) & Format(myWb.Worksheets(My.Resources.Resources.SheetNameData).Index, "00")
        End If
        myWb.Worksheets(My.Resources.Resources.SheetNameData).Name = newDatasheetname
        DoWarn = True
      End If
      DataSheet.Name = My.Resources.Resources.SheetNameData
    End If
    With CType(ArticleSheet, SpreadsheetGear.Advanced.Cells.IValues)
      ' Header columns 0 to 5 take their shown field names from VarCols, and columns 6 to 14 take
      ' resource texts.
      .SetText(0, 0, VarCols("Quantity").ShownFieldNameL(""))
      .SetText(0, 1, VarCols("Description").ShownFieldNameL(""))
      .SetText(0, 2, VarCols("Reference").ShownFieldNameL(""))
      .SetText(0, 3, VarCols("Family").ShownFieldNameL(""))
      .SetText(0, 4, VarCols("Manufacturer").ShownFieldNameL(""))
      .SetText(0, 5, VarCols("UserDefinedField").ShownFieldNameL(""))
      .SetText(0, 6, My.Resources.Resources.Field_DatabasePath)
      .SetText(0, 7, My.Resources.Resources.Field_DatabaseSource)
      .SetText(0, 8, My.Resources.Resources.Field_SetDepth)
      .SetText(0, 9, My.Resources.Resources.SetID)
      .SetText(0, 10, My.Resources.Resources.AlwaysImportYN)
      .SetText(0, 11, My.Resources.Resources.BoldYN)
      .SetText(0, 12, My.Resources.Resources.ItalicYN)
      .SetText(0, 13, My.Resources.Resources.UnderlineYN)
      .SetText(0, 14, My.Resources.Resources.Color)
      ' The count is RefersTo without its first character, the leading = of the reference. A value
      ' of =3 labels name columns 17, 20 and 23 and value columns 18, 21 and 24.
      If ArticleSheet.Workbook.Names("QDV_System_NrFields") IsNot Nothing Then
        For col1 = 0 To CInt(ArticleSheet.Workbook.Names("QDV_System_NrFields").RefersTo.Substring(1)) - 1
          Dim colNF As Integer = 16 + col1 * 3
          Dim colNFN As Integer = colNF + 1
          Dim colNFV As Integer = colNF + 2
          ArticleSheet.Cells(0, colNFN).Value = My.Resources.Resources.GRP_FieldsName
          ArticleSheet.Cells(0, colNFV).Value = My.Resources.Resources.General_Value
        Next
      End If
      ' Refs is indexed as 0 description, 1 reference, 2 family, 3 user field and 4 manufacturer.
      Dim Refs() As String = GetSetReferences()
      If ActiveEstimate IsNot Nothing Then
        ActiveEstimate.FillWorkBookWithGlobalVariables(myWb)
      Else
        ' Without an active estimate, known names are matched case-insensitively by comparing
        ' upper-cased text.
        Dim localNames As INames = myWb.Names
        For Each localName As IName In localNames
          Dim NameToCheck As String = localName.Name.ToUpper
          If NameToCheck = "SYS_Lang_UI".ToUpper Then
            localName.RefersTo = "=" & ChrW(34) & myAPI.CommonSettings.UserInterfaceLanguageCode & ChrW(34)
          ElseIf NameToCheck = "SYS_UserName".ToUpper Then
            localName.RefersTo = "=" & ChrW(34) & System.Environment.UserName & ChrW(34)
          ElseIf NameToCheck = "Set_Description".ToUpper Then
            ' The text becomes a string-literal formula, with embedded quotes doubled. Ab"c
            ' becomes ="Ab""c".
            localName.RefersTo = "=" & ChrW(34) & Refs(0).Replace(ChrW(34), ChrW(34) & ChrW(34)) & ChrW(34)
          ElseIf NameToCheck = "Set_Reference".ToUpper Then
            localName.RefersTo = "=" & ChrW(34) & Refs(1).Replace(ChrW(34), ChrW(34) & ChrW(34)) & ChrW(34)
          ElseIf NameToCheck = "Set_Family".ToUpper Then
            localName.RefersTo = "=" & ChrW(34) & Refs(2).Replace(ChrW(34), ChrW(34) & ChrW(34)) & ChrW(34)
          ElseIf NameToCheck = "Set_UserField".ToUpper Then
            localName.RefersTo = "=" & ChrW(34) & Refs(3).Replace(ChrW(34), ChrW(34) & ChrW(34)) & ChrW(34)
          ElseIf NameToCheck = "Set_Manufacturer".ToUpper Then
            localName.RefersTo = "=" & ChrW(34) & Refs(4).Replace(ChrW(34), ChrW(34) & ChrW(34)) & ChrW(34)
          ElseIf NameToCheck = "Set_Quantity".ToUpper Then
            localName.RefersTo = "=" & 1
          End If
        Next
      End If
      If CurrentViewMode = ViewMode.DatabaseView Then
        ' An empty D1 means the data sheet lacks its columns D to F. They are copied from the
        ' default articles workbook, and A2:B5 is cleared and locked before that workbook is
        ' closed.
        If DataSheet.Cells("D1").Text = "" Then
          Dim ss As IWorkbook = clGroupSupport.OpenDefaultArticlesWorkbook
          ss.Worksheets(1).Cells(0, 3, 0, 5).EntireColumn.Copy(DataSheet.Cells(0, 3, 0, 5).EntireColumn)
          DataSheet.Cells("A2:B5").ClearContents()
          DataSheet.Cells("A2:B5").ClearComments()
          DataSheet.Cells("A2:B5").Locked = True
          DataSheet.Cells("A2:B5").Interior.Color = Colors.Transparent
          ss.Close()
        End If
        ' Empty option cells get defaults: B5 "Y", B13 "N" and B14 "Y". Rows 13 and 14 copy row
        ' 12's layout first, and each cell is unlocked so it stays editable under protection.
        If DataSheet.Cells("B5").Text = "" Then
          DataSheet.Cells("B5").Value = "Y"
          DataSheet.Cells("B5").Locked = False
          DataSheet.Cells("B5").Interior.Color = DataSheet.Cells("B6").Interior.Color
          DataSheet.Cells("B5").HorizontalAlignment = HAlign.Center
        End If
        If DataSheet.Cells("B13").Text = "" Then
          DataSheet.Cells("A12:B12").Copy(DataSheet.Cells("A13:B13"))
          DataSheet.Cells("B13").Value = "N"
          DataSheet.Cells("B13").Locked = False
        End If
        If DataSheet.Cells("B14").Text = "" Then
          DataSheet.Cells("A12:B12").Copy(DataSheet.Cells("A14:B14"))
          DataSheet.Cells("B14").Value = "Y"
          DataSheet.Cells("B14").Locked = False
        End If
        With CType(DataSheet, SpreadsheetGear.Advanced.Cells.IValues)
          .SetText(0, 0, My.Resources.Resources.General_Description)
          .SetText(0, 1, My.Resources.Resources.General_Value)
          .SetText(0, 3, My.Resources.Resources.HeaderOfSetDerogation)
          .SetText(1, 3, My.Resources.Resources.GRP_FieldsName)
          .SetText(1, 4, My.Resources.Resources.General_Value)
          .SetText(4, 0, My.Resources.Resources.ImportWorkbookFromSet)
          .SetText(5, 0, My.Resources.Resources.ImportWordFromSet)
          .SetText(6, 0, My.Resources.Resources.ImportSetSpreadsheet)
          .SetText(7, 0, My.Resources.Resources.ImportSetInputValues)
          .SetText(8, 0, My.Resources.Resources.ImportWordFromArticles)
          .SetText(9, 0, My.Resources.Resources.ImportArticlesSpreadsheet)
          .SetText(10, 0, My.Resources.Resources.DisableImportMessage)
          .SetText(11, 0, My.Resources.Resources.HideSheetArticles)
          .SetText(12, 0, My.Resources.Resources.ImportAsGroup)
          .SetText(13, 0, My.Resources.Resources.ImportHeadingRows)
        End With
        ' Rows 2 to 31 hold a key in column F and its shown text in column D. Known keys get their
        ' text refreshed from MnemonicsData, and rows with unknown keys have D to F cleared.
        For i As Integer = 2 To 31
          Dim strKey As String = DataSheet.Cells(i, 5).Text
          Dim strText As String = DataSheet.Cells(i, 3).Text
          If strKey <> "" Then
            If MnemonicsData.ContainsKey(strKey) Then
              If strText <> MnemonicsData.Item(strKey) Then
                DataSheet.Cells(i, 3).Value = MnemonicsData.Item(strKey)
              End If
            Else
              DataSheet.Cells(i, 3, i, 5).ClearContents()
            End If
          End If
        Next
      End If
      ' A renamed clashing sheet triggers a warning and marks the set as needing to be stored.
      If DoWarn Then
        Common.MsgBox(My.Resources.Resources.SheetNamesChanged, vbExclamation, My.Resources.Resources.General_Warning, 0)
        MustBeStored = True
      End If
    End With
  End Sub

End Class
