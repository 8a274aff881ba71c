' A read-only properties dialog for one column definition, which turns its stored codes and flags
' into localized labels. The constructor keeps two ColumnDefiner objects, and localize sets the
' caption and column headers. On Load, each property is mapped to a resource string and written as
' one row into each of five ListViews. Info supplies every value except one: InfoNomen is read
' only for the nomenclature flag. The options button flips ToggleOption, and ResizeForm then shows
' or hides the grouping, visibility and nomenclature lists and changes the form height.
' AdjustResize sizes columns as percentages of each list's width.
Namespace Quick_Devis.NET
Public Class frmProperties
    ''' <summary>
    ''' False means the compact view and True means the expanded view. The options button flips it,
    ''' and ResizeForm and AdjustResize read it to decide which lists are shown and sized.
    ''' </summary>
    Dim ToggleOption As Boolean = False
    Dim Info As QDAPI.ColumnDefiner
    Dim InfoNomen As QDAPI.ColumnDefiner
    ''' <summary>
    ''' Info must be assigned before localize runs, because localize calls RechercheTypeOfField,
    ''' which reads Info. InitializeComponent must also run first, because localize writes to the
    ''' controls it creates.
    ''' </summary>
    Public Sub New(ByVal MyColumnDefiner As QDAPI.ColumnDefiner, ByVal MyColumnDefinerNomen As QDAPI.ColumnDefiner)
        Info = MyColumnDefiner
        InfoNomen = MyColumnDefinerNomen
        InitializeComponent()
        localize()
    End Sub
    Private Sub frmProperties_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Initialise the Listview
        Dim lwItem As ListViewItem
        ' Each list gets exactly one row, so Items(0) is always the row just added; only that row
        ' is tinted.
        lwItem = lwKey.Items.Add(Info.PositionOfField)
        lwKey.Items(0).BackColor = System.Drawing.Color.AliceBlue
        lwItem.SubItems.Add(Info.ColumnId)
        lwItem.SubItems.Add(Info.ShownFieldNameLCur("", True, False))
        Dim ParName As String = ""
        ' An empty parent name falls back to the Undefined label. ParentNameL is called a second
        ' time to fetch the value itself.
        If Len(Info.ParentNameL("")) > 0 Then
            ParName = Info.ParentNameL("")
        Else
            ParName = My.Resources.Resources.General_Undefined
        End If
        lwItem.SubItems.Add(ParName)

        Dim TempForm As String
        Dim TempFormType As String
        ' The first character marks the total kind: '@' means a sum and '#' means a formula. That
        ' marker is replaced by '=', so "@SUM(A1)" is shown as "=SUM(A1)". Any other text is shown
        ' unchanged, with the "nothing" total type.
        If Info.ColumnXLFormula.StartsWith("@") Then
            TempFormType = My.Resources.Resources.FieldManager_TotalSum
            TempForm = "=" & Info.ColumnXLFormula.Substring(1)
        ElseIf Info.ColumnXLFormula.StartsWith("#") Then
            TempFormType = My.Resources.Resources.FieldManager_TotalFormula
            TempForm = "=" & Info.ColumnXLFormula.Substring(1)
        Else
            TempFormType = My.Resources.Resources.FieldManager_TotalNothing
            TempForm = Info.ColumnXLFormula
        End If
        ' The combo box holds only this one formula string, and it is preselected.
        cmbFormula.Items.Add(TempForm)
        cmbFormula.SelectedIndex = 0

        Dim TempFieldType As String = My.Resources.Resources.General_None
        Dim TempFieldData As String = My.Resources.Resources.General_Undefined
        ' ListBox codes 2 to 5 are the list kinds, and each of them takes its default from the
        ' text field. Any other code falls through to FieldFormat. A format not listed below keeps
        ' the None type and the Undefined default.
        Select Case Info.ListBox
            Case 2
                TempFieldType = My.Resources.Resources.FieldManager_FieldTypeList
                TempFieldData = Info.DefaultValueTextField
            Case 3
                TempFieldType = My.Resources.Resources.FieldManager_FieldTypeList_KindName
                TempFieldData = Info.DefaultValueTextField
            Case 4
                TempFieldType = My.Resources.Resources.FieldManager_FieldTypeList_NameKind
                TempFieldData = Info.DefaultValueTextField
            Case 5
                TempFieldType = My.Resources.Resources.FieldManager_FieldTypeList_NameOnly
                TempFieldData = Info.DefaultValueTextField
            Case Else
                TempFieldData = My.Resources.Resources.General_Undefined
                Select Case Info.FieldFormat
                    Case Ixdaza.CommonApi.FieldFormat.Text
                        TempFieldType = My.Resources.Resources.FieldManager_FieldTypeText
                        TempFieldData = Info.DefaultValueTextField
                    Case Ixdaza.CommonApi.FieldFormat.Integer
                        TempFieldType = My.Resources.Resources.FieldManager_FieldTypeInteger
                        ' Exit Select leaves only the inner Select, so a zero default keeps the
                        ' Undefined label. For example, 0 shows "Undefined" and 2.5 shows "2.5".
                        ' Date fields never show a default.
                        If Info.DefaultValueNumericField = 0 Then
                            Exit Select
                        Else
                            TempFieldData = Info.DefaultValueNumericField.ToString
                        End If
                    Case Ixdaza.CommonApi.FieldFormat.Double
                        TempFieldType = My.Resources.Resources.FieldManager_FieldTypeDouble
                        If Info.DefaultValueNumericField = 0 Then
                            Exit Select
                        Else
                            TempFieldData = Info.DefaultValueNumericField.ToString
                        End If
                    Case Ixdaza.CommonApi.FieldFormat.Date
                        TempFieldType = My.Resources.Resources.FieldManager_FieldTypeDate
                End Select
        End Select
        ' The field type goes to the fifth column of lwKey. TempFieldData is written later, into
        ' the second list.
        lwItem.SubItems.Add(TempFieldType)

        Dim TempListboxdata As String
        ' For Double fields, list data is passed through the globalization helper before display.
        ' Empty list data shows None.
        If Info.ListBoxData <> "" Then
            If Info.FieldFormat = Ixdaza.CommonApi.FieldFormat.Double Then
                TempListboxdata = QDAPI.clGlobalization.FormatNumberToGlobalByReplacing(Info.ListBoxData)
            Else
                TempListboxdata = Info.ListBoxData
            End If

        Else
            TempListboxdata = My.Resources.Resources.General_None
        End If
        Dim lwItem2 As ListViewItem
        ' The second list's row holds, in order: list data, total type, default value,
        ' show-default, part-of, and replacement.
        lwItem2 = lwKey2.Items.Add(TempListboxdata)
        lwKey2.Items(0).BackColor = System.Drawing.Color.AliceBlue
        lwItem2.SubItems.Add(TempFormType)
        lwItem2.SubItems.Add(TempFieldData)
        Dim TempDefaultShow As String
        ' Only 0 shows No; any other value shows Yes.
        If Info.ShowDefaultValue = 0 Then
            TempDefaultShow = My.Resources.Resources.General_No
        Else
            TempDefaultShow = My.Resources.Resources.General_Yes
        End If
        lwItem2.SubItems.Add(TempDefaultShow)

        Dim tempPartOf As String = My.Resources.Resources.General_None
        ' Cost wins over selling price. Cost needs IsPartOfCostPerUnit to be exactly 1, while any
        ' non-zero selling flag counts.
        If Info.IsPartOfCostPerUnit = 1 Then
            tempPartOf = My.Resources.Resources.FieldManager_IsPartOfCost
        Else
            If Info.IsPartOfSellingPricePerUnit <> 0 Then
                tempPartOf = My.Resources.Resources.FieldManager_IsPartOfSelling
            Else
                tempPartOf = My.Resources.Resources.FieldManager_IsPartOfNothing
            End If
        End If
        lwItem2.SubItems.Add(tempPartOf)

        Dim tempReplaceColumn As String = My.Resources.Resources.General_Undefined
        ' localize leaves the header of column 5 unset, so it is chosen here to match the content.
        ' If a replacement column id is set, that id is shown. Otherwise ReplaceWhenUpdating codes
        ' 0 to 2 are mapped, and any other code stays Undefined.
        If Info.ReplacementColumnId IsNot Nothing AndAlso Info.ReplacementColumnId <> "" Then
            lwKey2.Columns(5).Text = My.Resources.Resources.Fieldmanager_TitlesReplacement
            tempReplaceColumn = Info.ReplacementColumnId
        Else
            lwKey2.Columns(5).Text = My.Resources.Resources.Fieldmanager_TitlesReplaceWhenUpdating
            Select Case Info.ReplaceWhenUpdating
                Case 0
                    tempReplaceColumn = My.Resources.Resources.WhenBlank
                Case 1
                    tempReplaceColumn = My.Resources.Resources.General_Yes
                Case 2
                    tempReplaceColumn = My.Resources.Resources.General_No
            End Select
        End If
        lwItem2.SubItems.Add(tempReplaceColumn)

        Dim tempAllowGroup As String = My.Resources.Resources.General_Undefined
        ' Codes 0 to 5 are mapped; any other value stays Undefined.
        Select Case Info.SumGroupsKind
            Case 0
                tempAllowGroup = My.Resources.Resources.FieldManager_GroupNothing
            Case 1
                tempAllowGroup = My.Resources.Resources.FieldManager_GroupSum
            Case 2
                tempAllowGroup = My.Resources.Resources.FieldManager_GroupFormula
            Case 3
                tempAllowGroup = My.Resources.Resources.FieldManager_GroupSpecialFormula
            Case 4
                tempAllowGroup = My.Resources.Resources.FieldManager_GroupShowValue
            Case 5
                tempAllowGroup = My.Resources.Resources.FieldManager_GroupShowAndEditValue
        End Select

        Dim lwItem3 As ListViewItem = lwGrouping.Items.Add(tempAllowGroup)
        lwGrouping.Items(0).BackColor = System.Drawing.Color.AliceBlue
        ' An empty group formula is displayed as Undefined.
        Dim tempFGG As String = If(Info.FormulaOnGroups = "", My.Resources.Resources.General_Undefined, Info.FormulaOnGroups)

        lwItem3.SubItems.Add(tempFGG)

        Dim tempSpecial As String
        ' Only the behavior code "C" counts as Yes.
        If Info.FieldBehavior = "C" Then
            tempSpecial = My.Resources.Resources.General_Yes
        Else
            tempSpecial = My.Resources.Resources.General_No
        End If
        lwItem3.SubItems.Add(tempSpecial)

        Dim tempSharing As String
        ' Or evaluates both sides. A field with an empty ColumnId is never shown as shared,
        ' whatever SharedField holds.
        If Info.ColumnId = "" Or Info.SharedField = 0 Then
            tempSharing = My.Resources.Resources.General_No
        Else
            tempSharing = My.Resources.Resources.General_Yes
        End If
        lwItem3.SubItems.Add(tempSharing)

        Dim tempVisibleEst As String
        ' Only the value 1 hides the field; every other value shows Yes.
        If Info.HideInEstimate = 1 Then
            tempVisibleEst = My.Resources.Resources.General_No
        Else
            tempVisibleEst = My.Resources.Resources.General_Yes
        End If
        Dim lwItem4 As ListViewItem
        lwItem4 = lwVisibility.Items.Add(tempVisibleEst)
        lwVisibility.Items(0).BackColor = System.Drawing.Color.AliceBlue
        Dim tempVisibleProg As String
        If Info.HideInProgress = 1 Then
            tempVisibleProg = My.Resources.Resources.General_No
        Else
            tempVisibleProg = My.Resources.Resources.General_Yes
        End If
        lwItem4.SubItems.Add(tempVisibleProg)

        Dim tempAllowed As String
        ' AllowedDef values 1 to 4 have labels, and anything else shows None.
        If Info.AllowedDef = 3 Then
            tempAllowed = My.Resources.Resources.FieldManager_AllowedBoth
        Else
            If Info.AllowedDef = 1 Then
                tempAllowed = My.Resources.Resources.FieldManager_AllowedMinutes
            Else
                If Info.AllowedDef = 2 Then
                    tempAllowed = My.Resources.Resources.FieldManager_AllowedNomenclatures
                Else
                    If Info.AllowedDef = 4 Then
                        tempAllowed = My.Resources.Resources.FieldManager_AllowedReports
                    Else
                        tempAllowed = My.Resources.Resources.FieldManager_AllowedNone
                    End If
                End If
            End If
        End If
        lwItem4.SubItems.Add(tempAllowed)


        Dim tempAllowedEntry As String
        ' A non-empty formula forces None regardless of AllowEntryDef. An empty ColumnId forces
        ' Both. Otherwise only the listed codes have labels, and any other code, such as 4, shows
        ' None.
        If Len(Info.ColumnXLFormula) > 0 Then
            tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedNone
        Else
            If Info.ColumnId = "" Then
                tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedBoth
            Else
                Select Case Info.AllowEntryDef
                    Case 1
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedMinutes

                    Case 2
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedNomenclatures

                    Case 3
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedBoth
                    Case 8
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedWBS
                    Case 12
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedWBSNoPropagation
                    Case 11
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedWBSAndMinutes
                    Case 15
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedWBSAndMinutesNoPropagation
                    Case 27
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedWBSAndMinutesPriority
                    Case 31
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedWBSAndMinutesPriorityNoPropagation
                    Case Else
                        tempAllowedEntry = My.Resources.Resources.FieldManager_AllowedNone
                End Select
            End If
        End If

        lwItem4.SubItems.Add(tempAllowedEntry)

        ' This value comes from the second definer, InfoNomen, and not from Info.
        Dim tempVisibleCore As Object = If(InfoNomen.ForNomsInsteadOfMins = 1, My.Resources.Resources.General_Yes, My.Resources.Resources.General_No)

        Dim LwItem5 As ListViewItem = LwNomenclature.Items.Add(tempVisibleCore)
        LwNomenclature.Items(0).BackColor = System.Drawing.Color.AliceBlue

        Dim tempDontTake As String
        ' The flag reads inverted: 0, or an empty ColumnId, shows Yes, and any non-zero flag shows
        ' No.
        If Info.ColumnId = "" Or Info.DontTakeWhileSortingNoms = 0 Then
            tempDontTake = My.Resources.Resources.General_Yes
        Else
            tempDontTake = My.Resources.Resources.General_No
        End If
        LwItem5.SubItems.Add(tempDontTake)
        ' ToggleOption is still False at this point, so only lwKey and lwKey2 get their columns
        ' sized here.
        AdjustResize()

        ' The form opens in the compact view with the three extra lists hidden. Load does not
        ' change the form size; ResizeForm only does that when the button is clicked.
        lwVisibility.Scrollable = False
        lwGrouping.Scrollable = False
        LwNomenclature.Scrollable = False
        lwVisibility.Visible = False
        lwGrouping.Visible = False
        LwNomenclature.Visible = False

    End Sub
    ''' <summary>
    ''' Sets the caption and every column header except lwKey2 column 5, which Load sets based on
    ''' the data. lwVisibility gets seven headers, and its row fills the first four.
    ''' </summary>
    Private Sub localize()
        Label1.Text = RechercheTypeOfField()

        lwKey.Columns(0).Text = My.Resources.Resources.FieldManager_Position
        lwKey.Columns(1).Text = My.Resources.Resources.Fieldmanager_TitlesMnemonic
        lwKey.Columns(2).Text = My.Resources.Resources.Fieldmanager_TitlesShownFieldName
        lwKey.Columns(3).Text = My.Resources.Resources.Fieldmanager_TitlesParentName
        lwKey.Columns(4).Text = My.Resources.Resources.Fieldmanager_TitlesFieldType


        Label2.Text = My.Resources.Resources.Fieldmanager_TitlesFormula

        lwKey2.Columns(0).Text = My.Resources.Resources.Fieldmanager_TitlesListboxData
        lwKey2.Columns(1).Text = My.Resources.Resources.Fieldmanager_TitlesShowInTotalRows
        lwKey2.Columns(2).Text = My.Resources.Resources.Fieldmanager_TitlesDefaultValue
        lwKey2.Columns(3).Text = My.Resources.Resources.Fieldmanager_TitlesShowDefaultValue
        lwKey2.Columns(4).Text = My.Resources.Resources.Fieldmanager_TitlesIsPartOf
        lwGrouping.Columns(0).Text = My.Resources.Resources.Fieldmanager_TitlesShowInGroupRows
        lwGrouping.Columns(1).Text = My.Resources.Resources.Fieldmanager_TitlesFormulaWhenGrouped
        lwGrouping.Columns(2).Text = My.Resources.Resources.Fieldmanager_TitlesCopyAccrossGroup
        lwGrouping.Columns(3).Text = My.Resources.Resources.Fieldmanager_TitlesSharedField

        lwVisibility.Columns(0).Text = My.Resources.Resources.Fieldmanager_TitlesVisibleInEstimate
        lwVisibility.Columns(1).Text = My.Resources.Resources.Fieldmanager_TitlesVisibleInProgress
        lwVisibility.Columns(2).Text = My.Resources.Resources.Fieldmanager_TitlesAllowed
        lwVisibility.Columns(3).Text = My.Resources.Resources.Fieldmanager_TitlesAllowEntry
        lwVisibility.Columns(4).Text = My.Resources.Resources.Fieldmanager_TitlesVisibleInCore
        lwVisibility.Columns(5).Text = My.Resources.Resources.Fieldmanager_TitlesVisibleInDatabaseOfEstimate
        lwVisibility.Columns(6).Text = My.Resources.Resources.Fieldmanager_TitlesVisibleInOverheadMinute

        LwNomenclature.Columns(0).Text = My.Resources.Resources.Fieldmanager_TitlesForNomenOnly
        LwNomenclature.Columns(1).Text = My.Resources.Resources.Fieldmanager_TitlesDifferentiatorForArticles

    End Sub

    ''' <summary>
    ''' txt starts as the unformatted KeyProperties text, and each later match overwrites it, so the
    ''' last matching rule wins. The native label applies when there is no set, the field is not
    ''' reserved, and the table is none of the free-field cases. The free label applies to the
    ''' constraint table, the master activities table, and WBS line items other than
    ''' WBS_MergingDate. A set name applies whenever SetOfFields is non-empty and the field is not
    ''' reserved. For example, WBS_MergingDate with no set and not reserved gets the native label.
    ''' Reserved fields with no set keep the unformatted text.
    ''' </summary>
    Public Function RechercheTypeOfField() As String
        Dim txt As String = My.Resources.Resources.KeyProperties
        If Info.SetOfFields = "" AndAlso Info.ReservedForSystem = False Then
            If Not (Info.FromWhichTable = QDAPI.FromWhichTableEnum.qDMKEY_Constraint OrElse Info.FromWhichTable = QDAPI.FromWhichTableEnum.qDMMaster_activities) Then

                If Not (Info.FromWhichTable = QDAPI.FromWhichTableEnum.qDMWBS_LineItems AndAlso Info.ColumnId <> "WBS_MergingDate") Then txt = String.Format(My.Resources.Resources.KeyProperties, My.Resources.Resources.FieldManager_TabNativeFields)
            End If
        End If
        ' And/Or here evaluate every operand, but the result matches the short-circuit test above.
        If Info.FromWhichTable = QDAPI.FromWhichTableEnum.qDMKEY_Constraint Or Info.FromWhichTable = QDAPI.FromWhichTableEnum.qDMMaster_activities Or (Info.FromWhichTable = QDAPI.FromWhichTableEnum.qDMWBS_LineItems And Info.ColumnId <> "WBS_MergingDate") Then txt = String.Format(My.Resources.Resources.KeyProperties, My.Resources.Resources.FieldManager_TabFreeFields)
        If Info.SetOfFields <> "" And Not Info.ReservedForSystem Then
            txt = String.Format(My.Resources.Resources.KeyProperties, My.Resources.Resources.EnterSetOfField_Caption & " " & Info.SetOfFieldNameL(""))
        End If
        Return txt
    End Function

    ''' <summary>
    ''' Flips between the compact and expanded views, then lays the form out again.
    ''' </summary>
    Private Sub btnOptions_Click(sender As Object, e As EventArgs) Handles BtnOptions.Click
        If ToggleOption Then
            ToggleOption = False

        Else
            ToggleOption = True
        End If
        ResizeForm()
    End Sub
    ''' <summary>
    ''' The form width is kept, and only the height changes: 435 when expanded and 286 when compact.
    ''' The button becomes a 25 px icon placed 50 px from the right edge at y 176, and its arrow
    ''' image shows the direction. Columns are re-sized only when expanding, because the extra lists
    ''' are hidden otherwise.
    ''' </summary>
    Private Sub ResizeForm()
        Dim SizeForm As Point = Me.Size

        BtnOptions.Size = New Size(25, 25)
        BtnOptions.Text = Nothing
        BtnOptions.Location = New Point(SizeForm.X - 50, 176)
        If ToggleOption Then
            lwVisibility.Visible = True
            lwGrouping.Visible = True
            LwNomenclature.Visible = True
            BtnOptions.Image = My.Resources.fleche_gauche_16
            Me.Size = New Size(SizeForm.X, 435)
            AdjustResize()
        Else
            lwVisibility.Visible = False
            lwGrouping.Visible = False
            LwNomenclature.Visible = False
            BtnOptions.Image = My.Resources.fleche_droite_16
            Me.Size = New Size(SizeForm.X, 286)
        End If

    End Sub
    ''' <summary>
    ''' Each LgCol entry is a percentage of the list's current width. For example, a 500 px list
    ''' with 22 gives 22 / 100 * 500 = 110 px. The Double result is converted implicitly to an
    ''' Integer width. LgCol needs at least as many entries as the list has columns.
    ''' </summary>
    Private Sub AdjustColumn(lw As ListView, LgCol() As Integer)
        Dim SizeProg As Point = lw.Size
        For h As Integer = 0 To lw.Columns.Count - 1
            lw.Columns(h).Width = LgCol(h) / 100 * SizeProg.X
        Next
    End Sub

    ''' <summary>
    ''' Column widths are refreshed once the user finishes dragging, not on every size change.
    ''' </summary>
    Private Sub frmProperties_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        AdjustResize()
    End Sub
    Private Sub AdjustResize()
        ' The percentages add up to 100 for the first four lists and to 66 for the nomenclature
        ' list. Each array's length matches the header count set in localize.
        AdjustColumn(lwKey, {12, 22, 22, 22, 22})
        AdjustColumn(lwKey2, {20, 13, 13, 13, 20, 21})

        ' The three extra lists are sized only while they are visible in the expanded view.
        If ToggleOption = True Then
            AdjustColumn(lwGrouping, {30, 30, 20, 20})
            AdjustColumn(lwVisibility, {15, 15, 14, 14, 14, 14, 14})
            AdjustColumn(LwNomenclature, {33, 33})
        End If
    End Sub
End Class
End Namespace
