' Keeps, per source file, which import checkboxes the user ticked, in a settings workbook at
' LoadSettingsFilePath. Its first sheet holds the expanded state of the seven navigation bars in
' row 3, columns 1 to 7. Row 10, from column 1, holds checkbox names as column headers. From row
' 11 down, each row has a source path in column 0 and each checkbox's state under its header. Load
' restores the bar states and lists the paths; selecting a path reads the source and restores its
' checkboxes. Overhead checkboxes are rebuilt from the source's fields, each with a warning
' picture.
Imports SpreadsheetGear
Imports Elegant.Ui
Imports System.Data.OleDb
Imports System.IO
Imports QDT = Ixdaza.UserApi
Imports LorsaTro.Common
Imports LorsaTro.Data
Namespace Quick_Devis.NET
Partial Public Class LoadSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load dereferences this, so it must be assigned before the form is shown.
    ''' </summary>
    Private estimate As QDAPI.Estimate

    ''' <summary>
    ''' Keys carry a one-character prefix ("$", "#" or "!") that decides how
    ''' CreateProperCheckBoxesInOverhead filters them; values are used as the label and tip text.
    ''' </summary>
    Private SetOfFieldsInSource As Dictionary(Of String, String)
    ''' <summary>
    ''' Keyed by the field name without its prefix; the value is a type such as "MATERIAL" or
    ''' "WORKFORCE" that is checked against the user profile.
    ''' </summary>
    Private SetOfFields As Dictionary(Of String, String)
    ''' <summary>
    ''' ReadOnly, so it can only be set in a constructor; every read and write of the settings
    ''' workbook goes through this path.
    ''' </summary>
    Private ReadOnly LoadSettingsFilePath As String
    Private varcols As Dictionary(Of String, QDAPI.ColumnDefiner)

    Private Sub LoadSettings_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Fetched first because the overhead checkbox builder looks up "$" and "#" keys in this
        ' map.
        varcols = estimate.GetColumnDefinitionMap(-1, False, "")
        ' Every checkbox read/write loop walks only these seven panels, so a checkbox placed
        ' elsewhere is neither saved nor restored.
        Me.Panels(0) = PanelWBS
        Me.Panels(1) = PanelBOQ
        Me.Panels(2) = PanelMinutes
        Me.Panels(3) = PanelNomenclatures
        Me.Panels(4) = PanelPlanner
        Me.Panels(5) = PanelOverhead
        Me.Panels(6) = PanelMiscellaneous

        NavigationBarBOQ.Title = My.Resources.Resources.TitleBOQ
        NavigationBarWBS.Title = My.Resources.Resources.TitleWBS
        NavigationBarPlanner.Title = My.Resources.Resources.TitlePlanner
        NavigationBarMinutes.Title = My.Resources.Resources.TitleMinutes
        NavigationBarMiscellaneous.Title = My.Resources.Resources.TitleMiscellaneous
        NavigationBarOverhead.Title = My.Resources.Resources.TitleOverhead
        NavigationBarNomenclatures.Title = My.Resources.Resources.TitleNomenclature

        ImgWarningAllViewsEnabled(False)

        ' Everything stays disabled until a list item is selected and its source is read
        ' successfully.
        RemoveFile.Enabled = False
        Me.NavigationBar.Enabled = False
        Me.ImportButton.Enabled = False
        Me.WaitMessage.Visible = False

        Me.ReadExpandedFromProfileAndPopulateFileListBox() 'PUIS ON LIT LE STATUT EXPAND/NON EXPANDED DE CHAQUE ITEM

    End Sub

    ''' <summary>
    ''' Restores the checkboxes saved for one path, or resets them to defaults when the workbook or
    ''' the path is not found.
    ''' </summary>
    Private Sub ReadFromUserProfile(FullPathToFileToAdd As String)
        ' In this mode the overhead checkboxes are created checked and disabled, and this early
        ' return leaves them untouched.
        If Me._fromNonTransparentChild Then Return

        Dim orgbk As IWorkbook = Nothing
        If IO.File.Exists(LoadSettingsFilePath) Then
            orgbk = Factory.GetWorkbook(LoadSettingsFilePath)
            Dim orgws As IWorksheet = orgbk.Worksheets(0)
            'First search line
            Dim Lig As Integer = 0
            Dim maxRow As Integer = orgws.Range.RowCount - 1
            For Ligc As Integer = 11 To maxRow
                ' The first blank column-0 cell ends the list, so rows after a gap are never
                ' found.
                If orgws.Cells(Ligc, 0).Value = "" Then
                    Exit For
                ElseIf orgws.Cells(Ligc, 0).Value.ToString.ToUpper = FullPathToFileToAdd.ToUpper Then
                    Lig = Ligc
                    Exit For
                End If
            Next
            ' Lig starts at 0 and data rows begin at 11, so any value of 11 or more means the path
            ' was matched (case-insensitively).
            If Lig >= 11 Then
                ' The flag stays raised for every panel and for the overhead reconciliation below,
                ' and is lowered only after both.
                AvoidMessageOnChange = True
                For i As Integer = 0 To Me.Panels.Length - 1
                    For Each uicontrol In Me.Panels(i).Controls 'TRANSFERT OF INPUTS
                        ' uicontrol is typed Object, so Name, Checked and Enabled are late-bound;
                        ' matching on the type name catches every class named CheckBox.
                        If uicontrol.GetType.Name = "CheckBox" Then
                            Dim c As Integer = GetColumn(orgws, uicontrol.name)
                            ' A checkbox with no header column was not present when this row was
                            ' saved, so it is unchecked.
                            If c = -1 Then
                                uicontrol.checked = False
                            Else
                                ' Saved values are -1 or 0 (CInt of a Boolean); a disabled
                                ' checkbox is never restored as checked.
                                uicontrol.Checked = CBool(orgws.Cells(Lig, c).Value) And uicontrol.enabled
                            End If
                        End If
                    Next
                Next
                CheckedChangedForEntireOverheadWorkbook()
                AvoidMessageOnChange = False
            Else
                ' The workbook exists but holds no row for this path.
                SetDefaultCheckBoxes()
            End If
            orgbk.Close()
        Else
            SetDefaultCheckBoxes()
        End If

    End Sub

    ''' <summary>
    ''' Unchecks and re-enables every checkbox in the seven panels with change messages suppressed,
    ''' then calls DisableEnableControls with Nothing.
    ''' </summary>
    Private Sub SetDefaultCheckBoxes()
        If Me._fromNonTransparentChild Then Return

        AvoidMessageOnChange = True
        For i As Integer = 0 To Me.Panels.Length - 1
            For Each uicontrol In Me.Panels(i).Controls 'TRANSFERT OF INPUTS
                If uicontrol.GetType.Name = "CheckBox" Then
                    uicontrol.Checked = False
                    uicontrol.enabled = True
                End If
            Next
        Next
        DisableEnableControls(Nothing)
        AvoidMessageOnChange = False
    End Sub

    ''' <summary>
    ''' Opens or creates the settings workbook, rewrites the header text and bar states, finds or
    ''' appends the path's row and writes every checkbox's state into it.
    ''' </summary>
    Private Sub AddToUserProfile(FullPathToFileToAdd As String)
        Dim orgbk As IWorkbook = Nothing
        If IO.File.Exists(LoadSettingsFilePath) Then
            orgbk = Factory.GetWorkbook(LoadSettingsFilePath)
        Else
            orgbk = Factory.GetWorkbook() 'IF NOT EXISTS, WE CREATE A NEW ONE
        End If
        Dim orgws As IWorksheet = orgbk.Worksheets(0)
        orgws.Name = "GENERAL"
        orgws.Cells(0, 0).Value = "STORES THE SETTINGS OF THE 'LOAD-SETTINGS' FUNCTION"
        orgws.Cells(3, 0).Value = "IS EXPANDED?"
        orgws.Cells(2, 1).Value = "WBS"
        ' Boolean And Integer yields an Integer: True gives -1, False gives 0;
        ' ReadExpandedFromProfileAndPopulateFileListBox converts it back to Boolean.
        orgws.Cells(3, 1).Value = NavigationBarWBS.Expanded And (-1)
        orgws.Cells(2, 2).Value = "BOQ"
        orgws.Cells(3, 2).Value = NavigationBarBOQ.Expanded And (-1)
        orgws.Cells(2, 3).Value = "MINUTES"
        orgws.Cells(3, 3).Value = NavigationBarMinutes.Expanded And (-1)
        orgws.Cells(2, 4).Value = "NOMENCLATURES"
        orgws.Cells(3, 4).Value = NavigationBarNomenclatures.Expanded And (-1)
        orgws.Cells(2, 5).Value = "PLANNER"
        orgws.Cells(3, 5).Value = NavigationBarPlanner.Expanded And (-1)
        orgws.Cells(2, 6).Value = "OVERHEAD"
        orgws.Cells(3, 6).Value = NavigationBarOverhead.Expanded And (-1)
        orgws.Cells(2, 7).Value = "MISCELLANEOUS"
        orgws.Cells(3, 7).Value = NavigationBarMiscellaneous.Expanded And (-1)
        ' Ends up at the row already holding this path (case-insensitive) or at the first blank
        ' row, where the path is written.
        Dim lig As Integer = 11
        'First search line
        For Ligc As Integer = 11 To orgws.Range.RowCount - 1
            If orgws.Cells(Ligc, 0).Value = "" Then
                lig = Ligc
                orgws.Cells(Ligc, 0).Value = FullPathToFileToAdd
                Exit For
            ElseIf orgws.Cells(Ligc, 0).Value.ToString.ToUpper = FullPathToFileToAdd.ToUpper Then
                lig = Ligc
                Exit For
            End If
        Next

        For i As Integer = 0 To Me.Panels.Length - 1
            For Each uicontrol In Me.Panels(i).Controls 'TRANSFERT OF INPUTS
                If uicontrol.GetType.Name = "CheckBox" Then
                    Dim c As Integer = GetColumn(orgws, uicontrol.name)
                    ' A checkbox new to the workbook gets its name written into the first free
                    ' header cell of row 10, creating its column.
                    If c = -1 Then
                        c = GetFirstFreeColumn(orgws)
                        orgws.Cells(10, c).Value = uicontrol.name
                    End If
                    ' Written as -1 for checked and 0 for unchecked, matching the CBool read in
                    ' ReadFromUserProfile.
                    orgws.Cells(lig, c).Value = CInt(uicontrol.Checked)
                End If
            Next
        Next
        ' Saved in Open XML format over the same path, whether the file existed or was just
        ' created.
        orgbk.SaveAs(LoadSettingsFilePath, FileFormat.OpenXMLWorkbook)
        orgbk.Close()
    End Sub

    Private Sub ReadExpandedFromProfileAndPopulateFileListBox()
        Dim orgbk2 As IWorkbook = Nothing
        ' Cleared first so repeated calls do not duplicate items.
        Me.ListBox1.Items.Clear()
        If IO.File.Exists(LoadSettingsFilePath) Then
            Try
                orgbk2 = Factory.GetWorkbook(LoadSettingsFilePath)
                Dim orgws As IWorksheet = orgbk2.Worksheets(0)
                Me.NavigationBarWBS.Expanded = orgws.Cells(3, 1).Value
                Me.NavigationBarBOQ.Expanded = orgws.Cells(3, 2).Value
                Me.NavigationBarMinutes.Expanded = orgws.Cells(3, 3).Value
                Me.NavigationBarNomenclatures.Expanded = orgws.Cells(3, 4).Value
                Me.NavigationBarPlanner.Expanded = orgws.Cells(3, 5).Value
                Me.NavigationBarOverhead.Expanded = orgws.Cells(3, 6).Value
                Me.NavigationBarMiscellaneous.Expanded = orgws.Cells(3, 7).Value
                'First search line
                For Ligc As Integer = 11 To orgws.Range.RowCount - 1
                    If orgws.Cells(Ligc, 0).Value = "" Then
                        Exit For
                    End If
                    ' The item shows a shortened path, then 500 spaces, then "|" and the full
                    ' path; the padding keeps the full path out of view, and
                    ' GetTrueFilePathFromItem splits on "|" to recover it.
                    ListBox1.Items.Add(FitInCrontrolWith(orgws.Cells(Ligc, 0).Value.ToString, Me.ListBox1) & Space(500) & "|" & orgws.Cells(Ligc, 0).Value.ToString)
                Next
                orgbk2.Close()
            Catch
                Me.NavigationBarWBS.Expanded = True
                Me.NavigationBarBOQ.Expanded = True
                Me.NavigationBarMinutes.Expanded = True
                Me.NavigationBarNomenclatures.Expanded = True
                Me.NavigationBarPlanner.Expanded = True
                Me.NavigationBarOverhead.Expanded = True
                Me.NavigationBarMiscellaneous.Expanded = True
            End Try
        Else
            ' No settings file yet: all bars expanded and the list left empty.
            Me.NavigationBarWBS.Expanded = True
            Me.NavigationBarBOQ.Expanded = True
            Me.NavigationBarMinutes.Expanded = True
            Me.NavigationBarNomenclatures.Expanded = True
            Me.NavigationBarPlanner.Expanded = True
            Me.NavigationBarOverhead.Expanded = True
            Me.NavigationBarMiscellaneous.Expanded = True
        End If
    End Sub

    ''' <summary>
    ''' Scans header row 10 from column 1 for an exact name match, stopping at the first blank
    ''' header; returns -1 if not found.
    ''' </summary>
    Private Function GetColumn(ByRef Worksheet As IWorksheet, ControlName As String) As Integer
        For c As Integer = 1 To Worksheet.Range.ColumnCount - 1
            If Worksheet.Cells(10, c).Value = ControlName Then
                Return c
            ElseIf Worksheet.Cells(10, c).Value = "" Then
                Exit For
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' First blank header cell in row 10 from column 1, or -1 when every column up to the sheet's
    ''' column count is used.
    ''' </summary>
    Private Function GetFirstFreeColumn(ByRef Worksheet As IWorksheet) As Integer
        For c As Integer = 1 To Worksheet.Range.ColumnCount - 1
            If Worksheet.Cells(10, c).Value = "" Then
                Return c
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Deletes the path's row and then drops trailing checkbox columns that no remaining row uses.
    ''' </summary>
    Private Sub RemoveFromUserProfile(FullPathToFileToRemove As String)
        SetDefaultCheckBoxes() 'AND WE REMOVE THE CURRENT SELECTION
        Dim orgbk As IWorkbook = Nothing
        If IO.File.Exists(LoadSettingsFilePath) Then
            orgbk = Factory.GetWorkbook(LoadSettingsFilePath)
            Dim orgws As IWorksheet = orgbk.Worksheets(0)
            Dim Lig As Integer = 0
            Dim Ligend As Integer = 0
            ' Unlike the other searches, this loop keeps going after a match so Ligend ends on the
            ' last used row; with duplicates the last match wins.
            For c As Integer = 11 To orgws.Range.RowCount - 1
                If orgws.Cells(c, 0).Value = "" Then
                    Ligend = c - 1
                    Exit For
                ElseIf orgws.Cells(c, 0).Value.ToString.ToUpper = FullPathToFileToRemove.ToUpper Then
                    Lig = c
                End If
            Next
            If Lig >= 11 Then
                orgws.Range(Lig, 0).EntireRow.Delete()
            Else
                ' Path not in the workbook: nothing changes and the save is skipped.
                GoTo orgbkClose
            End If
            'We will check if a column after 19 is empty
            For i As Integer = 19 To orgws.Range.ColumnCount - 1
                If orgws.Cells(10, i).Value = "" Then
                    Exit For
                End If
                Dim NoTrue As Boolean = True
                For j As Integer = 11 To Ligend
                    ' Empty cells, empty text and zero count as unset; any other value type also
                    ' leaves NoTrue True, so only non-empty text or a non-zero number keeps the
                    ' column.
                    If orgws.Cells(j, i).ValueType <> SpreadsheetGear.ValueType.Empty Then
                        If orgws.Cells(j, i).ValueType = SpreadsheetGear.ValueType.Text Then
                            If orgws.Cells(j, i).Value <> "" Then
                                NoTrue = False
                                Exit For
                            End If
                        ElseIf orgws.Cells(j, i).ValueType = SpreadsheetGear.ValueType.Number Then
                            If orgws.Cells(j, i).Value <> 0 Then
                                NoTrue = False
                                Exit For
                            End If
                        End If
                    End If
                Next
                If NoTrue Then
                    orgws.Range.Columns(0, i).EntireColumn.Delete()
                    ' Deleting shifts the next column into position i, so i is stepped back to
                    ' examine it on the next pass.
                    i -= 1
                End If
            Next
            ' Save keeps the file's existing format, unlike the SaveAs in AddToUserProfile.
            orgbk.Save()
orgbkClose:
            orgbk.Close()
        End If
    End Sub

    ''' <summary>
    ''' Items must contain "|", as built in ReadExpandedFromProfileAndPopulateFileListBox; index 1
    ''' is the full path after it.
    ''' </summary>
    Private Function GetTrueFilePathFromItem(ItemText As String) As String
        Return Split(ItemText, "|")(1)
    End Function

    ''' <summary>
    ''' Returns the path unchanged if it fits the control's width; otherwise keeps the file name and
    ''' trims the directory from the right, joining them with "...".
    ''' </summary>
    Private Function FitInCrontrolWith(ByVal FullPathToFile As String, ByVal Control As System.Windows.Forms.ListBox) As String
        Dim origpath As String = FullPathToFile
        Using g As Graphics = Control.CreateGraphics
        If g.MeasureString(origpath, Control.Font).Width > Control.Width Then
            Dim Filename As String = System.IO.Path.GetFileName(origpath)
            ' Prepends the character just before the file name, the separator: for "C:\a\b.xls"
            ' (length 10, name length 5) position 5 gives "\", so Filename becomes "\b.xls".
            Filename = Mid(origpath, Len(origpath) - Len(Filename), 1) & Filename
            origpath = System.IO.Path.GetDirectoryName(origpath)
            ' These and the later measurements read ListBox1's font and width; the one shown
            ' caller passes ListBox1.
            If g.MeasureString(Filename, Me.ListBox1.Font).Width > Me.ListBox1.Width Then
                ' Even the bare file name is too wide, so it is returned without any directory
                ' part.
                Return Filename
            Else
                ' One character is always dropped before measuring: "C:\a" becomes "C:\", giving
                ' at best "C:\...\b.xls".
                origpath = Strings.Left(origpath, Len(origpath) - 1)
                While g.MeasureString(origpath & "..." & Filename, Me.ListBox1.Font).Width > Me.ListBox1.Width
                    ' Stops when the directory is used up, returning "..." plus the file name even
                    ' if that still overflows.
                    If Len(origpath) = 0 Then
                        Exit While
                    End If
                    origpath = Strings.Left(origpath, Len(origpath) - 1)
                End While
                Return origpath & "..." & Filename
            End If
        Else
            Return FullPathToFile
        End If
        End Using
    End Function

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If ListBox1.SelectedIndex >= 0 Then
            ' Comparing with the last path avoids re-reading the source when the same item stays
            ' selected.
            If OldSelectedItem <> GetTrueFilePathFromItem(Me.ListBox1.SelectedItem.ToString) Then
                Dim r = ReadDataFromSource(GetTrueFilePathFromItem(Me.ListBox1.SelectedItem))
                ' A failed read locks the form as if nothing were selected.
                If r = False Then
                    RemoveFile.Enabled = False
                    Me.NavigationBar.Enabled = False
                    ImgWarningAllViewsEnabled(False)
                    Me.ImportButton.Enabled = False
                Else
                    ReadFromUserProfile(GetTrueFilePathFromItem(Me.ListBox1.SelectedItem)) 'ON IMPORTE LES STATUTS CHECKED DES CONTROLS PRECEDEMMENT SELECTIONNES

                    RemoveFile.Enabled = True
                    Me.NavigationBar.Enabled = True
                    ImgWarningAllViewsEnabled(True)
                    Me.ImportButton.Enabled = True
                End If
            ElseIf Me.ListBox1.SelectedItems.Count > 1 Then
                RemoveFile.Enabled = False
                Me.NavigationBar.Enabled = False
                ImgWarningAllViewsEnabled(False)
                Me.ImportButton.Enabled = False
            End If
        Else
            RemoveFile.Enabled = False
            Me.NavigationBar.Enabled = False
            ImgWarningAllViewsEnabled(False)
            Me.ImportButton.Enabled = False
        End If
        ' Recorded after every change; clearing it when nothing is selected makes the next
        ' selection read its source again.
        If Not IsNothing(Me.ListBox1.SelectedItem) Then
            OldSelectedItem = GetTrueFilePathFromItem(Me.ListBox1.SelectedItem.ToString)
        Else
            OldSelectedItem = ""
        End If
    End Sub

    ''' <summary>
    ''' Removes the previous dynamic overhead controls, then adds one checkbox and one warning
    ''' picture per allowed source field, growing the panel by 24 pixels each.
    ''' </summary>
    Private Sub CreateProperCheckBoxesInOverhead()
        ' Base height before any dynamic row is added.
        Me.PanelOverhead.Height = 59
        RemoveOverheadCheckBoxesAndHandlers()
        If Not IsNothing(Me.SetOfFieldsInSource) Then
            Dim j As Integer = 1
            For Each i In SetOfFieldsInSource.Keys
                If i.StartsWith("$") Then 'IF THE TYPE IS FROM A VARIABLE OF TYPE SET OF FIELDS
                    ' A "$" field needs a "<name>_KindID" column and a type; MATERIAL, TIMEFRAMEM,
                    ' WORKFORCE and TIMEFRAMEW types also need model mode or an editable sheet
                    ' profile.
                    If varcols.ContainsKey(i.Substring(1) & "_KindID") AndAlso SetOfFields.ContainsKey(i.Substring(1)) Then
                        If frmestimate.clUserProfile.Model OrElse Not (SetOfFields(i.Substring(1)) = "MATERIAL" OrElse SetOfFields(i.Substring(1)) = "TIMEFRAMEM" OrElse SetOfFields(i.Substring(1)) = "WORKFORCE" OrElse SetOfFields(i.Substring(1)) = "TIMEFRAMEW") OrElse frmestimate.clUserProfile.GetSheetProfile("O", SetOfFields(i.Substring(1)), i.Substring(1), "", True).Editable Then
                            'NOP
                        Else
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
                ElseIf i.StartsWith("#") Then 'IF THE TYPE IS FROM A LIST BOX
                    ' A "#" field needs a column of the same name and either model mode or an
                    ' editable "LIST BOX" profile.
                    If varcols.ContainsKey(i.Substring(1)) Then
                        If Not frmestimate.clUserProfile.Model AndAlso Not frmestimate.clUserProfile.GetSheetProfile("O", "LIST BOX", i.Substring(1), "", True).Editable Then
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
                ElseIf i.StartsWith("!") AndAlso Not frmestimate.clUserProfile.Model Then
                    If Not frmestimate.clUserProfile.ImportOverheadSheets Then
                        Continue For
                    ElseIf Not frmestimate.clUserProfile.GetSheetProfile("O", i.Substring(1), "", "USER", False).EditAllowed OrElse estimate.GetOverheadWorkbook().Worksheets(i.Substring(1)) Is Nothing Then
                        Continue For
                    End If
                End If
                Dim cb As New Elegant.Ui.CheckBox()
                ' The name keeps the prefix character, so it differs between "$", "#" and "!" keys
                ' of the same field.
                cb.Name = "OVERHEAD_XTENDED_" & i 'NAME IS i, THE NAME OF THE SOURCE FIELD IN WORKBOOK
                cb.ScreenTip.Image = My.Resources.info
                If i.StartsWith("!") Then
                    cb.ScreenTip.Text = String.Format(My.Resources.Resources.OverheadScreenTipTextForUserSheets, Me.SetOfFieldsInSource(i))
                Else
                    cb.ScreenTip.Text = String.Format(My.Resources.Resources.OverheadScreenTipText, Me.SetOfFieldsInSource(i))
                End If
                ' In this mode the box is forced checked and locked, which ReadFromUserProfile
                ' then leaves alone.
                If Not Me._fromNonTransparentChild Then
                    cb.Checked = False
                Else
                    cb.Checked = True
                    cb.Enabled = False
                End If
                cb.Visible = True
                cb.Width = Me.EntireOverheadWorkbook.Width
                If i.StartsWith("!") Then
                    cb.Text = String.Format(My.Resources.Resources.UserSheetxx, Me.SetOfFieldsInSource(i))
                Else
                    cb.Text = String.Format(My.Resources.Resources.DefinitionsOf, Me.SetOfFieldsInSource(i))
                End If
                PanelOverhead.Controls.Add(cb)
                ' j starts at 1, so rows sit at y = 54, 78, 102, and so on; the warning picture
                ' shares each row's y at x = 348.
                cb.Location = New Point(14, 30 + 24 * j)
                j += 1
                With PanelOverhead
                    .Height += 24
                    Dim pic As New System.Windows.Forms.PictureBox
                    pic.Name = "OVERHEAD_WARNING_" & i
                    pic.Image = My.Resources.WarningEnabled
                    If Not Me._fromNonTransparentChild Then
                        pic.Enabled = True
                    Else
                        pic.Enabled = False
                    End If
                    PanelOverhead.Controls.Add(pic)
                    pic.SizeMode = PictureBoxSizeMode.CenterImage
                    pic.Width = 24
                    pic.Height = 24
                    pic.Location = New Point(348, cb.Location.Y)
                    ' User sheets and field sets get different help handlers; both are removed by
                    ' RemoveOverheadCheckBoxesAndHandlers.
                    If Not i.StartsWith("!") Then
                        AddHandler pic.Click, AddressOf ClickHelpForSetOfFields
                    Else
                        AddHandler pic.Click, AddressOf ClickHelpForUserSheets
                    End If

                End With
            Next
        End If
        ' Toggling twice leaves Expanded as it was while passing through both states after the
        ' panel height changed.
        NavigationBarOverhead.Expanded = Not NavigationBarOverhead.Expanded
        NavigationBarOverhead.Expanded = Not NavigationBarOverhead.Expanded
    End Sub

    Private Sub RemoveOverheadCheckBoxesAndHandlers()
        Dim list As New System.Collections.Generic.List(Of System.Windows.Forms.Control)
        ' Controls are collected first because removing them from the collection being enumerated
        ' would disturb the loop.
        For Each i In PanelOverhead.Controls
            If i.GetType.Name = "CheckBox" OrElse TypeOf i Is System.Windows.Forms.PictureBox Then
                Dim j As System.Windows.Forms.Control = i
                ' The name is padded so its first 17 characters can be compared with the two
                ' 17-character prefixes.
                If Strings.Left(j.Name & Space(17), 17) = "OVERHEAD_XTENDED_" OrElse Strings.Left(j.Name & Space(17), 17) = "OVERHEAD_WARNING_" Then
                    list.Add(j)
                End If
            End If
        Next
        For Each i In list
            PanelOverhead.Controls.Remove(i)
            If TypeOf i Is System.Windows.Forms.PictureBox Then
                ' Both handlers are removed; removing one that was never attached has no effect.
                RemoveHandler i.Click, AddressOf ClickHelpForSetOfFields
                RemoveHandler i.Click, AddressOf ClickHelpForUserSheets
            End If
            i.Dispose()
        Next
    End Sub

End Class
End Namespace
