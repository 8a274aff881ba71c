''' <summary>
''' A Windows Forms fill panel lets the user choose a background colour, a pattern colour and a
''' pattern style, and it tracks which of those three the user actually changed. Initialize must run
''' before anything else, because it sets the captions and creates the two colour pickers that the
''' properties and the paint handlers read. The caller loads values through the properties, and each
''' setter raises _initializing so that the change handlers redraw the samples without recording a
''' user change. The handlers OR bits into _definedCategories, which IsFormatDefined reads back one
''' category at a time.
''' </summary>
Public Class ucFormatCellsFill
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Wraps cpBackColor and tbBackAutoColor, and stays Nothing until Initialize runs, so
    ''' BackgroundColor and the paint handlers need Initialize called first.
    ''' </summary>
    Private _colorPickerBack As UtilityColorPicker
    ''' <summary>
    ''' Wraps cpPatternColor and tbPatternAutoColor, and is created in Initialize like the
    ''' background picker.
    ''' </summary>
    Private _colorPickerPattern As UtilityColorPicker
    ''' <summary>
    ''' This holds the categories the user changed since Initialize. Nothing else shown here clears
    ''' it.
    ''' </summary>
    Private _definedCategories As FormatDefinedFlags
    ''' <summary>
    ''' Set around every programmatic change so the change handlers still redraw but do not add bits
    ''' to _definedCategories.
    ''' </summary>
    Private _initializing As Boolean

    ''' <summary>
    ''' The values are powers of two, so categories combine with Or: Pattern Or Color is 3.
    ''' </summary>
    <Flags()> _
    Public Enum FormatDefinedFlags As Short
        None = 0
        Pattern = 1
        Color = 2
        PatternColor = 4
    End Enum

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public WriteOnly Property FormatDefined() As FormatDefinedFlags
        Set(ByVal Value As FormatDefinedFlags)
            ' Each category missing from Value is shown as unset: the pattern list loses its
            ' selection and both colours fall back to their auto buttons. Categories present in
            ' Value are left as they are, and _definedCategories does not change.
            If Not Utility.IsFlagSet(Value, FormatDefinedFlags.Pattern) Then
                _initializing = True
                cmbPatternStyle.SelectedIndex = -1
                _initializing = False
            End If
            ' The BackgroundAutoColor setter raises _initializing, so
            ' tbBackAutoColor_PressedChanged does not switch the pattern to None here.
            If Not Utility.IsFlagSet(Value, FormatDefinedFlags.Color) Then BackgroundAutoColor = True
            If Not Utility.IsFlagSet(Value, FormatDefinedFlags.PatternColor) Then PatternAutoColor = True
        End Set
    End Property

    ''' <summary>
    ''' Only answers for a single category. A combined value such as 3 (Pattern Or Color), and also
    ''' None, falls to Case Else and gives False, even when both bits are set.
    ''' </summary>
    Public Function IsFormatDefined(value As FormatDefinedFlags) As Boolean
        Dim result As Boolean
        Select Case value
            Case FormatDefinedFlags.Pattern
                result = Utility.IsFlagSet(_definedCategories, FormatDefinedFlags.Pattern)
            Case FormatDefinedFlags.Color
                result = Utility.IsFlagSet(_definedCategories, FormatDefinedFlags.Color)
            Case FormatDefinedFlags.PatternColor
                result = Utility.IsFlagSet(_definedCategories, FormatDefinedFlags.PatternColor)
            Case Else
                result = False
        End Select
        Return result
    End Function

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property BackgroundColor() As System.Drawing.Color
        Get
            Return _colorPickerBack.SelectedColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' The guard keeps a loaded colour from counting as the user's choice in
            ' cpColor_BackColorChanged.
            _initializing = True
            _colorPickerBack.SelectedColor = value
            _initializing = False
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property PatternColor() As System.Drawing.Color
        Get
            Return _colorPickerPattern.SelectedColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _initializing = True
            _colorPickerPattern.SelectedColor = value
            _initializing = False
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property BackgroundAutoColor() As Boolean
        Get
            Return tbBackAutoColor.Pressed
        End Get
        Set(ByVal value As Boolean)
            ' Pressing the button here also skips the pattern adjustment in
            ' tbBackAutoColor_PressedChanged, because that handler checks _initializing.
            _initializing = True
            tbBackAutoColor.Pressed = value
            _initializing = False
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property PatternAutoColor() As Boolean
        Get
            Return tbPatternAutoColor.Pressed
        End Get
        Set(ByVal value As Boolean)
            _initializing = True
            tbPatternAutoColor.Pressed = value
            _initializing = False
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property PatternStyle() As SpreadsheetGear.Pattern
        Get
            Return cmbPatternStyle.Pattern
        End Get
        Set(ByVal value As SpreadsheetGear.Pattern)
            _initializing = True
            ' BindingContext is read inside the _initializing guard, as in Initialize, so
            ' selection changes made while the pattern is loaded are not recorded as Pattern.
            Dim context As BindingContext = cmbPatternStyle.BindingContext
            cmbPatternStyle.Pattern = value
            _initializing = False
        End Set
    End Property

    Public Sub Initialize()
        BackgroundColorLabel.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FILL_BACKGROUNDCOLOR
        PatternColorLabel.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FILL_PATTERNCOLOR
        lblPatternStyle.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FILL_PATTERNSTYLE
        gbFillSample.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_NUMBER_SAMPLE
        tbBackAutoColor.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FILL_NOCOLOR
        tbPatternAutoColor.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_AUTOMATIC
        MoreColorsButton1.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FILL_MORECOLORS
        MoreColorsButton2.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_FILL_MORECOLORS
        ' This assumes each colour drop-down already has at least two item categories: index 0 for
        ' standard colours and index 1 for recent ones.
        cpBackColor.ItemCategories(0).Caption = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_STANDARDCOLORS
        cpBackColor.ItemCategories(1).Caption = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_RECENTCOLORS
        cpPatternColor.ItemCategories(0).Caption = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_STANDARDCOLORS
        cpPatternColor.ItemCategories(1).Caption = My.Resources.FormatCellsDialogRes.FORMATCELLS_COLOR_RECENTCOLORS

        ' Both pickers report changes to the same handler, which uses the sender to tell them
        ' apart.
        _colorPickerBack = New UtilityColorPicker(cpBackColor, New System.EventHandler(AddressOf cpColor_BackColorChanged), tbBackAutoColor, True)
        _colorPickerPattern = New UtilityColorPicker(cpPatternColor, New System.EventHandler(AddressOf cpColor_BackColorChanged), tbPatternAutoColor, False)
        ' The pattern list selects its first item when it binds, here or when the dialog was
        ' shown; neither is the user's choice.
        _initializing = True
        Dim context As BindingContext = cmbPatternStyle.BindingContext
        _initializing = False
        ' The reset comes last, so nothing set during setup counts as a user change.
        _definedCategories = FormatDefinedFlags.None
    End Sub

    Private Sub cmbPatternStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPatternStyle.SelectedIndexChanged
        ' Both previews depend on the pattern, so both are repainted before the change is
        ' recorded.
        lblSelPatStyle.Invalidate()
        lblFillSample.Invalidate()
        If Not _initializing Then _definedCategories = _definedCategories Or FormatDefinedFlags.Pattern
    End Sub


    Private Sub lblFillSample_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblFillSample.Paint
        Try
            ' The brush is built from the current picker colours at each paint, and Using disposes
            ' it. When there is no brush, Using skips disposal.
            Using Brush As Drawing.Brush = _getPatternBrush(_colorPickerPattern.SelectedColor, _colorPickerBack.SelectedColor)
            If Brush IsNot Nothing Then
                e.Graphics.FillRectangle(Brush, e.ClipRectangle)
            Else
                ' A Nothing brush means no pattern is selected, so the label shows through as
                ' Transparent.
                Me.lblFillSample.BackColor = System.Drawing.Color.Transparent
            End If
            End Using

        Catch
        End Try
    End Sub

    Private Sub lblSelPatStyle_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblSelPatStyle.Paint
        Try
            Using Brush As Drawing.Brush = _getPatternBrush(_colorPickerPattern.SelectedColor, _colorPickerBack.SelectedColor)
            If Brush IsNot Nothing Then
                e.Graphics.FillRectangle(Brush, e.ClipRectangle)
            Else
                Me.lblSelPatStyle.BackColor = System.Drawing.Color.Transparent
            End If
            End Using

        Catch
        End Try
    End Sub

    Private Function _getPatternBrush(ByVal foreColor As System.Drawing.Color, ByVal backColor As System.Drawing.Color) As System.Drawing.Brush
        ' Index -1 (no selection) gives no brush. Index 0 is painted solid in the background
        ' colour, ignoring the pattern colour. Every other index becomes a hatch using the list's
        ' PatternHatchStyle, with the pattern colour as foreground and the background colour
        ' behind it.
        Select Case Me.cmbPatternStyle.SelectedIndex
            Case -1
                Return Nothing
            Case 0
                Return New System.Drawing.SolidBrush(backColor)
            Case Else
                Return New System.Drawing.Drawing2D.HatchBrush(Me.cmbPatternStyle.PatternHatchStyle, foreColor, backColor)
        End Select
    End Function

    Private Sub cpColor_BackColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        lblFillSample.Invalidate()
        lblSelPatStyle.Invalidate()
        ' The sender's Name selects the flag: the drop-down named cpBackColor sets Color, and any
        ' other sender sets PatternColor.
        If Not _initializing Then _definedCategories = _definedCategories Or If(CType(sender, Elegant.Ui.DropDown).Name = "cpBackColor", FormatDefinedFlags.Color, FormatDefinedFlags.PatternColor)

    End Sub

    Private Sub tbBackAutoColor_PressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbBackAutoColor.PressedChanged
        If Not _initializing Then
            ' Turning No Color off while the pattern is None switches it to Solid, so the chosen
            ' background becomes visible. Turning it on forces the pattern to None.
            If tbBackAutoColor.Pressed = False Then
                'Select first pattern.  This forces patternColor to reset as
                ' Auto was turned off and a pattern color gets set
                If cmbPatternStyle.Pattern = SpreadsheetGear.Pattern.None Then cmbPatternStyle.Pattern = SpreadsheetGear.Pattern.Solid
            Else
                'Select "none" pattern.
                cmbPatternStyle.Pattern = SpreadsheetGear.Pattern.None
                cmbPatternStyle.Pattern = SpreadsheetGear.Pattern.None
            End If
            ' Color is recorded whichever way the button moved.
            _definedCategories = _definedCategories Or FormatDefinedFlags.Color
        End If
        ' The sample is repainted even during programmatic changes, so it always matches the
        ' current button state.
        lblFillSample.Invalidate()
    End Sub

    Private Sub tbPatternAutoColor_PressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPatternAutoColor.PressedChanged
        ' Only the flag is recorded here. Unlike the background button, this handler neither
        ' changes the pattern nor repaints.
        If Not _initializing Then _definedCategories = _definedCategories Or FormatDefinedFlags.PatternColor
    End Sub

End Class
