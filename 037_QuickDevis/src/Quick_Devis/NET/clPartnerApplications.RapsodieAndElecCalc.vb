' Provides partner-software import helpers for an estimate. They fill the column-picking dialog
' from the WBS sheet and the minute field definitions, write BoQ task and Minutes rows through
' SQLite on the estimate connection, store attached files with a checksum, and read reference
' lists from Rapsodie text files and ElecCalc workbooks. Both imports first require a valid
' selection in the minutes view. Each then builds a QDAPI.Estimate.ImportMinutesImage whose
' entries are dictionaries keyed Reference, Quantity, Description, DatabasePath and
' DatabaseSource, and passes it to clMinutes.InsertDataToMinutes. The ElecCalc import depends on
' GetInfoForTraceSoftware to map ElecCalc database codes to local database names and path numbers.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.IO
Imports SpreadsheetGear
Imports System.Globalization.CultureInfo
Imports LorsaTro.Common
Imports System.Windows.Forms
Imports Dispatcher
Imports LorsaTro.Data
Imports Ixdaza.Gantt.Components
Imports BridgeVecteurPlus
Imports System.Threading


Namespace Quick_Devis.NET
   Partial Public Class clPartnerApplications



      'Fill up a list of columns WBS in a form
      Private Sub GetColsToFeedForms(ByVal selectColForm As frmSelectSourceForVPandScribe, ByVal wbssheet As SpreadsheetGear.IWorksheet, ByVal lastLevelGoesToMinutes As Boolean, toImportWBSOnly As Boolean)
         ' These are the positions to preselect in the WBS lists. The *InList counters hold how
         ' many items each list has received so far, so an entry's index is the counter value read
         ' just before its Add.
         Dim indexSellingPriceWBS As Integer = 0
         Dim indexQtyWBS As Integer = 0
         Dim indexSellingPriceWBSInList As Integer = 0
         Dim indexQtyWBSInList As Integer = 0


         ' Column definitions keyed by pivot code. A sheet column is listed only when its row-1
         ' code is a key of this dictionary.
         Dim ColumnsDefinitionWBS As Dictionary(Of Integer, QDAPI.Common.ColumnsWBS) = Myestimate.GetColumnDefinitionWBS()


         'We first check which field in the wbs has already been associated with a column
         For w As Integer = 26 To wbssheet.UsedRange.ColumnCount - 1
            If Not wbssheet.Cells(0, w).EntireColumn.Hidden Then
               If wbssheet.Cells(1, 0).Text.Trim = "" Then Exit For

               Dim pivotColumn As String = ""
               Dim PivotCode As Integer = wbssheet.Cells(1, w).Value
               Dim textToShowUp As String = ""

               If PivotCode > 0 Then
                  ' Reads the top-left cell of the merge area, so a group header merged across
                  ' several columns is repeated for each of them.
                  pivotColumn = wbssheet.Cells(10, w).MergeArea.Cells(0, 0).Text.Trim()

                  If pivotColumn <> "" Then
                     If wbssheet.Cells(11, w).Text.Trim = "" Then
                        textToShowUp = pivotColumn
                     Else
                        textToShowUp = pivotColumn & " - " & wbssheet.Cells(11, w).Text.Trim
                     End If

                  Else
                     textToShowUp = wbssheet.Cells(11, w).Text.Trim
                  End If

                  ' The visible label is padded with 500 spaces and followed by the pivot code,
                  ' which keeps the code in the item text but out of view. For example, "Price -
                  ' Unit" with code 7 becomes 12 + 500 + 1 = 513 characters.
                  textToShowUp = textToShowUp & Space(500) & PivotCode.ToString

                  ' Taken before the filters below run. Because the counter is read before the
                  ' Add, it equals the position the code-7 item will take in the selling price
                  ' list.
                  If PivotCode = 7 Then
                     indexSellingPriceWBS = indexSellingPriceWBSInList
                  End If

               End If

               If ColumnsDefinitionWBS.ContainsKey(PivotCode) Then

                  ' Carriage returns and line feeds in header cells are flattened so each list
                  ' item stays on one line.
                  textToShowUp = textToShowUp.Replace(Chr(13), " ").Replace(Chr(10), " ")
                  ' A pivot code of 0 or less leaves the text empty and unpadded, so those columns
                  ' are skipped here. A padded entry whose first 500 characters are blank has no
                  ' label and is skipped too.
                  If textToShowUp.Length < 500 Then
                     Continue For
                  ElseIf textToShowUp.Substring(0, 500).Trim = "" Then
                     Continue For
                  End If

                  ' In WBS-only mode the quantity column (code 3) is always kept. Any other column
                  ' is kept only when it has no formula, is LOCKED, has an empty row 2, is tagged
                  ' "user" in row 0 and has no "E" in row 8. The empty Then branch means "keep".
                  If toImportWBSOnly AndAlso PivotCode <> 3 Then
                     If ColumnsDefinitionWBS(PivotCode).HasFormula Then
                        Continue For
                     ElseIf ColumnsDefinitionWBS(PivotCode).TypeOfColumn = QDAPI.Common.TypeOfBoQColumn.LOCKED AndAlso wbssheet.Cells(2, w).Text.Trim() = "" _
                        AndAlso wbssheet.Cells(0, w).Text.ToLower() = "user" AndAlso Not wbssheet.Cells(8, w).Text.Contains("E") Then
                     Else
                        Continue For
                     End If

                  End If


                  ' Codes above 3 go to the selling price list. A "user" column with such a code
                  ' also goes to the quantity list below, so it can appear in both.
                  If PivotCode > 3 Then
                     selectColForm.ListBoxSellingPriceWBS.Items.Add(textToShowUp)
                     indexSellingPriceWBSInList += 1

                  End If

                  ' Only the code-3 column sets the default quantity selection. User columns just
                  ' advance the counter.
                  If PivotCode = 3 OrElse wbssheet.Cells(0, w).Text.ToLower = "user" Then
                     selectColForm.ListBoxQtyWBS.Items.Add(textToShowUp)
                     If PivotCode = 3 Then
                        indexQtyWBS = indexQtyWBSInList
                     End If

                     indexQtyWBSInList += 1

                  End If

               End If

            End If

         Next

         ' Any failure while setting the preselection is ignored, so the dialog still opens with
         ' whatever selection the list has.
         Try
            If selectColForm.ListBoxSellingPriceWBS.Items.Count > 0 Then selectColForm.ListBoxSellingPriceWBS.SelectedIndex = indexSellingPriceWBS
         Catch ex As Exception

         End Try
         Try
            If selectColForm.ListBoxQtyWBS.Items.Count > 0 Then selectColForm.ListBoxQtyWBS.SelectedIndex = indexQtyWBS
         Catch ex As Exception

         End Try

         'Minutes part
         If lastLevelGoesToMinutes Then

            ' If a field is related with the minutes, we continue to feed the minutes list
            Dim minutesFields As List(Of QDAPI.ColumnDefiner) = Myestimate.GetAllMinutesFieldsDefinition()
            ' Positions and flags for the minute lists, used the same way as the WBS counters
            ' above.
            Dim indexSinglePrice As Integer = 0
            Dim indexQty As Integer = 0
            Dim QtyRepFound As Boolean = False
            Dim indexSellingPriceInList As Integer = 0
            Dim indexQtyInList As Integer = 0

            For Each column1 In minutesFields
               Dim toAdd As Boolean = False
               ' Fields are filtered by licence edition. Any edition not named here accepts every
               ' field.
               If Myestimate.MyAPI.Mainform.Version = LorsaTro.Common.LicenseVersion.QDV7Versions.QDV_Enterprise_v7 Then
                  If column1.AccessibleInEnterpriseEdition Then toAdd = True
               ElseIf Myestimate.MyAPI.Mainform.Version = LorsaTro.Common.LicenseVersion.QDV7Versions.QDV_SmallBusiness_v7 Then
                  If column1.AccessibleInSmallBusinessEdition Then toAdd = True
               ElseIf Myestimate.MyAPI.Mainform.Version = LorsaTro.Common.LicenseVersion.QDV7Versions.QDV_Free_v7 Then
                  If column1.AccessibleInFreeEdition Then toAdd = True
               Else
                  toAdd = True
               End If

               If toAdd AndAlso Not column1.ReservedForSystem AndAlso column1.Allowed <> QDAPI.AllowedValues.No Then
                  ' Only currency-amount fields are offered in either minute list.
                  If column1.FieldFormat = Ixdaza.CommonApi.FieldFormat.Amount_cy Then

                     Dim isQuantityFromWBS As Boolean = False
                     ' A Quantity field without a formula is treated as fed from the WBS, so it
                     ' survives the WBS-only filter below.
                     If column1.ColumnId.ToLower = "Quantity".ToLower AndAlso column1.Formula = "" Then
                        isQuantityFromWBS = True
                     End If

                     ' In WBS-only mode, apart from that Quantity field, only formula-less fields
                     ' of the Minute table remain.
                     If toImportWBSOnly AndAlso Not isQuantityFromWBS AndAlso (column1.Formula <> "" OrElse column1.FromWhichTable <> QDAPI.FromWhichTableEnum.Minute) Then
                        Continue For
                     End If

                     ' The price list takes Minute-table fields, LineSellingPricePerUnit, and any
                     ' id containing RealSellingPricePerUnit. LineSellingPricePerUnit becomes the
                     ' default selection.
                     If column1.FromWhichTable = QDAPI.FromWhichTableEnum.Minute OrElse column1.ColumnId.ToLower = "LineSellingPricePerUnit".ToLower _
                           OrElse column1.ColumnId.ToLower.Contains("RealSellingPricePerUnit".ToLower) Then
                        Dim textToShowUp As String = ""
                        If column1.ParentNameL("").Trim <> "" Then
                           textToShowUp = column1.ParentNameL("").Trim & " - " & column1.ShownFieldNameL("")
                        Else
                           textToShowUp = column1.ShownFieldNameL("")
                        End If
                        ' Same padding scheme as the WBS lists, with the column id after the 500
                        ' spaces.
                        textToShowUp = textToShowUp & Space(500) & column1.ColumnId
                        selectColForm.ListBoxSellingPricesMinutes.Items.Add(textToShowUp)

                        If column1.ColumnId.ToLower = "LineSellingPricePerUnit".ToLower Then
                           indexSinglePrice = indexSellingPriceInList
                        End If

                        indexSellingPriceInList += 1
                     End If


                     If column1.FromWhichTable = QDAPI.FromWhichTableEnum.Minute OrElse column1.ColumnId.ToLower = "Quantity".ToLower Then
                        Dim textToShowUp As String = ""
                        If column1.ParentNameL("").Trim <> "" Then
                           textToShowUp = column1.ParentNameL("").Trim & " - " & column1.ShownFieldNameL("")
                        Else
                           textToShowUp = column1.ShownFieldNameL("")
                        End If
                        textToShowUp = textToShowUp & Space(500) & column1.ColumnId

                        selectColForm.ListBoxQtyMinutes.Items.Add(textToShowUp)

                        ' A quantity-rep field takes precedence over plain Quantity. With Quantity
                        ' at 0 and a rep field at 2, the index is 2. With a rep at 1 and Quantity
                        ' at 3, it stays 1 because QtyRepFound blocks the override.
                        If Myestimate.IsQuantityRep(column1.ColumnId) Then
                           indexQty = indexQtyInList
                           QtyRepFound = True
                        ElseIf column1.ColumnId.ToLower = "Quantity".ToLower AndAlso Not QtyRepFound Then
                           indexQty = indexQtyInList
                        End If


                        indexQtyInList += 1

                     End If

                  End If

               End If
            Next
            Try
               ' Ignored failures leave the minute lists without a forced selection.
               If selectColForm.ListBoxQtyMinutes.Items.Count > 0 Then selectColForm.ListBoxQtyMinutes.SelectedIndex = indexQty

            Catch ex As Exception

            End Try
            Try
               If selectColForm.ListBoxSellingPricesMinutes.Items.Count > 0 Then selectColForm.ListBoxSellingPricesMinutes.SelectedIndex = indexSinglePrice

            Catch ex As Exception

            End Try

         End If

      End Sub

      'To store a file in an estimate with checking if the file to store exists and with creating a checksum
      Private Sub StoreFileToEstimate(ByVal FullPathToFile As String, ByVal displayName As String, ByVal fileID As String)

         ' A missing file only produces a warning, and nothing is stored.
         If Not File.Exists(FullPathToFile) Then
            MsgBox(String.Format("The file: {0} doesn't exist!", FullPathToFile), MsgBoxStyle.Exclamation)
            Exit Sub
         End If

         ' The stored value is "displayName|checksum" under the key "FILES" plus fileID. For
         ' example, displayName "Plan" with fileID "3" gives key "FILES3" and value "Plan|"
         ' followed by the checksum.
         Dim checksumValue As String = QDAPI.CommonFunctions.GetChecksum(FullPathToFile)

         checksumValue = displayName & "|" & checksumValue
         Myestimate.SaveFileAddedToEstimate("FILES" & fileID, FullPathToFile, checksumValue)

      End Sub

      'To create a basic task within a template minute
      Private Sub CreateBasicTask(ByVal TaskIndex As String, ByVal Label As String, ByVal IsMinute As Integer, ByVal PosOnScreen As Integer, lastRowGoesToMinutes As Boolean)

         'Add a task
         Dim BasicSQLcmd As New SQLite.SQLiteCommand("", Myestimate.EstimateConnection)
         ' Parameters are bound once and reused by every statement this command runs below.
         BasicSQLcmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)
         BasicSQLcmd.Parameters.AddWithValue("@Label", Label)
         Threading.Thread.Sleep(1)

         Dim Finished As Boolean = False
         ' Any exception from the insert is passed on to the caller.
         While Not Finished
            Try
               ' Creates the BoQ row with a GUID of 32 hex characters from RANDOMBLOB(16). The
               ' task index is used both as the row's own index and as its parent link, and the
               ' quantity is 1. IsMinute and PosOnScreen are written as integer text.
               BasicSQLcmd.CommandText = "INSERT INTO BoQ (BoQGuid, BoQHexIndex, BOQLinkedToParent, BoQLabel, BoQIsAMinute, BoQPosOnScreen, BoQQuantity) Values(HEX(RANDOMBLOB(16)), @TaskIndex, @TaskIndex, @Label, " &
                  IsMinute.ToString & ", " & PosOnScreen.ToString & ", 1)"
               BasicSQLcmd.ExecuteNonQuery()
               Finished = True
            Catch ex As Exception
               ' On failure the command is disposed and the exception is rethrown, so the loop
               ' runs only once either way.
               BasicSQLcmd.Dispose()
               Throw
            End Try
         End While


         'Add a bloc minutes if the task isMinute = 1
         If IsMinute <> 0 Then
            ' Every minute task receives a header line numbered 0.
            BasicSQLcmd.CommandText = "INSERT INTO Minutes (Guid, TaskIndex, LineNumber, Description) Values (HEX(RANDOMBLOB(16)), @TaskIndex, 0, 'TASK HEADER')"
            BasicSQLcmd.ExecuteNonQuery()
         End If

         If Not lastRowGoesToMinutes AndAlso IsMinute <> 0 Then
            BasicSQLcmd.CommandText = "INSERT INTO Minutes (Guid, TaskIndex, LineNumber, Description) Values (HEX(RANDOMBLOB(16)), @TaskIndex, 1, '')"
            BasicSQLcmd.ExecuteNonQuery()
         End If

         BasicSQLcmd.Dispose()

      End Sub

      'To create a minute
      Private Sub CreateMinuteRow(TaskIndex As String, rowIndex As Integer)

         'Add a task
         Dim BasicSQLcmd As New SQLite.SQLiteCommand("", Myestimate.EstimateConnection)
         BasicSQLcmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)

         Threading.Thread.Sleep(1)

         Dim Finished As Boolean = False
         While Not Finished
            Try
               ' rowIndex becomes the LineNumber, so the caller picks the line position and its
               ' uniqueness.
               BasicSQLcmd.CommandText = "INSERT INTO Minutes (Guid, TaskIndex, LineNumber, Description) Values (HEX(RANDOMBLOB(16)), @TaskIndex, " & rowIndex.ToString & ", '')"
               BasicSQLcmd.ExecuteNonQuery()
               Finished = True
            Catch ex As Exception
               BasicSQLcmd.Dispose()
               Throw
            End Try
         End While

         BasicSQLcmd.Dispose()

      End Sub

      ' Settings for Rapsodie
      Friend Sub SettingsRapsodie()
         ' Shared partner settings dialog, opened modally in the RAPSODIE mode and disposed after
         ' it closes.
         Dim settingsRapsodieForm As New frmSettingsPartnersType1("RAPSODIE", Myestimate.MyAPI)
         settingsRapsodieForm.ShowDialog()
         settingsRapsodieForm.Dispose()
      End Sub

      ' To import from Rapsodie
      Friend Sub ImportFromRapsodie()

         'File structure: reference; quantity; description
         'We need to be sure that QDV is configured properly for Rapsodie
         'Then we can import from the file selected basing on the database selected

         ' Check if a reference is selected from the estimate
         Dim ReferenceSelObjectLabel As String = ""
         Dim FirstRowSel As Integer = 0
         Dim LastRowSel As Integer = 0
         Dim IsSelectionOK As Boolean = False
         Try
            ' An exception from the selection check counts as no valid selection, and the import
            ' then exits without a message.
            If Me.frmEstimate.clMinutes.CheckSelection(ReferenceSelObjectLabel, FirstRowSel, LastRowSel, False, 0) = clMinutes.TypeOfSelection.OK Then IsSelectionOK = True
         Catch ex As Exception
            IsSelectionOK = False
         End Try

         If Not IsSelectionOK Then
            Exit Sub
         End If

         ' Check the existence of Rapsodie.inf to know the context of running
         If Not IO.Directory.Exists(CommonUtility.ApplicationStartupPath & "\Additional Software") Then
            MsgBox(My.Resources.Resources.MissingAdditionalSoftware, MsgBoxStyle.Critical, My.Resources.Resources.UnableToFindInfoForFunction)
            Exit Sub
         End If
         Dim FullPathToRapsodieInf As String = ""
         ' The copy in the startup folder takes precedence over the one in the user profile.
         If File.Exists(CommonUtility.ApplicationStartupPath & "\Additional Software\Rapsodie.inf") Then
            FullPathToRapsodieInf = CommonUtility.ApplicationStartupPath & "\Additional Software\Rapsodie.inf"
         ElseIf File.Exists(Myestimate.MyAPI.GetUserProfilePath & "Rapsodie.inf") Then
            FullPathToRapsodieInf = Myestimate.MyAPI.GetUserProfilePath & "Rapsodie.inf"
         End If

         If FullPathToRapsodieInf = "" Then
            MsgBox(My.Resources.Resources.RapsodieInfIsMissing, MsgBoxStyle.Critical, My.Resources.Resources.UnableToFindInfoForFunction)
            Exit Sub
         End If


         ' Now reading the parameters of the Rapsodie Session
         Dim myReadingFlux As New StreamReader(FullPathToRapsodieInf)
         Dim DatabasePathNumber As Integer = 0
         Dim DatabaseName As String = ""
         Dim NeedImportArticles As Boolean = False ' We check if we need to import the articles in the articles table
         Dim NeedComputeCosts As Boolean = False ' We check if we need to compute the costs

         While Not myReadingFlux.EndOfStream
            ' Each line is split on "=". Only lines with exactly two parts are used, so a value
            ' containing "=" is ignored. Keys and the YES value are compared case-insensitively.
            Dim ArgumentSplitted As String() = Split(Trim(myReadingFlux.ReadLine), "=")
            If Not IsNothing(ArgumentSplitted) AndAlso ArgumentSplitted.Length = 2 Then
               Dim ArgumentUpCased As String = Trim(ArgumentSplitted(0).ToUpper)

               Select Case ArgumentUpCased
                  Case "PATH_NUMBER"
                     Try
                        ' A non-numeric PATH_NUMBER leaves 0, which the range check below rejects.
                        DatabasePathNumber = Trim(ArgumentSplitted(1))
                     Catch ex As Exception

                     End Try

                  Case "DATABASE_NAME"
                     DatabaseName = Trim(ArgumentSplitted(1))

                  Case "IMPORT_ARTICLES"
                     If Trim(ArgumentSplitted(1)).ToUpper = "YES" Then NeedImportArticles = True

                  Case "COMPUTE_COSTS"
                     If Trim(ArgumentSplitted(1)).ToUpper = "YES" Then NeedComputeCosts = True

               End Select

            End If
         End While
         myReadingFlux.Close()

         ' The database path number must be 1 to 100 and a database name must be given, otherwise
         ' nothing is imported.
         If DatabasePathNumber < 1 Or DatabasePathNumber > 100 Or DatabaseName = "" Then
            MsgBox(My.Resources.Resources.NeedValidPathAndDBName & " " & FullPathToRapsodieInf, MsgBoxStyle.Critical, My.Resources.Resources.WrongInformation)
            Exit Sub
         End If

         ' File to browse for
         Dim browseFileDialog As New OpenFileDialog
         browseFileDialog.Title = My.Resources.Resources.ImportFromRapsodie
         Dim filterValue As String = My.Resources.Resources.RapsodieListOfRefs
         browseFileDialog.Filter = filterValue
         browseFileDialog.CheckFileExists = True
         ' The dialog result is not checked. Cancelling leaves FileName empty, which the test
         ' below treats as nothing to do.
         browseFileDialog.ShowDialog()
         If browseFileDialog.FileName <> "" AndAlso File.Exists(browseFileDialog.FileName) Then
            Dim Separator As String = vbTab
            ' Tab-separated by default, with semicolons for .csv files.
            If System.IO.Path.GetExtension(browseFileDialog.FileName).ToLower.ToString = ".csv" Then Separator = ";"

            Dim FileReader As StreamReader = Nothing
            Dim ContainsReference As Boolean = False
            Dim ImportMin As New QDAPI.Estimate.ImportMinutesImage
            Try
               FileReader = New StreamReader(browseFileDialog.FileName)
               Dim CountOfLine As Integer = 0
               While Not FileReader.EndOfStream
                  Dim LineRead As String = FileReader.ReadLine
                  CountOfLine += 1

                  ' The first three lines are treated as a header and skipped.
                  If CountOfLine <= 3 Then
                     Continue While
                  End If

                  Dim ColumnsSplited As String() = Split(LineRead, Separator)
                  ' Lines need at least three fields: reference, quantity and description. Extra
                  ' fields are ignored.
                  If ColumnsSplited.Length > 2 Then
                     Dim MinuteInfo As New Dictionary(Of String, Object)
                     MinuteInfo.Add("Reference", ColumnsSplited(0).Trim)
                     Try
                        ' CDbl parses with the current culture. An invalid quantity triggers a
                        ' warning and is imported as 0.
                        MinuteInfo.Add("Quantity", CDbl(ColumnsSplited(1)))
                     Catch ex As Exception
                        MsgBox(My.Resources.Resources.InvalidQuantityForReference & " " & ColumnsSplited(0).Trim, MsgBoxStyle.Exclamation)
                        MinuteInfo.Add("Quantity", 0.0)
                     End Try

                     MinuteInfo.Add("Description", ColumnsSplited(2).Trim)
                     ' Every reference from the file uses the single database path and name read
                     ' from Rapsodie.inf.
                     MinuteInfo.Add("DatabasePath", DatabasePathNumber)
                     MinuteInfo.Add("DatabaseSource", DatabaseName)

                     Dim MinuteImg As New QDAPI.Estimate.ImportMinutesImage.ImportMinutesImg
                     MinuteImg.Fields = MinuteInfo
                     ImportMin.Minutes.Add(MinuteImg)

                     ContainsReference = True
                  End If
               End While
            Catch exc As Exception
               ' A read error shows its message, but references collected before the error are
               ' still imported below.
               MsgBox(exc.Message, MsgBoxStyle.Exclamation)
            Finally
               If Not IsNothing(FileReader) Then FileReader.Close()
            End Try

            If ContainsReference Then
               ' The article import and cost computation flags come straight from Rapsodie.inf.
               Me.clMinutes.InsertDataToMinutes(ImportMin, NeedImportArticles, NeedComputeCosts)

            Else
               MsgBox(String.Format(My.Resources.Resources.ContainsNoReference, browseFileDialog.FileName), MsgBoxStyle.Exclamation)
            End If

         End If


      End Sub

      ' To import from ElecCalc
      Friend Sub ImportFromElecCalc()
         ' Nothing means a message has already been shown, either for a missing or broken ElecCalc
         ' setup or for a read error.
         Dim TraceSoftware As List(Of TraceObject) = GetInfoForTraceSoftware(False)

         If IsNothing(TraceSoftware) Then
            Exit Sub
         End If

         ' Check if a reference is selected from the estimate
         Dim ReferenceSelObjectLabel As String = ""
         Dim FirstRowSel As Integer = 0
         Dim LastRowSel As Integer = 0
         Dim IsSelectionOK As Boolean = False
         Try
            If Me.frmEstimate.clMinutes.CheckSelection(ReferenceSelObjectLabel, FirstRowSel, LastRowSel, False, 0) = clMinutes.TypeOfSelection.OK Then IsSelectionOK = True
         Catch ex As Exception
            IsSelectionOK = False
         End Try

         If Not IsSelectionOK Then
            Exit Sub
         End If


         ' File to browse for
         Dim browseFileDialog As New OpenFileDialog
         browseFileDialog.Title = My.Resources.Resources.ImportFromeleccalc
         Dim filterValue As String = My.Resources.Resources.eleccalcListOfRef
         browseFileDialog.Filter = filterValue
         browseFileDialog.CheckFileExists = True
         browseFileDialog.ShowDialog()
         If browseFileDialog.FileName <> "" AndAlso File.Exists(browseFileDialog.FileName) Then
            Dim eleccalcWkbook As IWorkbook = SpreadsheetGear.Factory.GetWorkbookSet.Workbooks.Open(browseFileDialog.FileName)
            Dim eleccalcWsheet As IWorksheet = eleccalcWkbook.Worksheets(0)
            Dim ImportMin As New QDAPI.Estimate.ImportMinutesImage
            Dim DbResolved As New Dictionary(Of String, Integer)
            Dim LineCounter As Integer = 0

            ' Data starts on the seventh row. Column 0 holds the ElecCalc database code, 1 the
            ' reference, 2 the quantity and 3 the description. Rows with a blank reference are
            ' skipped.
            For i As Integer = 6 To eleccalcWsheet.UsedRange.RowCount - 1
               Dim refValue As String = eleccalcWsheet.Cells(i, 1).Text.Trim
               If refValue <> "" Then
                  'Checking
                  Dim dbNameCode As String = eleccalcWsheet.Cells(i, 0).Text.Trim
                  Dim QtyValue As Double = 0.0
                  Try
                     ' A non-numeric quantity silently stays 0.
                     QtyValue = CDbl(eleccalcWsheet.Cells(i, 2).Value)
                  Catch ex As Exception

                  End Try
                  Dim descr As String = eleccalcWsheet.Cells(i, 3).Text.Trim

                  Dim MinuteInfo As New Dictionary(Of String, Object)
                  MinuteInfo.Add("Reference", refValue)
                  MinuteInfo.Add("Quantity", QtyValue)
                  MinuteInfo.Add("Description", descr)

                  ' The first case-insensitive match on the ElecCalc name sets the database. With
                  ' no match, DatabasePath and DatabaseSource stay absent from the entry.
                  For Each tobj In TraceSoftware
                     If tobj.NameAtTrace.ToLower = dbNameCode.ToLower Then
                        MinuteInfo.Add("DatabasePath", tobj.PathAtQDV)
                        MinuteInfo.Add("DatabaseSource", tobj.NameAtQDV & ".qdb")
                        Exit For
                     End If
                  Next

                  Dim MinuteImg As New QDAPI.Estimate.ImportMinutesImage.ImportMinutesImg
                  MinuteImg.Fields = MinuteInfo
                  ImportMin.Minutes.Add(MinuteImg)
                  LineCounter += 1

               End If
            Next

            ' Only the workbook's first sheet was read, and the workbook is closed before the
            ' import runs.
            eleccalcWkbook.Close()

            If LineCounter > 0 Then
               ' ElecCalc imports always import articles and compute costs.
               Me.clMinutes.InsertDataToMinutes(ImportMin, True, True)
            Else
               MsgBox(String.Format(My.Resources.Resources.ContainsNoReference, browseFileDialog.FileName), MsgBoxStyle.Exclamation)
            End If

         End If

      End Sub

      'Settings for elec calc
      Friend Sub SettingsElecCalc()
         ' Passing True only reports whether the configuration is valid. The returned list is not
         ' used.
         GetInfoForTraceSoftware(True)
      End Sub

      'Get info for elec calc
      Structure TraceObject
         ''' <summary>
         ''' Trace Software's name
         ''' </summary>
         ''' <remarks></remarks>
         Public NameAtTrace As String
         ''' <summary>
         ''' LorsaTro DB name
         ''' </summary>
         ''' <remarks></remarks>
         Public NameAtQDV As String
         ''' <summary>
         ''' LorsaTro database path location
         ''' </summary>
         ''' <remarks></remarks>
         Public PathAtQDV As Integer
      End Structure

      'Get the information for the Trace Software as mentionned in ElecCalc
      ' True: only shows whether the configuration is valid, False: reads the list of databases
      Private Function GetInfoForTraceSoftware(ForInfoOnly As Boolean) As List(Of TraceObject)
         ' Any exception is shown to the user and the function returns Nothing.
         Try
            Dim Everything_ok As Boolean = False
            Dim Path_Eleccalc_Location As String = ""

            ' The ElecCalc data folder is read from the registry value "data" under SOFTWARE\Trace
            ' Software\elec calc.
            Dim RegistryValue As Object = CommonUtility.AccessRegistry.ReadAKeyLMQDV("SOFTWARE\Trace Software\elec calc", "data")
            If Not IsNothing(RegistryValue) Then Path_Eleccalc_Location = CStr(RegistryValue)

            If Path_Eleccalc_Location <> "" Then
               'Checking if everything is ok with eleccalc
               Try
                  ' The setup counts as valid only when List_Of_Manufacturers.xlsx exists in that
                  ' folder.
                  If File.Exists(Path_Eleccalc_Location & "\List_Of_Manufacturers.xlsx") Then
                     Everything_ok = True
                  End If
               Catch ex As Exception

               End Try

               If Not Everything_ok Then
                  MsgBox(String.Format(My.Resources.Resources.ElecCalcNotConfiguredProperly, Path_Eleccalc_Location, vbNewLine), _
                         MsgBoxStyle.Exclamation, My.Resources.Resources.MissingExcelFile)
                  Return Nothing
               End If

               If Not ForInfoOnly Then
                  ' The mapping workbook is opened only when the list is actually needed.
                  Dim EleccalcRef As IWorkbook = SpreadsheetGear.Factory.GetWorkbook(Path_Eleccalc_Location & "\List_Of_Manufacturers.xlsx")
                  Dim EleccalcWsheet As IWorksheet = EleccalcRef.Worksheets(0)
                  Dim Result As New List(Of TraceObject)

                  ' Row 0 is a header. Each later row gives the ElecCalc name, the local database
                  ' name and the path number, and rows missing either name are skipped.
                  For i As Integer = 1 To EleccalcWsheet.UsedRange.RowCount - 1
                     Dim CurrentElement As New TraceObject
                     Dim TraceName As String = EleccalcWsheet.Cells(i, 0).Text.Trim
                     Dim QDVName As String = EleccalcWsheet.Cells(i, 1).Text.Trim
                     If TraceName <> "" And QDVName <> "" Then
                        Dim QDVpathCode As String = EleccalcWsheet.Cells(i, 2).Text.Trim
                        Dim QDVPathInt As Integer = -1
                        Try
                           ' A path code that is not an integer stays -1. For example, "3" is kept
                           ' as 3, while "abc" or "0" rejects the whole list and returns Nothing.
                           QDVPathInt = CInt(QDVpathCode)
                        Catch ex As Exception

                        End Try
                        If QDVPathInt > 0 Then
                           CurrentElement.NameAtTrace = TraceName
                           CurrentElement.NameAtQDV = QDVName
                           CurrentElement.PathAtQDV = QDVPathInt
                           Result.Add(CurrentElement)
                        Else
                           MsgBox(String.Format(My.Resources.Resources.ExcelFileContainsWrongData, Path_Eleccalc_Location), MsgBoxStyle.Exclamation, My.Resources.Resources.WrongExcelFile)
                           EleccalcRef.Close()
                           Return Nothing
                        End If
                     End If
                  Next

                  EleccalcRef.Close()
                  Return Result

               Else
                  ' Info mode returns Nothing even when the setup is valid, so only the False mode
                  ' yields a list.
                  MsgBox(String.Format(My.Resources.Resources.ApplicationProperlyConfigured, Path_Eleccalc_Location), MsgBoxStyle.Information)
                  Return Nothing
               End If

            Else
               MsgBox(String.Format(My.Resources.Resources.ElecCalcNotFound, Path_Eleccalc_Location), MsgBoxStyle.Exclamation, My.Resources.Resources.ElecCalcNotFoundTitle)
               Return Nothing
            End If

         Catch ex As Exception
            ' After the message the function returns Nothing, so callers see the same result as
            ' for a misconfiguration.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
         End Try
      End Function

      ' to setup devis pilot settings for XLPRO3
      Friend Sub SettingsXLPro3()

         ' Same shared partner settings dialog, opened in the XLPRO mode.
         Dim settingsXpro3Form As New frmSettingsPartnersType1("XLPRO", Myestimate.MyAPI)
         settingsXpro3Form.ShowDialog()
         settingsXpro3Form.Dispose()

      End Sub


   End Class

End Namespace
