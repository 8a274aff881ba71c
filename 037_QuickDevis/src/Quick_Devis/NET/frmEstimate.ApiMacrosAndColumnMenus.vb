' Exposes estimate operations to user macros through QDAPI.IMacrosFrmEstimate, and handles the
' column context-menu commands of the estimate form. Macro calls such as cursor moves,
' computations, project data transfer, set insertion and tab switching pass straight to the form's
' helper objects (clMinutes, clBoq, EstimateCalc, MatchingEstimate). The column commands all work
' the same way: WhereAmI(False, False) returns a view code, and the command goes to the column
' helper of that view. Codes with no matching case do nothing. The macro editor and the anomaly
' list are linked: anomalies collected by the editor are copied and shown in a non-modal
' frmDisplayAnomalies window.
Imports MelneRia
Imports QDAPI
Imports Ixdaza.UserApi
Imports QDVAPIFunctions = QDVUserAPI.QDVAPIFunctions
Imports QdvProxy = QDVUserAPI.QdvProxy
Imports QDVEstimate = QDVUserAPI.QDVEstimate
Imports UserApiObjectFactory = QDVUserAPI.UserApiObjectFactory
Imports UserApiExtensions = QDVUserAPI.MacroOwnerExtensionMethods
Imports InternalEstimateFactory = QDVUserAPI.InternalEstimateFactory
Imports ILicenseManager = QDVUserAPI.ILicenseManager

Imports QDAPI.QDVDatabaseInfo
Imports SpreadsheetGear
Imports AlroNia.EstimateCalculation
Imports MelneRia.WbkViewColumns


Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Use this methode to open an existing minute for a given minute ID (or task index) and a given column number
    ''' </summary>
    ''' <param name="HexID">Hexadecimal string of the minute's ID (in case of a database), or of the TaskIndex stored in the estimate, corresponding to the synthetic task (with SkipLevel=0) at the same row</param>
    ''' <param name="RowNumber">Row number we want (or column number) we want to reach</param>
    ''' <param name="ColumnID">ColumnID we are interested in.</param>
    ''' <returns>empty string if everything is fine, or a string containing the message Method MoveCursorToMinuteRowColumn not performed successfully</returns>
    ''' <remarks>Typically, HexID may be "ZZZZZZZZZZZZZZZZZZZZZZZZ" for the Hat minute.
    ''' It may also be "Z1111111111111111111111" in an estimate just after having collected articles with price request </remarks>
    Public Function MoveCursorToMinuteRowColumn(Optional ByVal HexID As String = "", Optional ByVal RowNumber As Integer = -1, Optional ByVal ColumnID As String = "") As String Implements QDAPI.IMacrosFrmEstimate.MoveCursorToMinuteRowColumn
        ' Any exception, including one from opening the view or searching, becomes the
        ' UnableToReachMinute message with the exception text on a new line, so macro callers
        ' always get a string back and never an exception.
        Try
            Me.Select()
            ' The search below runs against the minutes grid, so the minutes tab must be active
            ' before a view is opened or searched.
            If WhereAmI(False, False) <> "M" Then
                SwitchToMinutes(False, False)
            End If
            'Computing the Hexa ID to reach
            If HexID.Length = 24 Then
                ' This all-Z ID opens the Hat view; any other 24-character ID opens the view of
                ' that task index.
                If HexID = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                    clMinutes.OpenView(clMinutes.ViewType.Hat, "", False, True)
                Else
                    clMinutes.OpenView(HexID, False)
                End If
            Else
                ' An empty ID falls back to the current environment's 24-character task index and
                ' leaves the open view unchanged; an ID of any other length returns the WrongHexID
                ' message.
                If HexID = "" Then
                    If CurrentEnvironment.taskindex.Length = 24 Then
                        HexID = CurrentEnvironment.taskindex
                    Else
                        Return My.Resources.WrongHexID
                    End If
                Else
                    Return My.Resources.WrongHexID
                End If
            End If
            ' now let's see about columns and rows
            Dim initialRow As Integer = -1
            Dim initialColumn As String = ""
            Dim Approach As clMinutes.SearchData
            'Let's try to guess the row first
            If RowNumber = -1 OrElse ColumnID = "" Then 'one of these arguments is not known ==> we are going on guessing...
                If Not IsNothing(wbViewMinutes.ActiveCell) Then
                    Dim LineNbr As Integer = wbViewMinutes.ActiveCell.Row
                    Dim ColNbr As Integer = wbViewMinutes.ActiveCell.Column
                    ' GetLineNr may throw for a cell outside the minute lines; initialRow then
                    ' stays -1, and the method returns unless a row was passed in.
                    Try
                        initialRow = clMinutes.GetLineNr(LineNbr)
                    Catch
                    End Try
                    ' Only grid columns 1 to 1000 are mapped to a ColumnID through
                    ' VarInfoOnPosition; any other active column leaves initialColumn empty.
                    If ColNbr > 0 And ColNbr < 1001 Then
                        initialColumn = clMinutes.VarInfoOnPosition(ColNbr).ColumnID
                    End If
                End If
            End If
            ' The row is found by a text search on the LineNumber column of this view only, with
            ' whole-word matching. For example, RowNumber 12 matches "12" and not "120" or "112".
            Approach = New clMinutes.SearchData
            Approach.OptionInWholeEstimate = False
            Approach.ColumnID = "LineNumber"
            Approach.OptionMatch = True
            Approach.OptionWholeWord = True
            If RowNumber = -1 Then
                If initialRow > -1 Then
                    RowNumber = initialRow
                Else
                    ' No row was given and none could be read from the active cell, so the message
                    ' reports RowNumber as -1.
                    Return String.Format(My.Resources.UnableToReachMinute, HexID, RowNumber.ToString, ColumnID) ' cannot be done : row cannot be determined
                End If
            End If
            Approach.text = RowNumber.ToString  'Fin de la recherche de la ligne . . . 
            ' If the column is still empty after this line, Search gets an empty ColumnID.
            If ColumnID = "" AndAlso initialColumn <> "" Then ColumnID = initialColumn
            clMinutes.Search(Approach, True, False, ColumnID)

            Return "" 'everything went fine
        Catch ex As Exception
            Return String.Concat(String.Format(My.Resources.UnableToReachMinute, HexID, RowNumber.ToString, ColumnID), vbCrLf, ex.Message)
        End Try
    End Function

    Private Function _ComputeAll(Optional ByVal ForceComputation As Boolean = False, Optional ByVal ForceSynchroManagement As Boolean = False) As Integer Implements QDAPI.IMacrosFrmEstimate.UserComputeAll
        ' Always passes True and Nothing for ComputeAll's last two arguments and returns its
        ' integer result unchanged.
        Return ComputeAll(ForceComputation, ForceSynchroManagement, True, Nothing)
    End Function


    Private Sub _ComputeCostsOnly() Implements QDAPI.IMacrosFrmEstimate.UserComputeCostsOnly
        ComputeCosts()
    End Sub

    Public Function ReadProjectDataFromUserAPI() As Boolean Implements QDAPI.IMacrosFrmEstimate.ReadProjectDataFromUserAPI
        ' Both project data transfers run with the CodePoint.UserMacros origin, so EstimateCalc
        ' can tell they come from a macro.
        Return EstimateCalc.ReadProjectData(CodePoint.UserMacros, True)
    End Function

    Public Function WriteProjectDataFromUserAPI(Optional ByRef GlobalVariablesInError As List(Of String) = Nothing) As Boolean Implements QDAPI.IMacrosFrmEstimate.WriteProjectDataFromUserAPI
        ' GlobalVariablesInError is passed ByRef, so whatever list WriteProjectData fills in comes
        ' back to the macro caller.
        Return EstimateCalc.WriteProjectData(CodePoint.UserMacros, True, GlobalVariablesInError)
    End Function

    Public Function IsConnectedToManagement() As Boolean Implements QDAPI.IMacrosFrmEstimate.IsConnectedToManagement
        Dim RefMgmt As Integer
        ' With no management connection object the answer is False at once; there is nothing to
        ' probe.
        If EstimateCalc.Mgmt Is Nothing Then
            Return False
        End If
        Try
            Dim name = "", projectGuid = ""

            ' GetProjectInfo sets RefMgmt through its ByRef argument; -1 means the estimate has no
            ' management project.
            MatchingEstimate.GetProjectInfo(RefMgmt, name, projectGuid)
            If RefMgmt <> -1 Then
                ' The version query only checks that the management side answers. Its result is
                ' discarded.
                EstimateCalc.Mgmt.GetProjectVersions(New Guid(projectGuid))
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any failure, including a projectGuid that is not a valid Guid, clears Mgmt, so later
            ' calls return False at the first check.
            EstimateCalc.Mgmt = Nothing
            Return False
        End Try
    End Function

    Public Sub InsertSetAtRow(ByVal PathNumber As Integer, ByVal DatabaseName As String, ByVal TaskIndex As String, ByVal LineNumber As Integer, ByVal ReferenceOfSet As String, ByVal QuantityOfSet As Double) Implements QDAPI.IMacrosFrmEstimate.InsertSetAtRow
        ' The database is looked up by path number and name, and the set is inserted at the single
        ' line given, wrapped in a one-item list because DbaseInsertSetReference takes a list of
        ' lines.
        Dim DbInfo As QDVDatabaseInfo = MatchingEstimate.MyAPI.GetDatabaseInfo(PathNumber, DatabaseName)
        Dim Lines As New List(Of Integer) From {LineNumber}
        clMinutes.DbaseInsertSetReference(DbInfo, TaskIndex, Lines, True, False, True, ReferenceOfSet, QuantityOfSet)
    End Sub

    Private Function GetActiveNomenclaturesWorkbook() As Byte() Implements QDAPI.IMacrosFrmEstimate.GetActiveNomenclaturesWorkbook
        ' Returns the active nomenclatures workbook serialized in memory as OpenXML bytes, or
        ' Nothing when no workbook is loaded.
        If Not IsNothing(wbViewNomen.ActiveWorkbook) Then
            Return wbViewNomen.ActiveWorkbook.SaveToMemory(FileFormat.OpenXMLWorkbook)
        Else
            Return Nothing
        End If
    End Function

    Public Sub ActivateTheTab(ByVal TabIndex As Integer) Implements QDAPI.IMacrosFrmEstimate.ActivateTheTab
        ' Calls made before the form has loaded are ignored.
        If Not Loaded Then Exit Sub
        Dim CurrentTg As String
        ' Index mapping: 0 and 1 switch to BoQ with False or True, 2 to minutes, 3 to
        ' nomenclatures, 4 to overhead, 5 to the planner. Other indexes do nothing.
        Select Case TabIndex
            Case 0
                SwitchToBoQ(False)
            Case 1
                SwitchToBoQ(True)
            Case 2
                SwitchToMinutes(False, False)
            Case 3
                SwitchToNomenclatures()
            Case 4
                SwitchToOverhead()
            Case 5
                ' If the planner page P2 is already active, only the planner view changes.
                ' Otherwise the "P" tab is selected, if it is registered in Tabs.
                CurrentTg = WhereAmI(True, False)
                If CurrentTg = "P2" Then
                    SwitchPlannerView(TabRightPlanner)
                Else
                    If Tabs.ContainsKey("P") Then TabControl1.SelectedIndex = Tabs.Item("P")
                End If
        End Select
    End Sub

    Private Sub FillInWBSColumnInExpanded(columnID As String) Implements QDAPI.IMacrosFrmEstimate.FillInWBSColumnInExpanded
        ' The empty first argument is passed as is; only the column ID comes from the caller.
        clBoq.AdaptWBSColumnInExpanded("", columnID)
    End Sub

    Public Sub RunRunMacroExtendedFeatures(ByVal FullPathToMacro As String)
        ' Builds a user-macro calling context and passes the macro path straight to the user-API
        ' estimate, which runs it.
        Dim Context As ICommonCallingContext = MacroOwner.GetContextForUserMacros("", False, False)
        Dim RunEvent As QDVEstimate.RunMacroEvent
        EstimateInUserAPIFormat.RunQDVMacro(FullPathToMacro, RunEvent, Context)
    End Sub

    ''' <summary>
    ''' Displays a dialog box where the currently open estimate macros can be altered or created
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EditExcelMacros()
        ' Modal dialog; it is disposed as soon as it closes.
        Dim frm = New frmListExcelMacros(Me)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub RequestEditor(ByVal ForRunOnly As Boolean, ByVal ForEventsManagement As Boolean)

        ' The proxy field is rebuilt on every request, so the editor works with a factory bound to
        ' the current API and estimate handler.
        _QdvProxy = New QdvProxy(Me.MyAPI, CType(EstimateWithFrmFactory.GetFactory(MyAPI, Me.EstimateHandler), QDVUserAPI.InternalEstimateFactory), Nothing)
        Dim estimateApi = UserApiObjectFactory.CreateQdvEstimate(MatchingEstimate, Nothing)
        Dim edt As QDV_Editor.EditorMini = New QDV_Editor.EditorMini(Me.MyAPI.CommonSettings.UserInterfaceLanguageCode, UserApiExtensions.GetMacroOwner(estimateApi), ForRunOnly, ForEventsManagement, MyAPI)

        ' The editor's scope tree is filled from the estimate hierarchy before the editor opens.
        ReBuildTheTreeViewOnly(False, edt.trScope, ShowDescriptionTree, Nothing)

        ' Splitter height follows what the estimate has: 36 with both a database and a Hat, 22
        ' with one of them, and the top panel collapsed with neither.
        If MatchingEstimate.DatabaseOfEstimate AndAlso MatchingEstimate.Hat Then
            edt.SplitContainer1.SplitterDistance = 36
        Else
            If MatchingEstimate.DatabaseOfEstimate Or MatchingEstimate.Hat Then
                edt.SplitContainer1.SplitterDistance = 22
            Else
                edt.SplitContainer1.Panel1Collapsed = True
            End If
        End If

        ViewTreeView2(edt.TreeView2)
        ' The editor runs here; the anomaly list is read only after this call returns.
        edt.OpenEditor()
        Dim AnomalyList As Dictionary(Of String, String) = Nothing
        ' The anomalies are copied into a new dictionary before edt is disposed, so the list
        ' outlives the editor.
        If Not IsNothing(edt.AnomalyList) Then
            AnomalyList = New Dictionary(Of String, String)(edt.AnomalyList)
        End If
        DisplayAnomalyList(AnomalyList)


        edt.Dispose()
        ' Pas de régénération de la hiérarchie . . . 
        RepaintCurrentView(False, True, True)
    End Sub

    Public Sub DisplayAnomalyList(Anomalies As Dictionary(Of String, String)) Implements QDAPI.IMacrosFrmEstimate.DisplayAnomalyList
        'Move through files and add in frmAlert list of files and associated anomalies
        If Not IsNothing(Anomalies) AndAlso Anomalies.Keys.Count > 0 Then

            ' A new non-modal anomalies window is created and kept in the frmAnomalies field for
            ' each call with anomalies.
            frmAnomalies = New frmDisplayAnomalies(Me)
            frmAnomalies.LstFiles.Items.Clear()
            Dim TblFil As New Dictionary(Of String, String)

            ' Builds a lookup from the first WBS worksheet: the text in column 220 is the key, and
            ' the text in column 0 of the same row is the value shown. Dictionary.Add needs every
            ' column-220 value to be unique.
            Dim WbsSheet As IWorksheet = MatchingEstimate.GetWBSWorkbook().Worksheets(0)
            Dim WbsValues As SpreadsheetGear.Advanced.Cells.IValues = CType(WbsSheet, SpreadsheetGear.Advanced.Cells.IValues)
            For r As Integer = 2 To WbsSheet.UsedRange.RowCount - 1 'We start to row 2 to avoid caption.
                If Not IsNothing(WbsValues(r, 220)) Then
                    Dim numFich = WbsValues(r, 220).Text
                    If Not IsNothing(WbsValues(r, 0)) Then
                        TblFil.Add(numFich, WbsValues(r, 0).Text)
                    End If
                End If

            Next

            ' Each key is split on "-" into a file number and an article part, and each value is
            ' split on "|" into single anomalies. For example, key "12-A3" with value "x | y" adds
            ' two rows. Both rows show the column-0 name of the WBS row keyed "12" (or an empty
            ' name if there is none), then "A3", then "x" or "y", then "12".
            For Each File In Anomalies
                Dim StrAno As String() = Split(File.Value, "|")
                Dim NumArt As String() = Split(File.Key, "-")
                For i As Integer = 0 To StrAno.Length - 1
                    Dim itm As ListViewItem = Nothing
                    If TblFil.ContainsKey(NumArt(0).Trim) Then
                        itm = frmAnomalies.LstFiles.Items.Add(TblFil(NumArt(0).Trim).ToString)
                    Else
                        itm = frmAnomalies.LstFiles.Items.Add("")
                    End If

                    itm.SubItems.Add(NumArt(1).ToString)
                    itm.SubItems.Add(StrAno(i).Trim)
                    itm.SubItems.Add(NumArt(0).Trim)
                Next

            Next
            frmAnomalies.Show(Me)
            ' With rows, the first one is selected and focused. With none, the shown window is
            ' disposed and the field is cleared.
            If frmAnomalies.LstFiles.Items.Count > 0 Then

                frmAnomalies.LstFiles.Items.Item(0).Selected = True
                frmAnomalies.LstFiles.Focus()

            Else

                frmAnomalies.Dispose()
                frmAnomalies = Nothing
            End If
        End If

    End Sub

    Public Overloads Sub OpenListMacro(Optional JustToRun As Boolean = False)
        ' Modal macro list; the field is set back to Nothing after disposal, so it refers to the
        ' dialog only while the dialog is open.
        frmMacroList = New frmOpenMacro(MacroOwner, MainForm, MyAPI, JustToRun)
        frmMacroList.ShowDialog()
        frmMacroList.Dispose()
        frmMacroList = Nothing
    End Sub

    Private Sub OpenListFileToEstimate()
        Dim frm
        frm = New frmFileToEstimate(Me)
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Insert set of columns in various views, by using frmInsertColumns
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InsertSetOfFields()
        Dim ObjectIEditColumns As IEditColumns
        Dim ObjectWbkView As SpreadsheetGear.Windows.Forms.WorkbookView
        ' Only the C2, M, N and P2 views have a column editor and a workbook view to insert into;
        ' any other view code exits.
        Dim TitleOfTabPage As String = WhereAmI(False, False)
        Select Case TitleOfTabPage
            Case "C2"
                ObjectIEditColumns = Me.clWBSMinutes
                ObjectWbkView = Me.wbViewWBSMinutes
            Case "M"
                ObjectIEditColumns = Me.clMinutes
                ObjectWbkView = Me.wbViewMinutes
            Case "N"
                ObjectIEditColumns = Me.clNomen
                ObjectWbkView = Me.wbViewNomen
            Case "P2"
                ObjectIEditColumns = Me.clGantt
                ObjectWbkView = Me.wbViewGantt
            Case Else
                Exit Sub
        End Select
        ' Check source and target locations.
        If WbkViewColumns.CheckIsColumnsInsertAllowed(ObjectWbkView.RangeSelection) Then
            Dim InsertForm As New frmInsertColumns(ObjectIEditColumns, frmInsertColumns.InsertType.ListOfKnownNames, Nothing)
            If (InsertForm.ListByName.Count > 0) Then
                InsertForm.Location = System.Windows.Forms.Cursor.Position
                InsertForm.ShowDialog()
            End If
            InsertForm.Dispose()
        End If
    End Sub

    Private Sub RemoveColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveColumnToolStripMenuItem.Click
        RemoveColumns()
    End Sub

    Private Sub RemoveColumns()
        Select Case WhereAmI(False, False)
            ' ColumnsRemove(False) deletes the selected columns; CutColumns below calls it with
            ' True for a cut that ColumnsPaste can reuse.
            Case "C2" : clWBSMinutes.ColumnsRemove(False)
            Case "M" : clMinutes.ColumnsRemove(False)
            Case "N" : clNomen.ColumnsRemove(False)
            Case "P2" : clGantt.ColumnsRemove(False)
        End Select
    End Sub

    Private Sub CutColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CutColumnToolStripMenuItem.Click
        CutColumns()
    End Sub

    Public Sub CutColumns()
        Select Case WhereAmI(False, False)
            Case "C2" : clWBSMinutes.ColumnsRemove(True)
            Case "M" : clMinutes.ColumnsRemove(True)
            Case "N" : clNomen.ColumnsRemove(True)
            Case "P2" : clGantt.ColumnsRemove(True)
        End Select
    End Sub


    Private Sub PasteColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteColumnsToolStripMenuItem.Click
        PasteColumns()
    End Sub

    Public Sub PasteColumns()
        Select Case WhereAmI(False, False)
            Case "C2" : clWBSMinutes.ColumnsPaste()
            Case "M" : clMinutes.ColumnsPaste()
            Case "N" : clNomen.ColumnsPaste()
            Case "P2" : clGantt.ColumnsPaste()
        End Select
    End Sub

    Private Sub MoveColumnLeftToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveColumnLeftToolStripMenuItem.Click
        MoveColumnLeft()
    End Sub

    Public Sub MoveColumnLeft()
        Select Case WhereAmI(False, False)
            ' Column moves also work in the B and R views. Those helpers take the current
            ' selection range explicitly.
            Case "B" : clBoq.ColumnsLeft(wbViewBoQ.RangeSelection, False)
            Case "C2" : clWBSMinutes.ColumnsLeft()
            Case "M" : clMinutes.ColumnsLeft()
            Case "N" : clNomen.ColumnsLeft()
            Case "P2" : clGantt.ColumnsLeft()
            Case "R" : clReports.ColumnsLeft(wbViewReports.RangeSelection, False)
        End Select

    End Sub

    Private Sub MoveColumnRightToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveColumnRightToolStripMenuItem.Click
        MoveColumnRight()
    End Sub

    Public Sub MoveColumnRight()
        Select Case WhereAmI(False, False)
            Case "B" : clBoq.ColumnsRight(wbViewBoQ.RangeSelection, False)
            Case "C2" : clWBSMinutes.ColumnsRight()
            Case "M" : clMinutes.ColumnsRight()
            Case "N" : clNomen.ColumnsRight()
            Case "P2" : clGantt.ColumnsRight()
            Case "R" : clReports.ColumnsRight(wbViewReports.RangeSelection, False)
        End Select
    End Sub

    Private Sub ShowColumnWhenColumnsAreCollapsedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowColumnWhenColumnsAreCollapsedToolStripMenuItem.Click
        Select Case WhereAmI(False, False)
            Case "M" : clMinutes.ShowColumnWhenCollapsed()
            Case "N" : clNomen.ShowColumnWhenCollapsed()
            Case "C2" : clWBSMinutes.ShowColumnWhenCollapsed()
            Case "P2" : clGantt.ShowColumnWhenCollapsed()

        End Select
    End Sub

    Private Sub DefaultColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefaultColumnsToolStripMenuItem.Click
        DefaultColumns()
    End Sub

    Private Sub DefaultColumns()
        Select Case WhereAmI(False, False)
            Case "C2" : clWBSMinutes.ColumnsDefaultFormat()
            Case "M" : clMinutes.ColumnsDefaultFormat()
            Case "N" : clNomen.ColumnsDefaultFormat()
            Case "P2" : clGantt.ColumnsDefaultFormat()
        End Select
    End Sub

    Private Sub DefaultColumnTitlesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefaultColumnTitlesToolStripMenuItem.Click
        DefaultColumnTitles()
    End Sub

    Private Sub DefaultColumnTitles()
        Select Case WhereAmI(False, False)
            Case "C2" : clWBSMinutes.ColumnsDefaultTitles()
            Case "M" : clMinutes.ColumnsDefaultTitles()
            Case "N" : clNomen.ColumnsDefaultTitles()
            Case "P2" : clGantt.ColumnsDefaultTitles()
        End Select
    End Sub

    Private Sub SaveColumnLayoutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveColumnLayoutToolStripMenuItem.Click
        SaveColumnLayout()
    End Sub

    Private Sub SaveColumnLayout()
        Select Case WhereAmI(False, False)
            Case "C2" : clWBSMinutes.ColumnsSaveLayout()
            Case "M" : clMinutes.ColumnsSaveLayout()
            Case "N" : clNomen.ColumnsSaveLayout()
            Case "P2" : clGantt.ColumnsSaveLayout()
        End Select
    End Sub

    Private Sub ResetColumnLayoutForUsersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ResetColumnLayoutForUsersToolStripMenuItem.Click
        ResetColumnLayout()
    End Sub

    Private Sub ResetColumnLayout()
        ' Only a Yes answer deletes anything. The delete removes every row of Mincolsformatting
        ' whose User is not empty, through the estimate's SQLite connection; rows with an empty
        ' User stay.
        If MdlCommonQDV.MsgBox(String.Format(My.Resources.ResetColumnLayout1, vbCrLf),
                                          MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                                          My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
            Using cmd = New System.Data.SQLite.SQLiteCommand("Delete from Mincolsformatting Where User <> ''", MatchingEstimate.EstimateConnection)
                cmd.ExecuteNonQuery()
            End Using
            MdlCommonQDV.MsgBox(My.Resources.ResetColumnLayout2, MsgBoxStyle.Information, My.Resources.General_Information, Nothing)
        End If


    End Sub

    Private Sub LoadColumnLayoutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoadColumnLayoutToolStripMenuItem.Click
        LoadColumnLayout()
    End Sub

    Private Sub LoadColumnLayout()
        Select Case WhereAmI(False, False)
            Case "C2" : clWBSMinutes.ColumnsLoadLayout()
            Case "M" : clMinutes.ColumnsLoadLayout()
            Case "N" : clNomen.ColumnsLoadLayout()
            Case "P2" : clGantt.ColumnsLoadLayout()
        End Select
    End Sub

    Private Sub chkOverview_CheckedChanged(sender As Object, e As EventArgs) Handles chkOverview.CheckedChanged
        ' Events raised while the form is still initializing do not change the setting.
        If Not Me.Initialized Then Exit Sub
        ' The choice is stored in MainSettings before the controls and ribbon are adapted, so they
        ' read the new value.
        MyAPI.MainSettings.OverviewInMinutes = chkOverview.Checked
        AdaptControlsToSelectedTab()
        clMinutes.AdaptRibbon()
        ' The overview is filled only when it is switched on, and only if the active view's helper
        ' exists.
        If chkOverview.Checked Then
            Select Case WhereAmI(False, False)
                Case "C2" : If clWBSMinutes IsNot Nothing Then clWBSMinutes.FillOverview()
                Case "M" : If clMinutes IsNot Nothing Then clMinutes.FillOverview()
                Case "N" : If clNomen IsNot Nothing Then clNomen.FillOverview()
                Case "P2" : If clGantt IsNot Nothing Then clGantt.FillOverview()
            End Select
        End If
    End Sub

    Private Sub FindCurrentRowInDatabaseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FindCurrentRowInDatabaseToolStripMenuItem.Click
        Select Case WhereAmI(False, False)
            ' Every view gets the same arguments: no explicit row, False, an empty string and
            ' True.
            Case "C2" : clWBSMinutes.DbaseFindCurrentRow(Nothing, False, "", True)
            Case "M" : clMinutes.DbaseFindCurrentRow(Nothing, False, "", True)
            Case "N" : clNomen.DbaseFindCurrentRow(Nothing, False, "", True)
            Case "P2" : clGantt.DbaseFindCurrentRow(Nothing, False, "", True)

        End Select
    End Sub

    Private Sub ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem.Click
        ' Reference insertion commands apply only in the minutes view; elsewhere the click is
        ' ignored.
        If WhereAmI(False, False) = "M" Then clMinutes.InsertReferenceUsingPrefix()
    End Sub

    Private Sub InsertReferenceFromEstimateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertReferenceFromEstimateToolStripMenuItem.Click
        If WhereAmI(False, False) = "M" Then clMinutes.InsertReferenceFromEstimate(Nothing)
    End Sub


    Private Sub InsertReferenceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertReferenceToolStripMenuItem.Click
        ' InsertReference gets 0 as its only argument.
        If WhereAmI(False, False) = "M" Then clMinutes.InsertReference(0)
    End Sub

End Class
End Namespace
