' Imports figures from an external planning file into the open estimate's top-down columns, and
' offers export, clean-up and column-setup entry points. ReadTruePlanningFile does the work. It
' extracts a workbook and an optional map file, checks the header columns and the 32-character
' identifiers, and matches them against the estimate's tasks on a memory copy of the WBS workbook.
' It then asks the user about mismatches and non-numeric cells, clears and rewrites the top-down
' hours and cost values, and stores the map as a blob. ImportFromTruePlanning sets the shared
' file-name field, calls the reader without the change check, and clears the field afterwards;
' edit-mode reads depend on that field and its stored length and date being set beforehand. The
' whole partial class is compiled only when the VERSIONLORSATRONET symbol is defined.
#If VERSIONLORSATRONET Then
Imports Ixdaza.CommonApi
Namespace Quick_Devis.NET
Partial Public Class clPartnerApplications

    Private TruePlanningFileBeingEdited As String = ""   'nom du fichier TruePlanning en cours d'édition
    ''' <summary>
    ''' Compared with the file's current length in ReadTruePlanningFile; any difference, like a
    ''' different last-write time, counts as an external edit worth reimporting.
    ''' </summary>
    Private TruePlanningFileBeingEdited_length As Long = 0     'longueur du fichier

    Private childDomain As System.AppDomain = Nothing
    Private _dealGot As Long = 0
    Private _projectGot As String = ""
    Private _SpigaoInitialized As Boolean = False


#Region "TruePlanning connection interface"

    ''' <summary>
    ''' Returns True only after the values are written and the map is handled; every failed check or
    ''' user refusal returns False. Failures before the RemoveFreeWbsColumnValues calls leave the
    ''' estimate unchanged, but a map failure comes after the values are already written.
    ''' </summary>
    Friend Function ReadTruePlanningFile(ByVal FromEditMode As Boolean) As Boolean
        ' With no file name set, nothing can be read, so the call quietly returns False.
        If Not TruePlanningFileBeingEdited = "" Then
            If IO.File.Exists(TruePlanningFileBeingEdited) Then
                ' In edit mode a reimport is offered only when the size or last-write time differs
                ' from the stored values; an unchanged file returns False without any prompt.
                If FromEditMode Then
                    Dim modified As Boolean = False
                    Dim inputFileInfo As New IO.FileInfo(TruePlanningFileBeingEdited)
                    If TruePlanningFileBeingEdited_length <> inputFileInfo.Length Then modified = True
                    If TruePlanningFileBeingEdited_Date <> inputFileInfo.LastWriteTime Then modified = True
                    inputFileInfo = Nothing
                    If modified Then
                        If MsgBox(My.Resources.Resources.ImportTPData, MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.SystemModal, My.Resources.Resources.ImportTPVData, MsgBoxResult.Ok) <> MsgBoxResult.Ok Then
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

        ' Two distinct temp names keep the extracted workbook and the extracted map from landing
        ' on the same path.
        Dim theOriginalTpFilePath As String = Me.frmEstimate.MyAPI.GetQdvTempFileName(".tmp", "QDVtemp_", False)
        Dim theOriginalMapFilePath As String = Me.frmEstimate.MyAPI.GetQdvTempFileName(".tmp", "QDVtemp_", False)

        Myestimate.MyAPI.ExpandFile(TruePlanningFileBeingEdited, theOriginalTpFilePath, "*.XLSX", "", False, "", "", False, Nothing)
        Myestimate.MyAPI.ExpandFile(TruePlanningFileBeingEdited, theOriginalMapFilePath, "*.TPMAP", "", False, "", "", False, Nothing)

        ' Only the spreadsheet is mandatory; a missing map is tolerated and simply not stored at
        ' the end.
        If Not IO.File.Exists(theOriginalTpFilePath) Then
            MsgBox(My.Resources.Resources.TPVmustHaveXLSX, MsgBoxStyle.Critical, "", 0)
            Return False
        End If

        ' A separate workbook set keeps the opened file apart from the estimate's own workbooks.
        Dim WorkbookSetWbs As SpreadsheetGear.IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet
        Dim theBqeWorkbooks As SpreadsheetGear.IWorkbook = WorkbookSetWbs.Workbooks.Add
        Try
            theBqeWorkbooks = WorkbookSetWbs.Workbooks.Open(theOriginalTpFilePath)
        Catch ex As Exception
            MsgBox(My.Resources.Resources.CannotOpenFile & " " & theOriginalTpFilePath & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "", 0)
            Return False
        End Try

        ' Only the first worksheet is read, with headers expected in row 0.
        Dim theWorksheet As SpreadsheetGear.IWorksheet = theBqeWorkbooks.Worksheets(0)
        Dim HoursColumn As Integer = -1
        Dim CostOfLaborColumn As Integer = -1
        Dim CostOfNonLaborColumn As Integer = -1
        Dim TotalCostColumn As Integer = -1
        Dim ItemColumn As Integer = -1
        Dim IdColumn As Integer = -1

        'Verif que le fichier de départ est bien un fichier True Planning
        'à cet effet, on vérifie que la première ligne comporte les colonnes importantes....

        Dim col As Integer = 0
        Dim str As String = ""
        ' Scans header cells in columns 0 to 255 for exact trimmed matches, brackets included; if
        ' a header appears twice, the later column wins.
        Do
            str = Trim(theWorksheet.Cells(0, col).Text)
            Select Case str
                Case "[Hours]" : HoursColumn = col
                Case "[Cost of Labor]" : CostOfLaborColumn = col
                Case "[Cost of Non Labor]" : CostOfNonLaborColumn = col
                Case "[Total Cost]" : TotalCostColumn = col
                Case "[Item]" : ItemColumn = col
                Case "[Id]" : IdColumn = col
            End Select
            col = col + 1
        Loop Until col > 255

        ' All six headers are required, although the Total Cost column is only checked here; the
        ' total written later is recomputed from labor and non-labor.
        If HoursColumn = -1 Or CostOfLaborColumn = -1 Or CostOfNonLaborColumn = -1 Or TotalCostColumn = -1 Or IdColumn = -1 Or ItemColumn = -1 Then
            MsgBox(String.Format(My.Resources.Resources.FileIsNotTruePlanning, theOriginalTpFilePath), MsgBoxStyle.Critical, "", 0)
            Return False
        End If

        'relecture des ID dans la feuille, qui doivent normalement tous exister
        'En plus, ces ID doivent tous être différents, chacun chacune ayant sa propre tâche
        Dim Whereisit As New Dictionary(Of String, Integer) 'variable de correspondance ID-ligne dans le workbook TP
        Dim row As Integer = 1
        Dim LineId As String
        Dim LineItem As String
        ' Reads rows 1 to 65535 without stopping at blanks, so gaps between items are allowed. A
        ' blank Id is skipped, a 32-character Id is mapped to its row index, and any other length
        ' aborts.
        Do
            LineId = Trim(theWorksheet.Cells(row, IdColumn).Text)
            LineItem = Trim(theWorksheet.Cells(row, ItemColumn).Text)
            If Len(LineId) = 32 Then
                If Whereisit.ContainsKey(LineId) Then
                    MsgBox(String.Format(My.Resources.Resources.DuplicatedIdentifier, LineId, LineItem), MsgBoxStyle.Critical, "", 0)
                    Return False
                Else
                    Whereisit.Add(LineId, row)
                End If
            ElseIf Len(LineId) > 0 Then
                MsgBox(String.Format(My.Resources.Resources.InvalidIdentifier, LineId, LineItem), MsgBoxStyle.Critical, "", 0)
                Return False
            End If
            row = row + 1
        Loop Until row > 65535

        'Contrôle par rapport à l'estimation
        'on va lire l'estimation pour disposer de chacun des ID
        'et vérifier que chaque ID existe bien dans l'estimation
        'Cette vérification serait faite de toute façon lors du remplissage de l'estimation par TP
        'mais l'intérêt ici, c'est que l'utilisateur, ce faisant, a une première idée de ce qui se passe et 
        'peut décider d'arrêter un processus qu'il voit mal engagé....
        'Il faut donc constituer une variable de correspondance ID-tâche

        'dans un premier temps, on copie l'estimation pour ne pas la déstabiliser par notre travail....
        Dim theWbsWorkbookCopy As Byte() = Myestimate.WBSWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        Dim xWbsWorksheets As SpreadsheetGear.IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet()
        Dim WbsCopy As SpreadsheetGear.IWorkbook = xWbsWorksheets.Workbooks.Add()
        Dim ThirdWorksheet As SpreadsheetGear.IWorksheet
        ' The reads below work on this snapshot, so they see the WBS as it was before any row is
        ' rewritten.
        WbsCopy = xWbsWorksheets.Workbooks.OpenFromMemory(theWbsWorkbookCopy)
        ThirdWorksheet = WbsCopy.Worksheets(0)

        'Constitution de la variable de correspondance ID---ligne
        Dim WhereisitBreakdown As New Dictionary(Of String, Integer) 'corresp ID-ligne dans la feuille de destination
        ' Estimate rows start at index 2, and column 220 holds the 24-character task key. The scan
        ' ends at the first row whose key has another length, or whose task returns an empty Guid.
        row = 2
        Dim TaskGuid As String
        Dim Id As String
        Dim Desi As String
        Do
            TaskGuid = ThirdWorksheet.Cells(row, 220).Text
            Desi = ""
            Id = ""
            If Len(TaskGuid) <> 24 Then Exit Do
            Dim TaskInfo As New QDAPI.Estimate.TaskInfo
            Myestimate.GetTaskInfo(TaskGuid, TaskInfo)
            Id = TaskInfo.Guid.Trim
            Desi = TaskInfo.Label.Trim
            ' The task's Guid must follow the same 32-character, no-duplicate rule as the file
            ' Ids, so the two dictionaries can be matched key for key.
            If Len(Id) = 32 Then
                If WhereisitBreakdown.ContainsKey(Id) Then
                    MsgBox(String.Format(My.Resources.Resources.DuplicatedInWBS, Id, Desi), MsgBoxStyle.Critical, "", 0)
                    Return False
                Else
                    WhereisitBreakdown.Add(Id, row)
                End If
            ElseIf Len(Id) > 0 Then
                MsgBox(String.Format(My.Resources.Resources.InvalidInEstimate, Id, Desi), MsgBoxStyle.Critical, "", 0)
                Return False
            Else
                Exit Do
            End If
            row = row + 1
        Loop Until row > 65535

        'Vérifs supplémentaires A
        '-------------------------
        Dim Msg As String = ""
        ' Lists file items whose Id has no task in the estimate, joined as, for example, "Pump,
        ' Valve, "; the user may still continue with the matching ones.
        For Each clef As KeyValuePair(Of String, Integer) In Whereisit
            If Not WhereisitBreakdown.ContainsKey(clef.Key) Then
                Msg = Msg & theWorksheet.Cells(clef.Value, ItemColumn).Text.Trim & ", "
            End If
        Next

        If Not Msg = "" Then
            If MsgBox(My.Resources.Resources.SomeNotInEstimate & vbCrLf & vbCrLf & My.Resources.Resources.MissingItems & " " & Msg & vbCrLf & vbCrLf &
                      "Do you wish to continue with matching tasks?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.Resources.MissingTasksInEstimate, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                Return False
            End If
        End If

        'Vérifs supplémentaires B
        '-------------------------
        Msg = ""
        ' The reverse check lists estimate tasks absent from the file, labelled from column 0 of
        ' the WBS copy.
        For Each clef As KeyValuePair(Of String, Integer) In WhereisitBreakdown
            If Not Whereisit.ContainsKey(clef.Key) Then
                Msg = Msg & ThirdWorksheet.Cells(clef.Value, 0).Text.Trim & ", "
            End If
        Next

        If Not Msg = "" Then
            If MsgBox(My.Resources.Resources.TasksNotInFile & vbCrLf & vbCrLf & My.Resources.Resources.MissingItems & " " & Msg & vbCrLf & vbCrLf &
                      "Do you wish to continue with matching tasks?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.Resources.MissingTasksInFile, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                Return False
            End If
        End If

        'Vérifs supplémentaires C
        '-------------------------
        ' Non-numeric figures are confirmed before the estimate is touched.
        Dim ValuesConfirmed As Boolean = False
        ' Applies the same per-cell checks as the write loop below and stops at the same point, so
        ' the user answers every non-numeric question before anything is changed.
        For Each clef As KeyValuePair(Of String, Integer) In WhereisitBreakdown
            If Whereisit.ContainsKey(clef.Key) Then
                If Len(ThirdWorksheet.Cells(clef.Value, 220).Text.Trim) <> 24 Then Exit For
                If Not ConfirmTopDownCell(theWorksheet, Whereisit(clef.Key), HoursColumn, My.Resources.Resources.ValueExpectedInLine) Then Return False
                If Not ConfirmTopDownCell(theWorksheet, Whereisit(clef.Key), CostOfLaborColumn, My.Resources.Resources.ExpectedCostOfLabor) Then Return False
                If Not ConfirmTopDownCell(theWorksheet, Whereisit(clef.Key), CostOfNonLaborColumn, My.Resources.Resources.ExpectedCostOfNonLabor) Then Return False
            End If
        Next
        ValuesConfirmed = True

        'contrôle validé
        '----------------
        Myestimate.RemoveFreeWbsColumnValues("_TopDownHours")
        Myestimate.RemoveFreeWbsColumnValues("_TopDownCostOfLabor")
        Myestimate.RemoveFreeWbsColumnValues("_TopDownCostOfNonLabor")
        Myestimate.RemoveFreeWbsColumnValues("_TopDownTotalCost")


        'maintenant que tout est contrôlé
        'on alimente chaque ligne de l'estimation avec les colonnes importées de TP
        'à condition d'avoir affaire à un ID connu, bien entendu
        Me.frmEstimate.clBoq.InsertTopDownColumns(False)
        Me.frmEstimate.clBoq.ClearTopDownColumns()

        ' Every visited row is rewritten to the workbook, matched or not, so unmatched rows also
        ' show their cleared values.
        For Each clef As KeyValuePair(Of String, Integer) In WhereisitBreakdown 'boucle sur chaque ligne de l'estimation
            Dim LineGuid As String = ThirdWorksheet.Cells(clef.Value, 220).Text.Trim
            If Whereisit.ContainsKey(clef.Key) Then  'si l'ID est connu de TP
                ' The loop stops at the first row whose key is not 24 characters; rows after it
                ' are neither written nor refreshed.
                If Len(LineGuid) <> 24 Then
                    'ce traitement ne s'applique pas aux commentaires, ni aux Titres (pas de champs dans TP), Libellés
                    Exit For
                End If
                Dim LineTotalCost As Double = 0
                Dim TaskInfo As New QDAPI.Estimate.TaskInfo
                Myestimate.GetTaskInfo(LineGuid, TaskInfo)
                ' A numeric zero is not written, so the cell stays empty. A blank cell is skipped
                ' silently. Any other non-numeric text was already confirmed by the user.
                If IsNumeric(theWorksheet.Cells(Whereisit(clef.Key), HoursColumn).Value) Then
                    ' A numeric zero is not written, so the free column stays empty for that task.
                    If theWorksheet.Cells(Whereisit(clef.Key), HoursColumn).Value <> 0 Then
                        Myestimate.WriteFreeColumnValue(LineGuid, "_TopDownHours", theWorksheet.Cells(Whereisit(clef.Key), HoursColumn).Value)
                    End If
                Else
                    If theWorksheet.Cells(Whereisit(clef.Key), HoursColumn).Text.Trim <> "" AndAlso Not ValuesConfirmed Then
                        If MsgBox(String.Format(My.Resources.Resources.ValueExpectedInLine, Whereisit(clef.Key) + CDbl(1.ToString)) & vbCrLf & vbCrLf & My.Resources.Resources.ContinueAnyway, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.Resources.ValExpected, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                            Return False
                        End If
                    End If
                End If
                If IsNumeric(theWorksheet.Cells(Whereisit(clef.Key), CostOfLaborColumn).Value) Then
                    If theWorksheet.Cells(Whereisit(clef.Key), CostOfLaborColumn).Value <> 0 Then
                        ' The line total starts from labor cost, and non-labor cost is added
                        ' below.
                        LineTotalCost = theWorksheet.Cells(Whereisit(clef.Key), CostOfLaborColumn).Value
                        Myestimate.WriteFreeColumnValue(LineGuid, "_TopDownCostOfLabor", LineTotalCost)
                    End If
                Else
                    If theWorksheet.Cells(Whereisit(clef.Key), CostOfLaborColumn).Text.Trim <> "" AndAlso Not ValuesConfirmed Then
                        If MsgBox(String.Format(My.Resources.Resources.ExpectedCostOfLabor, Whereisit(clef.Key) + CDbl(1.ToString)) & vbCrLf & vbCrLf & My.Resources.Resources.ContinueAnyway, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.Resources.ValExpected, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                            Return False
                        End If
                    End If
                End If
                If IsNumeric(theWorksheet.Cells(Whereisit(clef.Key), CostOfNonLaborColumn).Value) Then
                    If theWorksheet.Cells(Whereisit(clef.Key), CostOfNonLaborColumn).Value <> 0 Then
                        Myestimate.WriteFreeColumnValue(LineGuid, "_TopDownCostOfNonLabor", theWorksheet.Cells(Whereisit(clef.Key), CostOfNonLaborColumn).Value)
                        ' For example, labor 1200 and non-labor 300 give a line total of 1500.
                        LineTotalCost += theWorksheet.Cells(Whereisit(clef.Key), CostOfNonLaborColumn).Value
                    End If
                Else
                    If theWorksheet.Cells(Whereisit(clef.Key), CostOfNonLaborColumn).Text.Trim <> "" AndAlso Not ValuesConfirmed Then
                        If MsgBox(String.Format(My.Resources.Resources.ExpectedCostOfNonLabor, Whereisit(clef.Key) + CDbl(1.ToString)) & vbCrLf & vbCrLf & My.Resources.Resources.ContinueAnyway, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.Resources.ValExpected, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                            Return False
                        End If
                    End If
                End If
                ' The total is written only when labor or non-labor contributed; with both blank
                ' or zero, the total cell stays empty.
                If Not LineTotalCost = 0 Then
                    Myestimate.WriteFreeColumnValue(LineGuid, "_TopDownTotalCost", LineTotalCost)
                End If

            End If
            Me.frmEstimate.clBoq.WriteRowToWorkbook(LineGuid, False, False, False)

        Next
        Me.frmEstimate.clBoq.InsertTopDownFormulas()
        Me.frmEstimate.clBoq.PushTopDownVariables()


        'copie du fichier TPMap dans l'estimation
        Try
            ' A non-empty map is stored as a blob under a fixed key. An empty map removes any
            ' stored image, and a missing map leaves the stored one untouched.
            If IO.File.Exists(theOriginalMapFilePath) Then
                Dim inputFileInfo As New IO.FileInfo(theOriginalMapFilePath)
                Dim inputStream As IO.FileStream = inputFileInfo.OpenRead
                Dim lenTPMapFile As Long = inputStream.Length
                If lenTPMapFile > 0 Then
                    ' An upper bound of length minus one sizes the array to exactly the file's
                    ' length in bytes.
                    Dim theData(lenTPMapFile - 1) As Byte
                    inputStream.Read(theData, 0, lenTPMapFile)
                    inputStream.Close()
                    Myestimate.SaveBlobToEnviron("#TOPDOWNTPMAPFILE#", theData, -1, False)
                Else
                    Myestimate.RemoveTPMapFileImage()
                    inputStream.Close()
                End If
            End If
        Catch ex As Exception
            ' Returning False here does not undo the top-down values that were already written
            ' above.
            MsgBox(My.Resources.Resources.CannotRecordTPMap, MsgBoxStyle.Critical, "", 0)
            Return False
        End Try

        MsgBox(My.Resources.Resources.TruePlanningSuccess, MsgBoxStyle.Information, "", 0)
        Return True

    End Function
    ''' <summary>
    ''' Asks for a target path and hands the work to CreateInputFileForTP; success is reported only
    ''' when that call returns True.
    ''' </summary>
    Friend Sub ExportToTruePlanning()

        Dim OpenFileDialog As New System.Windows.Forms.SaveFileDialog
        Dim fileBeingProcessed As String = ""
        OpenFileDialog.Title = My.Resources.Resources.ExportToTruePlanning
        OpenFileDialog.Filter = My.Resources.Resources.TPQDVFiles

        OpenFileDialog.CheckPathExists = True
        OpenFileDialog.ShowDialog()

        ' Cancelling the dialog leaves FileName empty, so nothing is created.
        If Not OpenFileDialog.FileName = "" Then

            fileBeingProcessed = OpenFileDialog.FileName
            If CreateInputFileForTP(fileBeingProcessed) = True Then
                MsgBox(String.Format(My.Resources.Resources.FileWasCreatedSuccess, fileBeingProcessed), MsgBoxStyle.Information, "", 0)
            End If
        End If
    End Sub
    Friend Sub DeleteTPViewerInfo()
        ' After confirmation, removes the stored map image through the estimate; the imported
        ' top-down values are not touched.
        If MsgBox(My.Resources.Resources.RemoveTPViewerInfoMessage & vbCrLf & vbCrLf & My.Resources.Resources.WantToProceed, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, My.Resources.Resources.RemoveTPViewerInfo, MsgBoxResult.Ok) = MsgBoxResult.Ok Then
            Myestimate.RemoveTPMapFileImage()
            MsgBox(My.Resources.Resources.TPViewerRemoved, MsgBoxStyle.Exclamation, "", 0)
        End If
    End Sub
    Friend Sub ImplementTopDownColumn()
        ' Passing True, where the import passes False, is the only difference from the column
        ' setup done during an import.
        Me.frmEstimate.clBoq.InsertTopDownColumns(True)
    End Sub
    ''' <summary>
    ''' Reads a file chosen by the user without the change check. The shared file-name field is set
    ''' only for the duration of the read.
    ''' </summary>
    Friend Sub ImportFromTruePlanning()
        TruePlanningFileBeingEdited = ""
        Dim OpenFileDialog As New System.Windows.Forms.OpenFileDialog
        OpenFileDialog.Title = My.Resources.Resources.ImportFromTruePlanning
        Dim theFIlter As String = My.Resources.Resources.TPQDVFiles
        OpenFileDialog.Filter = theFIlter
        OpenFileDialog.CheckFileExists = True
        OpenFileDialog.ShowDialog()
        If Not OpenFileDialog.FileName = "" AndAlso IO.File.Exists(OpenFileDialog.FileName) Then
            TruePlanningFileBeingEdited = OpenFileDialog.FileName
            ' The return value is ignored because the reader reports every outcome to the user
            ' itself.
            ReadTruePlanningFile(False)
            ' Clearing the name makes later edit-mode reads return False until a file is set
            ' again.
            TruePlanningFileBeingEdited = ""
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns True for numeric or blank cells without asking. Otherwise it shows the message with
    ''' a one-based row number and returns whether the user chose Yes.
    ''' </summary>
    Private Function ConfirmTopDownCell(ByVal theWorksheet As SpreadsheetGear.IWorksheet, ByVal theRow As Integer, ByVal theColumn As Integer, ByVal theMessage As String) As Boolean
        If IsNumeric(theWorksheet.Cells(theRow, theColumn).Value) OrElse theWorksheet.Cells(theRow, theColumn).Text.Trim = "" Then Return True
        Return MsgBox(String.Format(theMessage, theRow + CDbl(1.ToString)) & vbCrLf & vbCrLf & My.Resources.Resources.ContinueAnyway, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.Resources.ValExpected, MsgBoxResult.Yes) = MsgBoxResult.Yes
    End Function
    ''' <summary>
    ''' Replaces each tab, line feed and carriage return with one space, keeping the length, so "a"
    ''' &amp; vbCrLf &amp; "b" becomes "a  b".
    ''' </summary>
    Private Function RemoveChar13and10and9(ByVal InputString As String) As String
        Dim inputStr As String = InputString
        Dim lenStr As Integer = Len(inputStr)
        Dim i As Integer
        Dim theCharAtI As String
        For i = 1 To lenStr
            theCharAtI = Mid(inputStr, i, 1)
            If theCharAtI = vbTab OrElse theCharAtI = vbLf OrElse theCharAtI = vbCr Then
                Mid(inputStr, i, 1) = " "
            End If
        Next
        Return inputStr
    End Function
    ''' <summary>
    ''' Takes the estimate and the minutes helper from the given form, so the form must already have
    ''' its matching estimate set.
    ''' </summary>
    Friend Sub New(ByVal frmEstimate As FrmEstimate, theAPI As QDAPI.Common)
        Me.frmEstimate = frmEstimate
        Myestimate = frmEstimate.MatchingEstimate
        Me.clMinutes = frmEstimate.clMinutes
        Me.theAPI = theAPI
    End Sub
End Class
End Namespace
#End If
