' Owner-drawn combo box for choosing a cell border line, drawing each entry as a sample stroke.
' Thirteen entries come from the shared parallel arrays LineStyles and BorderWeights, paired by
' index into LineSample values that InitializeItems binds as the DataSource. LineSample turns a
' SpreadsheetGear style and weight into a GDI+ dash style and pen width. OnDrawItem draws with
' those values and with SampleLineColor, and SelectedItem hands back the chosen sample carrying
' the current LineColor.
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
    Public Class LineComboBox
        Inherits Elegant.Ui.ComboBox

        Private ReadOnly _itemSampleSize As New Size(158, 28)
        ''' <summary>
        ''' Color used for drawing samples and copied into SelectedItem. Changing it later does not
        ''' touch the LineColor stored in the bound items; it only changes what SampleLineColor and
        ''' SelectedItem return.
        ''' </summary>
        Public LineColor As System.Drawing.Color = System.Drawing.Color.Black

        ''' <summary>
        ''' Paired by index with BorderWeights; both hold 13 entries, so entry 1 is a hairline
        ''' continuous line and entry 12 a thick double line. Repeated styles differ only in weight.
        ''' </summary>
        Private Shared ReadOnly LineStyles As LineStyle() = New LineStyle() _
                                {LineStyle.None, LineStyle.Continous, LineStyle.Dot, _
                                 LineStyle.DashDotDot, LineStyle.DashDot, LineStyle.Dash, _
                                 LineStyle.Continous, LineStyle.DashDotDot, LineStyle.DashDot, _
                                 LineStyle.Dash, LineStyle.Continous, LineStyle.Continous, LineStyle.Double}

        Private Shared ReadOnly BorderWeights As BorderWeight() = New BorderWeight() _
                                {BorderWeight.Thin, BorderWeight.Hairline, BorderWeight.Thin, _
                                 BorderWeight.Thin, BorderWeight.Thin, BorderWeight.Thin, _
                                 BorderWeight.Thin, BorderWeight.Medium, BorderWeight.Medium, BorderWeight.Medium, _
                                 BorderWeight.Medium, BorderWeight.Thick, BorderWeight.Thick}

        Public Sub New()
            Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
            ' ItemHeight is left at the base default here; the drop-down shows six rows plus 10
            ' pixels.
            Me.DropDownHeight = Me.ItemHeight * 6 + 10
            Me.DropDownWidth = _itemSampleSize.Width
            InitializeItems()
        End Sub

        Public Structure LineSample
            Public LineStyle As LineStyle
            Public LineColor As System.Drawing.Color
            Public LineAutoColor As Boolean
            Public LineWeight As BorderWeight
            Public FormatDefined As FormatDefinedFlags
            ''' <summary>
            ''' Maps a SpreadsheetGear line style to a GDI+ dash pattern; a continuous hairline is
            ''' drawn dotted so it looks different from a thin continuous line. Any style not
            ''' listed, such as None, leaves the default value, DashStyle.Solid.
            ''' </summary>
            Public ReadOnly Property DashStyle() As Drawing2D.DashStyle
                Get
                    Select Case Me.LineStyle
                        Case LineStyle.Continous : DashStyle = If(Me.LineWeight = BorderWeight.Hairline, Drawing2D.DashStyle.Dot, Drawing2D.DashStyle.Solid)
                        Case LineStyle.Dash : DashStyle = Drawing2D.DashStyle.Dash
                        Case LineStyle.DashDot : DashStyle = Drawing2D.DashStyle.DashDot
                        Case LineStyle.DashDotDot, LineStyle.SlantDashDot : DashStyle = Drawing2D.DashStyle.DashDotDot
                        Case LineStyle.Dot : DashStyle = Drawing2D.DashStyle.Dot
                        Case LineStyle.Double : DashStyle = Drawing2D.DashStyle.Solid
                    End Select
                End Get
            End Property
            Public ReadOnly Property DashWidth() As Single
                Get
                    ' Pen width is the numeric value of the BorderWeight enum, with 0.5 added for
                    ' Thin. A double line uses width 1 because it is drawn as two separate
                    ' strokes.
                    DashWidth = If(Me.LineStyle = LineStyle.Double, 1, If(Me.LineWeight = BorderWeight.Thin, CSng(Me.LineWeight) + 0.5F, CSng(Me.LineWeight)))
                End Get
            End Property
            Public Sub New(ByVal style As LineStyle, ByVal color As System.Drawing.Color, ByVal autoColor As Boolean, ByVal width As BorderWeight)
                Me.LineStyle = style
                Me.LineColor = color
                Me.LineAutoColor = autoColor
                Me.LineWeight = width
            End Sub
            ''' <summary>
            ''' Bit flags saying which parts of a sample are set; All combines 1, 2 and 4 into 7.
            ''' </summary>
            <Flags()> _
            Public Enum FormatDefinedFlags As Short
                None = &H0
                LineStyle = &H1
                Color = &H2
                Weight = &H4
                All = LineStyle Or Color Or Weight
            End Enum
        End Structure

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SampleLineColor() As System.Drawing.Color
            Get
                ' Compares ARGB values, so a line color that matches Color.Empty or the control's
                ' BackColor is replaced by its inversion.
                Select Case Me.LineColor.ToArgb()
                    Case System.Drawing.Color.Empty.ToArgb(), Me.BackColor.ToArgb()
                        ' this way the sample line will always be visible,
                        ' e.g. when the line color equals the back color:

                        SampleLineColor = Utility.InvertColor(Me.LineColor)

                    Case Else
                        SampleLineColor = Me.LineColor
                End Select
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SelectedItem() As LineSample
            Get
                ' The bound item keeps the color it had at construction, so the current LineColor
                ' is written into the returned copy. Because LineSample is a structure, this
                ' change does not reach the bound list.
                Dim rc As LineSample = CType(MyBase.SelectedItem, LineSample)
                rc.LineColor = Me.LineColor
                Return rc
            End Get
        End Property

        Private Sub InitializeItems()
            Dim x(System.Linq.Enumerable.Count(LineStyles) - 1) As LineSample
            For i As Integer = 0 To System.Linq.Enumerable.Count(x) - 1
                ' Every sample starts with LineColor and auto color set, with FormatDefined left
                ' at None.
                x(i) = New LineSample(LineStyles(i), Me.LineColor, True, BorderWeights(i))
            Next
            Me.DataSource = x
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As Elegant.Ui.DrawComboBoxItemEventArgs)
            ' Items are always LineSample here, since InitializeItems binds only that type.
            Dim sample As LineSample = DirectCast(Me.Items(e.ItemIndex), LineSample)
            If e.IsSelected Then
                e.PaintSelectedBackground()
            Else
                e.PaintNormalBackground()
            End If
            ' The None entry gets only its background.
            If sample.LineStyle <> LineStyle.None Then
                Using samplePen As New Pen(SampleLineColor(), sample.DashWidth)
                samplePen.DashStyle = sample.DashStyle
                ' Draws across the sample width, from x 0 to 158, at half the sample height: 28 /
                ' 2 = 14.
                e.Graphics.DrawLine(samplePen, 0, CSng(Me._itemSampleSize.Height / 2), CSng(Me._itemSampleSize.Width), CSng(Me._itemSampleSize.Height / 2))
                ' A double line adds a second stroke 3 pixels higher, at y 11, using the width-1
                ' pen from DashWidth.
                If sample.LineStyle = LineStyle.Double Then
                    e.Graphics.DrawLine(samplePen, 0, CSng(Me._itemSampleSize.Height / 2) - 3, CSng(Me._itemSampleSize.Width), CSng(Me._itemSampleSize.Height / 2) - 3)
                End If
                End Using
            End If
        End Sub
    End Class

End Namespace
