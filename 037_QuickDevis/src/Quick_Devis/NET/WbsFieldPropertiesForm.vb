' Shows a read-only properties dialog for one WBS field of an estimate. The constructor checks its
' arguments, builds the controls, switches the list views to owner-drawn headers and sets the
' localized captions; the Load handler then fills the lists from the field and sizes the form.
' Panels are hidden according to the field's kind, and BtnOptions flips showMoreProperties to show
' or hide the breakdown and allowance panels, after which ResizeForm recomputes the flow panel and
' form heights. Column widths are percentages of each list's width and are reapplied whenever the
' form resizes.
Imports Ixdaza.CommonApi
Imports QDAPI
Imports CommonResources = My.Resources.Resources

Namespace Quick_Devis.NET
Public Class WbsFieldPropertiesForm

    ''' <summary>
    ''' Starts False, so the breakdown and allowance panels are collapsed on first display;
    ''' BtnOptions_Click_1 toggles it and ResizeForm and AdjustResize read it.
    ''' </summary>
    Private showMoreProperties As Boolean = False
    Private field As WbsField
    Private currentEstimate As Estimate

    ''' <summary>
    ''' The null checks run before InitializeComponent, so a missing argument fails before any
    ''' control exists; later methods dereference field and currentEstimate without checking again.
    ''' </summary>
    Public Sub New(ByVal field As WbsField, ByVal estimate As Estimate)


        If field Is Nothing Then
            Throw New ArgumentNullException("field")
        End If
        If estimate Is Nothing Then
            Throw New ArgumentNullException("estimate")
        End If
        Me.field = field
        Me.currentEstimate = estimate

        InitializeComponent()

        'Customizing Listviews 
        Dim headerFont As Font = Nothing
        Dim headerForeColor As Color = lwKey.ForeColor
        Dim headerBackColor As Color = SystemColors.Control

        ' headerFont is Nothing, so each list falls back to its own Font; every header shares the
        ' control background color and lwKey's text color.
        CustomizeListViewHeader(lwKey, headerBackColor, headerForeColor, headerFont)
        CustomizeListViewHeader(lwKey2, headerBackColor, headerForeColor, headerFont)
        CustomizeListViewHeader(ListViewFormula, headerBackColor, headerForeColor, headerFont)
        CustomizeListViewHeader(ListViewProgress, headerBackColor, headerForeColor, headerFont)
        CustomizeListViewHeader(lwVisibility, headerBackColor, headerForeColor, headerFont)

        ' Localize must follow InitializeComponent because it writes to designer-created columns,
        ' and it reads field.Kind for the kind label, which is why field is assigned first.
        Localize()

    End Sub

    ''' <summary>
    ''' ResizeForm must follow Initialize because the panel visibility settled by
    ''' HidePanelsByFieldKind decides which heights it sums.
    ''' </summary>
    Private Sub WbsFieldPropertiesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Initialize()
        ResizeForm()
    End Sub


    Private Sub Initialize()

        ' Any profile ID other than "Admin" hides the Edit button, so only that profile can close
        ' the dialog with DialogResult.Yes.
        If currentEstimate.UserProfile.ProfileID <> "Admin" Then
            Me.ButtonEdit.Visible = False
        End If

        Me.HidePanelsByFieldKind()

        ' Field Values in General info Section
        Dim item As ListViewItem = lwKey.Items.Add(field.Formatting.ColumnPosition.ToString)
        ' lwKey gets a single row whose cells follow the column order set in Localize: position,
        ' numeric ID, mnemonic, shown name, sub-header, field type.
        item.SubItems.Add(field.NumericID.ToString)
        item.SubItems.Add(field.Mnemonic)
        item.SubItems.Add(field.FieldName)

        ' An empty or Nothing sub-header is shown as the localized "undefined" text instead of a
        ' blank cell.
        Dim subHeader As String = CommonResources.General_Undefined
        If Not String.IsNullOrEmpty(Me.field.SubHeader) Then
            subHeader = Me.field.SubHeader
        End If
        item.SubItems.Add(subHeader)

        ' The initial value and Case Else give the same label, so any data type other than Date,
        ' Numeric or Text is shown as "any".
        Dim fieldType As String = CommonResources.WbsFieldManager_FieldTypeAny
        Select Case field.DataType
            Case WbsFieldDataType.Date
                fieldType = CommonResources.WbsFieldManager_FieldTypeDate
            Case WbsFieldDataType.Numeric
                fieldType = CommonResources.WbsFieldManager_FieldTypeNumeric
            Case WbsFieldDataType.Text
                fieldType = CommonResources.WbsFieldManager_FieldTypeText
            Case Else
                fieldType = CommonResources.WbsFieldManager_FieldTypeAny
        End Select
        item.SubItems.Add(fieldType)

        ' Field Values in Comment Section 
        item = lwKey2.Items.Add(field.Comment)

        Dim showInTotals As String = ""

        ' Only Sum and Formula have their own labels; every other value shows the "nothing" label.
        ' The result sits beside the comment in lwKey2's row.
        Select Case field.ShowInTotals
            Case FieldShowInTotalsKind.Sum
                showInTotals = CommonResources.FieldManager_TotalSum
            Case FieldShowInTotalsKind.Formula
                showInTotals = CommonResources.FieldManager_TotalFormula
            Case Else
                showInTotals = CommonResources.FieldManager_TotalNothing
        End Select

        item.SubItems.Add(showInTotals)

        ' Field Values in Formula Section 
        Dim cellText As String = ""

        ' Three flags become one row of Yes/No cells in ListViewFormula, in column order: has
        ' formula, returns to estimate quantity, returns to progress quantity.
        If field.HasFormula = True Then
            cellText = CommonResources.General_Yes
        Else
            cellText = CommonResources.General_No
        End If

        item = ListViewFormula.Items.Add(cellText)

        If field.ReturnValueToQuantityOfEstimate = True Then
            cellText = CommonResources.General_Yes
        Else
            cellText = CommonResources.General_No
        End If
        item.SubItems.Add(cellText)

        If field.ReturnValueToQuantityOfProgress = True Then
            cellText = CommonResources.General_Yes
        Else
            cellText = CommonResources.General_No
        End If

        item.SubItems.Add(cellText)
        TextBoxFormula.Text = field.Formula


        'Field values in Progress Section

        If field.ProgressField IsNot Nothing AndAlso field.ProgressField <> "" Then
            cellText = field.ProgressField
        Else
            cellText = ""
        End If

        ' A Nothing or empty progress field leaves the first cell blank.
        item = ListViewProgress.Items.Add(cellText)

        ' ProgressStatement 1 shows the text "Estimate", 0 shows a blank cell, and any other
        ' number shows its digits, so 3 gives "3".
        If field.ProgressStatement = 1 Then
            cellText = "Estimate"
        ElseIf field.ProgressStatement = 0 Then
            cellText = ""
        Else
            cellText = field.ProgressStatement.ToString()
        End If

        item.SubItems.Add(cellText)

        'Field values in Allowance Section

        If Me.field.VisibleInEstimate Then
            cellText = CommonResources.General_Yes
        Else
            cellText = CommonResources.General_No
        End If

        ' lwVisibility's row holds visible in estimate, visible in progress, display contexts and
        ' edit contexts, matching the column captions set in Localize.
        item = lwVisibility.Items.Add(cellText)

        If Me.field.VisibleInProgress Then
            cellText = CommonResources.General_Yes
        Else
            cellText = CommonResources.General_No
        End If
        item.SubItems.Add(cellText)

        Dim delimiter As String = " + "
        ' DisplayContext flags are joined with " + ", so Branches together with Totals gives the
        ' branches label, " + ", then the totals label.
        cellText = AllowedToString(field.DisplayContext, delimiter)
        item.SubItems.Add(cellText)


        delimiter = " + "
        ' EditContext is formatted the same way for the allow-entry column.
        cellText = AllowedToString(field.EditContext, delimiter)
        item.SubItems.Add(cellText)

        ' Breakdown options are read from the master field, so every field of one breakdown shows
        ' the same main field, by-field, checkbox values and column layout.
        If Me.field.Kind = WbsFieldKind.Breakdown Then
            'WBSFields Context Tab
            Dim masterField As WbsField = Me.field.BreakdownInfo.GetMasterField()

            Me.TextBoxMainBreakdownField.Text = masterField.BreakdownInfo.MasterBreakdown.BreakdownMainField
            Me.TextBoxBreakdownByField.Text = masterField.BreakdownInfo.MasterBreakdown.BreakdownByField

            ' The unit and WBS-quantity checkboxes appear only when the validator accepts the
            ' master's main field; otherwise both are hidden.
            Dim allowShowTotalAndUserUnit As Boolean = currentEstimate.WbsFieldsRepository.Validator.IsAllowedShowTotalsAndUseUnit(masterField.BreakdownInfo.MasterBreakdown.BreakdownMainField)
            If allowShowTotalAndUserUnit Then
                Dim map As Dictionary(Of String, ColumnDefiner) = currentEstimate.GetColumnDefinitionMap(Estimate.View.Estimate, True, "")
                Dim unitField As String = currentEstimate.GetUnitFieldFromTotalField(masterField.BreakdownInfo.MasterBreakdown.BreakdownMainField)
                ' The unit checkbox needs a unit field derived from the total field and an entry
                ' for it in the estimate view's column map, whose shown name fills the caption; if
                ' either is missing, only the WBS-quantity checkbox stays visible.
                If unitField <> "" AndAlso map.ContainsKey(unitField) Then
                    Me.chkUnitOrTotal.Text = String.Format(CommonResources.UseUnitFieldInReports, map(unitField).ShownNameNoSlash("", False, False))
                    Me.chkUnitOrTotal.Enabled = True
                    Me.chkUnitOrTotal.Visible = True
                    Me.chkUnitOrTotal.Checked = masterField.BreakdownInfo.UseUnit
                Else
                    Me.chkUnitOrTotal.Visible = False
                End If
                Me.chkUseWBSQuantity.Enabled = True
                Me.chkUseWBSQuantity.Visible = True
                Me.chkUseWBSQuantity.Checked = masterField.BreakdownInfo.ShowTotals
            Else
                Me.chkUnitOrTotal.Visible = False
                Me.chkUseWBSQuantity.Visible = False
            End If

            ' Both radio buttons are set from one flag, so exactly one of them is checked.
            Me.rbSingleColumn.Checked = Not masterField.BreakdownInfo.MasterBreakdown.ShowMultipleFields
            Me.rbMultipleColumns.Checked = masterField.BreakdownInfo.MasterBreakdown.ShowMultipleFields


            ' A discrete-value master lists the discrete value of each of its children; any other
            ' breakdown field lists only its own value. An empty value is shown as "[]" so the
            ' list never holds a blank row.
            If field.BreakdownInfo.Kind = WbsBreakdownFieldKind.DiscreteValueMaster Then

                For Each child As WbsField In field.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues
                    Dim breakdownVal As String = child.BreakdownInfo.DiscreteValue.Value
                    If breakdownVal = "" Then
                        breakdownVal = "[]"
                    End If
                    Me.lbFieldItems.Items.Add(breakdownVal)
                Next
            Else
                Dim breakdownVal As String = Me.field.BreakdownInfo.DiscreteValue.Value
                If breakdownVal = "" Then
                    breakdownVal = "[]"
                End If

                Me.lbFieldItems.Items.Add(breakdownVal)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Each case only hides panels and none sets Visible to True. FreeField keeps the formula
    ''' panel, ProgressField keeps progress, Breakdown keeps breakdown, SpecialField and NativeField
    ''' hide all three, and a kind not listed hides none.
    ''' </summary>
    Private Sub HidePanelsByFieldKind()
        Select Case Me.field.Kind
            Case WbsFieldKind.FreeField

                PanelProgress.Visible = False
                PanelBreakdown.Visible = False

            Case WbsFieldKind.SpecialField

                PanelFormula.Visible = False
                PanelProgress.Visible = False
                PanelBreakdown.Visible = False

            Case WbsFieldKind.ProgressField

                PanelFormula.Visible = False
                PanelBreakdown.Visible = False

            Case WbsFieldKind.Breakdown

                PanelFormula.Visible = False
                Me.PanelProgress.Visible = False

            Case WbsFieldKind.NativeField

                PanelFormula.Visible = False
                PanelProgress.Visible = False
                PanelBreakdown.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Flags are tested in the fixed order Branches, Minutes, Totals, BreakdownMaster, and the
    ''' delimiter goes only between labels, so None gives an empty string and a single flag gives
    ''' its label alone. BreakdownMaster is shown with the shared-estimates label.
    ''' </summary>
    Private Shared Function AllowedToString(ByVal allowed As WbsFieldAllowedContext, ByVal delimiter As String) As String
        Dim result As New System.Text.StringBuilder()
        If (allowed And WbsFieldAllowedContext.Branches) <> WbsFieldAllowedContext.None Then
            If result.Length > 0 Then
                result.Append(delimiter)
            End If
            result.Append(CommonResources.WbsFieldManager_AllowedBranches)
        End If
        If (allowed And WbsFieldAllowedContext.Minutes) <> WbsFieldAllowedContext.None Then
            If result.Length > 0 Then
                result.Append(delimiter)
            End If
            result.Append(CommonResources.WbsFieldManager_AllowedMinutes)
        End If
        If (allowed And WbsFieldAllowedContext.Totals) <> WbsFieldAllowedContext.None Then
            If result.Length > 0 Then
                result.Append(delimiter)
            End If
            result.Append(CommonResources.WbsFieldManager_AllowedTotals)
        End If
        If (allowed And WbsFieldAllowedContext.BreakdownMaster) <> WbsFieldAllowedContext.None Then
            If result.Length > 0 Then
                result.Append(delimiter)
            End If
            result.Append(CommonResources.WbsFieldManager_AllowedSharedEstimates)
        End If
        Return result.ToString()
    End Function


    ''' <summary>
    ''' The column indexes require the designer to have created at least six columns in lwKey, two
    ''' in lwKey2, three in ListViewFormula, two in ListViewProgress and four in lwVisibility.
    ''' </summary>
    Private Sub Localize()

        Me.Label1.Text = CommonResources.WbsFieldmanager_TitlesGeneral

        Me.LabelKind.Text = GetFieldKindAsString()

        Me.lwKey.Columns(0).Text = CommonResources.FieldManager_Position
        Me.lwKey.Columns(1).Text = CommonResources.WbsFieldmanager_TitlesNumericID
        Me.lwKey.Columns(2).Text = CommonResources.WbsFieldmanager_TitlesMnemonic
        Me.lwKey.Columns(3).Text = CommonResources.WbsFieldmanager_TitlesShownFieldName
        Me.lwKey.Columns(4).Text = CommonResources.WbsFieldmanager_TitlesSubHeader
        Me.lwKey.Columns(5).Text = CommonResources.WbsFieldmanager_TitlesFieldType

        Me.lwKey2.Columns(0).Text = CommonResources.WbsFieldmanager_TitlesComment
        Me.lwKey2.Columns(1).Text = CommonResources.WbsFieldmanager_TitlesShowInTotalRows

        Me.Label3.Text = CommonResources.WbsFieldmanager_TitlesFormula
        Me.ListViewFormula.Columns(0).Text = CommonResources.WbsFieldmanager_TitlesHasFormula
        Me.ListViewFormula.Columns(1).Text = CommonResources.WbsFieldmanager_TitlesReturnValueToQuantityOfEstimate
        Me.ListViewFormula.Columns(2).Text = CommonResources.WbsFieldmanager_TitlesReturnValueToQuantityOfProgress
        Me.Label2.Text = CommonResources.WbsFieldmanager_TitlesFormula

        Me.LabelProgress.Text = CommonResources.WbsFieldmanager_TitlesProgress
        Me.ListViewProgress.Columns(0).Text = CommonResources.WbsFieldmanager_TitlesProgressField
        Me.ListViewProgress.Columns(1).Text = CommonResources.WbsFieldmanager_TitlesProgressLevel

        Me.LabelBreakdowm.Text = CommonResources.WbsFieldmanager_TitlesBreakdownOptions


        Me.LabelAllowance.Text = CommonResources.WbsFieldmanager_TitlesAllowance
        Me.lwVisibility.Columns(0).Text = CommonResources.WbsFieldmanager_TitlesVisibleInEstimate
        Me.lwVisibility.Columns(1).Text = CommonResources.WbsFieldmanager_TitlesVisibleInProgress
        Me.lwVisibility.Columns(2).Text = CommonResources.WbsFieldmanager_TitlesAllowed
        Me.lwVisibility.Columns(3).Text = CommonResources.WbsFieldmanager_TitlesAllowEntry
    End Sub


    ''' <summary>
    ''' A kind not listed in the Select Case returns an empty string, leaving LabelKind blank.
    ''' </summary>
    Public Function GetFieldKindAsString() As String
        Dim myStr As String = ""
        Select Case Me.field.Kind
            Case WbsFieldKind.Breakdown
                myStr = CommonResources.WbsFieldManager_BreakdownField
            Case WbsFieldKind.FreeField
                myStr = CommonResources.WbsFieldManager_FreeField
            Case WbsFieldKind.NativeField
                myStr = CommonResources.WbsFieldManager_NativeField
            Case WbsFieldKind.ProgressField
                myStr = CommonResources.WbsFieldManager_ProgressField
            Case WbsFieldKind.SpecialField
                myStr = CommonResources.WbsFieldManager_SpecialField
        End Select
        Return myStr
    End Function

    ''' <summary>
    ''' Each click flips showMoreProperties and lays the form out again.
    ''' </summary>
    Private Sub BtnOptions_Click_1(sender As Object, e As EventArgs) Handles BtnOptions.Click
        If showMoreProperties = True Then
            showMoreProperties = False
        Else
            showMoreProperties = True
        End If
        ResizeForm()

    End Sub

    Private Sub ResizeForm()
        ' Once expanded, the button becomes a 25 by 25 icon right-aligned in its parent;
        ' collapsing afterwards changes only the arrow image, not the size, text or position.
        If Me.showMoreProperties Then
            Me.BtnOptions.Size = New Size(25, 25)
            Me.BtnOptions.Text = Nothing
            Me.BtnOptions.Left = Me.BtnOptions.Parent.Width - Me.BtnOptions.Width
        End If

        ' Expanding shows both extra panels unconditionally; the kind-based hiding that follows
        ' takes the breakdown panel away again when the field's kind excludes it.
        If Me.showMoreProperties = True Then
            Me.ShowHidePanel(Me.PanelBreakdown, True)
            Me.ShowHidePanel(Me.PanelAllowance, True)
            Me.BtnOptions.Image = My.Resources.fleche_gauche_16
        Else
            Me.ShowHidePanel(Me.PanelBreakdown, False)
            Me.ShowHidePanel(Me.PanelAllowance, False)
            Me.BtnOptions.Image = My.Resources.fleche_droite_16
        End If


        ' redimensionnement de l'enveloppe
        Me.HidePanelsByFieldKind()
        ' HidePanelsByFieldKind runs after ShowHidePanel so it can re-hide PanelBreakdown for
        ' non-breakdown kinds; in the reverse order an expanded form would show that panel for
        ' every field.
        Me.AdjustResize()
        ' afin de redimensionner le FlowLayerPanel,  nécessaire si l'utilisateur
        ' agrandit la dialog avant de cliquer sur le bottonShowMore

        Dim flowPanelHeight As Integer = 0
        ' The flow panel height is the sum of its visible children's heights, without margins:
        ' visible panels of 120, 80 and 60 pixels give 260.
        For Each ctrl As Control In Me.FlowLayoutPanel1.Controls
            If ctrl.Visible Then
                flowPanelHeight += ctrl.Height
            End If
        Next

        Me.FlowLayoutPanel1.Height = flowPanelHeight

        Dim formSize As Size = Me.ClientSize
        ' Only the height changes: buttons panel height plus the flow panel's top and height, so
        ' the dialog fits the visible panels; the width is kept.
        formSize.Height = Me.PanelButtons.Height + Me.FlowLayoutPanel1.Top + Me.FlowLayoutPanel1.Height
        Me.ClientSize = formSize
    End Sub

    Private Sub ShowHidePanel(ByVal targetPanel As Control, ByVal isVisible As Boolean)
        targetPanel.Visible = isVisible
    End Sub

    ''' <summary>
    ''' LgCol holds percentages of the list's full Size width and needs at least as many entries as
    ''' there are columns. CType rounds the product, so 15 percent of 400 gives 60 and 33 percent of
    ''' 250 (82.5) gives 82.
    ''' </summary>
    Private Sub AdjustColumn(ByVal lw As ListView, ByVal LgCol() As Integer)
        ' ListView, Array avec tailles en pourcentage des colonnes à Affecter
        Dim ClientSize As Size = lw.Size
        For IndexCol As Integer = 0 To lw.Columns.Count - 1
            lw.Columns(IndexCol).Width = CType(LgCol(IndexCol) / 100 * ClientSize.Width, Integer)
        Next
    End Sub

    ''' <summary>
    ''' Every resize reapplies the percentage column widths and the general panel width.
    ''' </summary>
    Private Sub WbsFieldPropertiesForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            AdjustResize()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub AdjustResize()

        ' PanelGeneral follows the flow panel's width so lwKey inside it widens and narrows with
        ' the form.
        Me.PanelGeneral.Width = Me.FlowLayoutPanel1.Width

        ' Redimensionnement des colonnes des listes
        AdjustColumn(lwKey, {15, 15, 20, 20, 15, 15})
        AdjustColumn(lwKey2, {60, 40})
        AdjustColumn(ListViewFormula, {33, 33, 34})
        AdjustColumn(ListViewProgress, {60, 40})

        ' lwVisibility is resized only while the expanded panels are shown.
        If showMoreProperties = True Then
            AdjustColumn(lwVisibility, {20, 20, 30, 30})
        End If

    End Sub

    Private Sub ButtonEdit_Click(sender As Object, e As EventArgs) Handles ButtonEdit.Click
        ' Yes, rather than OK, is the result this button gives the caller; closing any other way
        ' leaves the default result.
        DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    ''' <summary>
    ''' Setting OwnerDraw makes the list raise DrawColumnHeader and DrawItem. The lambda captures
    ''' this call's colors and font, so each list paints its headers with its own values, while
    ''' DrawItem hands item drawing back to the system.
    ''' </summary>
    Private Shared Sub CustomizeListViewHeader(ByVal targetList As ListView, ByVal fillColor As Color, ByVal textColor As Color, Optional ByVal textFont As Font = Nothing)
        targetList.OwnerDraw = True

        If textFont Is Nothing Then
            textFont = targetList.Font
        End If

        AddHandler targetList.DrawColumnHeader,
            Sub(sender As Object, e As DrawListViewColumnHeaderEventArgs)
                DrawCustomListViewHeader(sender, e, fillColor, textColor, textFont)

            End Sub

        AddHandler targetList.DrawItem, AddressOf DrawCustomListViewItem
    End Sub

    ''' <summary>
    ''' Fills the whole header rectangle with fillColor, then draws the caption from the top-left of
    ''' the bounds, with no separator lines; a Nothing font falls back to the event's font.
    ''' </summary>
    Private Shared Sub DrawCustomListViewHeader(ByVal sender As Object, e As DrawListViewColumnHeaderEventArgs, ByVal fillColor As Color, ByVal textColor As Color, ByVal textFont As Font)
        ' Draw background (using the specified backColor of the header)
        Using backgroundBrush As New SolidBrush(fillColor)
            e.Graphics.FillRectangle(backgroundBrush, e.Bounds)
        End Using

        ' Draw text (using the specified foreColor of the header)
        Using foreBrush As New SolidBrush(textColor)
            If textFont Is Nothing Then
                textFont = e.Font
            End If
            e.Graphics.DrawString(e.Header.Text, textFont, foreBrush, e.Bounds)
        End Using
    End Sub

    Private Shared Sub DrawCustomListViewItem(ByVal sender As Object, e As DrawListViewItemEventArgs)
        ' Only headers are painted by hand; setting DrawDefault lets the system draw each item as
        ' usual.
        e.DrawDefault = True
    End Sub

End Class
End Namespace
