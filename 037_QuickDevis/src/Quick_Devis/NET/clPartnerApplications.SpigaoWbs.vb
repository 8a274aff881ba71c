' Rebuilds the open estimate from a WBS returned by a partner application. The user first chooses
' whether every level stays in the BoQ or the last level becomes minutes rows under its parent
' task. Comment lines are then grouped under their chapter or price, and the tree may be wrapped
' under a synthetic root. Inside a transaction the estimate tables are wiped and every node is
' renumbered into a 24-character hex key, with one 3-character group per level. A first numbering
' pass tells leaves from parents, a second pass creates BoQ tasks and reserves minutes rows, and
' later passes write task details, links, forced prices, minutes content and optional extra
' quantity columns. A scratch workbook collects each imported ID with its new key, row number and
' GUID, and is finally saved as an xlsx file and stored inside the estimate.
Imports SpreadsheetGear
Imports System.Data.SQLite
Imports System.IO
Imports LorsaTro.Common
Imports QDAPI
Imports Ixdaza.CommonApi
Imports AlroNia
Imports QDVConnector


Namespace Quick_Devis.NET
    Partial Public Class clPartnerApplications

#Region "SPIGAO"
        ''' <summary>
        ''' Returns False on every cancel, failed check or caught error, and True only after the
        ''' exchange file is stored and the success message shown. Several confirmations are asked
        ''' before anything in the estimate is deleted.
        ''' </summary>
        Private Function populateWBSSpigao(wbsGotFromSpigao As returnedSPIGAOWBS) As Boolean

            ' This field of the partial class is cleared before anything else, so it is Nothing
            ' even when the import is cancelled at the first question.
            _GUIDsVsSPIGAOIDs = Nothing

            Dim reply As MsgBoxResult
            Dim pushLastLevelToMinutes As Boolean
            ' Yes keeps all levels in the WBS (pushLastLevelToMinutes False), No sends the last
            ' level to minutes, and Cancel or closing the box aborts with False.
            reply = MsgBox(String.Format(My.Resources.AllLevelsToWBS, vbCrLf), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, My.Resources.AllLevelsGoToWBS)
            If reply = MsgBoxResult.Yes Then
                pushLastLevelToMinutes = False
            ElseIf reply = MsgBoxResult.No Then
                pushLastLevelToMinutes = True
            Else
                Return False
            End If

            If pushLastLevelToMinutes Then

                ' Minutes mode writes HAS_REFERENCE_IN_BOQ = 1 on every minutes row it creates, so
                ' the estimate must already have a minutes field with that mnemonic; the match
                ' ignores case.
                Dim listMinutesFields As List(Of String) = Myestimate.GetAllMinutesFieldsMnemonics

                Dim hasReferenceInBoQColumnFound As Boolean = False
                For Each colName As String In listMinutesFields
                    If colName.ToUpper = "HAS_REFERENCE_IN_BOQ" Then
                        hasReferenceInBoQColumnFound = True
                        Exit For
                    End If
                Next

                If hasReferenceInBoQColumnFound = False Then
                    MsgBox(String.Format(My.Resources.MissingHasReferenceInBOQColumn, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.MissingColumn)
                    Return False
                End If

                ' Only price lines are checked. The first duplicated or linked one triggers a
                ' single question: Yes leaves the loop and goes on in minutes mode, No aborts.
                ' Links are rebuilt further down only when all levels stay in the WBS.
                For Each rowreturned As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigao.wbs
                    If rowreturned.itemType = returnedSPIGAOWBS.typeOfWBSLine.price Then

                        If rowreturned.isDuplicated OrElse rowreturned.isLinked Then

                            If MsgBox(String.Format(My.Resources.LinksNotWithMinutes, vbCrLf), MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.SomeTasksAreLinked) = MsgBoxResult.Yes Then
                                Exit For
                            Else
                                Return False
                            End If

                        End If

                    End If

                Next
            End If


            'Search for chapters having comments
            '-----------------------------------
            Dim dictModuleStagingAreaHexVsComment As New Dictionary(Of String, List(Of String))
            ' Builds itemID to comment texts. Chapter and price lines open a new owner, comment
            ' lines are appended to the current owner, and any other line type closes the owner so
            ' comments after it are dropped. Example: chapter A, comment c1, comment c2, price B,
            ' comment c3 gives {A: [c1, c2], B: [c3]}. Owners without comments get no entry.
            Dim theCurrentRootChapter As String = ""
            Dim theListOfComments As List(Of String) = Nothing
            For Each rowreturned As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigao.wbs

                If rowreturned.itemType = returnedSPIGAOWBS.typeOfWBSLine.chapter OrElse _
                        rowreturned.itemType = returnedSPIGAOWBS.typeOfWBSLine.price Then

                    'Are we reaching a new root chapter?
                    If theCurrentRootChapter <> "" AndAlso Not IsNothing(theListOfComments) AndAlso _
                                theListOfComments.Count > 0 Then

                        ' Before switching owner, the previous owner's list is stored if it is
                        ' non-empty; the ContainsKey test keeps the first list when an itemID
                        ' comes back.
                        If Not dictModuleStagingAreaHexVsComment.ContainsKey(theCurrentRootChapter) Then
                            dictModuleStagingAreaHexVsComment.Add(theCurrentRootChapter, theListOfComments)
                        End If

                    End If

                    ' The owner and its list are always set together, so a non-empty owner implies
                    ' a non-null list for the Add on comment lines.
                    theCurrentRootChapter = rowreturned.itemID
                    theListOfComments = New List(Of String)

                ElseIf rowreturned.itemType = returnedSPIGAOWBS.typeOfWBSLine.comment Then

                    ' Comments before the first chapter or price, or right after a line of another
                    ' type, have no owner and are skipped.
                    If theCurrentRootChapter <> "" Then theListOfComments.Add(rowreturned.description)


                Else

                    If theCurrentRootChapter <> "" AndAlso Not IsNothing(theListOfComments) AndAlso _
                            theListOfComments.Count > 0 Then

                        If Not dictModuleStagingAreaHexVsComment.ContainsKey(theCurrentRootChapter) Then
                            dictModuleStagingAreaHexVsComment.Add(theCurrentRootChapter, theListOfComments)
                        End If

                    End If

                    theListOfComments = New List(Of String)
                    theCurrentRootChapter = ""
                End If

            Next

            'Last chapter
            If theCurrentRootChapter <> "" AndAlso Not IsNothing(theListOfComments) AndAlso _
                   theListOfComments.Count > 0 Then

                ' The loop stores a list only when the next chapter, price or other line arrives,
                ' so the last owner's comments are stored here.
                If Not dictModuleStagingAreaHexVsComment.ContainsKey(theCurrentRootChapter) Then
                    dictModuleStagingAreaHexVsComment.Add(theCurrentRootChapter, theListOfComments)
                End If

            End If

            'Which column to read quantities from
            '------------------------------------
            Dim frmSelectSourceForVPandScribe As New frmSelectSourceForVPandScribe

            ' The selling price lists play no part in this import, so they are hidden. The form,
            ' both labels and Button2 are narrowed or shifted by the list width plus an 8-pixel
            ' gap.
            frmSelectSourceForVPandScribe.ListBoxSellingPriceWBS.Visible = False
            frmSelectSourceForVPandScribe.ListBoxSellingPricesMinutes.Visible = False

            frmSelectSourceForVPandScribe.Width = frmSelectSourceForVPandScribe.Width - frmSelectSourceForVPandScribe.ListBoxSellingPriceWBS.Width - 8
            frmSelectSourceForVPandScribe.Label1.Width = frmSelectSourceForVPandScribe.Label1.Width - frmSelectSourceForVPandScribe.ListBoxSellingPriceWBS.Width - 8
            frmSelectSourceForVPandScribe.Label2.Width = frmSelectSourceForVPandScribe.Label2.Width - frmSelectSourceForVPandScribe.ListBoxSellingPriceWBS.Width - 8
            frmSelectSourceForVPandScribe.Button2.Left = frmSelectSourceForVPandScribe.Button2.Left - frmSelectSourceForVPandScribe.ListBoxSellingPriceWBS.Width - 8


            If pushLastLevelToMinutes = False Then
                ' In all-levels mode the minutes column choice has no use, so its panel is hidden
                ' and the form height reduced by the panel height.
                frmSelectSourceForVPandScribe.PanelMinutes.Visible = False
                frmSelectSourceForVPandScribe.Height = frmSelectSourceForVPandScribe.Height - frmSelectSourceForVPandScribe.PanelMinutes.Height
            End If


            ' The expanded_boq sheet supplies the columns offered in the form and is scanned again
            ' near the end to find the chosen column's letter.
            Dim wsWBS As IWorksheet = Myestimate.GetWBSWorkbook.Sheets("expanded_boq")
            GetColsToFeedForms(frmSelectSourceForVPandScribe, wsWBS, pushLastLevelToMinutes, True)

            'Most common case
            Dim quantityRepInWBSAlone As Integer = 3
            ' These defaults apply when the dialog is not shown. A value of 3 in
            ' quantityRepInWBSAlone is the case the later checks treat as not repeated in a
            ' separate column, so it disables both the quantity dictionary and the free-column
            ' writes.
            Dim quantityRepInMinutes As String = "QUANTITY"


            'By default, fill quantity in column XX (alphacode actualy) in WBS.
            If Not pushLastLevelToMinutes AndAlso frmSelectSourceForVPandScribe.ListBoxQtyWBS.Items.Count > 0 OrElse _
                        pushLastLevelToMinutes AndAlso frmSelectSourceForVPandScribe.ListBoxQtyWBS.Items.Count > 0 _
                        AndAlso frmSelectSourceForVPandScribe.ListBoxQtyMinutes.Items.Count > 0 Then

                frmSelectSourceForVPandScribe.ShowDialog()
                Dim selectedItemQtyWBS As String = ""
                Dim selectedItemQtyMinutes As String = ""
                Dim validated As String = ""
                If Not IsNothing(frmSelectSourceForVPandScribe) Then
                    ' After ShowDialog the form's public fields carry the outcome: _validated for
                    ' confirmation and the two selected entries.
                    validated = frmSelectSourceForVPandScribe._validated
                    selectedItemQtyWBS = frmSelectSourceForVPandScribe._selectedItemQtyWBS

                    If pushLastLevelToMinutes Then
                        selectedItemQtyMinutes = frmSelectSourceForVPandScribe._selectedItemQtyMinutes
                    End If

                Else
                    Return False
                End If

                ' An empty _validated means the dialog was closed without confirming, which aborts
                ' before anything is changed.
                If validated = "" Then
                    If Not IsNothing(frmSelectSourceForVPandScribe) Then frmSelectSourceForVPandScribe.Dispose()
                    Return False
                End If

                If Not IsNothing(frmSelectSourceForVPandScribe) Then frmSelectSourceForVPandScribe.Dispose()

                ' The number is the trimmed last ten characters of the chosen WBS entry; an entry
                ' ending in "        12" gives 12. The entry must be at least ten characters long,
                ' since Substring throws otherwise and this line sits outside the Try block.
                quantityRepInWBSAlone = CInt(selectedItemQtyWBS.Substring(selectedItemQtyWBS.Length - 10).Trim)

                If pushLastLevelToMinutes Then
                    ' The minutes column mnemonic is the trimmed last 100 characters of the chosen
                    ' entry, so the entries carry the mnemonic right-aligned in that width.
                    quantityRepInMinutes = selectedItemQtyMinutes.Substring(selectedItemQtyMinutes.Length - 100).Trim
                End If


            End If

            ' DefaultButton2 makes No the default, and anything other than an explicit Yes aborts
            ' before data is touched.
            If MsgBox(String.Format(My.Resources.EstimateAboutToBeOverwrittenConfirmSPIGAO, vbCrLf), _
                      MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2, My.Resources.EstimateWillBeOverwritten) <> MsgBoxResult.Yes Then Return False

            Dim frm As New frmProgress
            ' The maximum budgets the per-row increments of the later loops: 1 in the numbering
            ' pass, 3 in the task pass and, in minutes mode, 1 more in the minutes pass. It adds
            ' 35 for the fixed steps. Example: 100 lines in minutes mode give 100 * 5 + 35 = 535.
            frm.ProgressBar.Maximum = (wbsGotFromSpigao.wbs.Count * If(pushLastLevelToMinutes = False, 4, 5)) + 35
            ' Set before any work, so the estimate stays flagged for saving even if a later step
            ' aborts.
            Myestimate.MustBeSaved = True
            frm.LabelMain.Text = My.Resources.BuildingFileFromSPIGAO
            frm.LabelSecond.Text = My.Resources.Initializing
            frm.Show()
            frm.Refresh()

            ' One command object is reused for every SQL statement below by swapping CommandText
            ' and parameters; the Finally block disposes it.
            Dim efCmd As New SQLiteCommand("", Myestimate.EstimateConnection)

            Dim hasOneOrMoreTaskWithSellingPrice As Boolean = False

            Try
                ' wb is the exchange workbook. Each row from 1 upward holds itemID, new key,
                ' minutes row number (0 for BoQ rows), the tag WBS or MINUTES, and later the GUID.
                ' Row 0 stays empty because i is incremented before each write.
                Dim wb As IWorkbook = factory.GetWorkbook

                Dim wsWB As IWorksheet = wb.Worksheets(0)
                wb.WorkbookSet.BackgroundCalculation = False

                ' Only chapter and price lines count here: maxLevels becomes the deepest itemLevel
                ' and depthLevel1 the number of level-1 rows.
                Dim maxLevels As Integer = 0
                Dim depthLevel1 As Integer = 0

                For Each rowreturned As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigao.wbs

                    If rowreturned.itemType = returnedSPIGAOWBS.typeOfWBSLine.chapter OrElse _
                            rowreturned.itemType = returnedSPIGAOWBS.typeOfWBSLine.price Then

                        If rowreturned.itemLevel > maxLevels Then maxLevels = rowreturned.itemLevel

                        If rowreturned.itemLevel = 1 Then depthLevel1 += 1

                    End If

                Next

                ' wbsGotFromSpigaoNEW holds the rows that are numbered and written; the original
                ' list is still read for the duplicate scan and the metadata.
                Dim wbsGotFromSpigaoNEW As New returnedSPIGAOWBS()

                'The created WBS will be inserted AFTER.


                'FOR HOR PAR, WE NEED TO CONGENER EVERYTHING UNDER A SINGLE CHAPTER NAMED "@@".
                '-------------------------------------------------------------------------------

                'The idea is to create something like this.

                '0--- Root level (ComplexLabel: @). If more than one root ones: Congenering.
                '1-----Congener level (ComplexLabel: @@). Adding a line. Either chapter or price but only one level, whatever is the depth ! 
                '2-------Rest of the levels in SPIGAO 


                ' So we give a complexLabel to lines having level 1 (only if there is more than one root line OR if depth is < 2).
                ' We then increase depth of the levels (including the price lines level 1). 
                ' WE CREATE NOW ANOTHER LINE (IF NEEDED) AFTER THE EXTREMLY FIRST LINE NAMED @@ WITH LEVEL 2 AND AS PARENT: THE PARENT OF ANY LINE LEVEL <= 2.

                If depthLevel1 > 1 OrElse maxLevels < 2 Then

                    'if user just press delete the most external chapter, one line might be level 2 only

                    'We add the extremely first line first (No parent obviously)
                    '-----------------------------------------------------------
                    Dim indexCurrent As Integer = 0
                    ' Wrapping happens when there are several level-1 rows or the tree is flat.
                    ' The synthetic [@] chapter becomes the single level-1 row, which the
                    ' numbering needs because every level-1 row receives the same key 001 followed
                    ' by zeros. Example: chapters A and B at level 1 with prices at level 2 become
                    ' [@] > A, B > prices, and maxLevels goes from 2 to 3.
                    Dim curID As String = "[@]"
                    Dim firstRow As New returnedSPIGAOWBS.returnedSPIGAOWBSItem
                    firstRow.description = "" 'We don't need a description. Anyway it won't be used as it is a blanck task (as this is a price task, as seen).
                    firstRow.itemID = curID
                    firstRow.itemType = returnedSPIGAOWBS.typeOfWBSLine.chapter
                    firstRow.itemQuantity = 1
                    firstRow.itemLevel = 1
                    indexCurrent += 1
                    wbsGotFromSpigaoNEW.wbs.Add(firstRow)
                    maxLevels += 1

                    'A second line?
                    If maxLevels = 2 AndAlso pushLastLevelToMinutes Then

                        ' In minutes mode a flat list (original maxLevels 1, now 2) gets a second
                        ' synthetic level [@][@] under [@]. The prices then end at level 3 with a
                        ' BoQ parent to hold them as minutes. Example: five level-1 prices become
                        ' [@] > [@][@] > five prices at level 3.
                        Dim firstRowChapSpigao As New returnedSPIGAOWBS.returnedSPIGAOWBSItem
                        firstRowChapSpigao.description = ""
                        curID = "[@][@]"
                        firstRowChapSpigao.itemID = curID
                        firstRowChapSpigao.itemType = returnedSPIGAOWBS.typeOfWBSLine.chapter
                        firstRowChapSpigao.itemQuantity = 1
                        firstRowChapSpigao.itemLevel = 2
                        indexCurrent += 1
                        firstRowChapSpigao.itemParent = "[@]"
                        wbsGotFromSpigaoNEW.wbs.Add(firstRowChapSpigao)
                        maxLevels += 1

                    End If

                    ' Every original row, comment lines included, is moved down by indexCurrent (1
                    ' or 2), and former level-1 rows are attached to the last synthetic row,
                    ' curID.
                    For Each aNewRowToIncrementLevel As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigao.wbs
                        If aNewRowToIncrementLevel.itemLevel = 1 Then aNewRowToIncrementLevel.itemParent = curID
                        aNewRowToIncrementLevel.itemLevel += indexCurrent
                        wbsGotFromSpigaoNEW.wbs.Add(aNewRowToIncrementLevel)
                    Next

                Else

                    'Nothing special. We just transfer the oldWBS objects into a new one.
                    For Each aNewRowWithNoNeedToIncrementLevel As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigao.wbs
                        ' With a single level-1 row and at least two levels, the rows are taken
                        ' over unchanged.
                        wbsGotFromSpigaoNEW.wbs.Add(aNewRowWithNoNeedToIncrementLevel)
                    Next

                End If


                ' After wrapping, minutes mode needs at least three levels so that leaves sit
                ' under a parent below the root. A single root chapter with prices at level 2
                ' (maxLevels 2, no wrapping) stops here.
                If maxLevels < 3 And pushLastLevelToMinutes Then  'Which means maxlevels = 2 as we added one level to get 2, if it should be
                    MsgBox(String.Format(My.Resources.ProjectHasLessThan2Levels, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.CannotPushLastLevelToMinutes)
                    Return False
                End If

                ' Each level takes 3 hex characters of the 24-character key, so 8 levels is the
                ' most a key can hold (8 x 3 = 24). Synthetic levels count toward this limit.
                If maxLevels > 8 Then
                    MsgBox(My.Resources.NoMoreThan8Levels, MsgBoxStyle.Critical, My.Resources.TooManyDepthLevels)
                    Return False
                End If


                frm.ProgressBar.Value = 8
                frm.LabelSecond.Text = My.Resources.DeletingFullContent
                frm.Refresh()

                ' The deletions, structure rebuild, task creation and global variables run inside
                ' this transaction. It is committed before task contents are written, so steps
                ' after the commit are not undone by a rollback.
                Myestimate.BeginTransaction("", False)

                'Delete all the content
                '----------------------
                Dim dictSPIGAOIDVsBasicNumber As New Dictionary(Of String, String)
                ' leavesOnly collects itemIDs of chapters and prices without chapter or price
                ' descendants, and leavesOnlyWithOneLevelMore those with at least one.
                ' dictSPIGAOIDVsBasicNumber, just above, maps itemID to its 24-character key.
                Dim leavesOnly As New List(Of String)
                Dim leavesOnlyWithOneLevelMore As New List(Of String)
                ' Used in minutes mode only: itemIDs of rows that directly hold at least one leaf.
                ' These rows stay full tasks, and their leaves become their minutes rows.
                Dim leavesOnlyWith_OneMoreLevel_ThatWeNeedCreates As New List(Of String)
                ' Used in minutes mode only: maps a leaf's itemID to "key-NNNN", the holder task's
                ' key plus a 4-digit minutes row number.
                Dim dictTransformSPIGAOIDVsNewID As New Dictionary(Of String, String)

                ' i is the last written row of the exchange workbook and is shared by the BoQ
                ' writes and the minutes writes.
                Dim i As Integer = 0

                Try
                    ' Minutes and BoQ deletions are not guarded, so a failure there goes to the
                    ' Catch and rolls back. The other tables are cleared one by one, and an error
                    ' on any of them is ignored.
                    efCmd.CommandText = "Delete from Minutes;"
                    efCmd.ExecuteNonQuery()

                    efCmd.CommandText = "Delete From BoQ;"
                    efCmd.ExecuteNonQuery()

                    efCmd.CommandText = "Delete From DataBoQFreeCols;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From LocalVars;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From DataMinutesMT;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From DataMinutesWF;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From DataMinutesPL;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From DataMinutesPLDetail;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From SharedGUIDs;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From VarsUsage;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From VersionWBSInfo;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try


                    efCmd.CommandText = "Delete From Versions;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    efCmd.CommandText = "Delete From DataMinutesExtended;"
                    Try
                        efCmd.ExecuteNonQuery()
                    Catch
                    End Try

                    frm.ProgressBar.Value = 4
                    frm.LabelSecond.Text = My.Resources.BuildingStructure
                    frm.Refresh()

                    ' Initialize runs after the wipe and before any task is created.
                    Myestimate.Initialize(False)

                    'Create chapters

                    frm.LabelSecond.Text = "Creating chapters and tasks..."
                    frm.Refresh()

                    ' Basic tasks with fixed keys at indexes -1 and -2 are recreated when the
                    ' estimate has the DatabaseOfEstimate or Hat flag, before the imported rows
                    ' take indexes from 1.
                    If Myestimate.DatabaseOfEstimate = True Then CreateBasicTask("YYYYYYYYYYYYYYYYYYYYYYYY", "BASE", 1, -1, False)
                    If Myestimate.Hat = True Then CreateBasicTask("ZZZZZZZZZZZZZZZZZZZZZZZZ", "Overhead", 1, -2, False)


                    'BUILDING GLOBAL GUID HEXDECA NUMBERS

                    Dim idx(9) As Integer

                    'First loop on the whole WBS grabbing chapters
                    For Each aROW As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigaoNEW.wbs

                        ' First numbering pass, over chapters and prices only: it gives every row
                        ' a provisional key so the tree shape can be read from key prefixes.
                        Select Case aROW.itemType
                            Case returnedSPIGAOWBS.typeOfWBSLine.chapter, returnedSPIGAOWBS.typeOfWBSLine.price

                                Dim hexaVal As String = ""

                                If aROW.itemLevel = 1 Then
                                    hexaVal = "001000000000000000000000"
                                Else

                                    ' The parent must already be numbered, that is, appear earlier
                                    ' in the list. Otherwise the lookup throws and the transaction
                                    ' is rolled back.
                                    Dim hexaParent As String = QDAPI.CommonFunctions.GetSignificantPart(dictSPIGAOIDVsBasicNumber(aROW.itemParent))

                                    idx(aROW.itemLevel) += 1
                                    ' The child's key is the parent's significant part plus a
                                    ' 3-digit hex counter, padded with zeros and cut to 24
                                    ' characters. Example: if the parent's significant part is
                                    ' 001, its second child gets 001002 followed by 18 zeros, and
                                    ' its eleventh child ends in the group 00B.
                                    hexaVal = (hexaParent & Hex(idx(aROW.itemLevel)).PadLeft(3, CType("0", Char)) & "000000000000000000000000").Substring(0, 24)

                                End If

                                ' Add throws on a repeated itemID, so each chapter or price itemID
                                ' must be unique.
                                dictSPIGAOIDVsBasicNumber.Add(aROW.itemID, hexaVal)

                                For m As Integer = aROW.itemLevel + 1 To 9
                                    idx(m) = 0
                                Next

                        End Select

                    Next


                    'TREING WBS TO KNOW WHETHER A GIVEN TASK IS A PARENT OR NOT

                    Dim arrayHexaVal(dictSPIGAOIDVsBasicNumber.Count - 1) As String
                    ' The reverse map needs unique keys. The single level-1 row ensured by the
                    ' wrapping keeps 001 followed by zeros from appearing twice.
                    Dim dictHexaBasicNumVsSPIGAOID As New Dictionary(Of String, String)

                    'Reversing the dictionnary to be able to query it later.
                    For Each clePaire As KeyValuePair(Of String, String) In dictSPIGAOIDVsBasicNumber
                        dictHexaBasicNumVsSPIGAOID.Add(clePaire.Value, clePaire.Key)
                    Next

                    ' arrayHexaVal is filled in the dictionary's enumeration order. The leaf test
                    ' below relies on that order matching the row order, where a node's
                    ' descendants follow it directly.
                    Dim ii As Integer = 0
                    'Feeding values into a string array then sort it.
                    For Each strHexaVal As String In dictSPIGAOIDVsBasicNumber.Values
                        arrayHexaVal(ii) = strHexaVal
                        ii += 1
                    Next

                    'We need a reverse list to be able to handle parents that contain more than 10 SON-tasks
                    'As "010" is inferior to "00A" in ascendant order, we would consider at first, chapters "01" as parents instead of "0A". Before we reach "0A", "01" would become @ level 2, a leaf and so will be inserted in the minutes. So therefore ...
                    'This will except chapters with more than 245 children (sorry about that)
                    Dim searchedHexaHexa As String
                    Dim solveBUG As Boolean

                    ' Leaf test: each key is compared with the keys after it. If a longer key
                    ' sharing its significant part follows, the row has children. Example: with
                    ' 001, 001001, 001001001, 001002, the row 001001 has a child, while 001001001
                    ' is a leaf because 001002 does not start with its significant part.
                    For iLeaf As Integer = 0 To dictSPIGAOIDVsBasicNumber.Count - 1

                        'We will loop on the entire array and stop as soon as a hexa cannot be anymore parent of searchedHexa.
                        searchedHexaHexa = arrayHexaVal(iLeaf)

                        'Must put the WBS node imported from SPIGAO into the flat array
                        '--------------------------------------------------------------
                        Dim initialParentHexa As String = QDAPI.CommonFunctions.GetSignificantPart(searchedHexaHexa)

                        solveBUG = False

                        For jjj As Integer = iLeaf + 1 To dictSPIGAOIDVsBasicNumber.Count - 1
                            Dim potentialParentHexa As String = QDAPI.CommonFunctions.GetSignificantPart(arrayHexaVal(jjj))

                            ' Once a key no longer starts with this row's significant part, no
                            ' later key can be a descendant, so the scan stops.
                            If Not potentialParentHexa.StartsWith(initialParentHexa) Then Exit For

                            If potentialParentHexa.Length > initialParentHexa.Length Then
                                solveBUG = True
                                Exit For
                            End If
                        Next

                        ' Rows with children go to leavesOnlyWithOneLevelMore and the others to
                        ' leavesOnly, so each numbered chapter and price lands in exactly one of
                        ' the two lists.
                        If Not solveBUG Then
                            leavesOnly.Add(dictHexaBasicNumVsSPIGAOID(searchedHexaHexa))
                        Else
                            leavesOnlyWithOneLevelMore.Add(dictHexaBasicNumVsSPIGAOID(searchedHexaHexa))
                        End If

                    Next

                    Dim parentsWithALeaf As New List(Of String)

                    ' In minutes mode, the parent key of each leaf is found by dropping the leaf's
                    ' last 3-character group and padding back to 24 characters. Each distinct
                    ' parent is mapped back to its itemID. Example: the leaf 001002003 gives the
                    ' parent 001002 followed by 18 zeros.
                    If pushLastLevelToMinutes = True Then

                        For Each la_strHexaVal As String In leavesOnly

                            Dim mytst As String = QDAPI.Common.SignificantPart(dictSPIGAOIDVsBasicNumber(la_strHexaVal))
                            Dim thePatternIdx As String = mytst.Substring(0, mytst.Length - 3) & "000000000000000000000000"
                            thePatternIdx = thePatternIdx.Substring(0, 24)

                            If Not parentsWithALeaf.Contains(thePatternIdx) Then parentsWithALeaf.Add(thePatternIdx)
                        Next

                        For Each aleavesOnlyWith_OneMoreLevel_ThatWeNeedCreates As String In parentsWithALeaf
                            leavesOnlyWith_OneMoreLevel_ThatWeNeedCreates.Add(dictHexaBasicNumVsSPIGAOID(aleavesOnlyWith_OneMoreLevel_ThatWeNeedCreates))

                        Next

                    End If

                    ' Keys are rebuilt in a second pass because leaves sent to minutes no longer
                    ' use a BoQ number, which changes the numbering of their siblings. The map and
                    ' all counters are reset first.
                    Dim taskIndex As Integer = 0
                    dictSPIGAOIDVsBasicNumber.Clear()
                    For j As Integer = 0 To 9
                        idx(j) = 0
                    Next


                    ' previousHexaID is the key of the last task able to hold minutes, and
                    ' lastLevelIndex the last minutes row used under it; the two always move
                    ' together.
                    Dim previousHexaID As String = ""
                    Dim lastLevelIndex As Integer = 0

                    ' Second pass: creates BoQ tasks and reserves minutes rows, and advances the
                    ' progress bar by the 1 per row counted in the maximum.
                    For Each aROW As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigaoNEW.wbs


                        frm.ProgressBar.Value += 1
                        frm.Refresh()

                        Select Case aROW.itemType
                            Case returnedSPIGAOWBS.typeOfWBSLine.chapter, returnedSPIGAOWBS.typeOfWBSLine.price

                                ' In minutes mode a leaf becomes a minutes row of the most recent
                                ' holder task. Row 1 is not created here, only rows from 2 upward,
                                ' and each comment of the leaf reserves one more row after it.
                                ' Example: holder H, leaf L1 with two comments, then leaf L2: L1
                                ' is H-0001, rows 2 and 3 are reserved, L2 is H-0004.
                                If pushLastLevelToMinutes = True AndAlso leavesOnly.Contains(aROW.itemID) Then

                                    lastLevelIndex += 1
                                    If lastLevelIndex > 1 Then CreateMinuteRow(previousHexaID, lastLevelIndex)

                                    ' The "key-NNNN" format, with the hyphen at index 24 and four
                                    ' digits after it, is parsed back by position in the minutes
                                    ' pass.
                                    dictTransformSPIGAOIDVsNewID.Add(aROW.itemID, previousHexaID & "-" & Format(lastLevelIndex, "0000"))

                                    If dictModuleStagingAreaHexVsComment.ContainsKey(aROW.itemID) Then

                                        'Fill the minutes first
                                        '----------------------
                                        For k As Integer = 0 To dictModuleStagingAreaHexVsComment(aROW.itemID).Count - 1

                                            lastLevelIndex += 1
                                            CreateMinuteRow(previousHexaID, lastLevelIndex)

                                        Next

                                    End If


                                Else
                                    ' Rows that stay in the BoQ get their final key by the same
                                    ' rule as the first pass.
                                    Dim newHash As String = ""

                                    If aROW.itemLevel = 1 Then
                                        newHash = "001000000000000000000000"
                                    Else

                                        Dim hexaParent As String = QDAPI.CommonFunctions.GetSignificantPart(dictSPIGAOIDVsBasicNumber(aROW.itemParent))

                                        idx(aROW.itemLevel) += 1
                                        newHash = (hexaParent & Hex(idx(aROW.itemLevel)).PadLeft(3, CType("0", Char)) & "000000000000000000000000").Substring(0, 24)

                                    End If

                                    ' taskIndex counts the BoQ tasks created in this pass and is
                                    ' passed as each task's index.
                                    taskIndex = taskIndex + 1
                                    dictSPIGAOIDVsBasicNumber.Add(aROW.itemID, newHash)

                                    ' The third argument is 0 for rows that keep children in the
                                    ' BoQ and 1 otherwise. In minutes mode, a row holding leaves
                                    ' gets 1 and becomes the current holder, which resets its
                                    ' minutes counter.
                                    If pushLastLevelToMinutes = False Then

                                        If leavesOnlyWithOneLevelMore.Contains(aROW.itemID) Then
                                            CreateBasicTask(newHash, aROW.priceNumer, 0, taskIndex, False)
                                        Else
                                            CreateBasicTask(newHash, aROW.priceNumer, 1, taskIndex, False)
                                        End If
                                    Else

                                        'WE MUST DO CREATE A TASK INSTEAD OF A CHAPTER ONLY IF THE STAGING AREA. 
                                        If leavesOnlyWithOneLevelMore.Contains(aROW.itemID) AndAlso Not leavesOnlyWith_OneMoreLevel_ThatWeNeedCreates.Contains(aROW.itemID) Then
                                            CreateBasicTask(newHash, aROW.priceNumer, 0, taskIndex, False)
                                        Else

                                            CreateBasicTask(newHash, aROW.priceNumer, 1, taskIndex, False)
                                            previousHexaID = newHash
                                            lastLevelIndex = 0

                                        End If

                                    End If


                                    ' Only price rows are recorded in the exchange workbook here,
                                    ' with row number 0 and the WBS tag; their GUID is added after
                                    ' reindexing. The leading apostrophe keeps keys as text rather
                                    ' than numbers.
                                    If aROW.itemType = returnedSPIGAOWBS.typeOfWBSLine.price Then

                                        i = i + 1
                                        wsWB.Cells(i, 0).Value = "'" & aROW.itemID
                                        wsWB.Cells(i, 1).Value = "'" & newHash
                                        wsWB.Cells(i, 2).Value = 0
                                        wsWB.Cells(i, 3).Value = "'WBS"

                                    End If

                                    ' Leaves moved to minutes skip this reset; they have no
                                    ' descendants to renumber.
                                    For j As Integer = aROW.itemLevel + 1 To 9
                                        idx(j) = 0
                                    Next

                                End If


                        End Select

                    Next

                    frm.LabelSecond.Text = My.Resources.WritingGlobalVars
                    frm.ProgressBar.Value += 2
                    frm.Refresh()


                    ' The partner deal and project metadata and the chosen mode are saved as text
                    ' global variables, the mode as YES or NO.
                    Myestimate.WriteGlobalVariable("GLV_SPIGAO_Deal_ID", QDAPI.Estimate.EGlobalVarType.Text, wbsGotFromSpigao.dealID.ToString, QDAPI.Estimate.EGlobalVarAccess.WriteOnly, False, True, False, False)
                    Myestimate.WriteGlobalVariable("GLV_SPIGAO_Project_ID", QDAPI.Estimate.EGlobalVarType.Text, wbsGotFromSpigao.projectID, QDAPI.Estimate.EGlobalVarAccess.WriteOnly, False, True, False, False)
                    Myestimate.WriteGlobalVariable("GLV_SPIGAO_Project_Name", QDAPI.Estimate.EGlobalVarType.Text, wbsGotFromSpigao.projectName, QDAPI.Estimate.EGlobalVarAccess.WriteOnly, False, True, False, False)
                    Myestimate.WriteGlobalVariable("GLV_SPIGAO_Project_Path", QDAPI.Estimate.EGlobalVarType.Text, wbsGotFromSpigao.projectPath, QDAPI.Estimate.EGlobalVarAccess.WriteOnly, False, True, False, False)
                    Myestimate.WriteGlobalVariable("GLV_SPIGAO_Project_Reference", QDAPI.Estimate.EGlobalVarType.Text, wbsGotFromSpigao.projectReference, QDAPI.Estimate.EGlobalVarAccess.WriteOnly, False, True, False, False)
                    Myestimate.WriteGlobalVariable("GLV_SPIGAO_Last_Level_In_Minutes", QDAPI.Estimate.EGlobalVarType.Text, If(pushLastLevelToMinutes, "YES", "NO"), QDAPI.Estimate.EGlobalVarAccess.WriteOnly, False, True, False, False)

                    ' Committing here makes the wipe and the new structure permanent before any
                    ' task content is written.
                    Myestimate.CommitTransaction(False, False)


                Catch ex As Exception

                    ' Any failure inside the block undoes the whole wipe and rebuild, and the user
                    ' sees the exception message.
                    Myestimate.RollbackTransaction(False)
                    MsgBox(My.Resources.CannotBuildEstimateFromSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                    Return False

                End Try

                ' Runs once the structure is committed and before task contents are written.
                Myestimate.OverheadVerifyAndStore(Myestimate.GetOverheadWorkbook, Nothing, False, False)


                'Feed the WBS worksheet
                '----------------------
                Dim wbWBS As IWorkbook = factory.GetWorkbook
                ' wbWBS is a scratch sheet used as a template for each task's memo. Row 14 holds
                ' the task line (ID, level 1, label, description, unit, quantity), comments follow
                ' from row 15, and a closing row repeats ID and 1.
                Dim wsWBSWB As IWorksheet = wbWBS.Worksheets(0)
                wbWBS.WorkbookSet.BackgroundCalculation = False

                frm.LabelSecond.Text = My.Resources.FeedingChaptersAndTasks
                frm.Refresh()

                ' Link numbers are shared across the whole import and formatted with four digits.
                Dim partnerIDStartLinkCounterAt As Integer = 0

                ' Filled only when the user picked a separate WBS quantity column; maps a task key
                ' to its quantity.
                Dim dictBasicHexVsQTyToFillInWBSAlone As New Dictionary(Of String, Double)
                ' Maps the itemID of the first task met in a link group to "key-NNNN", the key and
                ' link number that later members of that group point to.
                Dim dictTransformOrigTaskVsLastLevel As New Dictionary(Of String, String)

                Dim isDealFromSPIGAO As Boolean = False

                ' If any price line in the original list is duplicated, links are built from
                ' duplicatedItems; otherwise they are built from linkedItems.
                For Each aROW As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigao.wbs

                    If aROW.itemType = returnedSPIGAOWBS.typeOfWBSLine.price AndAlso aROW.isDuplicated = True Then isDealFromSPIGAO = True : Exit For

                Next

                For Each aROW As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigaoNEW.wbs

                    frm.ProgressBar.Value += 3
                    frm.Refresh()

                    Select Case aROW.itemType
                        Case returnedSPIGAOWBS.typeOfWBSLine.chapter, returnedSPIGAOWBS.typeOfWBSLine.price

                            ' Leaves sent to minutes are skipped here; the minutes pass writes
                            ' them.
                            If pushLastLevelToMinutes = True AndAlso leavesOnly.Contains(aROW.itemID) Then
                                Continue For
                            End If

                            ' Every remaining chapter or price received a key in the second pass,
                            ' so this lookup finds it.
                            Dim ID As String = dictSPIGAOIDVsBasicNumber(aROW.itemID)

                            Dim taskInfo As New QDAPI.Estimate.TaskInfo

                            taskInfo.Label = aROW.priceNumer
                            taskInfo.Description = aROW.description

                            ' The scratch area is cleared for each row, so the previous row's
                            ' comments and formatting do not carry into this memo.
                            wsWBSWB.Range(0, 0, 500, 6).Clear()
                            Dim gray As SpreadsheetGear.Color = SpreadsheetGear.Color.FromArgb(200, 200, 200)

                            ' Uses the same condition as the third argument 0 in the second pass:
                            ' rows that keep BoQ children get a light gray, bold, dark blue
                            ' description.
                            Dim grayNow As Boolean = False
                            If pushLastLevelToMinutes = False Then
                                If leavesOnlyWithOneLevelMore.Contains(aROW.itemID) Then grayNow = True
                            Else
                                If leavesOnlyWithOneLevelMore.Contains(aROW.itemID) AndAlso Not leavesOnlyWith_OneMoreLevel_ThatWeNeedCreates.Contains(aROW.itemID) Then grayNow = True
                            End If

                            If grayNow Then
                                gray = SpreadsheetGear.Color.FromArgb(230, 230, 230)
                                wsWBSWB.Cells(14, 3).Interior.Color = gray
                                wsWBSWB.Cells(14, 3).Font.Color = SpreadsheetGear.Colors.DarkBlue
                                wsWBSWB.Cells(14, 3).Font.Bold = True

                            End If

                            wsWBSWB.Cells(14, 0).Value = ID
                            wsWBSWB.Cells(14, 1).Value = 1 'ChapterLevel 1
                            wsWBSWB.Cells(14, 2).Value = aROW.priceNumer
                            wsWBSWB.Cells(14, 3).Value = aROW.description
                            wsWBSWB.Cells(14, 3).WrapText = True
                            wsWBSWB.Cells(14, 4).Value = aROW.itemUnit


                            'Write comments
                            '---------------

                            Dim m As Integer = 15
                            ' Comments go from row 15 down in column 3, in dark green italics, and
                            ' m then points to the closing row. Example: two comments fill rows 15
                            ' and 16, and the closing row is 17.
                            If dictModuleStagingAreaHexVsComment.ContainsKey(aROW.itemID) Then

                                Dim listvals As List(Of String) = dictModuleStagingAreaHexVsComment(aROW.itemID)
                                For Each val As String In listvals
                                    wsWBSWB.Cells(m, 3).Value = val
                                    wsWBSWB.Cells(m, 3).Font.Color = SpreadsheetGear.Colors.DarkGreen
                                    wsWBSWB.Cells(m, 3).Font.Italic = True
                                    m += 1
                                Next
                            End If
                            'QUANTITY: We do not write the quantity now but later to avoid bfcache to throw a stackoverflow exception
                            'of course we write the right proportion of a minute only if it is a last-level price without children.
                            wsWBSWB.Cells(m, 0).Value = ID
                            wsWBSWB.Cells(m, 1).Value = 1 ' ChapterLevel 1

                            Dim bytesLine As Byte()
                            ' p.m. rows keep a blank quantity in the memo and pass 1 instead of 0
                            ' to GetBytes2Write2BoqMemo.
                            If Not aROW.isPM Then
                                wsWBSWB.Cells(14, 5).Value = aROW.itemQuantity
                                bytesLine = GetBytes2Write2BoqMemo(wsWBSWB, 14, 0)

                            Else
                                wsWBSWB.Cells(14, 5).Value = ""
                                bytesLine = GetBytes2Write2BoqMemo(wsWBSWB, 14, 1)

                            End If

                            Dim hasLink As Boolean = False
                            Dim hasSellingPrice As Boolean = False

                            'NOT NEEDED TO CHECK PARENT IS SELLING PRICE...
                            '----------------------------------------------
                            If pushLastLevelToMinutes = False AndAlso aROW.itemType = returnedSPIGAOWBS.typeOfWBSLine.price Then

                                If Not isDealFromSPIGAO Then
                                    ' The first linked item already registered supplies the parent
                                    ' key (first 24 characters) and the link number (four digits
                                    ' after the hyphen) to reuse. Example: a stored key followed
                                    ' by -0003 gives LinkID 3. If no linked item is registered
                                    ' yet, this row becomes the group's reference with the next
                                    ' link number.
                                    If aROW.isLinked AndAlso aROW.linkedItems.Count > 0 Then

                                        Dim foundLink As Boolean = False

                                        For Each alinkedItem As String In aROW.linkedItems

                                            If dictTransformOrigTaskVsLastLevel.ContainsKey(alinkedItem) Then

                                                Dim linkedToLastLevel As String = dictTransformOrigTaskVsLastLevel(alinkedItem)
                                                Dim parentLink As String = linkedToLastLevel.Substring(0, 24)
                                                Dim intLink As Integer = CInt(linkedToLastLevel.Substring(25, 4))

                                                taskInfo.LinkID = intLink
                                                taskInfo.LinkedToParent = parentLink
                                                taskInfo.TypeOfLink = 1

                                                hasLink = True
                                                foundLink = True
                                                Exit For

                                            End If

                                        Next

                                        ' The ContainsKey test keeps a row from being registered
                                        ' twice as a group reference.
                                        If Not foundLink AndAlso Not dictTransformOrigTaskVsLastLevel.ContainsKey(aROW.itemID) Then
                                            partnerIDStartLinkCounterAt += 1
                                            dictTransformOrigTaskVsLastLevel.Add(aROW.itemID, ID & "-" & Format(partnerIDStartLinkCounterAt, "0000"))
                                            taskInfo.LinkID = partnerIDStartLinkCounterAt
                                            taskInfo.LinkedToParent = ID
                                            taskInfo.TypeOfLink = 1

                                            hasLink = True
                                        End If

                                    End If

                                Else

                                    ' Same logic as the linked case, driven by duplicatedItems.
                                    If aROW.isDuplicated AndAlso aROW.duplicatedItems.Count > 0 Then

                                        Dim foundLink As Boolean = False

                                        For Each alinkedItem As String In aROW.duplicatedItems

                                            If dictTransformOrigTaskVsLastLevel.ContainsKey(alinkedItem) Then

                                                Dim linkedToLastLevel As String = dictTransformOrigTaskVsLastLevel(alinkedItem)
                                                Dim parentLink As String = linkedToLastLevel.Substring(0, 24)
                                                Dim intLink As Integer = CInt(linkedToLastLevel.Substring(25, 4))

                                                taskInfo.LinkID = intLink
                                                taskInfo.LinkedToParent = parentLink
                                                taskInfo.TypeOfLink = 1

                                                hasLink = True
                                                foundLink = True
                                                Exit For

                                            End If

                                        Next

                                        If Not foundLink AndAlso Not dictTransformOrigTaskVsLastLevel.ContainsKey(aROW.itemID) Then
                                            partnerIDStartLinkCounterAt += 1
                                            dictTransformOrigTaskVsLastLevel.Add(aROW.itemID, ID & "-" & Format(partnerIDStartLinkCounterAt, "0000"))
                                            taskInfo.LinkID = partnerIDStartLinkCounterAt
                                            taskInfo.LinkedToParent = ID
                                            taskInfo.TypeOfLink = 1

                                            hasLink = True
                                        End If

                                    End If

                                End If

                                ' A fixed price forces both the task price and the selling price
                                ' per unit to priceIfFixed. Any such task triggers ComputeAll at
                                ' the end.
                                If aROW.itemType = returnedSPIGAOWBS.typeOfWBSLine.price AndAlso aROW.isFixed Then
                                    Dim sellingPrice As Double = aROW.priceIfFixed
                                    taskInfo.ForcedPrice = sellingPrice
                                    taskInfo.ForcedSellingPricePerUnit = sellingPrice
                                    taskInfo.ForcedMode = Estimate.EForcedMode.EnforceSellingPricePerUnitOrTaskSellingPrice
                                    hasSellingPrice = True
                                    hasOneOrMoreTaskWithSellingPrice = True
                                End If
                            End If
                            ' The memo bytes carry the task line and its comments as laid out in
                            ' the scratch sheet.
                            taskInfo.DataMemo = bytesLine

                            taskInfo.Unit = aROW.itemUnit
                            taskInfo.DataIsWrong = True
                            taskInfo.ByTotal = False
                            taskInfo.Quantity = aROW.itemQuantity
                            taskInfo.IsAnOption = False
                            taskInfo.ByTotal = False

                            Dim objTm As New Estimate.TaskMask
                            ' ReturnNone clears the mask, then only the flagged fields are marked
                            ' for writing. Link fields are added only when a link was set, and
                            ' forced-price fields only with a fixed price.
                            objTm.ReturnNone()

                            objTm.Quantity = True
                            objTm.Unit = True
                            objTm.LinkID = False
                            objTm.Label = True
                            objTm.IsAnOption = True
                            objTm.Description = True
                            objTm.DataMemo = True
                            objTm.DataIsWrong = True
                            objTm.ByTotal = True

                            If hasLink Then
                                objTm.LinkID = True
                                objTm.TypeOfLink = True
                                objTm.LinkedToParent = True
                            End If

                            If hasSellingPrice Then
                                objTm.ForcedMode = True
                                objTm.ForcedPrice = True
                                objTm.ForcedSellingPricePerUnit = True
                            End If

                            taskInfo.TaskMaskObject = objTm
                            taskInfo.UseTaskMask = True           'Do not accept to change the type of row
                            ' The task is written under its second-pass key, the same key recorded
                            ' for price rows in the exchange workbook.
                            Myestimate.WriteTaskInfo(taskInfo, ID)

                            ' Quantities for the separate WBS column are kept here and written
                            ' into DataBoQFreeCols once all tasks exist.
                            If quantityRepInWBSAlone <> 3 Then  'If not repeated in quantities.
                                dictBasicHexVsQTyToFillInWBSAlone.Add(ID, taskInfo.Quantity)
                            End If

                    End Select

                Next

                'Write tasks (prices only). The chapters are already filled yet
                'We then needs to write hierarchy for prices.
                'The partner IDs of chapters are already those of SPIGAO
                '-------------------------------------------------------------

                If pushLastLevelToMinutes Then

                    ' Minutes pass: each leaf in dictTransformSPIGAOIDVsNewID is written into its
                    ' reserved minutes row, with 1 progress step per row.
                    For Each itemNow As returnedSPIGAOWBS.returnedSPIGAOWBSItem In wbsGotFromSpigaoNEW.wbs
                        frm.ProgressBar.Value += 1
                        frm.Refresh()

                        If dictTransformSPIGAOIDVsNewID.ContainsKey(itemNow.itemID) Then

                            Dim linkedToLastLevel As String = dictTransformSPIGAOIDVsNewID(itemNow.itemID)
                            Dim lastLevelHex As String = linkedToLastLevel.Substring(0, 24)
                            ' The stored "key-NNNN" is split by position: characters 0 to 23 are
                            ' the holder's key and 25 to 28 the row number.
                            Dim lastLevelNumber As Integer = CInt(linkedToLastLevel.Substring(25, 4))

                            Dim dataToFill As New Dictionary(Of String, Object)
                            ' The HAS_REFERENCE_IN_BOQ field, checked at the start, is set to 1 on
                            ' each imported minutes row.
                            dataToFill.Add("HAS_REFERENCE_IN_BOQ", 1)
                            dataToFill.Add("Reference", itemNow.priceNumer)
                            dataToFill.Add("Description", itemNow.description)
                            Dim lastLevelQty As Double = 0
                            ' p.m. rows get quantity 0 and a unit prefixed with "(p.m.)". With
                            ' unit m2 this gives "(p.m.) m2", and with an empty unit just
                            ' "(p.m.)".
                            If itemNow.isPM Then
                                lastLevelQty = 0
                                dataToFill.Add("Unit", ("(p.m.) " & itemNow.itemUnit).Trim)
                            Else
                                lastLevelQty = itemNow.itemQuantity
                                dataToFill.Add("Unit", itemNow.itemUnit)
                            End If

                            dataToFill.Add("Quantity", lastLevelQty)
                            dataToFill.Add("DataIsWrong", 1)

                            If itemNow.isFixed Then
                                Dim sellingPrice As Double = itemNow.priceIfFixed
                                dataToFill.Add("ForcedSellingPricePerUnit", sellingPrice)
                                dataToFill.Add("TakeForcedSellingPrice", 1)
                            End If

                            Myestimate.WriteRowInfo(dataToFill, lastLevelHex, lastLevelNumber, False, True, True, False, False, False, False, False)


                            'THE FREE FIELD
                            '--------------
                            If dictModuleStagingAreaHexVsComment.ContainsKey(itemNow.itemID) Then

                                Dim commentList As List(Of String) = dictModuleStagingAreaHexVsComment(itemNow.itemID)

                                'Appending comments just in cse of a 'leaf-price'.
                                Dim iii As Integer = lastLevelNumber + 1
                                ' Comments fill the rows reserved in the second pass, right after
                                ' the leaf's own row. Each gets a FreeField of ten spaces whose
                                ' sixth character is X.
                                For Each zecomment As String In commentList

                                    dataToFill = New Dictionary(Of String, Object)
                                    dataToFill.Add("Description", zecomment)

                                    Dim style As String = "          "
                                    Mid(style, 6, 1) = "X"
                                    dataToFill.Add("FreeField", style)
                                    Myestimate.WriteRowInfo(dataToFill, lastLevelHex, iii, False, True, True, False, False, False, False, False)

                                    iii += 1
                                Next

                            End If


                            ' Extra quantity storage is needed when the estimate's quantity column
                            ' is not Quantity, when formulas on quantity are handled, or when the
                            ' user chose another minutes column. A row id of -1 means the row was
                            ' not found, and nothing is inserted.
                            If Myestimate.getQuantityRep <> "Quantity" OrElse Myestimate.mustHandleFormulaOnQuantity = True OrElse _
                                        (quantityRepInMinutes.Trim <> "" AndAlso quantityRepInMinutes <> "Quantity" AndAlso quantityRepInMinutes <> Myestimate.getQuantityRep) Then

                                Dim rowID As Long = Myestimate.GetRowID(lastLevelHex, lastLevelNumber)

                                If rowID > -1 Then

                                    If Myestimate.getQuantityRep <> "Quantity" Then
                                        efCmd.CommandText = "INSERT INTO DataMinutesExtended (ColumnID, IDInMinutes, NumericValues) VALUES (@ColumnID, @IDInMinutes, @NumericValues)"
                                        efCmd.Parameters.Clear()
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@ColumnID", DbType.String, 8, Myestimate.getQuantityRep)
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@IDInMinutes", DbType.Int64, 4, rowID)
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@NumericValues", DbType.Double, 4, lastLevelQty)
                                        efCmd.ExecuteNonQuery()
                                    End If

                                    If Myestimate.mustHandleFormulaOnQuantity = True Then
                                        efCmd.CommandText = "INSERT INTO DataMinutesExtended (ColumnID, IDInMinutes, TextValue) VALUES (@ColumnID, @IDInMinutes, @TextValue)"
                                        efCmd.Parameters.Clear()
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@ColumnID", DbType.String, 8, "FORMULA_FOR_QUANTITY")
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@IDInMinutes", DbType.Int64, 4, rowID)

                                        ' The formula text uses a dot as decimal separator
                                        ' whatever the culture, so 12,5 becomes 12.5; a zero
                                        ' quantity leaves the formula empty.
                                        Dim textVal As String = lastLevelQty.ToString.Replace(",", ".")

                                        If textVal.Trim = "0" Then textVal = ""
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@TextValue", DbType.String, 8, textVal)
                                        efCmd.ExecuteNonQuery()
                                    End If


                                    ' The user-chosen minutes column receives the same quantity,
                                    ' unless it is blank, Quantity, or already the estimate's
                                    ' quantity column.
                                    If quantityRepInMinutes.Trim <> "" AndAlso quantityRepInMinutes <> "Quantity" AndAlso quantityRepInMinutes <> Myestimate.getQuantityRep Then

                                        efCmd.CommandText = "INSERT INTO DataMinutesExtended (ColumnID, IDInMinutes, NumericValues) VALUES (@ColumnID, @IDInMinutes, @NumericValues)"
                                        efCmd.Parameters.Clear()
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@ColumnID", DbType.String, 8, quantityRepInMinutes)
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@IDInMinutes", DbType.Int64, 4, rowID)
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@NumericValues", DbType.Double, 4, lastLevelQty)
                                        efCmd.ExecuteNonQuery()

                                    End If

                                End If

                            End If


                            'Get Guid for the task just modified
                            '-----------------------------------
                            Dim valCellsToGet As New Dictionary(Of String, Object)
                            ' The GUID is read back after writing, so the exchange workbook can
                            ' tie the imported item to its minutes row.
                            valCellsToGet.Add("Guid", Nothing)
                            Myestimate.GetRowInfo(lastLevelHex, lastLevelNumber, QDAPI.Estimate.GetRowInfoMode.GetRowInfoForThrifty, valCellsToGet, False, 0, True, True, Nothing, True)
                            Dim guid As String = CType(valCellsToGet("Guid"), String)

                            ' Minutes rows go into the exchange workbook after the BoQ rows, with
                            ' their row number and the MINUTES tag.
                            i += 1

                            wsWB.Cells(i, 0).Value = "'" & itemNow.itemID
                            wsWB.Cells(i, 1).Value = "'" & lastLevelHex
                            wsWB.Cells(i, 2).Value = lastLevelNumber
                            wsWB.Cells(i, 3).Value = "'" & "MINUTES"
                            wsWB.Cells(i, 4).Value = "'" & guid

                        End If

                    Next

                End If

                frm.ProgressBar.Value += 2
                frm.LabelSecond.Text = My.Resources.FillingTheWorkbook
                frm.Refresh()

                'Needed for recomputeTaskExeption, otherwise SB.
                Myestimate.ForceQuantitiesTo1IfNeeded()

                'now check if a possible coherency problem
                '---------------------------------------
                If quantityRepInWBSAlone <> 3 AndAlso dictBasicHexVsQTyToFillInWBSAlone.Count > 0 Then

                    ' When a separate WBS column was chosen, columns from 26 onward of
                    ' expanded_boq are searched for the one whose row 1 holds that number. Its row
                    ' 7 text is the column ID used in DataBoQFreeCols, and only the first matching
                    ' column is used.
                    Dim bOK As Boolean = False
                    Dim ilymax As Integer = wsWBS.UsedRange.ColumnCount - 1

                    For icol As Integer = 26 To ilymax

                        If wsWBS.Cells(1, icol).Value = quantityRepInWBSAlone Then
                            Dim colLetter As Object = wsWBS.Cells(7, icol).Text.Trim

                            If colLetter <> "" Then

                                ' Existing values of that column are removed before inserting, so
                                ' each task ends with one value.
                                efCmd.CommandText = "Delete From DataBoQFreeCols WHERE ColumnID = @ColumnID"
                                efCmd.Parameters.Clear()
                                QDAPI.Common.AddParameter2Cmd(efCmd, "@ColumnID", DbType.String, 8, colLetter)
                                efCmd.ExecuteNonQuery()

                                For Each keyValPair As KeyValuePair(Of String, Double) In dictBasicHexVsQTyToFillInWBSAlone

                                    efCmd.CommandText = "SELECT RowID From BoQ WHERE BoQHexIndex = @BoQHexIndex"
                                    efCmd.Parameters.Clear()
                                    QDAPI.Common.AddParameter2Cmd(efCmd, "@BoQHexIndex", DbType.String, 24, keyValPair.Key)
                                    ' ExecuteScalar returns Nothing when no BoQ row has that key,
                                    ' and the task is then skipped.
                                    Dim rowID As Object = efCmd.ExecuteScalar

                                    If IsNothing(rowID) Then Continue For

                                    Dim longRowID As Long = CLng(rowID)

                                    If longRowID > -1 Then

                                        efCmd.CommandText = "INSERT INTO DataBoQFreeCols (ColumnID, IDInBoQ, UseWhat, NumericValues) VALUES (@ColumnID, @IDInBoQ, @UseWhat, @NumericValues)"
                                        efCmd.Parameters.Clear()
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@ColumnID", DbType.String, 8, colLetter)
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@IDInBoQ", DbType.Double, 4, longRowID)
                                        QDAPI.Common.AddParameter2Cmd(efCmd, "@UseWhat", DbType.Double, 4, 0)

                                        ' In minutes mode the BoQ column gets 1, since the minutes
                                        ' rows carry the quantity; otherwise it gets the task
                                        ' quantity.
                                        If pushLastLevelToMinutes Then
                                            QDAPI.Common.AddParameter2Cmd(efCmd, "@NumericValues", DbType.Double, 4, 1)

                                        Else
                                            QDAPI.Common.AddParameter2Cmd(efCmd, "@NumericValues", DbType.Double, 4, keyValPair.Value)

                                        End If

                                        efCmd.ExecuteNonQuery()

                                    End If

                                Next

                            End If

                            bOK = True

                            Exit For

                        End If

                        If bOK Then Exit For

                    Next

                End If

                ' GUIDs for the WBS-tagged rows are fetched only after Reindex and
                ' ExpandAllBranches have run.
                Me.frmEstimate.Reindex(True)

                frm.ProgressBar.Value += 2
                frm.Refresh()

                Me.frmEstimate.ExpandAllBranches()

                frm.ProgressBar.Value += 2
                frm.Refresh()

                frm.ProgressBar.Value += 2

                frm.LabelSecond.Text = My.Resources.SavingFileToEstimate
                frm.Refresh()

                ' Walks every used row of the exchange workbook and adds the GUID to each
                ' WBS-tagged row whose key, apostrophes removed, is 24 characters long. MINUTES
                ' rows already carry theirs.
                For k As Integer = 0 To wsWB.UsedRange.Row + wsWB.UsedRange.RowCount - 1
                    If wsWB.Cells(k, 3).Text.Contains("WBS") Then
                        Dim basicHashID As String = wsWB.Cells(k, 1).Text.Trim.Replace("'", "")
                        If Len(basicHashID) = 24 Then
                            Dim guid As String = Myestimate.GetGuidFromHexIndex(basicHashID)
                            wsWB.Cells(k, 4).Value = "'" & guid
                        End If
                    End If
                Next

                'Close the workbook to permit saving XLSX
                '----------------------------------------
                Dim path2Save As String = Path.GetTempFileName & ".xlsx"
                wb.SaveAs(path2Save, FileFormat.OpenXMLWorkbook)
                wb.Close()

                ' The saved workbook is stored in the estimate under a fixed label and key.
                StoreFileToEstimate(path2Save, "SPIGAO Exchange File", "EFACD235754875EFCA7454AE64CF6093")
                File.Delete(path2Save)
                File.Delete(path2Save.Substring(0, path2Save.Length - ".xlsx".Length))

                frm.ProgressBar.Value = frm.ProgressBar.Maximum
                frm.Refresh()

                Myestimate.EditingOptions.SetFlag(clEditingOptions.FL.MustHandleXTWhenQtyIs0, True, False)

                frm.Dispose()

                ' A full computation is needed only when forced prices were set.
                If hasOneOrMoreTaskWithSellingPrice Then Me.frmEstimate.ComputeAll()
                MsgBox(String.Format(My.Resources.EstimateBuiltFromSPIGAO, vbCrLf), MsgBoxStyle.Information, My.Resources.Succeeded)

                Return True

            Catch ex As Exception

                ' Errors after the commit are reported here without a rollback, so the estimate
                ' can hold a partly written import.
                MsgBox(My.Resources.CannotFeedFromSPIGAO & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)

                Return False

            Finally

                ' The command and the progress form are released on every exit from this Try,
                ' including the early returns.
                If Not IsNothing(efCmd) Then efCmd.Dispose()

                frm.Dispose()

            End Try

        End Function

#End Region

    End Class

End Namespace
