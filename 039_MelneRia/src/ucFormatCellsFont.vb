' Implements the Font page of a cell-format dialog: font family, style, size, underline, colour
' and effect controls, plus a live preview label. Initialize must run first, because it fills the
' lists and creates the colour-picker helper that the colour properties read. Each control change
' goes through fontSetting_Changed or cmbFontName_SelectedIndexChanged into PreviewFont and clears
' the Normal font box. The _ApplyingFont and applyingNormalFont flags keep bulk updates from
' re-entering those handlers. A caller sets FormatDefined and DisabledFontCategory to mark mixed
' or locked categories, then reads the properties guarded by IsFormatDefined and ValidateFormat.
Option Explicit On
Imports System.Drawing.Text
Imports Elegant.Ui

Public Class ucFormatCellsFont
    ''' <summary>
    ''' One bit per font category, so callers can pass any combination; nine bits are used of the
    ''' Int16 backing type.
    ''' </summary>
    <Flags()>
    Public Enum FormatDefinedFlags As System.Int16
        None = 0
        Name = 1 << 0
        Size = 1 << 1
        Bold = 1 << 2
        Italic = 1 << 3
        Color = 1 << 4
        Underline = 1 << 5
        Strikethrough = 1 << 6
        Superscript = 1 << 7
        Subscript = 1 << 8
    End Enum
    ''' <summary>
    ''' Holds one style in the style combo; its display text doubles as the key that
    ''' validateFontStyle matches typed text against.
    ''' </summary>
    Private Structure FontStyleItem
        Dim fontStyle As System.Drawing.FontStyle
        Public Sub New(ByVal style As System.Drawing.FontStyle)
            Me.fontStyle = style
        End Sub
        ''' <summary>
        ''' Builds the resource key from the style name with ", " removed, so Bold Or Italic ("Bold,
        ''' Italic") reads the key ending in BOLDITALIC.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return GetFORMATCELLS_ResString("FORMATCELLS_FONT_STYLE_" & fontStyle.ToString().ToUpper().Replace(", ", ""))
        End Function
    End Structure
    ''' <summary>
    ''' True only while chkNormalFont_CheckedChanged resets the controls, so the resulting change
    ''' events do not uncheck the box being applied.
    ''' </summary>
    Private applyingNormalFont As Boolean
    Private colorPicker As UtilityColorPicker
    ''' <summary>
    ''' Records that the user picked a colour; IsFormatDefined reads it, since the picker has no
    ''' empty state.
    ''' </summary>
    Private definedCategories As FormatDefinedFlags
    ''' <summary>
    ''' Set by the FontAutoColor setter so cpColor_BackColorChanged ignores the change it causes.
    ''' </summary>
    Private inProgress As Boolean
    Public Sub Initialize()
        lblFont.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_FONT
        lblFontStyle.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_FONTSTYLE
        lblSize.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_SIZE
        lblUnderline.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_UNDERLINE
        lblColor.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_COLOR
        chkNormalFont.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_NORMALFONT
        gbEffects.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_EFFECTS
        chkStrikethrough.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_E_STRIKETHROUGH
        chkSuperscript.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_E_SUPERSCRIPT
        chkSubscript.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_E_SUBSCRIPT
        gbPreview.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_PREVIEW
        tbAutoColor.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_AUTOMATIC
        MoreColorsButton1.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FILL_MORECOLORS
        cpColor.ItemCategories(0).Caption = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_STANDARDCOLORS
        cpColor.ItemCategories(1).Caption = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_RECENTCOLORS
        ' Creates the picker helper before any property reads or writes the colour; it routes
        ' colour changes to cpColor_BackColorChanged.
        colorPicker = New UtilityColorPicker(cpColor, AddressOf cpColor_BackColorChanged, tbAutoColor, True)
        ' Guards the list loading so the selection events it raises neither preview nor uncheck
        ' Normal font before all lists exist.
        _ApplyingFont = True
        LoadFontFamily()
        LoadFontStyles()
        LoadFontSize()
        LoadFontUnderline()
        _ApplyingFont = False
    End Sub
    Private Sub LoadFontFamily()
        Dim fontCollection As New InstalledFontCollection
        ' Sized to the installed family count; with zero families the array is empty and the loop
        ' does not run.
        Dim arr(fontCollection.Families.Count - 1) As String
        For i As Integer = 0 To arr.Count - 1
            arr(i) = fontCollection.Families(i).Name
        Next
        LoadListControl(cmbFontName, arr, 0)
    End Sub
    Private Sub LoadFontStyles()
        Dim arr() As Object = {New FontStyleItem(Drawing.FontStyle.Regular), New FontStyleItem(Drawing.FontStyle.Italic), _
            New FontStyleItem(Drawing.FontStyle.Bold), New FontStyleItem(Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic)}
        LoadListControl(cmbFontStyle, arr, -1)
    End Sub
    Private Sub LoadFontSize()
        ' The integers become strings in a String array; index 2 is "10", which
        ' chkNormalFont_CheckedChanged selects.
        Dim arr() As String = {8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72}
        LoadListControl(cmbFontSize, arr, -1)
    End Sub
    Private Sub LoadFontUnderline()
        ' The order must match SpreadsheetGear.UnderlineStyle, because the Underline property
        ' converts between list index and enum value.
        Dim arr() As String = {My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_UNDERLINE_NONE, My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_UNDERLINE_SINGLE, _
            My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_UNDERLINE_DOUBLE, My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_UNDERLINE_SINGLEACCOUNTING, _
            My.Resources.FormatCellsDialogRes.FORMATCELLS_FONT_UNDERLINE_DOUBLEACCOUNTING}
        LoadListControl(cmbUnderline, arr, 0)
    End Sub
    ''' <summary>
    ''' Set during bulk updates so the change handlers and PreviewFont return at once instead of
    ''' running for each intermediate state.
    ''' </summary>
    Private _ApplyingFont As Boolean
    ''' <summary>
    ''' The font this control created and gave to lblPreview; it is kept so it can be disposed when
    ''' replaced.
    ''' </summary>
    Private _previewFont As Drawing.Font
    ''' <summary>
    ''' Rebuilds the preview from the current control values, or blanks it when no family is
    ''' selected or the size text is not a valid size.
    ''' </summary>
    Private Sub PreviewFont()
        Dim style As Drawing.FontStyle
        If _ApplyingFont Then Exit Sub
        ' Checking the size here lets Single.Parse below assume text in the 1 to 409 range; for
        ' example "abc" or "500" blanks the preview.
        If cmbFontName.SelectedItem Is Nothing OrElse Not validateFontSize(cmbFontSize.Text, True) Then
            lblPreview.Text = ""
            Exit Sub
        End If
        lblPreview.Text = "AaBbCcYyZz"
        ' An automatic colour previews as the system window text colour instead of the picker's
        ' colour.
        If tbAutoColor.Pressed Then
            lblPreview.ForeColor = Drawing.Color.FromKnownColor(KnownColor.WindowText)
        Else
            lblPreview.ForeColor = colorPicker.SelectedColor
        End If
        ' Style text that matches no list item previews as Regular, or as the family's first
        ' available style when it has no Regular.
        Dim fsValue As Drawing.FontStyle = If(validateFontStyle(cmbFontStyle.Text, True, style), style, 0)
        If fsValue = 0 Then
            Using family As New FontFamily(cmbFontName.SelectedItem.ToString())
                For Each ds As Drawing.FontStyle In {Drawing.FontStyle.Regular, Drawing.FontStyle.Italic, Drawing.FontStyle.Bold, Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic}
                    If family.IsStyleAvailable(ds) Then
                        fsValue = ds
                        Exit For
                    End If
                Next
            End Using
        End If
        ' Any underline choice above None, including double and accounting, previews as the single
        ' underline GDI+ supports.
        If cmbUnderline.SelectedIndex > 0 Then
            fsValue = fsValue Or Drawing.FontStyle.Underline
        End If
        If chkStrikethrough.Checked Then
            fsValue = fsValue Or Drawing.FontStyle.Strikeout
        End If
        Dim newFont As New Drawing.Font(cmbFontName.SelectedItem.ToString(), Single.Parse(cmbFontSize.Text), fsValue)
        ' A control given a font equal to its own keeps its own, so that one must not be disposed.
        If newFont.Equals(lblPreview.Font) Then
            newFont.Dispose()
        Else
            lblPreview.Font = newFont
            If _previewFont IsNot Nothing Then _previewFont.Dispose()
            _previewFont = newFont
        End If
    End Sub
    ''' <summary>
    ''' Shared handler for the style, size, underline and effect controls; any user change refreshes
    ''' the preview and leaves the Normal font state.
    ''' </summary>
    Private Sub fontSetting_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles chkStrikethrough.CheckedChanged, _
        cmbUnderline.SelectedIndexChanged, cmbFontStyle.TextChanged, cmbFontSize.TextChanged, _
        chkSuperscript.CheckedChanged, chkSubscript.CheckedChanged
        If _ApplyingFont Then Exit Sub
        PreviewFont()
        If Not applyingNormalFont Then Me.chkNormalFont.Checked = False
    End Sub
    Private Sub chkNormalFont_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNormalFont.CheckedChanged
        If Not chkNormalFont.Checked Then Exit Sub
        applyingNormalFont = True
        ' The family is set first, because its SelectedIndexChanged handler rebuilds the style
        ' list before style index 0 is chosen below.
        cmbFontName.SelectedIndex = 2
        cmbFontStyle.SelectedIndex = 0
        ' Index 2 of the size list is 10 points.
        cmbFontSize.SelectedIndex = 2
        cmbUnderline.SelectedIndex = 0
        chkStrikethrough.Checked = False
        chkSuperscript.Checked = False
        chkSubscript.Checked = False
        colorPicker.SelectedColor = Drawing.Color.FromKnownColor(KnownColor.WindowText)
        applyingNormalFont = False

    End Sub
    ''' <summary>
    ''' Rebuilds the style list with only the styles the new family offers, then selects the first.
    ''' The guard stops the style combo's own change events from re-entering here during the
    ''' rebuild.
    ''' </summary>
    Private Sub cmbFontName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFontName.SelectedIndexChanged
        If _ApplyingFont Then Exit Sub
        _ApplyingFont = True
        Dim arr() As Drawing.FontStyle = {Drawing.FontStyle.Regular, Drawing.FontStyle.Italic, Drawing.FontStyle.Bold, _
            Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic}
        With cmbFontStyle
            ' With no style selected the style stays undefined, so the list is not rebuilt; nor is
            ' it rebuilt when the name matches no listed family.
            If .SelectedIndex > -1 AndAlso cmbFontName.SelectedIndex > -1 Then
                .BeginUpdate()
                .Items.Clear()
                Using family As New FontFamily(cmbFontName.SelectedItem.ToString())
                    For Each ds As Drawing.FontStyle In arr
                        If family.IsStyleAvailable(ds) Then
                            .Items.Add(New FontStyleItem(ds))
                        End If
                    Next
                End Using
                .SelectedIndex = 0
                .EndUpdate()
            End If
        End With
        _ApplyingFont = False
        PreviewFont()
        If Not applyingNormalFont Then Me.chkNormalFont.Checked = False
    End Sub
    ''' <summary>
    ''' When the typed text equals an item exactly (case-sensitive), it selects that item, which
    ''' rebuilds the styles. The caret is then placed back at the end so typing can continue.
    ''' </summary>
    Private Sub cmbFontName_TextUpdate(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFontName.TextUpdate
        Dim index As Integer = cmbFontName.Items.IndexOf(cmbFontName.Text)
        If index > -1 Then
            cmbFontName.SelectedIndex = index
            cmbFontName.Select(cmbFontName.Text.Length, 0)
        End If
    End Sub
    ''' <summary>
    ''' A user colour change marks the colour as defined and leaves the Normal font state; the
    ''' automatic-colour setter suppresses it through inProgress.
    ''' </summary>
    Private Sub cpColor_BackColorChanged(ByVal sender As Object, ByVal e As EventArgs)
        If inProgress Then Exit Sub
        If Not applyingNormalFont Then Me.chkNormalFont.Checked = False
        definedCategories = FormatDefinedFlags.Color
        PreviewFont()
    End Sub

    ''' <summary>
    ''' Checks only the categories that hold a value, style before size, and stops at the first
    ''' failure; that failure's message is shown to the user.
    ''' </summary>
    Public Function ValidateFormat() As Boolean
        Dim valid As Boolean = True
        ' Bold stands for the whole style combo here, as in IsFormatDefined, where Bold and Italic
        ' share one case.
        If Me.IsFormatDefined(FormatDefinedFlags.Bold) Then
            Dim style As Drawing.FontStyle
            valid = validateFontStyle(cmbFontStyle.Text, False, style)
        End If
        If valid AndAlso Me.IsFormatDefined(FormatDefinedFlags.Size) Then
            valid = validateFontSize(cmbFontSize.Text, False)
        End If
        Return valid
    End Function
    ''' <summary>
    ''' First throws when no list item's display text equals the combo text; the catch turns that
    ''' into a False result.
    ''' </summary>
    Private Function validateFontStyle(ByVal fontStyleName As String, ByVal suppressMes As Boolean, ByRef style As Drawing.FontStyle) As Boolean
        Try
            style = (From fs As FontStyleItem In Me.cmbFontStyle.Items Where fs.ToString() = cmbFontStyle.Text
                     Select fs).First().fontStyle
            Return True
        Catch ex As Exception

        End Try
        If Not suppressMes Then
            MessageBox.Show(My.Resources.Resources.ThisFontStyleNameDoesNotExist)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Accepts numeric text from 1 to 409 inclusive: "10.5" passes, while "0.5", "410" and "" fail.
    ''' </summary>
    Private Function validateFontSize(ByVal sizeText As String, ByVal suppressMes As Boolean) As Boolean
        If IsNumeric(sizeText) Then
            Dim value As Double = 0
            Double.TryParse(sizeText, value)
            If value >= 1 AndAlso value <= 409 Then Return True
        End If
        If Not suppressMes Then
            MessageBox.Show(My.Resources.Resources.FontSizeMustBeInRange)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Marks the categories absent from the value as mixed: empty text, no selection or an
    ''' indeterminate check box. Defined categories keep their current values, and the preview is
    ''' refreshed once at the end.
    ''' </summary>
    Public WriteOnly Property FormatDefined As FormatDefinedFlags
        Set
            _ApplyingFont = True
            If Not IsFlagSet(value, FormatDefinedFlags.Name) Then
                cmbFontName.Text = String.Empty
            End If
            If Not IsFlagSet(value, FormatDefinedFlags.Size) Then
                cmbFontSize.Text = String.Empty
            End If
            If Not IsFlagSet(value, FormatDefinedFlags.Bold) Or Not IsFlagSet(value, FormatDefinedFlags.Italic) Then
                cmbFontStyle.SelectedIndex = -1
            Else
                cmbFontStyle.SelectedItem = New FontStyleItem(Drawing.FontStyle.Regular)
            End If
            If Not IsFlagSet(value, FormatDefinedFlags.Underline) Then
                cmbUnderline.SelectedIndex = -1
            End If
            If Not IsFlagSet(value, FormatDefinedFlags.Strikethrough) Then
                chkStrikethrough.CheckState = CheckState.Indeterminate
            End If
            If Not IsFlagSet(value, FormatDefinedFlags.Superscript) Then
                chkSuperscript.CheckState = CheckState.Indeterminate
            End If
            If Not IsFlagSet(value, FormatDefinedFlags.Subscript) Then
                chkSubscript.CheckState = CheckState.Indeterminate
            End If
            _ApplyingFont = False
            PreviewFont()
        End Set
    End Property
    ''' <summary>
    ''' Only disables controls and never re-enables them; a disabled control then counts as
    ''' undefined in IsFormatDefined.
    ''' </summary>
    Public WriteOnly Property DisabledFontCategory As FormatDefinedFlags
        Set
            If IsFlagSet(value, FormatDefinedFlags.Name) Then
                cmbFontName.Enabled = False
            End If
            If IsFlagSet(value, FormatDefinedFlags.Size) Then
                cmbFontSize.Enabled = False
            End If
            If IsFlagSet(value, FormatDefinedFlags.Bold) OrElse IsFlagSet(value, FormatDefinedFlags.Italic) Then
                cmbFontStyle.Enabled = False
            End If
            If IsFlagSet(value, FormatDefinedFlags.Color) Then
                cpColor.Enabled = False
            End If
            If IsFlagSet(value, FormatDefinedFlags.Underline) Then
                cmbUnderline.Enabled = False
            End If
            If IsFlagSet(value, FormatDefinedFlags.Strikethrough) Then
                chkStrikethrough.Enabled = False
            End If
            If IsFlagSet(value, FormatDefinedFlags.Superscript) Then
                chkSuperscript.Enabled = False
            End If
            If IsFlagSet(value, FormatDefinedFlags.Subscript) Then
                chkSubscript.Enabled = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Takes a single flag; combined values such as Bold Or Italic match no case and return False.
    ''' A category counts as defined only when its control is enabled and holds a value.
    ''' </summary>
    Public Function IsFormatDefined(ByVal value As FormatDefinedFlags) As Boolean
        Select Case value
            Case FormatDefinedFlags.Name
                Return cmbFontName.Enabled AndAlso cmbFontName.Text.Length > 0
            Case FormatDefinedFlags.Size
                Return cmbFontSize.Enabled AndAlso cmbFontSize.Text.Length > 0
            Case FormatDefinedFlags.Bold, FormatDefinedFlags.Italic
                Return cmbFontStyle.Enabled AndAlso cmbFontStyle.Text.Length > 0
            Case FormatDefinedFlags.Color
                Return cpColor.Enabled AndAlso IsFlagSet(definedCategories, FormatDefinedFlags.Color)
            Case FormatDefinedFlags.Underline
                Return cmbUnderline.Enabled AndAlso cmbUnderline.SelectedIndex > -1
            Case FormatDefinedFlags.Strikethrough
                Return chkStrikethrough.Enabled AndAlso Not chkStrikethrough.CheckState = CheckState.Indeterminate
            Case FormatDefinedFlags.Superscript
                Return chkSuperscript.Enabled AndAlso Not chkSuperscript.CheckState = CheckState.Indeterminate
            Case FormatDefinedFlags.Subscript
                Return chkSubscript.Enabled AndAlso Not chkSubscript.CheckState = CheckState.Indeterminate
        End Select
        Return False

    End Function
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property FontName As String
        Get
            Return cmbFontName.Text
        End Get
        Set(ByVal value As String)
            cmbFontName.Text = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property FontSize As Double
        Get
            Return CDbl(cmbFontSize.Text)
        End Get
        Set(value As Double)
            cmbFontSize.Text = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property FontBold As Boolean
        Get
            ' SelectedItem is typed Object, so the style field is reached by late binding.
            Return cmbFontStyle.SelectedItem IsNot Nothing AndAlso IsFlagSet(cmbFontStyle.SelectedItem.FontStyle, System.Drawing.FontStyle.Bold)
        End Get
        Set(ByVal value As Boolean)
            ' Setting False changes nothing. Setting True finds the matching item by structure
            ' field equality, so the family must offer that style for it to be in the list.
            If value Then cmbFontStyle.SelectedItem = New FontStyleItem(Drawing.FontStyle.Bold)
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property FontItalic As Boolean
        Get
            Return cmbFontStyle.SelectedItem IsNot Nothing AndAlso IsFlagSet(cmbFontStyle.SelectedItem.FontStyle, System.Drawing.FontStyle.Italic)
        End Get
        Set(ByVal value As Boolean)
            If value Then cmbFontStyle.SelectedItem = New FontStyleItem(Drawing.FontStyle.Italic)
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property FontBoldItalic As Boolean
        Get
            Return cmbFontStyle.SelectedItem IsNot Nothing AndAlso IsFlagSet(cmbFontStyle.SelectedItem.FontStyle, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
        End Get
        Set(ByVal value As Boolean)
            If value Then cmbFontStyle.SelectedItem = New FontStyleItem(Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic)
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property FontColor As Drawing.Color
        Get
            Return colorPicker.SelectedColor
        End Get
        Set(ByVal value As Drawing.Color)
            colorPicker.SelectedColor = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property FontAutoColor As Boolean
        Get
            Return tbAutoColor.Pressed
        End Get
        Set(value As Boolean)
            ' Setting Pressed raises a colour change through the picker helper; the flag keeps it
            ' from marking the colour defined.
            inProgress = True
            tbAutoColor.Pressed = value
            inProgress = False
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property Underline As SpreadsheetGear.UnderlineStyle
        Get
            ' The list order follows the enum, so index 0 (None) converts to the enum's first
            ' value and back.
            Return cmbUnderline.SelectedIndex
        End Get
        Set(ByVal value As SpreadsheetGear.UnderlineStyle)
            cmbUnderline.SelectedIndex = value
        End Set
    End Property
    Public Property Strikethrough As Boolean
        Get
            ' Checked is also True in the Indeterminate state, so a mixed value is told apart only
            ' by IsFormatDefined.
            Return chkStrikethrough.Checked
        End Get
        Set(ByVal value As Boolean)
            chkStrikethrough.Checked = value
        End Set
    End Property
    Public Property Superscript As Boolean
        Get
            Return chkSuperscript.Checked
        End Get
        Set(ByVal value As Boolean)
            chkSuperscript.Checked = value
        End Set
    End Property
    Public Property Subscript As Boolean
        Get
            Return chkSubscript.Checked
        End Get
        Set(ByVal value As Boolean)
            chkSubscript.Checked = value
        End Set
    End Property
End Class
