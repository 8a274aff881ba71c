' Imports a Vecteur Plus price export into the open estimate, replacing all of its current
' content. The sub logs in with stored credentials or prompts for them, asks the web service for
' the project's .xlsx file in the temp folder, and checks its fixed layout with SpreadsheetGear.
' Inside one SQLite transaction it clears the estimate tables and builds the task tree from the
' sheet's level column. When the last WBS level is Minutes, a first pass turns leaves into Minutes
' rows instead of tasks. After commit it writes task details, Minutes rows and an optional free
' BoQ column, then stamps identifiers back into the sheet and stores a copy in the estimate.
Imports System.IO
Imports QDAPI.Estimate
Imports QDAPI
Imports SpreadsheetGear
Imports My
Imports System.Data.Common
Imports System.Data.SQLite
Imports BridgeVecteurPlus

Namespace Quick_Devis.NET
Partial Public Class clPartnerApplications
    ''' <summary>
    ''' Exits taken before the table deletions leave the estimate content unchanged. Exits taken
    ''' after the transaction starts go through the Try/Finally, which disposes the progress form,
    ''' the command and the workbook.
    ''' </summary>
    Friend Sub ImportFromVecteurPlus()

        '#####################################################
        ' Get credentials and name of file on web service
        '#####################################################
        Dim UserProfilePath As String = theAPI.GetUserProfilePath()
        Dim ConnectionString As String = ""
        Dim VPUser As String = ""
        Dim VPPwd As String = ""
        ' The settings file holds the user name on its first line and the password on its second.
        ' Any read error is swallowed, so both stay empty and the interactive credential prompt
        ' below takes over.
        If File.Exists(UserProfilePath & "VecteurPlusSettings.dat") Then
            Dim sr As StreamReader = Nothing
            Try
                sr = New StreamReader(UserProfilePath & "VecteurPlusSettings.dat")
                VPUser = sr.ReadLine
                VPPwd = sr.ReadLine
            Catch
            Finally
                If Not IsNothing(sr) Then
                    sr.Close()
                End If
            End Try
        End If

        Dim LoginSuccessful As Boolean = False
        ' The stored credentials are tried only when both lines were read. Otherwise
        ' LoginSuccessful stays False and the user is prompted.
        If VPUser <> "" And VPPwd <> "" Then
            Try
                ' The user name is lower-cased before it is sent.
                Dim Retour As String = Functions.Login("api/login", VPUser.ToLower, VPPwd)
                ' On success the login call returns a token-like connection string. A reply that
                ' contains a space or is shorter than 100 characters is treated as an error
                ' message and discarded. For example, a text such as "Invalid credentials" fails
                ' the space test.
                If Not (Retour.Contains(" ") Or Retour.Length < 100) Then
                    ConnectionString = Retour
                    LoginSuccessful = True
                End If
            Catch ex As Exception

            End Try
        End If

        ' This loop repeats while GetCredentials returns 0. A return of -1 aborts the whole
        ' import, and 1 supplies a connection string. Any other value leaves the loop with the
        ' connection string unchanged.
        If Not LoginSuccessful Then
            Dim iret As Integer = 0
            While iret = 0
                Dim ConString As String = ""
                iret = Functions.GetCredentials(UserProfilePath & "VecteurPlusSettings.dat", ConString)
                If iret = -1 Then
                    Exit Sub
                ElseIf iret = 1 Then
                    ConnectionString = ConString
                End If
            End While
        End If

        ' Both flags are ByRef outputs of GetProjectIdentifier. The first reports rejected
        ' credentials, and the second reports that every WBS part ends in Minutes, which switches
        ' the whole import into Minutes mode.
        Dim CredentialInvalid As Boolean = False
        Dim AllWBSPartsAreMinutes As Boolean = False
        Dim ProjectId As String = Functions.GetProjectIdentifier(CredentialInvalid, AllWBSPartsAreMinutes)

        ' The user may remove the stored settings file here, but the import is not stopped. With
        ' no usable project identifier, the download block below is skipped.
        If CredentialInvalid Then
            If MsgBox(Resources.MustInputCredentialsAgainForVP & vbCrLf & vbCrLf & Resources.WantToRemoveVPCredentials, MsgBoxStyle.Question + MsgBoxStyle.YesNo, Resources.RemoveVPCredentials) = MsgBoxResult.Yes Then
                Try
                    File.Delete(UserProfilePath & "VecteurPlusSettings.dat")
                Catch
                End Try
            End If
        End If

        ' Minutes mode later writes HAS_REFERENCE_IN_BOQ on every Minutes row, so the import stops
        ' before touching anything if the estimate has no such field. The name is compared
        ' case-insensitively.
        If AllWBSPartsAreMinutes Then
            Dim ListOfAllMinutesFields As List(Of String) = Myestimate.GetAllMinutesFieldsMnemonics()
            Dim HasReferenceInBoQField As Boolean = False
            For Each fld As String In ListOfAllMinutesFields
                If fld.ToUpper = "HAS_REFERENCE_IN_BOQ" Then
                    HasReferenceInBoQField = True
                    Exit For
                End If
            Next
            If Not HasReferenceInBoQField Then
                MsgBox(String.Format(Resources.MissingHasReferenceInBOQColumn, vbCrLf),
                       MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                       Resources.MissingColumn)
                Exit Sub
            End If

        End If

        '#####################################################
        ' Get file from web service
        '#####################################################
        If ProjectId <> "" Then
            Dim ApiUrl As String = "api/prices/qdv"
            ' The download lands in the temp folder as <ProjectId>.xlsx.
            Dim WorkingDirectory As String = System.IO.Path.GetTempPath()
            Dim QdvFile As String = ""
            ' A leftover file from an earlier run is deleted first. This ensures the path check
            ' after the download refers to a freshly written file. If the file cannot be deleted,
            ' the import stops.
            If File.Exists(WorkingDirectory & ProjectId & ".xlsx") Then
                Try
                    File.Delete(WorkingDirectory & ProjectId & ".xlsx")
                Catch ex As Exception
                    MsgBox(String.Format(Resources.CannotDeleteFile, WorkingDirectory & ProjectId & ".xlsx") & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                    Exit Sub
                End Try
            End If
            Try
                Dim Retour As String = Functions.GetQdvFile(ApiUrl, ProjectId, ConnectionString, WorkingDirectory)
                ' GetQdvFile returns the saved path on success and an error text otherwise.
                ' Success is recognised only when the reply equals the expected full path,
                ' compared case-insensitively.
                If (Retour.ToUpper = WorkingDirectory.ToUpper & ProjectId.ToUpper & ".xlsx".ToUpper) Then
                    QdvFile = Retour
                Else
                    MsgBox(Resources.CannotReadFileFromVecteurPlus & vbCrLf & vbCrLf & Retour, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            Catch ex As Exception
                MsgBox(Resources.CannotReadFileFromVecteurPlus & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                Exit Sub
            End Try

            '#####################################################
            ' Verify file from Vecteur Plus
            '#####################################################
            If QdvFile <> "" Then
                ' Only the first worksheet of the downloaded workbook is read.
                Dim wb As IWorkbook = Nothing
                Dim ws As IWorksheet = Nothing
                Try
                    wb = Factory.GetWorkbook(QdvFile)
                    ws = wb.Worksheets(0)
                Catch ex As Exception
                    MsgBox(Resources.CannotReadFromDiskFile & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Resources.CannotReadFromFile)
                    If Not IsNothing(wb) Then wb.Close()
                    Exit Sub
                End Try
                ' DefaultButton2 makes "No" the default answer. Anything but an explicit "Yes"
                ' closes the workbook and leaves the estimate untouched.
                If MsgBox(String.Format(Resources.EstimateAboutToBeOverwrittenConfirm, vbCrLf), MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, Resources.EstimateWillBeOverwritten) <> MsgBoxResult.Yes Then
                    wb.Close()
                    Exit Sub
                End If

                'Which BoQ column to use for QUANTITY
                Dim frmSelectSource As New frmSelectSourceForVPandScribe
                ' The selling-price lists are not used by this import. The form is narrowed by
                ' their width plus an 8-pixel gap, and the labels and button are shifted by the
                ' same amount.
                frmSelectSource.ListBoxSellingPriceWBS.Visible = False
                frmSelectSource.ListBoxSellingPricesMinutes.Visible = False
                frmSelectSource.Width -= frmSelectSource.ListBoxSellingPriceWBS.Width + 8
                frmSelectSource.Label1.Width -= frmSelectSource.ListBoxSellingPriceWBS.Width + 8
                frmSelectSource.Label2.Width -= frmSelectSource.ListBoxSellingPriceWBS.Width + 8
                frmSelectSource.Button2.Left -= frmSelectSource.ListBoxSellingPriceWBS.Width + 8
                ' The Minutes quantity panel appears only in Minutes mode, and the form height
                ' shrinks by that panel's height when it is hidden.
                If Not AllWBSPartsAreMinutes Then
                    frmSelectSource.PanelMinutes.Visible = False
                    frmSelectSource.Height -= frmSelectSource.PanelMinutes.Height
                End If
                ' The expanded_boq sheet of the WBS workbook feeds the column lists of the form.
                ' Later it is searched again to map the chosen column number to a free BoQ column
                ' identifier.
                Dim ws_expanded As IWorksheet = Myestimate.GetWBSWorkbook().Sheets("expanded_boq")
                GetColsToFeedForms(frmSelectSource, ws_expanded, AllWBSPartsAreMinutes, True)
                ' These are the defaults used when no choice is offered. Later steps treat
                ' idxSelected = 3 as "no extra BoQ column to fill", and UseForQuantity as the
                ' Minutes column that receives quantities.
                Dim idxSelected As Integer = 3
                Dim UseForQuantity As String = "QUANTITY"
                ' The dialog is shown only when there is something to choose. That means at least
                ' one BoQ quantity column, plus at least one Minutes quantity column in Minutes
                ' mode.
                If (Not AllWBSPartsAreMinutes And frmSelectSource.ListBoxQtyWBS.Items.Count > 0) OrElse
                    (AllWBSPartsAreMinutes And frmSelectSource.ListBoxQtyWBS.Items.Count > 0 And frmSelectSource.ListBoxQtyMinutes.Items.Count > 0) Then

                    frmSelectSource.ShowDialog()
                    Dim selItemQtyWBS As String = ""
                    Dim selItemQtyMinutes As String = ""
                    Dim validated As String = ""
                    If IsNothing(frmSelectSource) Then
                        Exit Sub
                    Else
                        validated = frmSelectSource._validated
                        selItemQtyWBS = frmSelectSource._selectedItemQtyWBS
                        If AllWBSPartsAreMinutes Then
                            selItemQtyMinutes = frmSelectSource._selectedItemQtyMinutes
                        End If
                        ' An empty _validated value means the dialog was closed without
                        ' confirming. The workbook is closed and the import stops.
                        If validated = "" Then
                            wb.Close()
                            If IsNothing(frmSelectSource) Then
                                Exit Sub
                            Else
                                frmSelectSource.Dispose()
                                Exit Sub
                            End If
                        Else
                            If Not IsNothing(frmSelectSource) Then
                                frmSelectSource.Dispose()
                            End If
                        End If
                    End If
                    ' The selected BoQ item text ends with a 10-character field that holds the
                    ' column number. Its last ten characters are trimmed and converted to an
                    ' integer.
                    idxSelected = CType(selItemQtyWBS.Substring(selItemQtyWBS.Length - 10).Trim, Integer)
                    If AllWBSPartsAreMinutes Then
                        ' In Minutes mode, the last 100 characters of the selected Minutes item,
                        ' trimmed, give the column mnemonic used for quantities.
                        UseForQuantity = selItemQtyMinutes.Substring(selItemQtyMinutes.Length - 100).Trim
                    End If
                Else
                    ' When no choice is offered, the form is disposed unseen and the defaults
                    ' above stay in force.
                    frmSelectSource.Dispose()
                End If

                ' Rows 0 to 2 of column A carry the request identifier, the object and the MOA
                ' text. They become global variables after the structure is committed.
                Dim estimateInfos As String = ws.Cells(0, 0).Text
                Dim estimateObjet As String = ws.Cells(1, 0).Text
                Dim estimateMOA As String = ws.Cells(2, 0).Text

                ' All three header texts are required. A blank one, even if made only of spaces,
                ' stops the import before anything is deleted.
                If estimateInfos.Trim = "" Or estimateObjet.Trim = "" Or estimateMOA.Trim = "" Then
                    MsgBox(Resources.SomeMissingVariables, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Resources.MissingVariables)
                    wb.Close()
                    Exit Sub
                End If

                ' Row 3 must hold these exact French titles, after trimming, in columns 0 to 7.
                ' Data rows start at row 4, and later code reads level from column 1, price number
                ' from 2, designation from 3, unit from 4, quantity from 5 and price type from 7.
                If ws.Cells(3, 0).Text.Trim <> "Identifiant" Or
                    ws.Cells(3, 1).Text.Trim <> "Niveau" Or
                    ws.Cells(3, 2).Text.Trim <> "N° Prix" Or
                    ws.Cells(3, 3).Text.Trim <> "Désignation" Or
                    ws.Cells(3, 4).Text.Trim <> "Unité" Or
                    ws.Cells(3, 5).Text.Trim <> "Quantité" Or
                    ws.Cells(3, 6).Text.Trim <> "Prix Unitaire" Or
                    ws.Cells(3, 7).Text.Trim <> "Type de prix" Then
                    MsgBox(Resources.IdentifiersAreWrong,
                           MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                           Resources.MissingColumnIdentifiers)
                    wb.Close()
                    Exit Sub
                End If

                Dim frmP As New frmProgress
                ' The progress maximum covers one step per used row, plus 30 steps for the fixed
                ' phases.
                frmP.ProgressBar.Maximum = ws.UsedRange.RowCount + 30
                Dim NewEstimate As Boolean = False
                Dim cmd As SQLite.SQLiteCommand = Nothing

                Try
                    Myestimate.MustBeSaved = True
                    frmP.LabelMain.Text = Resources.BuildingFileVPlus
                    frmP.LabelSecond.Text = "Initializing..."
                    frmP.Show()
                    frmP.Refresh()

                    'find out if we have roothead and if so if we have several first level
                    Dim VariableRootEstimate As Boolean = False
                    ' This pre-scan finds the deepest level and counts level-1 rows. Empty level
                    ' cells convert to 0, so they affect neither count.
                    Dim NumberOfLevels As Integer = 0
                    Dim NumberOfRoots As Integer = 0
                    For irowLevel As Integer = 4 To ws.UsedRange.RowCount - 1
                        Dim level As Integer = CType(ws.Cells(irowLevel, 1).Value, Integer)
                        If level > NumberOfLevels Then
                            NumberOfLevels = level
                        End If
                        If level = 1 Then
                            NumberOfRoots += 1
                        End If
                    Next
                    If NumberOfRoots > 1 Then
                        VariableRootEstimate = True
                    End If
                    ' A task index holds 8 levels of 3 hex digits, 24 characters in all, so more
                    ' than 8 sheet levels cannot be stored. With several level-1 rows an extra
                    ' synthetic root is added, which lowers the limit to 7. Both checks run before
                    ' any table is cleared.
                    If NumberOfLevels > 8 Then
                        MsgBox(Resources.NoMoreThan8Levels,
                               MsgBoxStyle.Critical + MsgBoxStyle.OkOnly,
                               Resources.TooManyDepthLevels)
                        Exit Sub
                    ElseIf NumberOfLevels > 7 Then
                        If VariableRootEstimate Then
                            MsgBox(Resources.NoMoreThan7LevelsWhenSeveral1,
                            MsgBoxStyle.Critical + MsgBoxStyle.OkOnly,
                            Resources.TooManyDepthLevels)
                            Exit Sub
                        End If
                    End If
                    frmP.ProgressBar.Value = 2

                    'Delete all content
                    frmP.LabelSecond.Text = Resources.DeletingFullContent
                    frmP.Refresh()
                    ' Everything from here to CommitTransaction runs in one transaction, so a
                    ' failure before commit can be rolled back in the Catch block.
                    Myestimate.BeginTransaction("", False)
                    ' This single command on the estimate connection is reused for every later SQL
                    ' statement, including the inserts made after the commit.
                    cmd = New SQLite.SQLiteCommand("", Myestimate.EstimateConnection)
                    cmd.CommandText = "Delete from Minutes;"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "Delete From BoQ;"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "Delete From DataBoQFreeCols;"
                    ' Minutes and BoQ must be cleared successfully. The remaining tables are
                    ' cleared on a best-effort basis: a failing delete, for example on a table
                    ' that does not exist in this estimate, is ignored.
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From LocalVars;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From DataMinutesMT;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From DataMinutesWF;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From DataMinutesPL;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From DataMinutesPLDetail;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From SharedGUIDs;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From VarsUsage;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From VersionWBSInfo;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From Versions;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.CommandText = "Delete From DataMinutesExtended;"
                    Try
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                    frmP.ProgressBar.Value = 4

                    'We now edit the structure
                    frmP.LabelSecond.Text = Resources.BuildingStructure
                    frmP.Refresh()
                    ' The estimate is reinitialised on the now-empty tables before any task is
                    ' created.
                    Myestimate.Initialize(False)
                    Dim irowToIndex As New Dictionary(Of Integer, String)

                    ' When the estimate options call for them, the BASE task and the Overhead task
                    ' are created with fixed all-Y and all-Z indexes. They use the row arguments
                    ' -1 and -2.
                    If Myestimate.DatabaseOfEstimate Then
                        CreateBasicTask("YYYYYYYYYYYYYYYYYYYYYYYY", "BASE", 1, -1, False)
                    End If
                    If Myestimate.Hat Then
                        CreateBasicTask("ZZZZZZZZZZZZZZZZZZZZZZZZ", "Overhead", 1, -2, False)
                    End If
                    ' Identation(n) is the running child counter at depth n, and only slots 1 to 8
                    ' feed an index. The index of a task joins the 3-digit hex counters of levels
                    ' 1 to its own level, then right-pads the result to 24 characters.
                    Dim Identation() As Integer = New Integer(9) {}
                    Dim iRow As Integer = 0

                    ' With several level-1 rows, an unlabeled root "001" is created, and row 4
                    ' becomes its first child "001001". Every positive sheet level is then shifted
                    ' down by one, so sheet level 1 maps to depth 2.
                    If VariableRootEstimate Then
                        Dim Index As String = "001000000000000000000000"
                        Dim InfoEstimate As String = ""
                        CreateBasicTask(Index, InfoEstimate, 0, 1, False) 'Variable root
                        Dim IndexUnique As String = "001001000000000000000000"
                        Dim DescriptionUnique As String = ws.Cells(4, 2).Text
                        CreateBasicTask(IndexUnique, DescriptionUnique, 0, 2, False) 'Pseudo first level
                        ' In this layout, row 4's task data is written to the pseudo first level,
                        ' not to the root.
                        irowToIndex.Add(4, IndexUnique)
                        iRow = 3
                        Identation(1) = 1
                        Identation(2) = 1
                        For idx As Integer = 3 To 9
                            Identation(idx) = 0
                        Next
                    Else
                        ' With a single root, row 4 itself becomes task "001". Its price-number
                        ' text is used as the description.
                        Dim IndexUnique As String = "001000000000000000000000"
                        Dim DescriptionUnique As String = ws.Cells(4, 2).Text
                        CreateBasicTask(IndexUnique, DescriptionUnique, 0, 1, False) 'First level
                        irowToIndex.Add(4, IndexUnique)
                        iRow = 2
                        Identation(1) = 1
                        For idx As Integer = 2 To 9
                            Identation(idx) = 0
                        Next
                    End If
                    ' The counters and the row position are saved here. This lets the Minutes
                    ' pre-pass run the same numbering as the task pass, and both are restored
                    ' afterwards so the two passes produce identical indexes.
                    Dim iRowFL As Integer = iRow
                    Dim irowToIndex4Minutes As New Dictionary(Of Integer, String)
                    Dim Identation4Minutes(9) As Integer
                    For idx As Integer = 0 To 9
                        Identation4Minutes(idx) = Identation(idx)
                    Next
                    ' The Minutes pre-pass finds leaf rows, meaning rows with no child at the next
                    ' depth before the next sibling or ancestor. It maps each leaf and its
                    ' following level-0 rows to an index, then hides those leaves from the task
                    ' pass.
                    If AllWBSPartsAreMinutes Then
                        For irow2 As Integer = 5 To ws.UsedRange.RowCount - 1
                            Dim Level As Integer = CType(ws.Cells(irow2, 1).Value, Integer)
                            ' Level-0 rows are detail lines and are never shifted, so they keep
                            ' matching the zero test below.
                            If VariableRootEstimate AndAlso Level > 0 Then
                                Level += 1
                            End If
                            ' Depth 1 is already handled by the root created above. Depths of 9 or
                            ' more cannot fit in 24 characters and are skipped.
                            If Level > 1 And Level < 9 Then
                                Dim Index As String = ""
                                ' Example: after task "001002" at depth 2, a first row at depth 3
                                ' raises Identation(3) to 1 and gives "001002001" padded to 24.
                                ' All deeper counters reset to 0.
                                Identation(Level) += 1
                                For iv As Integer = 1 To Level
                                    Index &= Hex(Identation(iv)).PadLeft(3, "0")
                                Next
                                Index = Index.PadRight(24, "0")
                                For iv As Integer = Level + 1 To 8
                                    Identation(iv) = 0
                                Next
                                ' The scan stops at the first nonzero row that is not deeper than
                                ' this one. It marks the row as a parent as soon as a row exactly
                                ' one depth deeper appears; level-0 rows are passed over.
                                Dim isWF As Integer = 1
                                For irow3 As Integer = irow2 + 1 To ws.UsedRange.RowCount - 1
                                    Dim Level3 As Integer = CType(ws.Cells(irow3, 1).Value, Integer)
                                    If VariableRootEstimate AndAlso Level3 > 0 Then
                                        Level3 += 1
                                    End If
                                    If Level3 <> 0 And Level3 <= Level Then
                                        Exit For
                                    End If
                                    If Level3 = Level + 1 Then
                                        isWF = 0
                                        Exit For
                                    End If
                                Next
                                If isWF = 1 Then
                                    ' The task pass skips leaves, so their counter step is taken back.
                                    Identation(Level) -= 1
                                    ' The leaf and every level-0 row right after it are mapped to
                                    ' the same leaf index, and each becomes one Minutes row.
                                    irowToIndex4Minutes.Add(irow2, Index)
                                    For irow4 As Integer = irow2 + 1 To ws.UsedRange.RowCount - 1
                                        If ws.Cells(irow4, 1).Value <> 0 Then
                                            Exit For
                                        Else
                                            irowToIndex4Minutes.Add(irow4, Index)
                                        End If
                                    Next
                                    ' The original level is kept in column 100, and the level is
                                    ' set to -5. That value is not greater than 1 and not greater
                                    ' than 0, so both the task pass and the header pass skip the
                                    ' row. It also makes the row end the child scan of its parent.
                                    ws.Cells(irow2, 100).Value = ws.Cells(irow2, 1).Value
                                    ws.Cells(irow2, 1).Value = -5
                                End If
                                iRow += 1
                            End If
                        Next
                    End If
                    ' The counters are restored from the saved copy, so the task pass numbers
                    ' tasks exactly as the pre-pass did.
                    For idx As Integer = 0 To 9
                        Identation(idx) = Identation4Minutes(idx)
                    Next
                    iRow = iRowFL

                    ' The task pass creates one task per structure row of depth 2 to 8. In Minutes
                    ' mode, a parent whose first nonzero child is a -5 leaf tests as a leaf here,
                    ' so it becomes the task that receives those Minutes rows.
                    For irow2 As Integer = 5 To ws.UsedRange.RowCount - 1
                        Dim Level As Integer = CType(ws.Cells(irow2, 1).Value, Integer)
                        If VariableRootEstimate AndAlso Level > 0 Then
                            Level += 1
                        End If
                        If Level > 1 And Level < 9 Then
                            Dim Index As String = ""
                            Identation(Level) += 1
                            For iv As Integer = 1 To Level
                                Index &= Hex(Identation(iv)).PadLeft(3, "0")
                            Next
                            Index = Index.PadRight(24, "0")
                            For iv As Integer = Level + 1 To 8
                                Identation(iv) = 0
                            Next
                            Dim isWF As Integer = 1
                            For irow3 As Integer = irow2 + 1 To ws.UsedRange.RowCount - 1
                                Dim Level3 As Integer = CType(ws.Cells(irow3, 1).Value, Integer)
                                If VariableRootEstimate AndAlso Level3 > 0 Then
                                    Level3 += 1
                                End If
                                If Level3 <> 0 And Level3 <= Level Then
                                    Exit For
                                End If
                                If Level3 = Level + 1 Then
                                    isWF = 0
                                    Exit For
                                End If
                            Next
                            ' isWF is 1 for a leaf task and 0 for a parent. iRow is the running
                            ' task position, which starts after the root rows created above.
                            CreateBasicTask(Index, ws.Cells(irow2, 2).Text, isWF, iRow, AllWBSPartsAreMinutes)
                            If Not irowToIndex.ContainsKey(irow2) Then
                                irowToIndex.Add(irow2, Index)
                            End If
                            iRow += 1
                        End If
                    Next
                    frmP.ProgressBar.Value = 15
                    frmP.LabelMain.Text = Resources.PopulatingFromVPlus
                    frmP.LabelSecond.Text = Resources.CommittingData
                    frmP.Refresh()

                    'We populate Minutes
                    If AllWBSPartsAreMinutes Then
                        ' Minutes rows attach to the parent of their leaf index. The significant
                        ' part of the index loses its last 3 digits and is re-padded. Example:
                        ' "001002003" becomes "001002" padded to 24 characters.
                        Dim OldHexIndex As String = ""
                        Dim RowInHexIndexForMinutes As Integer = 0
                        For Each kvp As KeyValuePair(Of Integer, String) In irowToIndex4Minutes
                            Dim HexIndex As String = kvp.Value
                            HexIndex = CommonFunctions.GetSignificantPart(HexIndex)
                            HexIndex = HexIndex.Substring(0, HexIndex.Length - 3) & "000000000000000000000000"
                            HexIndex = HexIndex.Substring(0, 24)
                            Dim irowMinute As Integer = kvp.Key
                            ' The position counter restarts at 1 whenever the parent index
                            ' changes. Consecutive entries under the same parent get rows 1, 2, 3
                            ' and so on.
                            If HexIndex <> OldHexIndex Then
                                RowInHexIndexForMinutes = 1
                            End If
                            OldHexIndex = HexIndex
                            CreateMinuteRow(OldHexIndex, RowInHexIndexForMinutes)
                            ' The parent index, written with a leading apostrophe so the cell
                            ' keeps it as text, and the row number are parked in helper columns
                            ' 101 and 102. The header pass uses them to locate each Minutes row.
                            ws.Cells(irowMinute, 101).Value = "'" & OldHexIndex
                            ws.Cells(irowMinute, 102).Value = RowInHexIndexForMinutes
                            RowInHexIndexForMinutes += 1
                        Next
                    End If

                    'We write estimate's information
                    frmP.LabelSecond.Text = Resources.WritingGlobalVars
                    frmP.Refresh()
                    ' The three header texts, and whether Minutes mode was used, are stored as
                    ' constant global variables that must be initialised.
                    Myestimate.WriteGlobalVariable("GLV_VPLUS_ID_demande_Quote_Easy",
                                                   EGlobalVarType.VGConstant,
                                                   estimateInfos,
                                                   EGlobalVarAccess.VarMustBeInitialized,
                                                   False, True, False, False)
                    Myestimate.WriteGlobalVariable("GLV_VPLUS_Objet_du_Marche",
                                                   EGlobalVarType.VGConstant,
                                                   estimateObjet,
                                                   EGlobalVarAccess.VarMustBeInitialized,
                                                   False, True, False, False)
                    Myestimate.WriteGlobalVariable("GLV_VPLUS_MOA",
                                                   EGlobalVarType.VGConstant,
                                                   estimateMOA,
                                                   EGlobalVarAccess.VarMustBeInitialized,
                                                   False, True, False, False)
                    Myestimate.WriteGlobalVariable("GLV_VPLUS_Last_Level_In_Minutes",
                                                   EGlobalVarType.VGConstant,
                                                   If(AllWBSPartsAreMinutes, "YES", "NO"),
                                                   EGlobalVarAccess.VarMustBeInitialized,
                                                   False, True, False, False)
                    Dim OverheadEstimate As Boolean = False
                    Dim KillBigSize As Boolean = False
                    ' The structure is committed here. From now on the Catch block must not roll
                    ' back, which is why NewEstimate is set immediately after.
                    Myestimate.CommitTransaction(False, False)

                    NewEstimate = True

                    ' The overhead workbook is verified and stored only after the new structure
                    ' has been committed.
                    Myestimate.OverheadVerifyAndStore(Myestimate.GetOverheadWorkbook, Nothing, OverheadEstimate, KillBigSize)

                    frmP.LabelSecond.Text = Resources.ProcessingHeaders
                    frmP.Refresh()
                    Dim irowIsOption As New List(Of Integer)
                    Dim irowIsChapeau As New List(Of Integer)
                    Dim mapParent As New Dictionary(Of String, Integer)
                    Dim lstQdf As New Dictionary(Of String, Double)
                    ' The header pass runs from row 4, the root row included. It writes details
                    ' for every row of level 1 to 8 and fills the Minutes rows that the pre-pass
                    ' mapped.
                    For iRow2 As Integer = 4 To ws.UsedRange.RowCount - 1
                        frmP.ProgressBar.Value += 1
                        frmP.LabelSecond.Text = String.Format(Resources.ProcessingRow, iRow2.ToString, ws.UsedRange.RowCount - 1.ToString)
                        frmP.Refresh()
                        ' Levels are read unshifted here. The comparisons below only concern
                        ' relative depth and the 1-to-8 range, and -5 leaves and level-0 rows are
                        ' skipped.
                        Dim Level As Integer = CType(ws.Cells(iRow2, 1).Value, Integer)
                        If Level > 0 And Level < 9 Then
                            Dim Index As String = irowToIndex(iRow2)
                            Dim tInfo As New TaskInfo
                            tInfo.Label = ws.Cells(iRow2, 2).Text.Trim
                            ' The description is cut to at most 100 characters.
                            tInfo.Description = ws.Cells(iRow2, 3).Text.Substring(0, Math.Min(100, ws.Cells(iRow2, 3).Text.Length))
                            ' The memo bytes are built from the row together with its price type
                            ' from column 7.
                            Dim ByteArray As Byte() = GetBytes2Write2BoqMemo(ws, iRow2, CType(ws.Cells(iRow2, 7).Value, Integer))
                            tInfo.DataMemo = ByteArray
                            tInfo.Unit = ws.Cells(iRow2, 4).Text.Trim
                            tInfo.DataIsWrong = True
                            tInfo.ByTotal = False

                            ' Every nonzero deeper row under this one marks it as a header
                            ' (chapeau). Deeper rows of price type 2 are recorded as option items
                            ' while the scan continues. The first deeper row of another type ends
                            ' the scan and clears the option flag. For example, children typed 2,
                            ' 2 make an option header, while 2, 0 do not.
                            Dim LineIsAnOptionOrAnOptionItem As Boolean = False
                            Dim HasAChildren As Boolean = False
                            For idx As Integer = iRow2 + 1 To ws.UsedRange.RowCount - 1
                                Dim LevelChildren As Integer = CType(ws.Cells(idx, 1).Value, Integer)
                                If LevelChildren <> 0 And LevelChildren <= Level Then
                                    Exit For
                                ElseIf LevelChildren <> 0 And LevelChildren > Level Then
                                    HasAChildren = True
                                    irowIsChapeau.Add(iRow2)
                                    If ws.Cells(idx, 7).Value = 2 Then
                                        If Not irowIsOption.Contains(idx) Then
                                            irowIsOption.Add(idx)
                                        End If
                                        LineIsAnOptionOrAnOptionItem = True
                                    Else
                                        LineIsAnOptionOrAnOptionItem = False
                                        Exit For
                                    End If
                                End If
                            Next

                            ' A header gets IsAnOption 1 when all scanned children were type 2. A
                            ' type-2 leaf gets 2 if a header above already listed it as an option
                            ' item, and 1 if it stands alone. Everything else gets 0.
                            If HasAChildren Then
                                tInfo.Quantity = 1
                                If LineIsAnOptionOrAnOptionItem Then
                                    tInfo.IsAnOption = 1
                                Else
                                    tInfo.IsAnOption = 0
                                End If
                            Else
                                If ws.Cells(iRow2, 7).Value = 2 Then
                                    If irowIsOption.Contains(iRow2) Then
                                        tInfo.IsAnOption = 2
                                    Else
                                        tInfo.IsAnOption = 1
                                    End If
                                Else
                                    tInfo.IsAnOption = 0
                                End If
                            End If
                            ' Price type 1 rows carry quantity 0, the same rows that the Minutes
                            ' branch labels "(p.m.)". Headers are forced back to quantity 1 below,
                            ' whatever their type.
                            If ws.Cells(iRow2, 7).Value = 1 Then
                                tInfo.Quantity = 0
                            Else
                                tInfo.Quantity = ws.Cells(iRow2, 5).Value
                            End If
                            If HasAChildren Then
                                tInfo.Quantity = 1
                            End If

                            ' A leaf with a price number is linked to an earlier non-header row
                            ' that has the same number. The upward scan has no exit, so the
                            ' topmost match wins. Example: rows 10, 20 and 30 share "A.1", so row
                            ' 30 matches 20 and then 10, and ends up linked to row 10.
                            Dim Parent As String = ""
                            Dim PriceNumber As String = ws.Cells(iRow2, 2).Text.Trim
                            If Not HasAChildren And PriceNumber <> "" Then
                                For idxPN As Integer = iRow2 - 1 To 4 Step -1
                                    Dim PriceNumberToCompare As String = ws.Cells(idxPN, 2).Text.Trim
                                    If PriceNumber = PriceNumberToCompare Then
                                        If Not irowIsChapeau.Contains(idxPN) Then
                                            Parent = irowToIndex(idxPN)
                                        End If
                                    End If
                                Next
                            End If

                            ' All rows linked to the same parent share one LinkID: the sheet row
                            ' of the first row that linked to it. Example: row 20 links first and
                            ' takes LinkID 20, and row 30 then reuses 20.
                            If Parent <> "" Then
                                If mapParent.ContainsKey(Parent) Then
                                    tInfo.LinkID = mapParent(Parent)
                                Else
                                    tInfo.LinkID = iRow2
                                    mapParent.Add(Parent, iRow2)
                                End If
                                tInfo.LinkedToParent = Parent
                                tInfo.TypeOfLink = 1
                            End If

                            ' The mask starts empty, so WriteTaskInfo updates only the fields
                            ' switched on here. The link fields are added only when a parent was
                            ' found.
                            Dim tMask As New TaskMask
                            tMask.ReturnNone()
                            tMask.Quantity = True
                            tMask.Unit = True
                            tMask.LinkID = True
                            tMask.Label = True
                            tMask.IsAnOption = True
                            tMask.Description = True
                            tMask.DataMemo = True
                            tMask.DataIsWrong = True
                            tMask.ByTotal = True
                            tInfo.TaskMaskObject = tMask

                            If Parent <> "" Then
                                tMask.LinkedToParent = True
                                tMask.LinkID = True
                                tMask.TypeOfLink = True
                            End If

                            tInfo.UseTaskMask = True
                            Myestimate.WriteTaskInfo(tInfo, Index)
                            ' Task quantities are kept per index only when another BoQ column was
                            ' chosen. They fill that free column after the rebuild.
                            If idxSelected <> 3 Then
                                lstQdf.Add(Index, tInfo.Quantity)
                            End If
                        End If
                        ' A Minutes row is recognised by a 24-character index in column 101 and a
                        ' row number from 1 to 9999 in column 102. In Minutes mode this check runs
                        ' for every row, whatever its level.
                        If AllWBSPartsAreMinutes Then
                            If ws.Cells(iRow2, 101).Text.Length = 24 And
                               ws.Cells(iRow2, 102).Value >= 1 And
                               ws.Cells(iRow2, 102).Value <= 9999 Then
                                Dim Cols As New Dictionary(Of String, Object)
                                Cols.Add("HAS_REFERENCE_IN_BOQ", 1)
                                Cols.Add("Reference", ws.Cells(iRow2, 2).Text.Trim)
                                Cols.Add("Description",
                                              ws.Cells(iRow2, 3).Text.Substring(0, Math.Min(100, ws.Cells(iRow2, 3).Text.Length)))
                                ' FreeField is a 10-character flag string built from the
                                ' designation's font. Positions 5, 6, 7 and 8 hold "X" for
                                ' strikethrough, italic, bold and underline. Example: bold italic
                                ' text gives five spaces, "XX", then three spaces.
                                Dim FreeField As String = "          "
                                If ws.Cells(iRow2, 3).Font.Bold Then Mid$(FreeField, 7, 1) = "X"
                                If ws.Cells(iRow2, 3).Font.Underline = -1 Then Mid$(FreeField, 8, 1) = "X"
                                If ws.Cells(iRow2, 3).Font.Italic Then Mid$(FreeField, 6, 1) = "X"
                                If ws.Cells(iRow2, 3).Font.Strikethrough Then Mid$(FreeField, 5, 1) = "X"
                                Cols.Add("FreeField", FreeField)
                                Dim Quantity As Double = 0
                                ' Price type 1 rows get quantity 0, and their unit is prefixed
                                ' with "(p.m.)".
                                If ws.Cells(iRow2, 7).Value = 1 Then
                                    Quantity = 0
                                    Cols.Add("Unit", "(p.m.) " & ws.Cells(iRow2, 4).Text.Trim)
                                Else
                                    Quantity = ws.Cells(iRow2, 5).Value
                                    Cols.Add("Unit", ws.Cells(iRow2, 4).Text.Trim)
                                End If
                                Cols.Add("Quantity", Quantity)
                                Cols.Add("DataIsWrong", 1)
                                ' The row is written at its parent index and position. The row
                                ' must exist before GetRowID can return the database ID used for
                                ' the extended values below.
                                Myestimate.WriteRowInfo(Cols, ws.Cells(iRow2, 101).Text, CType(ws.Cells(iRow2, 102).Value, Integer), False, True, True, False, False, False, False, False)
                                ' Extended values are written only when quantities live in another
                                ' column than Quantity, when quantity formulas are handled, or
                                ' when the user picked a Minutes column other than both of these.
                                ' MinutesID -1 means the row was not found, and then nothing is
                                ' written.
                                If Myestimate.getQuantityRep <> "Quantity" OrElse Myestimate.mustHandleFormulaOnQuantity OrElse (UseForQuantity.Trim <> "" AndAlso Not UseForQuantity = "Quantity" AndAlso Not UseForQuantity = Myestimate.getQuantityRep) Then
                                    Dim MinutesID As Long = Myestimate.GetRowID(ws.Cells(iRow2, 101).Text, CType(ws.Cells(iRow2, 102).Value, Integer))
                                    If MinutesID > -1 Then
                                        If Myestimate.getQuantityRep <> "Quantity" Then
                                            cmd.CommandText = "INSERT INTO DataMinutesExtended (ColumnID, IDInMinutes, NumericValues) VALUES (@ColumnID, @IDInMinutes, @NumericValues)"
                                            cmd.Parameters.Clear()
                                            Common.AddParameter2Cmd(cmd, "@ColumnID", DbType.String, 8, Myestimate.getQuantityRep)
                                            Common.AddParameter2Cmd(cmd, "@IDInMinutes", DbType.Int64, 4, MinutesID)
                                            Common.AddParameter2Cmd(cmd, "@NumericValues", DbType.Double, 4, Quantity)
                                            cmd.ExecuteNonQuery()
                                        End If
                                        If Myestimate.mustHandleFormulaOnQuantity Then
                                            cmd.CommandText = "INSERT INTO DataMinutesExtended (ColumnID, IDInMinutes, TextValue) VALUES (@ColumnID, @IDInMinutes, @TextValue)"
                                            cmd.Parameters.Clear()
                                            Common.AddParameter2Cmd(cmd, "@ColumnID", DbType.String, 8, "FORMULA_FOR_QUANTITY")
                                            Common.AddParameter2Cmd(cmd, "@IDInMinutes", DbType.Int64, 4, MinutesID)
                                            ' The formula is the quantity with any decimal comma
                                            ' turned into a dot, for example 2,5 becomes "2.5". A
                                            ' zero quantity gives an empty formula.
                                            Dim Formula As String = Quantity.ToString.Replace(",", ".")
                                            If Formula.Trim = "0" Then
                                                Formula = ""
                                            End If
                                            Common.AddParameter2Cmd(cmd, "@TextValue", DbType.String, 8, Formula)
                                            cmd.ExecuteNonQuery()
                                        End If
                                        If UseForQuantity.Trim <> "" AndAlso Not UseForQuantity = "Quantity" AndAlso Not UseForQuantity = Myestimate.getQuantityRep Then
                                            cmd.CommandText = "INSERT INTO DataMinutesExtended (ColumnID, IDInMinutes, NumericValues) VALUES (@ColumnID, @IDInMinutes, @NumericValues)"
                                            cmd.Parameters.Clear()
                                            Common.AddParameter2Cmd(cmd, "@ColumnID", DbType.String, 8, UseForQuantity)
                                            Common.AddParameter2Cmd(cmd, "@IDInMinutes", DbType.Int64, 4, MinutesID)
                                            Common.AddParameter2Cmd(cmd, "@NumericValues", DbType.Double, 4, Quantity)
                                            cmd.ExecuteNonQuery()
                                        End If
                                    End If
                                End If
                                ' The GUID of the new Minutes row is read back and written into
                                ' column 6 as 'MINUTES-<guid>'. This ties the sheet row to the row
                                ' in the stored exchange copy.
                                Dim RowInfo As New Dictionary(Of String, Object)
                                RowInfo.Add("Guid", Nothing)
                                Myestimate.GetRowInfo(ws.Cells(iRow2, 101).Text,
                                                      CType(ws.Cells(iRow2, 102).Value, Integer),
                                                      GetRowInfoMode.GetFields,
                                                      RowInfo, False, 0, True, True, Nothing, True)
                                Dim tmpGuid As String = CType(RowInfo("Guid"), String)
                                ws.Cells(iRow2, 6).Value = "'MINUTES-" & tmpGuid & "'"
                            End If
                        End If
                    Next
                    frmP.ProgressBar.Value += 1

                    frmP.LabelMain.Text = Resources.SettingDataFromVPlus
                    frmP.LabelSecond.Text = Resources.RebuildingEstimate
                    frmP.Refresh()

                    ' These editing flags are switched on only when they are not already set.
                    If Not Myestimate.EditingOptions.GetFlag(clEditingOptions.FL.AtLeastOneRowInMinutes) Then
                        Myestimate.EditingOptions.SetFlag(clEditingOptions.FL.AtLeastOneRowInMinutes, True, False)
                    End If
                    If AllWBSPartsAreMinutes Then
                        If Not Myestimate.EditingOptions.GetFlag(clEditingOptions.FL.AllColumnsInMinutes) Then
                            Myestimate.EditingOptions.SetFlag(clEditingOptions.FL.AllColumnsInMinutes, True, False)
                        End If
                    End If

                    ' ForceQuantitiesTo1IfNeeded is called after all quantities have been written.
                    Myestimate.ForceQuantitiesTo1IfNeeded()

                    ' The free column is found in expanded_boq, scanning from column 26. Row 1
                    ' holds the column number that is compared with idxSelected, and row 7 holds
                    ' the column identifier. Only the first match is used.
                    If idxSelected <> 3 AndAlso lstQdf.Count > 0 Then
                        Dim WroteInFreeField As Boolean = False
                        For icol2 As Integer = 26 To ws_expanded.UsedRange.ColumnCount - 1
                            If ws_expanded.Cells(1, icol2).Value = idxSelected Then
                                Dim QdfColName As Object = ws_expanded.Cells(7, icol2).Text.Trim
                                If QdfColName <> "" Then
                                    ' The old values of that column are removed first, so each
                                    ' task ends up with exactly the value inserted below.
                                    cmd.CommandText = "Delete From DataBoQFreeCols WHERE ColumnID = @ColumnID"
                                    cmd.Parameters.Clear()
                                    cmd.Parameters.AddWithValue("@ColumnID", QdfColName)
                                    cmd.ExecuteNonQuery()
                                    For Each kvp As KeyValuePair(Of String, Double) In lstQdf
                                        ' Each stored index is mapped to its BoQ RowID. Indexes
                                        ' that are not found are skipped.
                                        cmd.CommandText = "SELECT RowID From BoQ WHERE BoQHexIndex = @BoQHexIndex"
                                        cmd.Parameters.Clear()
                                        cmd.Parameters.AddWithValue("@BoQHexIndex", kvp.Key)
                                        Dim ObjRowID As Object = cmd.ExecuteScalar
                                        If Not IsNothing(ObjRowID) Then
                                            Dim RowID As Long = CType(ObjRowID, Long)

                                            If RowID > -1 Then
                                                cmd.CommandText = "INSERT INTO DataBoQFreeCols (ColumnID, IDInBoQ, UseWhat, NumericValues) VALUES (@ColumnID, @IDInBoQ, @UseWhat, @NumericValues)"
                                                cmd.Parameters.Clear()
                                                Common.AddParameter2Cmd(cmd, "@ColumnID", DbType.String, 8, QdfColName)
                                                Common.AddParameter2Cmd(cmd, "@IDInBoQ", DbType.Double, 4, RowID)
                                                Common.AddParameter2Cmd(cmd, "@UseWhat", DbType.Double, 4, 0)
                                                ' In Minutes mode every task gets 1 in the free
                                                ' column. Otherwise it gets the task quantity
                                                ' recorded during the header pass.
                                                If AllWBSPartsAreMinutes Then
                                                    Common.AddParameter2Cmd(cmd, "@NumericValues", DbType.Double, 4, 1)
                                                Else
                                                    Common.AddParameter2Cmd(cmd, "@NumericValues", DbType.Double, 4, kvp.Value)
                                                End If
                                                cmd.ExecuteNonQuery()
                                            End If
                                        End If

                                    Next
                                End If
                                WroteInFreeField = True
                                Exit For
                            ElseIf WroteInFreeField Then
                                Exit For
                            End If
                        Next
                    End If

                    ' After reindexing, each task row of the sheet receives its task GUID in
                    ' column 6. The stored copy can then be matched back to the estimate.
                    frmEstimate.Reindex(True)
                    frmEstimate.ExpandAllBranches()
                    For Each kvp As KeyValuePair(Of Integer, String) In irowToIndex
                        Dim guid As String = Myestimate.GetGuidFromHexIndex(kvp.Value)
                        ws.Cells(kvp.Key, 6).Value = "'" & guid & "'"
                    Next

                    frmP.ProgressBar.Value += 10
                    frmP.LabelSecond.Text = Resources.SavingFileToEstimate
                    frmP.Refresh()

                    ' Original levels of the -5 leaves come back from column 100, and the Minutes
                    ' helper columns 101 and 102 are cleared before the sheet is saved. Column 100
                    ' itself keeps its copy.
                    If AllWBSPartsAreMinutes Then
                        For iRow2 As Integer = 0 To ws.UsedRange.RowCount - 1
                            If ws.Cells(iRow2, 100).Value > 0 Then
                                ws.Cells(iRow2, 1).Value = ws.Cells(iRow2, 100).Value
                                ws.Cells(iRow2, 101).ClearContents()
                                ws.Cells(iRow2, 102).ClearContents()
                            End If
                        Next
                    End If

                    ' GetTempFileName creates an empty file. Appending .xlsx gives a second name,
                    ' so both paths are deleted in the Finally block.
                    Dim tmpFile As String = Path.GetTempFileName & ".xlsx"
                    Try
                        wb.SaveAs(tmpFile, FileFormat.OpenXMLWorkbook)
                        wb.Close()
                        wb = Nothing
                        ' The workbook is set to Nothing before storing so the outer Finally does
                        ' not close it a second time. The saved copy is then stored in the
                        ' estimate under a fixed label and identifier.
                        StoreFileToEstimate(tmpFile, "Vecteur Plus Exchange File", "ABCDEF0123456789ABCDEF0123456789")
                    Finally
                        File.Delete(tmpFile)
                        File.Delete(tmpFile.Substring(0, tmpFile.Length - ".xlsx".Length))
                    End Try

                    frmP.ProgressBar.Value = frmP.ProgressBar.Maximum
                    frmP.Refresh()
                    Myestimate.EditingOptions.SetFlag(clEditingOptions.FL.AtLeastOneRowInMinutes, True, False)

                    frmP.Dispose()

                    MsgBox(String.Format(Resources.EstimateBuiltFromVPlus, vbCrLf),
                            MsgBoxStyle.Information + MsgBoxStyle.OkOnly,
                            Resources.Succeeded)

                Catch ex As Exception
                    ' A failure before the commit rolls back the whole transaction. After the
                    ' commit, the rebuilt structure stays as it is.
                    MsgBox(String.Format(Resources.FileWrongVPlus, vbCrLf, ex.Message),
                           MsgBoxStyle.Critical + MsgBoxStyle.OkOnly,
                           Resources.CriticalError)
                    If Not NewEstimate Then
                        Myestimate.RollbackTransaction(False)
                    End If
                Finally
                    ' This cleanup also runs for the Exit Sub statements inside the Try, such as
                    ' the depth-limit checks.
                    If Not IsNothing(frmP) Then
                        frmP.Dispose()
                    End If
                    If Not IsNothing(cmd) Then
                        cmd.Dispose()
                    End If
                    If Not IsNothing(wb) Then
                        wb.Close()
                    End If
                End Try
            End If
        End If
    End Sub
End Class
End Namespace
