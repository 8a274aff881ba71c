' Keeps the set manager's article sheet, ribbon and command connections in step with one another.
' AdaptToNrFields builds the two-way map between field display names and column ids, lays out the
' extra field columns on the article sheet and fills its validation lists. WriteVariable reads the
' child sets listed on that sheet and offers their input names as output variables. The focus and
' activation handlers track which of the two workbook views was used last, commit pending edits,
' and reconnect the connector and ribbon for that view. Several methods raise OwnChangesBusy or
' ShapeExplorerBusy while they run and reset them in Finally.
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports MelneRia

Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements IEditColumns
    Implements IMultipleSets
    Implements QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Fills fieldnames, ShownNames (display name to column id) and Mnemonics (column id to display
    ''' name). It then uses them to lay out NrFields triples of columns from column 16 and to
    ''' reconcile each row's stored id with its visible name. The workbooks are unprotected first
    ''' and protected again in Finally, even after an error.
    ''' </summary>
    Public Sub AdaptToNrFields()
        UnprotectWorkbooks()
        Dim d As Dictionary(Of String, QDAPI.ColumnDefiner)
        Dim DisplayName As String
        Dim nameField As String

        Dim NamedRng As IName
        Dim NrFields As Integer
        Dim ReservedName As Boolean

        ' The caller's OwnChangesBusy value is kept here and restored in Finally, so a call nested
        ' inside another own change leaves the flag raised for the outer caller.
        Dim StoredOwnChangebusy As Boolean = OwnChangesBusy

        Try
            OwnChangesBusy = True

            ' The blank entry lets the field-name drop-down offer an empty choice.
            If fieldnames.Contains("") = False Then
                fieldnames.Add("")
            End If

            If ActiveEstimate IsNot Nothing Then
                d = ActiveEstimate.GetColumnDefinitionMap(CType(-1, QDAPI.Estimate.View), False, "")
                For Each cd In d.Values
                    ' And binds tighter than Or, so a column qualifies when its formula is empty
                    ' or it has a non-empty replacement id. It must also not be reserved for the
                    ' system, and ForArticles must be 1.
                    If (cd.Formula = "" Or Not cd.ReplacementColumnId Is Nothing AndAlso cd.ReplacementColumnId <> "") And
                        cd.ReservedForSystem = False And cd.ForArticles = 1 Then
                        ReservedName = False
                        nameField = cd.HardColumnName

                        ' These four hard column names never appear as selectable fields, even
                        ' when they pass the test above.
                        Select Case nameField
                            Case "DatabasePath"
                                ReservedName = True
                            Case "DatabaseSource"
                                ReservedName = True
                            Case "ArticleDate"
                                ReservedName = True
                            Case "AlterDate"
                                ReservedName = True
                        End Select

                        If ReservedName = False Then
                            DisplayName = cd.ShownName
                            ' On duplicates the first column seen wins in every list, so a later
                            ' column with the same display name gets no ShownNames entry of its
                            ' own.
                            If fieldnames.Contains(DisplayName) = False Then
                                fieldnames.Add(DisplayName)
                            End If

                            If ShownNames.ContainsKey(DisplayName) = False Then
                                ShownNames.Add(DisplayName, cd.ColumnId)
                            End If

                            If Mnemonics.ContainsKey(cd.ColumnId) = False Then
                                Mnemonics.Add(cd.ColumnId, DisplayName)
                            End If
                        End If
                    End If
                Next
            Else
                ' Without an active estimate, the default column settings are used instead, and
                ' their display names come from resources rather than from the definitions.
                For Each cd As QDAPI.ColumnDefiner In QDAPI.Common.DefaultColumnsSettings
                    If (cd.Formula = "" Or Not cd.ReplacementColumnId Is Nothing AndAlso cd.ReplacementColumnId <> "") And
                        cd.ReservedForSystem = False And cd.ForArticles = 1 Then

                        ReservedName = False
                        nameField = cd.HardColumnName

                        Select Case nameField

                            Case "DatabasePath"
                                ReservedName = True

                            Case "DatabaseSource"
                                ReservedName = True

                            Case "ArticleDate"
                                ReservedName = True

                            Case "AlterDate"
                                ReservedName = True

                        End Select

                        If ReservedName = False Then

                            ' The resource key is "Field_" followed by the column id. Columns
                            ' without such a resource are reported and left out of all three
                            ' lists.
                            DisplayName = My.Resources.Resources.ResourceManager.GetString("Field_" & cd.ColumnId, My.Resources.Resources.Culture)

                            If DisplayName Is Nothing Then
                                QDAPI.Common.MsgBox("Resource name: " & "Field_" & cd.ColumnId & " does not exist!", MsgBoxStyle.Critical, "Error", CType(0, MsgBoxResult))
                            Else
                                cd.ShownFieldName = DisplayName
                                Dim Parent As String
                                Parent = cd.SetOfFields
                                ' Only the MATERIAL and WORKFORCE sets receive localized parent
                                ' and set names; other sets keep whatever names they already had.
                                Select Case Parent
                                    Case "MATERIAL"
                                        cd.ParentName = My.Resources.Resources.OVHXLS_MATERIAL
                                        cd.SetOfFieldName = My.Resources.Resources.OVHXLS_MATERIAL

                                    Case "WORKFORCE"
                                        cd.ParentName = My.Resources.Resources.OVHXLS_WORKFORCE_UPPER
                                        cd.SetOfFieldName = My.Resources.Resources.OVHXLS_WORKFORCE_UPPER
                                End Select
                                cd.MyAPI = Me.myAPI

                                If fieldnames.Contains(cd.ShownName) = False Then
                                    fieldnames.Add(cd.ShownName)
                                End If

                                If ShownNames.ContainsKey(cd.ShownName) = False Then
                                    ShownNames.Add(cd.ShownName, cd.ColumnId)
                                End If

                                If Mnemonics.ContainsKey(cd.ColumnId) = False Then
                                    Mnemonics.Add(cd.ColumnId, cd.ShownName)

                                End If

                            End If

                        End If

                    End If

                Next

            End If

            ' NrFields stays 0 when the workbook has no such name, and then no field columns are
            ' laid out.
            NrFields = 0

            NamedRng = wbView2.ActiveWorkbook.Names("QDV_System_NrFields")

            If Not (NamedRng Is Nothing) Then
                ' RefersTo holds a formula such as "=3", so dropping the first character leaves
                ' "3" and gives NrFields = 3.
                NrFields = CType(NamedRng.RefersTo.Substring(1), Integer)
            End If
            ' Every field column is hidden first; the loop then shows only the name and value
            ' columns of fields that are in use, so the id columns stay hidden.
            ArticleSheet.Cells(0, 16, 0, 255).EntireColumn.Hidden = True

            ' The validation lists are keyed by column index and rebuilt from scratch on each
            ' call.
            ValidationListArticles = New SortedList(Of Integer, List(Of String))
            If NrFields > 0 Then
                For kol = 0 To NrFields - 1
                    Dim koln As Integer
                    Dim koln2 As Integer
                    Dim koln3 As Integer
                    ' Each field takes three adjacent columns: hidden id, name and value. For kol
                    ' = 0 these are 16, 17 and 18; for kol = 1 they are 19, 20 and 21.
                    koln = 16 + kol * 3
                    koln2 = koln + 1
                    koln3 = koln2 + 1
                    ' Every name column gets the same fieldnames list instance, so all of them
                    ' offer identical choices.
                    ValidationListArticles.Add(koln2, fieldnames)
                    ArticleSheet.Cells(0, koln2).Value = My.Resources.Resources.GRP_FieldsName
                    ArticleSheet.Cells(0, koln3).Value = My.Resources.Resources.General_Value
                    ArticleSheet.Cells(0, koln2, 0, koln3).EntireColumn.Hidden = False
                    ArticleSheet.Cells(0, koln2, 0, koln3).Interior.Color = ArticleSheet.Cells(0, 0).Interior.Color
                    ArticleSheet.Cells(0, koln2, 0, koln3).Font.Bold = True
                    ArticleSheet.Cells(0, koln2, 0, koln3).HorizontalAlignment = HAlign.Center
                    ArticleSheet.Cells(0, koln2, 0, koln3).VerticalAlignment = VAlign.Center

                    ' A column at the sheet's standard width is widened to 15; a width the user
                    ' has already changed is kept.
                    If ArticleSheet.Cells(0, koln2).EntireColumn.ColumnWidth = ArticleSheet.StandardWidth Then
                        ArticleSheet.Cells(0, koln2).EntireColumn.ColumnWidth = 15
                    End If

                    If ArticleSheet.Cells(0, koln3).EntireColumn.ColumnWidth = ArticleSheet.StandardWidth Then
                        ArticleSheet.Cells(0, koln3).EntireColumn.ColumnWidth = 15
                    End If

                    ' Data rows start at index 2, below the header rows, and are reconciled in
                    ' both directions between the stored id and the visible name.
                    For rw = 2 To MaxRow2

                        Dim Value As String
                        Dim Name As String
                        Value = ArticleSheet.Cells(rw, koln).Text
                        Name = ArticleSheet.Cells(rw, koln2).Text

                        If Value <> "" Then

                            ' A known id always wins: the visible name is rewritten to the current
                            ' display name for that id.
                            If Mnemonics.ContainsKey(Value) Then
                                If Name <> Mnemonics.Item(Value) Then
                                    ArticleSheet.Cells(rw, koln2).Value = Mnemonics.Item(Value)
                                End If
                            Else
                                ' An unknown id is copied into an empty name cell so the row still
                                ' shows something; a name that is already present is left alone.
                                If Name = "" Then
                                    ArticleSheet.Cells(rw, koln2).Value = Value
                                End If
                            End If
                        Else

                            ' With no id but a known name, the id is written back from ShownNames.
                            ' This changes stored data, so MustBeStored is raised; unknown names
                            ' stay unresolved.
                            If Name <> "" Then
                                If ShownNames.ContainsKey(Name) Then
                                    ArticleSheet.Cells(rw, koln).Value = ShownNames.Item(Name)
                                    MustBeStored = True
                                End If
                            End If
                        End If
                    Next


                Next
            End If

            ' The colour tag list starts with a blank entry so a row can carry no tag.
            Dim ColorList As New List(Of String)
            ColorList.Add("")
            ColorList.Add(My.Resources.Resources.Tag_Blue)
            ColorList.Add(My.Resources.Resources.Tag_Green)
            ColorList.Add(My.Resources.Resources.Tag_Orange)
            ColorList.Add(My.Resources.Resources.Tag_Pink)
            ColorList.Add(My.Resources.Resources.Tag_Purple)
            ColorList.Add(My.Resources.Resources.Tag_Red)
            ColorList.Add(My.Resources.Resources.Tag_Yellow)
            ' Sorting keeps the empty string first, ahead of the localized colour names.
            ColorList.Sort()
            ' Column 14 holds the colour tag, so its drop-down uses this list.
            ValidationListArticles.Add(14, ColorList)


            ' The view's validation list is only replaced while the first worksheet is active;
            ' otherwise the new lists stay in ValidationListArticles for later use.
            If wbView2.ActiveWorksheet.Index = 0 Then
                wbView2.ValidationList = MyWorkbookView.ConvertToValidationListInfos(ValidationListArticles)
            End If


        Catch ex As Exception
            MelneRia.Utility.MyError(ex, True)

        Finally
            OwnChangesBusy = StoredOwnChangebusy
            ProtectWorkBooks()
        End Try
    End Sub

    ''' <summary>
    ''' Works only when the last focused view is not wbView1. Each child set row with a set id is
    ''' opened through its group database, and every "QDV_Input_" name in the set's workbook becomes
    ''' an output variable name for the dialog. When nothing is found, the warning shown depends on
    ''' which condition failed.
    ''' </summary>
    Private Sub WriteVariable()
        'now, if only one Set of fields, then, you get the list of output fields
        'and you verify that in your active tab exists non of them.
        ' if they already exist, then it is asked if you accept overwriting information

        If Not (LastFocusedWbView Is wbView1) Then
            Dim listOfVariables As List(Of String)
            listOfVariables = New List(Of String)

            Dim GroupDatabases As Dictionary(Of String, QDAPI.GroupDatabase)
            GroupDatabases = New Dictionary(Of String, QDAPI.GroupDatabase)

            Dim AtLeastOneChildSet As Boolean
            AtLeastOneChildSet = False

            Dim ChildIDWasDefined As Boolean
            ChildIDWasDefined = False

            Dim FullPath As String = ""

            Try
                ' Sheet columns 1 to 5 identify the article, 6 holds the numeric path index, 7 the
                ' database name and 9 the set id.
                For rw = 2 To MaxRow2
                    Dim ArticleI As New QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg

                    ArticleI.Description = ArticleSheet.Cells(rw, 1).Text
                    ArticleI.Reference = ArticleSheet.Cells(rw, 2).Text
                    ArticleI.Family = ArticleSheet.Cells(rw, 3).Text
                    ArticleI.Manufacturer = ArticleSheet.Cells(rw, 4).Text
                    ArticleI.UserDefinedField = ArticleSheet.Cells(rw, 5).Text
                    ArticleI.DatabaseName = ArticleSheet.Cells(rw, 7).Text
                    ' A path cell that is not numeric is treated as index 0.
                    ArticleI.Path = CInt(If(IsNumeric(ArticleSheet.Cells(rw, 6).Value), ArticleSheet.Cells(rw, 6).Value, 0))
                    Dim idOfSet As String = ArticleSheet.Cells(rw, 9).Text
                    ' Only rows whose database name ends with "grp", in any case, count as child
                    ' sets.
                    If ArticleI.DatabaseName.ToLower.EndsWith("grp") Then
                        AtLeastOneChildSet = True
                        ' A child set without an id is not opened, because its output names could
                        ' not be made unique.
                        If idOfSet <> "" Then
                            ChildIDWasDefined = True
                            FullPath = QDAPI.Common.CombineDatabasePath(myAPI.GetDatabasePath(ArticleI.Path, False, False), ArticleI.DatabaseName)
                            Dim GroupDb As QDAPI.GroupDatabase
                            ' Each database is opened only once per full path. The lower-cased
                            ' path is the key, so paths that differ only in case share one
                            ' instance.
                            If Not GroupDatabases.ContainsKey(FullPath.ToLower) Then
                                GroupDb = myAPI.OpenGroupDatabase(FullPath, False)
                                GroupDatabases.Add(FullPath.ToLower, GroupDb)
                            Else
                                GroupDb = GroupDatabases.Item(FullPath.ToLower)
                            End If

                            Dim ParameterSet As New Dictionary(Of String, Object)
                            ParameterSet.Add("Reference", Nothing)

                            Dim DatabaseXLS As IWorkbookSet = Nothing

                            ' GetGroupInfo returns the set's workbook through DatabaseXLS, and the
                            ' variable names are read from its first workbook.
                            GroupDb.GetGroupInfo(ArticleI.Reference, ArticleI.Description, ArticleI.Family, ArticleI.Manufacturer, ArticleI.UserDefinedField, Nothing, Nothing, Nothing, ParameterSet, False, 0, True, False, DatabaseXLS, Nothing, False, 1.0, False)

                            Dim GroupWb As IWorkbook
                            GroupWb = DatabaseXLS.Workbooks(0)

                            For Each nrFN As IName In GroupWb.Names
                                If nrFN.Name.StartsWith("QDV_Input_") Then
                                    ' For example, "QDV_Input_Length" in a set with id "A" becomes
                                    ' "QDV_Output_Length_A".
                                    listOfVariables.Add(nrFN.Name.Replace("QDV_Input_", "QDV_Output_") & "_" & idOfSet)
                                End If
                            Next
                        End If
                    End If
                Next


            Catch ex As QDAPI.QDAPIException
                ' Error 30105 gets a specific message naming the database path, and 30111 produces
                ' no message. Any error ends the row loop, but the names collected before it are
                ' still offered below.
                If ex.ContainsErrorNumber(30105) Then
                    QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.DatabaseXHasBeenCreatedWithHigherVersion, FullPath), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                ElseIf ex.ContainsErrorNumber(30111) Then
                Else
                    Utility.MyError(ex, True)
                End If

            Catch ex As Exception
                Utility.MyError(ex, True)


            Finally
                ' Every group database opened above is closed here, whether the loop finished or
                ' failed.
                For Each db As QDAPI.GroupDatabase In GroupDatabases.Values
                    db.Close()
                Next
            End Try
            ' The dialog is anchored to the active cell of the last focused view.
            If listOfVariables.Count > 0 Then
                Dim Form As New frmWriteVariable(LastFocusedWbView.ActiveCell, listOfVariables, True)
                Form.ShowDialog()
                Form.Dispose()
                MustBeStored = True
            Else
                ' The warnings are checked in order: no child sets at all, child sets without ids,
                ' then child sets that have ids but no input names.
                If AtLeastOneChildSet = False Then
                    QDAPI.Common.MsgBox(My.Resources.Resources.NoChildSetsAvailable, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                Else
                    If ChildIDWasDefined = False Then
                        QDAPI.Common.MsgBox(My.Resources.Resources.YouMustDefineAUniqueSetID, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Else
                        QDAPI.Common.MsgBox(My.Resources.Resources.ChildSetsDoNotHaveTransferInputFields, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Insertion and MustBeStored are both left to the shared helper and this flag, and the control
    ''' is placed at wbView2's active cell.
    ''' </summary>
    Private Sub InsertControl(ControlType As SpreadsheetGear.Shapes.FormControlType)
        Utility.InsertControl(wbView2.ActiveCell, ControlType)
        MustBeStored = True
    End Sub

    ''' <summary>
    ''' The chart is built from the current selection and placed at the active cell.
    ''' </summary>
    Private Sub InsertChart()
        Utility.InsertChart(wbView2.RangeSelection, wbView2.ActiveCell)
        MustBeStored = True
    End Sub

    ''' <summary>
    ''' Compares the selected shape's linked cell before and after the explorer dialog and updates
    ''' the input field definitions to match. The sub works only when exactly one shape is selected.
    ''' ShapeExplorerBusy keeps the focus handlers idle while the modal dialog moves focus, and
    ''' Finally clears it even on the early exit.
    ''' </summary>
    Private Sub ShapeExplorer()
        Try
            ShapeExplorerBusy = True
            Dim sh As IShape
            If Not wbView2.ShapeSelection Is Nothing AndAlso wbView2.ShapeSelection.Count = 1 Then
                sh = wbView2.ShapeSelection(0)
            Else
                Exit Sub
            End If
            Dim OldRange As IRange
            OldRange = Utility.GetLinkedCell(sh)

            Dim form As New SpreadsheetGear.Windows.Forms.ShapeExplorer(wbView2.ActiveWorkbookSet)
            form.ShowDialog(wbView2)
            form.Dispose()

            Dim NewRange As IRange
            NewRange = Utility.GetLinkedCell(sh)

            ' A new link defines an input field, a removed link undefines the old one, and a
            ' changed link does both. An unchanged address needs no change.
            If OldRange Is Nothing And Not (NewRange Is Nothing) Then
                'Write Variable
                DefineAsInputField(NewRange, "")
            ElseIf Not (OldRange Is Nothing) And (NewRange Is Nothing) Then
                'Remove Variable
                UndefineAsInputField(OldRange, True)
            ElseIf Not (OldRange Is Nothing) And Not (NewRange Is Nothing) _
                AndAlso OldRange.GetAddress(True, True, CType(1, ReferenceStyle), True, Nothing) <> NewRange.GetAddress(True, True, CType(1, ReferenceStyle), True, Nothing) Then
                UndefineAsInputField(OldRange, True)
                DefineAsInputField(NewRange, "")
            End If


            ' Any edit made in the dialog may have changed the workbook, so it is marked for
            ' storing even when the link is unchanged.
            MustBeStored = True
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ShapeExplorerBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Opens the chart explorer only when exactly one shape is selected, with the same busy flag as
    ''' ShapeExplorer so focus handling stays idle meanwhile.
    ''' </summary>
    Private Sub ChartExplorer()
        Try
            ShapeExplorerBusy = True

            If Not wbView2.ShapeSelection Is Nothing AndAlso wbView2.ShapeSelection.Count = 1 Then

                Dim form As New SpreadsheetGear.Windows.Forms.ChartExplorer(wbView2.ActiveWorkbookSet)
                form.ShowDialog(wbView2)
                form.Dispose()

                MustBeStored = True
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ShapeExplorerBusy = False
        End Try
    End Sub


    ''' <summary>
    ''' When wbView2 loses focus outside embedded mode and outside the explorer dialogs, a cell
    ''' still being edited is committed so its input is not left pending.
    ''' </summary>
    Private Sub wbview_LostFocus(sender As Object, e As EventArgs) Handles wbView1.LostFocus, wbView2.LostFocus
        If EmbeddedMode = False Then

            If ShapeExplorerBusy = False Then
                Dim wbView As MyWorkbookView
                wbView = CType(sender, MyWorkbookView)
                If wbView.ActiveWorkbook Is Nothing = False Then
                    If wbView Is wbView2 Then
                        If wbView2.IsEditing Then
                            wbView2.EndEdit()
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' In embedded mode focus is redirected to the embedded view. Otherwise the view that got focus
    ''' becomes the last focused one and the zoom slider is updated, unless an explorer dialog is
    ''' open.
    ''' </summary>
    Private Sub wbView_GotFocus(sender As Object, e As EventArgs) Handles wbView1.GotFocus, wbView2.GotFocus
        If EmbeddedMode Then
            wbViewEmbedded.Select()
        Else
            If ShapeExplorerBusy = False Then
                ChangeLastSelectedView(CType(sender, MyWorkbookView))
                SetSliderValue(ZoomFactor)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the command target to the given view. When the view actually changes, pending edits
    ''' in wbView2 are committed and stored, and all connectors are disconnected before the new
    ''' view's connector is attached.
    ''' </summary>
    Private Sub ChangeLastSelectedView(wbview As MyWorkbookView)
        ' A view without a workbook never becomes the last focused view.
        If wbview.ActiveWorkbook Is Nothing Then Exit Sub
        If LastFocusedWbView IsNot wbview Then
            ' Only wbView2 is edited and stored here, so leaving it is the only switch that needs
            ' a commit.
            If LastFocusedWbView Is wbView2 Then
                If wbView2.IsEditing Then
                    wbView2.EndEdit()
                    StoreWorkbook()
                End If
            End If
            DisconnectConnectors()
        End If
        ' CallingForm and the connector are set again even when the same view is focused twice.
        LastFocusedWbView = wbview
        LastFocusedWbView.CallingForm = Me
        ConnectConnector()

        Try
            wbview.BringToFront()

            AdaptRibbon()
        Catch ex As Exception

            MelneRia.Utility.MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Updates the ribbon only when not embedded and either every form uses the API or this form is
    ''' the active MDI child. It chooses a context from wbView2's active tab and whether a column is
    ''' selected, then passes the selection's formatting to the ribbon.
    ''' </summary>
    Private Sub AdaptRibbon()
        If EmbeddedMode = False Then
            If QDAPI.Common.UsageOfAPI = QDAPI.Common.Usage.All_Forms Then

            ElseIf MdiParent Is Nothing OrElse MdiParent.ActiveMdiChild IsNot Me Then

                Exit Sub
            End If
        Else
            Exit Sub
        End If

        Dim Context As QDAPI.Common.Context
        Context = QDAPI.Common.Context.SetManagement


        ' Defaults to wbView2 when no view has had focus yet.
        If LastFocusedWbView Is Nothing Then LastFocusedWbView = wbView2
        LastFocusedWbView.CallingForm = Me

        ' Tab 0 maps to the article contexts, tab 1 to the group contexts, and any other tab to
        ' the field contexts. Each has a cell variant used when ColumnSelected is set.
        If wbView2.ActiveTabIndex = 0 Then
            Context = If(ColumnSelected, QDAPI.Common.Context.NormalTeilSetArticleCell, QDAPI.Common.Context.NormalTeilSetArticle)
        ElseIf wbView2.ActiveTabIndex = 1 Then
            Context = If(ColumnSelected, QDAPI.Common.Context.NormalTeilSetGroupCell, QDAPI.Common.Context.NormalTeilSetGroup)
        Else
            Context = If(ColumnSelected, QDAPI.Common.Context.NormalTeilSetFieldCell, QDAPI.Common.Context.NormalTeilSetField)
        End If

        Dim rng As IRange = LastFocusedWbView.RangeSelection

        If rng IsNot Nothing Then
            CurrentSettings.FontName = rng.Font.Name
            CurrentSettings.FontSize = CInt(rng.Font.Size)
            CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rng.Interior.Color)
            CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rng.Font.Color)
            ' A row is flagged for Word or Excel documents when the matching GroupSheet column in
            ' wbView1's selected row holds "x".
            CurrentSettings.WordDocument = (GroupSheet.Cells(wbView1.RangeSelection.Row, ColWord).Text = "x")
            CurrentSettings.ExcelDocumentInRow = (GroupSheet.Cells(wbView1.RangeSelection.Row, ColExcel).Text = "x")

            CurrentSettings.CentralizedStorage = GroupDB.CentralizedStorage
            AdaptRibbon(rng, rng, Context, Nothing, CType(77, QDAPI.Common.Context))
        End If
        AdaptRightMouseMenues()

        ' F7 and F8 are enabled only in set management view on the first tab and are disabled in
        ' every other case.
        If CurrentViewMode = LorsaTro.Common.ViewMode.SetManagement And wbView2.ActiveTabIndex = 0 Then
            SyveVik.clArticleManagement.AllowF7 = True
            SyveVik.clArticleManagement.AllowF8 = True
            clSetManagement.AllowF7F8 = True
        Else
            SyveVik.clArticleManagement.AllowF7 = False
            SyveVik.clArticleManagement.AllowF8 = False
            clSetManagement.AllowF7F8 = False
        End If
    End Sub

    ''' <summary>
    ''' Runs only as an MDI child. A form without clEmbed subscribes its commands and refreshes the
    ''' connector, ribbon, zoom and colour buttons; an embedded one lets clEmbed connect to the GUI
    ''' instead.
    ''' </summary>
    Public Sub Form_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated

        If MdiParent Is Nothing Then Exit Sub

        If clEmbed Is Nothing Then

            SubscribeCommandsEvents()
            ConnectConnector()
            AdaptRibbon()
            SetSliderValue(ZoomFactor)
            AdaptColorButtons()
            MDIChildHandler.AdaptWindowsSelection()
        Else
            clEmbed.ConnectToGUI()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Form_Activate: it unsubscribes the commands and disconnects the connectors, or lets
    ''' clEmbed disconnect, so that only the active form responds.
    ''' </summary>
    Private Sub frmEstimate_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        If MdiParent Is Nothing Then Exit Sub

        If clEmbed Is Nothing Then

            UnSubscribeCommandsEvents()
            DisconnectConnectors()
        Else
            clEmbed.DisConnectFromGui()
        End If
    End Sub

    ''' <summary>
    ''' Attaches the connector of the last focused view and takes its commandLauncher as the current
    ''' one. Each connector is created once on first use and reused later. Nothing happens in the
    ''' classic interface or outside set management view.
    ''' </summary>
    Private Sub ConnectConnector()

        If Config.UserInterface = Config.UserInterfaceType.Classic Then Exit Sub

        If CurrentViewMode = LorsaTro.Common.ViewMode.SetManagement Then
            If LastFocusedWbView Is wbView1 Then
                If clMyguiconnector1 Is Nothing Then
                    clMyguiconnector1 = New clMyGuiConnector1(Me.MainForm, LastFocusedWbView, Nothing, Me)
                End If
                commandLauncher = clMyguiconnector1.commandLauncher
                clMyguiconnector1.ConnectAll(False)
            ElseIf LastFocusedWbView Is wbView2 Then
                If Me.clMyGuiConnector2 Is Nothing Then
                    ' Only the wbView2 connector gets the undo object, and the ribbon refresh
                    ' below updates its undo state.
                    Me.clMyGuiConnector2 = New clMyGuiConnector2(Me.MainForm, LastFocusedWbView, clundo, Me)
                End If
                commandLauncher = Me.clMyGuiConnector2.commandLauncher
                Me.clMyGuiConnector2.ConnectAll(False)
                clundo.RefreshRibbon()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Both connectors are disconnected, so whichever was attached is released before
    ''' ConnectConnector attaches one again.
    ''' </summary>
    Private Sub DisconnectConnectors()

        If Not clMyguiconnector1 Is Nothing Then
            clMyguiconnector1.DisConnectAll()
        End If
        If Not Me.clMyGuiConnector2 Is Nothing Then
            Me.clMyGuiConnector2.DisConnectAll()
        End If

    End Sub

    ''' <summary>
    ''' New sheets go into the last focused workbook, never into wbView1's.
    ''' </summary>
    Private Sub InsertSheet()

        Dim NewSheet As IWorksheet
        If LastFocusedWbView Is wbView1 Then
            Exit Sub
        End If

        NewSheet = LastFocusedWbView.ActiveWorkbook.Worksheets.Add()
        ' Every cell of the new sheet starts locked, so it cannot be edited while the sheet is
        ' protected.
        NewSheet.Cells.Locked = True
        MustBeStored = True
    End Sub

    Private Sub DeleteSheet()
        ' The first worksheet and wbView1's workbook are never deleted.
        If LastFocusedWbView Is wbView1 OrElse LastFocusedWbView.ActiveWorksheet.Index = 0 Then Exit Sub
        LastFocusedWbView.ActiveWorksheet.Delete()
        MustBeStored = True
    End Sub


    ''' <summary>
    ''' Limits what is visible: wbView1 shows only its used range, the article sheet hides rows and
    ''' columns outside its used range, and the data sheet shows only A1:E32. The changes are made
    ''' between unprotecting and protecting the workbooks.
    ''' </summary>
    Public Sub AdaptDisplayReference()
        Dim StoredOwnChangebusy As Boolean = OwnChangesBusy
        Try
            OwnChangesBusy = True

            wbView1.DisplayReference = wbView1.ActiveWorksheet.UsedRange.Address

            UnprotectWorkbooks()

            ' All rows except 1 and 2 are shown first, so rows left hidden earlier reappear before
            ' the used-range test hides the rest.
            ArticleSheet.Cells.Rows.EntireRow.Subtract(ArticleSheet.Cells("$1:$2").EntireRow).EntireRow.Hidden = False
            ArticleSheet.Cells.EntireRow.Subtract(ArticleSheet.UsedRange.EntireRow).EntireRow.Hidden = True
            ArticleSheet.Cells.EntireColumn.Subtract(ArticleSheet.UsedRange.EntireColumn).EntireColumn.Hidden = True

            DataSheet.Cells.EntireRow.Hidden = False
            ' Rows are shown first and then everything outside A1:E32 is hidden, so only that
            ' block stays visible.
            DataSheet.Cells.EntireRow.Subtract(DataSheet.Cells("A1:E32").EntireRow).EntireRow.Hidden = True
            DataSheet.Cells.EntireColumn.Subtract(DataSheet.Cells("A1:E32").EntireColumn).EntireColumn.Hidden = True

            ProtectWorkBooks()

        Finally
            ' Restores the caller's flag even if the sheet changes throw.
            OwnChangesBusy = StoredOwnChangebusy
        End Try

    End Sub
End Class
