' Edits the WbsFieldBreakdownInfo assigned to BreakdownInfo. On Load, Initialize fills two combo
' boxes with field titles taken from the estimate's field validator, then restores the stored main
' field, breakdown-by field and checked discrete values by selecting them, which lets the
' selection handlers enable controls and fill the value list. The tmp fields carry the working
' state between those handlers and btnOK. btnOK validates the choices and only then writes them
' into BreakdownInfo, adding and removing discrete values as a difference against the stored ones.
' In display-only mode every input is disabled and OK closes with Cancel without writing anything.
Partial Public Class WbsFieldBreakdownOptionsDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Working copies of the breakdown settings, reached from Initialize and the handlers;
    ''' BreakdownInfo receives them only after btnOK has passed every check.
    ''' </summary>
    Private tmpBreakdownMainField As String = ""
    Private tmpUseUnit As Boolean = True
    Private tmpShowTotals As Boolean = False
    Private tmpBreakdownByField As String = ""
    Private tmpBreakdownByDiscreteValues As New List(Of String)
    Private tmpShowMultipleFields As Boolean = False

    ''' <summary>
    ''' When True, Initialize disables all inputs after restoring them and btnOK returns Cancel, so
    ''' BreakdownInfo is left as it was.
    ''' </summary>
    Private DisplayOnly As Boolean

    Private estimate As QDAPI.Estimate
    ''' <summary>
    ''' Column id to definer map, loaded from the estimate in Initialize; every definer lookup by
    ''' field id in this form goes through it.
    ''' </summary>
    Private MinuteFields As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' Keyed by shown title with the field id as value; the combo boxes hold only titles, so btnOK
    ''' and the handlers map a selection back to its id here, and a title missing from this list
    ''' marks an invalid choice.
    ''' </summary>
    Private BreakdownFields As New SortedList(Of String, String)
    Private Fields As New SortedList(Of String, String)

    ''' <summary>
    ''' True only while Load runs Initialize, so handlers raised by programmatic selection can tell
    ''' restoring from user input.
    ''' </summary>
    Private InitializeBusy As Boolean = False

    ''' <summary>
    ''' Read through the estimate's repository on each access rather than cached.
    ''' </summary>
    Private ReadOnly Property FieldValidator As QDAPI.WbsFieldValidator
        Get
            Return estimate.WbsFieldsRepository.Validator
        End Get
    End Property

    Public Property BreakdownInfo As QDAPI.WbsFieldBreakdownInfo

    ''' <summary>
    ''' Only stores its arguments; nothing is loaded until Load, so BreakdownInfo can be assigned
    ''' between construction and showing the form.
    ''' </summary>
    Public Sub New(ByVal estimate As QDAPI.Estimate, ByVal DisplayOnly As Boolean)
        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.estimate = estimate

        Me.DisplayOnly = DisplayOnly

    End Sub

    Private Sub WbsFieldBreakdownOptionsDlg_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Initialize sets SelectedItem and check states, which raise the change handlers; the flag
        ' brackets that phase.
        InitializeBusy = True

        Initialize()

        InitializeBusy = False

    End Sub

    Private Sub Initialize()

        MinuteFields = Me.estimate.GetColumnDefinitionMap()
        BreakdownFields = GetValidBreakdownMainFields()
        Fields = GetValidBreakdownByFields()

        ' Items appear in the SortedList's key order, which is sorted by title.
        cmbBreakdownField.Items.AddRange(BreakdownFields.Keys.ToArray)

        ' The empty first entry stands for no breakdown-by field;
        ' cmbBreakdownField_SelectedValueChanged selects index 0 to clear it.
        cmbField.Items.Add("")
        cmbField.Items.AddRange(Fields.Keys.ToArray)

        If Me.BreakdownInfo IsNot Nothing Then

            Dim BreakdownMainField As String = BreakdownInfo.MasterBreakdown.BreakdownMainField
            tmpUseUnit = BreakdownInfo.UseUnit
            tmpShowTotals = BreakdownInfo.ShowTotals

            Dim BreakdownMainColumnDefiner As QDAPI.ColumnDefiner
            Dim BreakdownMainColumnDefinerExists As Integer = False
            Dim foundKey As String = ""

            ' A stored id starting with "_" is also tried with a "WBS" prefix, so "_A" is looked
            ' up as "WBS_A" when "_A" itself is not a key.
            If MinuteFields.ContainsKey(BreakdownMainField) Then
                BreakdownMainColumnDefiner = MinuteFields(BreakdownMainField)
                BreakdownMainColumnDefinerExists = True
            ElseIf BreakdownMainField.StartsWith("_") Then
                foundKey = "WBS" & BreakdownMainField
                If MinuteFields.ContainsKey(foundKey) Then
                    BreakdownMainColumnDefiner = MinuteFields(foundKey)
                    BreakdownMainColumnDefinerExists = True
                End If
            End If

            If BreakdownMainColumnDefinerExists Then
                Dim columnName = BreakdownMainColumnDefiner.ShownNameCur
                ' The grouped total price uses the line total price definer, so its title is
                ' rebuilt with the Grouped suffix to match the item built in
                ' GetValidBreakdownMainFields.
                If BreakdownMainField = QDAPI.ColumnId.GroupSellingTotalPrice Then
                    columnName = MinuteFields(QDAPI.ColumnId.LineSellingTotalPrice).ShownNameCur & " " & My.Resources.Grouped
                End If
                Me.cmbBreakdownField.SelectedItem = columnName
                ' Keeps the definer's ColumnId rather than the stored string, which matters when
                ' the "WBS" fallback found the definer.
                Me.tmpBreakdownMainField = BreakdownMainColumnDefiner.ColumnId
            Else
                ' An unknown id becomes a message item that is added and selected so the user sees
                ' it; it is not a key of BreakdownFields, so btnOK refuses to close until another
                ' field is chosen. An empty stored id yields an empty item, which btnOK reports as
                ' nothing selected.
                Dim msg As String = ""
                If BreakdownMainField <> "" Then
                    msg = String.Format(My.Resources.ColumnIdDoesNotLongerExist, BreakdownMainField)
                End If
                If Not cmbBreakdownField.Items.Contains(msg) Then cmbBreakdownField.Items.Add(msg)
                Me.cmbBreakdownField.SelectedItem = msg
                Me.tmpBreakdownMainField = BreakdownMainField
            End If


            Dim IsAllowedBreakdownByField As Boolean = FieldValidator.IsAllowedBreakdownByField(BreakdownInfo.MasterBreakdown.BreakdownMainField)

            Dim BreakdownByField As String = BreakdownInfo.MasterBreakdown.BreakdownByField
            ' A trailing "#" marks the native currency variant; "X#" is looked up as "X" while tmp
            ' keeps "X#".
            Dim BreakdownByFieldWithoutNativeFlag = BreakdownByField.TrimEnd("#"c)

            ' Numeric values and fields the validator does not allow for this main field are
            ' skipped, leaving cmbField on no selection.
            If BreakdownByField <> "" And Not IsNumeric(BreakdownByField) And IsAllowedBreakdownByField Then
                If MinuteFields.ContainsKey(BreakdownByFieldWithoutNativeFlag) Then
                    BreakdownMainColumnDefiner = MinuteFields(BreakdownByFieldWithoutNativeFlag)
                    Dim columnName = BreakdownMainColumnDefiner.ShownNameCur
                    If BreakdownByField.EndsWith("#") Then columnName &= " " & My.Resources.Native
                    ' Selecting the title raises cmbField_SelectedIndexChanged, which fills
                    ' lbFieldItems, so the stored values below can be found in the list.
                    Me.cmbField.SelectedItem = columnName

                    Me.tmpBreakdownByField = BreakdownByField

                    ' The column layout is restored only for more than one value; otherwise the
                    ' radio buttons keep their current state.
                    If BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Count > 1 Then
                        Me.rbMultipleColumns.Checked = BreakdownInfo.MasterBreakdown.ShowMultipleFields
                    End If
                    tmpBreakdownByDiscreteValues.Clear()
                    For Each bdbdv In BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues
                        Dim item = bdbdv.BreakdownInfo.DiscreteValue.Value
                        ' Stored values no longer offered by the validator are dropped here, so
                        ' tmp holds only values that exist in the list.
                        Dim itemIdx As Integer = lbFieldItems.FindStringExact(item)
                        If itemIdx >= 0 Then
                            lbFieldItems.SetItemChecked(itemIdx, True)
                            tmpBreakdownByDiscreteValues.Add(lbFieldItems.Items(itemIdx).ToString)
                        End If

                    Next
                    tmpBreakdownByDiscreteValues.Sort()
                Else
                    Dim msg = String.Format(My.Resources.ColumnIdDoesNotLongerExist, BreakdownByFieldWithoutNativeFlag)
                    If Not cmbField.Items.Contains(msg) Then cmbField.Items.Add(msg)
                    Me.cmbField.SelectedItem = msg
                    Me.tmpBreakdownByField = BreakdownByField
                End If

            End If

        End If

        ' Disabling comes after restoring so the handlers still ran; it also overrides any Enabled
        ' state those handlers set.
        If DisplayOnly Then

            cmbBreakdownField.Enabled = False
            cmbField.Enabled = False
            lbFieldItems.Enabled = False

            rbSingleColumn.Enabled = False
            rbMultipleColumns.Enabled = False
            chkUnitOrTotal.Enabled = False
            chkUseWBSQuantity.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Builds title to id; the grouped total price gets the Grouped suffix to tell it apart from
    ''' the line total, and when two ids share a title only the first one enumerated is kept.
    ''' </summary>
    Private Function GetValidBreakdownMainFields() As SortedList(Of String, String)
        Dim result As New SortedList(Of String, String)
        For Each kvp In FieldValidator.GetValidBreakdownMainFields()
            Dim fieldId = kvp.Key
            Dim cd = kvp.Value
            Dim fieldTitle = cd.ShownNameCur

            If cd.ColumnId = QDAPI.ColumnId.LineSellingTotalPrice Then
                If fieldId = QDAPI.ColumnId.GroupSellingTotalPrice Then
                    fieldTitle &= " " & My.Resources.Grouped
                End If
            End If
            If Not result.ContainsKey(fieldTitle) Then result.Add(fieldTitle, fieldId)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Ids ending in "#" get the Native suffix, so "X" and "X#" appear as two distinct titles;
    ''' duplicate titles keep the first id.
    ''' </summary>
    Private Function GetValidBreakdownByFields() As SortedList(Of String, String)
        Dim result As New SortedList(Of String, String)
        For Each kvp In FieldValidator.GetValidBreakdownByFields()
            Dim fieldId = kvp.Key
            Dim cdCaption = kvp.Value.ShownNameCur
            If fieldId.EndsWith("#") Then
                cdCaption &= " " & My.Resources.Native
            End If
            If Not result.ContainsKey(cdCaption) Then result.Add(cdCaption, fieldId)
        Next
        Return result
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If DisplayOnly Then
            Me.DialogResult = DialogResult.Cancel
            Return
        End If

        Dim existingBreakoutInfo As List(Of String)

        ' Only titles that are keys of BreakdownFields pass, which rejects the message items added
        ' by Initialize.
        If Me.cmbBreakdownField.SelectedItem IsNot Nothing AndAlso Me.cmbBreakdownField.SelectedItem.ToString <> "" Then
            Dim fieldTitle As String = Me.cmbBreakdownField.SelectedItem.ToString
            If Me.BreakdownFields.ContainsKey(fieldTitle) Then
                tmpBreakdownMainField = Me.BreakdownFields(fieldTitle)
            Else
                MsgBox(My.Resources.CannotCloseDialogWithInvalidReferences, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Return
            End If
        Else
            MsgBox(My.Resources.Overhead_Msg_BreakdownFieldMustBeSelected, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return
        End If

        If Me.cmbField.SelectedItem IsNot Nothing AndAlso Me.cmbField.SelectedItem.ToString <> "" Then
            Dim BreakdownByFieldTitle As String = Me.cmbField.SelectedItem.ToString
            If Me.Fields.ContainsKey(BreakdownByFieldTitle) Then
                tmpBreakdownByField = Me.Fields(BreakdownByFieldTitle)

                ' A main field with a nonzero ProgressLevel gets "$" and the level appended, with
                ' a minus sign written as underscore: "X" with level -2 becomes "X$_2", with level
                ' 3 "X$3".
                If MinuteFields.ContainsKey(tmpBreakdownMainField) Then
                    If MinuteFields(tmpBreakdownMainField).ProgressLevel <> 0 Then
                        Dim progressLevelNo As Integer = MinuteFields(tmpBreakdownMainField).ProgressLevel
                        tmpBreakdownByField &= "$" & progressLevelNo.ToString.Replace("-", "_")
                    End If
                End If
            Else
                MsgBox(My.Resources.CannotCloseDialogWithInvalidReferences, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Return
            End If
        Else
            tmpBreakdownByField = ""
        End If

        ' Rebuilt from the checked items, leaving out the Select All entry; sorting gives the same
        ' order that Initialize produces.
        tmpBreakdownByDiscreteValues = New List(Of String)
        For Each Item In lbFieldItems.CheckedItems
            Dim itemText As String = CStr(Item)
            If itemText <> My.Resources.General_SelectAll Then
                tmpBreakdownByDiscreteValues.Add(itemText)
            End If
        Next

        tmpBreakdownByDiscreteValues.Sort()

        ' Choosing a breakdown-by field requires at least one checked value.
        If tmpBreakdownByDiscreteValues.Count = 0 AndAlso Me.cmbField.SelectedItem IsNot Nothing AndAlso Me.cmbField.SelectedItem.ToString <> "" Then
            MsgBox(My.Resources.Overhead_Msg_FieldMustBeSelected, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return
        End If

        tmpShowMultipleFields = rbMultipleColumns.Checked

        ' A native field id ends with "#", or contains "#$" when a progress suffix followed it.
        ' For a non-currency main field, catalogue, WBS and line total sources only ask for
        ' confirmation, while any other source refuses to close.
        If (Me.tmpBreakdownByField.EndsWith("#") OrElse Me.tmpBreakdownByField.Contains("#$")) AndAlso MinuteFields.ContainsKey(tmpBreakdownMainField) Then
            Dim cd = MinuteFields(tmpBreakdownMainField)
            If cd.IsCurrencyField = False Then
                Select Case cd.FromWhichTable
                    Case QDAPI.FromWhichTableEnum.Catalogue, QDAPI.FromWhichTableEnum.WBS, QDAPI.FromWhichTableEnum.LineTotals
                        If MsgBox(String.Format(My.Resources.BreakdownWithNativeCurrency1, tmpBreakdownMainField), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Return
                    Case Else
                        MsgBox(String.Format(My.Resources.BreakdownWithNativeCurrency2, tmpBreakdownMainField), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return
                End Select
            End If
        End If

        ' A hidden or disabled checkbox counts as unchecked, so a state left over from an earlier
        ' main field is not saved.
        If chkUnitOrTotal.Visible AndAlso chkUnitOrTotal.Enabled AndAlso chkUnitOrTotal.Checked Then
            tmpUseUnit = True
        Else
            tmpUseUnit = False
        End If


        If chkUseWBSQuantity.Visible AndAlso chkUseWBSQuantity.Enabled AndAlso chkUseWBSQuantity.Checked Then
            tmpShowTotals = True
        Else
            tmpShowTotals = False
        End If

        ' Reached only after every check passed; each earlier Return leaves BreakdownInfo
        ' unchanged.
        BreakdownInfo.MasterBreakdown.BreakdownMainField = tmpBreakdownMainField
        BreakdownInfo.UseUnit = tmpUseUnit
        BreakdownInfo.ShowTotals = tmpShowTotals
        BreakdownInfo.MasterBreakdown.BreakdownByField = tmpBreakdownByField
        BreakdownInfo.MasterBreakdown.ShowMultipleFields = tmpShowMultipleFields

        ' Snapshot taken before any removal so both loops compare against the stored values, not
        ' against a list being changed.
        existingBreakoutInfo = BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Select(Function(fld) fld.BreakdownInfo.DiscreteValue.Value).ToList

        For Each bdbdv In existingBreakoutInfo
            If Not tmpBreakdownByDiscreteValues.Contains(bdbdv) Then
                BreakdownInfo.MasterBreakdown.RemoveDiscreteValue(bdbdv)
            End If
        Next

        For Each bdbdv In tmpBreakdownByDiscreteValues
            If Not existingBreakoutInfo.Contains(bdbdv) Then
                BreakdownInfo.MasterBreakdown.AddDiscreteValue(bdbdv)
            End If
        Next

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' An empty title clears the value list. A native field forces multiple columns and locks the
    ''' radio buttons. Select All is always inserted at index 0, which lbFieldItems_ItemCheck
    ''' depends on.
    ''' </summary>
    Private Sub cmbField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbField.SelectedIndexChanged

        Dim selectedTitle As String = cmbField.SelectedItem.ToString
        If selectedTitle = "" Then
            lbFieldItems.Items.Clear()
            Return
        End If

        If Me.Fields.ContainsKey(selectedTitle) Then

            Dim selectedFieldId As String = Me.Fields(selectedTitle)

            Dim values = GetValidDiscreteValuesForBreakdownByField(selectedFieldId)

            If selectedFieldId.EndsWith("#") Then
                rbSingleColumn.Enabled = False
                rbMultipleColumns.Enabled = False
                rbMultipleColumns.Checked = True
            Else
                rbSingleColumn.Enabled = True
                rbMultipleColumns.Enabled = True
            End If

            lbFieldItems.Items.Clear()

            lbFieldItems.Items.Add(My.Resources.General_SelectAll)

            lbFieldItems.Items.AddRange(values.ToArray)

        End If


    End Sub

    Private Function GetValidDiscreteValuesForBreakdownByField(ByVal breakdownByField As String) As IEnumerable(Of String)
        Return FieldValidator.GetValidDiscreteValuesForBreakdownByField(breakdownByField)
    End Function

    ''' <summary>
    ''' ItemCheck fires before the new state is applied. Toggling index 0 sets every other item;
    ''' each of those raises this handler with a nonzero index, setting index 0 to Indeterminate,
    ''' which re-enters with an Indeterminate value and does nothing, and afterwards index 0 still
    ''' takes the original NewValue. Toggling any other item sets Select All to Indeterminate.
    ''' </summary>
    Private Sub lbFieldItems_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lbFieldItems.ItemCheck

        If e.Index = 0 And e.NewValue <> CheckState.Indeterminate Then
            For i = 1 To Me.lbFieldItems.Items.Count - 1
                Me.lbFieldItems.SetItemChecked(i, e.NewValue = CheckState.Checked)
            Next
            Exit Sub
        Else
            If e.Index <> 0 Then
                Me.lbFieldItems.SetItemCheckState(0, CheckState.Indeterminate)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Enables the breakdown-by controls only when the validator allows them for the chosen main
    ''' field; otherwise it resets cmbField to the empty entry, whose handler clears the value list.
    ''' </summary>
    Private Sub cmbBreakdownField_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbBreakdownField.SelectedIndexChanged

        Dim BreakdownTitle As String = cmbBreakdownField.SelectedItem.ToString

        If BreakdownFields.ContainsKey(BreakdownTitle) Then

            tmpBreakdownMainField = BreakdownFields(BreakdownTitle)

            If MinuteFields.ContainsKey(tmpBreakdownMainField) Then

                If FieldValidator.IsAllowedBreakdownByField(tmpBreakdownMainField) Then
                    Me.cmbField.Enabled = True
                    Me.lbFieldItems.Enabled = True
                Else
                    Me.cmbField.Enabled = False
                    Me.cmbField.SelectedIndex = 0
                    Me.lbFieldItems.Enabled = False
                End If

                If FieldValidator.IsAllowedShowTotalsAndUseUnit(tmpBreakdownMainField) Then
                    ' The unit checkbox is shown only when the estimate names a unit field that
                    ' exists in MinuteFields, and its caption uses that field's name.
                    Dim UnitEqualToSellText = estimate.GetUnitFieldFromTotalField(tmpBreakdownMainField)

                    If UnitEqualToSellText <> "" Then
                        If MinuteFields.ContainsKey(UnitEqualToSellText) Then

                            Me.chkUnitOrTotal.Text = String.Format(My.Resources.UseUnitFieldInReports, MinuteFields(UnitEqualToSellText).ShownNameNoSlash())
                            Me.chkUnitOrTotal.Enabled = True
                            Me.chkUnitOrTotal.Visible = True
                            Me.chkUnitOrTotal.Checked = tmpUseUnit

                        Else
                            Me.chkUnitOrTotal.Visible = False
                        End If

                    Else
                        Me.chkUnitOrTotal.Visible = False
                    End If
                    Me.chkUseWBSQuantity.Enabled = True
                    Me.chkUseWBSQuantity.Visible = True
                    Me.chkUseWBSQuantity.Checked = tmpShowTotals
                Else
                    Me.chkUnitOrTotal.Visible = False
                    Me.chkUseWBSQuantity.Visible = False
                End If

            Else
                ' Reached when the title maps to an id that has no definer in MinuteFields.
                MsgBox(My.Resources.CannotCloseDialogWithInvalidReferences, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Return
            End If

        End If

    End Sub

    Private Sub rbMultipleColumns_CheckedChanged(sender As Object, e As EventArgs) Handles rbSingleColumn.CheckedChanged, rbMultipleColumns.CheckedChanged
        ' Returns during Initialize; otherwise the handler takes no action either.
        If InitializeBusy Then Exit Sub

    End Sub

    ''' <summary>
    ''' The two checkboxes exclude each other: checking one clears the other, while unchecking
    ''' changes nothing, so both may end up unchecked.
    ''' </summary>
    Private Sub chkUseWBSQuantity_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseWBSQuantity.CheckedChanged
        If chkUseWBSQuantity.Checked Then
            chkUnitOrTotal.Checked = False
        End If
    End Sub

    Private Sub chkUnitOrTotal_CheckedChanged(sender As Object, e As EventArgs) Handles chkUnitOrTotal.CheckedChanged
        If chkUnitOrTotal.Checked Then
            chkUseWBSQuantity.Checked = False
        End If
    End Sub

End Class
