' Owner-drawn combo box that lets the user pick a SpreadsheetGear fill pattern, showing each
' choice as a swatch painted with a GDI+ hatch brush. Two parallel arrays drive it: _patternStyles
' supplies the list items and the Pattern value, and _hatchStyles supplies the brush for the item
' at the same index. InitializeItems binds one BrushSample per pattern as the DataSource, so list
' indexes, SelectedIndex and both arrays line up. OnDrawItem then paints each row's swatch
' centered at _brushSampleSize.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Imports SpreadsheetGear
Imports Elegant.Ui


Namespace CustomComboBox
    <ToolboxItem(False)> _
    Public Class BrushComboBox
        Inherits Elegant.Ui.ComboBox

        ''' <summary>
        ''' Swatch size; it also sets the item height and drop-down width below and is used to
        ''' center each swatch.
        ''' </summary>
        Private ReadOnly _brushSampleSize As New Size(158, 28)
        ''' <summary>
        ''' Hatch styles matched by index to _patternStyles. Both arrays hold 18 entries and must
        ''' keep the same order, because list indexes taken from the pattern list are used to read
        ''' this array. OnDrawItem never uses entry 0, since item 0 is painted solid.
        ''' </summary>
        Private _hatchStyles As HatchStyle() = New HatchStyle() _
        {HatchStyle.Horizontal, HatchStyle.Percent75, HatchStyle.Percent50, _
         HatchStyle.Percent25, HatchStyle.Percent10, HatchStyle.Percent05, _
         HatchStyle.NarrowHorizontal, HatchStyle.NarrowVertical, _
         HatchStyle.DarkDownwardDiagonal, HatchStyle.DarkUpwardDiagonal, _
         HatchStyle.SmallCheckerBoard, HatchStyle.Trellis, _
         HatchStyle.LightHorizontal, HatchStyle.LightVertical, _
         HatchStyle.LightDownwardDiagonal, HatchStyle.LightUpwardDiagonal, _
         HatchStyle.SmallGrid, HatchStyle.Percent30}
        ''' <summary>
        ''' Source of the list items and of the Pattern property value; entry 0, Solid, is drawn as
        ''' a plain white swatch.
        ''' </summary>
        Private _patternStyles As Pattern() = New Pattern() _
        {Pattern.Solid, Pattern.Gray75, _
         Pattern.Gray50, Pattern.Gray25, Pattern.Gray16, _
         Pattern.Gray8, Pattern.HorizontalStripe, Pattern.VerticalStripe, Pattern.ReverseDiagonalStripe, _
         Pattern.DiagonalStripe, Pattern.DiagonalCrosshatch, Pattern.ThickDiagonalCrosshatch, Pattern.ThinHorizontalStripe, _
         Pattern.ThinVerticalStripe, Pattern.ThinReverseDiagonalStripe, Pattern.ThinDiagonalStripe, Pattern.ThinHorizontalCrosshatch, _
         Pattern.ThinDiagonalCrosshatch}
        ''' <summary>
        ''' Foreground color of every hatched swatch; the background is always white.
        ''' </summary>
        Private _patternColor As SpreadsheetGear.Drawing.Color = System.Drawing.Color.Black

        Public Sub New()
            Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
            ' Each row is the 28-pixel sample plus 14 pixels of padding, 42 in all. The drop-down
            ' shows six rows plus 10 pixels: 42 * 6 + 10 = 262.
            Me.ItemHeight = _brushSampleSize.Height + 14
            Me.DropDownHeight = Me.ItemHeight * 6 + 10
            ' Wide enough for the 158-pixel swatch, a vertical scroll bar and 16 pixels of margin.
            Me.DropDownWidth = _brushSampleSize.Width + _
                System.Windows.Forms.SystemInformation.VerticalScrollBarWidth + 16
            ' Both the displayed text and the screentip come from BrushSample.BrushName, which is
            ' the pattern's enum name.
            Me.DisplayMember = "BrushName"
            Me.ItemScreentipTextPropertyName = "BrushName"

            Me.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
            Me.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
            InitializeItems()
        End Sub

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property PatternHatchStyle() As HatchStyle
            Get
                ' Reads the hatch style at the selected list index, the same index the Pattern
                ' getter uses.
                PatternHatchStyle = _hatchStyles(Me.SelectedIndex)
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Pattern() As Pattern
            Get
                ' No selection (-1) reports Pattern.None; otherwise the list index maps straight
                ' into _patternStyles.
                Pattern = If(Me.SelectedIndex = -1, SpreadsheetGear.Pattern.None, Me._patternStyles(Me.SelectedIndex))
            End Get
            Set(value As Pattern)
                ' A zero value clears the selection. A pattern missing from _patternStyles also
                ' ends at -1, because Array.IndexOf returns -1 when nothing matches.
                If value = 0 Then
                    Me.SelectedIndex = -1
                Else
                    Me.SelectedIndex = Array.IndexOf(Me._patternStyles, value)
                End If
            End Set
        End Property

        Private Sub InitializeItems()
            ' One BrushSample per pattern, named by the enum's ToString, so the bound list has
            ' exactly as many items as _patternStyles.
            Dim x(System.Linq.Enumerable.Count(_patternStyles) - 1) As BrushSample
            For i As Integer = 0 To System.Linq.Enumerable.Count(x) - 1
                x(i) = New BrushSample(_patternStyles(i).ToString())
            Next
            Me.DataSource = x
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawComboBoxItemEventArgs)
            ' Items that are not BrushSample fall back to the base drawing.
            If Not (TypeOf Me.Items(e.ItemIndex) Is BrushSample) Then
                MyBase.OnDrawItem(e)
            Else
                If e.IsSelected Then
                    e.PaintSelectedBackground()
                Else
                    e.PaintNormalBackground()
                End If

                Dim bounds As New Rectangle(e.Bounds.Location, _brushSampleSize)
                ' Centers the swatch in the item: for an item 200 by 42 at (0, 0), X = (200 - 158)
                ' / 2 = 21 and Y = (42 - 28) / 2 = 7.
                bounds.X = CInt(bounds.X + (e.Bounds.Width - _brushSampleSize.Width) / 2)
                bounds.Y = CInt(bounds.Y + (e.Bounds.Height - _brushSampleSize.Height) / 2)
                Dim pattBounds As Rectangle = bounds
                ' the rectangles need to be inflated in order to align filled area and the hatched
                ' area for pattern lines shown in the BrushComboBox:
                '   - fill rectangle includes right/bottom sides, but excludes top/left sides
                '   - hatch rectangle includes top/left sides, but excludes right/bottom
                pattBounds.Offset(-1, -1)
                ' For that swatch at (21, 7), the fill area becomes 159 by 29 starting at (20, 6).
                pattBounds.Width += 1
                pattBounds.Height += 1

                Dim fillBrush As Brush
                ' The first item (Solid) is painted plain white; every other item uses the hatch
                ' style at its own index, in _patternColor on white.
                If e.ItemIndex = 0 Then
                    fillBrush = New SolidBrush(System.Drawing.Color.White)
                Else
                    fillBrush = New HatchBrush(_hatchStyles(e.ItemIndex), _patternColor, System.Drawing.Color.White)
                End If
                e.Graphics.FillRectangle(fillBrush, New Rectangle(pattBounds.X, pattBounds.Y, pattBounds.Width, pattBounds.Height))
                ' Brushes hold GDI resources, so each one is released right after the fill.
                fillBrush.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' List item bound through DisplayMember; it only carries the read-only pattern name.
        ''' </summary>
        Friend Class BrushSample
            Private ReadOnly _brushName As String
            Public Sub New(ByVal brushName As String)
                _brushName = brushName
            End Sub
            Public ReadOnly Property BrushName() As String
                Get
                    Return Me._brushName
                End Get
            End Property
        End Class

    End Class

End Namespace
