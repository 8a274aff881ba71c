''' <summary>
''' Modal dialog that asks for a row height within MinValue..MaxValue and reports the outcome
''' through public fields. result becomes "OK", "Drag" or "Cancel" depending on the button used, and
''' stays "" if the form is closed some other way. RowHeight holds the accepted value, and a caller
''' may set it before showing the form to prefill the box. The key overrides turn the numeric keypad
''' decimal key into a comma when the culture uses a comma separator.
''' </summary>
Public Class frmRowHeight
    Inherits Form
    ''' <summary>
    ''' Converting the culture string to Char keeps only its first character.
    ''' </summary>
    Private DecimalSeparator As Char = My.Application.Culture.NumberFormat.NumberDecimalSeparator
    Private MyName As String
    Private OldValue As Double
    Private MinValue As Double
    Private MaxValue As Double

    Public NewValue As Double
    Public RowHeight As UShort = 0
    Public result As String = ""
    Private KeysDecimal As Boolean = False

    Public Sub New()
        ' The parameterless form shows the drag option and accepts values from 0 to 255.
        Me.New(True, 0, 0, 255)
    End Sub
    Public Sub New(showDragOption As Boolean, Oldvalue As Double, MinValue As Double, MaxValue As Double)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        MyName = Me.Name
        Me.OldValue = Oldvalue
        Me.MinValue = MinValue
        Me.MaxValue = MaxValue
        If Not showDragOption Then
            txtDrag.Visible = False
            btnDrag.Visible = False
            btnInfo.Visible = False
        End If
    End Sub

    Private Sub frmRowHeight_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Zero means no preset value, so the box starts empty.
        If RowHeight = 0 Then
            txtWidth.Text = ""
        Else
            txtWidth.Text = RowHeight.ToString
        End If
        txtWidth.Focus()
        txtWidth.Select()
    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        'check correct value
        If Not IsNumeric(txtWidth.Text) Then
            MsgBox(My.Resources.General_Msg_OnlyNumericAllowed, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            txtWidth.Text = ""
        ElseIf Math.Round(CDbl(txtWidth.Text)) < MinValue Or Math.Round(CDbl(txtWidth.Text)) > MaxValue Then
            MsgBox(String.Format(My.Resources.General_ValueOutsideRange, MyName, MinValue.ToString, MaxValue.ToString), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        Else
            ' CInt rounds halves to even, so 2.5 is stored as 2 and 3.5 as 4.
            RowHeight = CUShort(CInt(txtWidth.Text))
            result = "OK"
            Me.Close()
        End If
        ' This runs on every path, including after Close, so that after an error the text is
        ' selected for retyping.
        txtWidth.SelectAll()
    End Sub

    Private Sub btnDrag_Click(sender As Object, e As EventArgs) Handles btnDrag.Click
        result = "Drag"
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        result = "Cancel"
        Me.Close()
    End Sub

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim p As Point
        ' Places the hint box to the left of the info button with a 3 pixel gap and 16 pixels
        ' lower.
        p.X = Me.btnInfo.Location.X - txtDrag.Width - 3
        p.Y = Me.btnInfo.Location.Y + 16
        txtDrag.Location = p
        txtDrag.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        txtDrag.Visible = False
    End Sub
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyCode = Keys.Decimal And DecimalSeparator = "," Then
            Dim e2 = New KeyEventArgs(Keys.Oemcomma)
            ' KeysDecimal records the substitution so that the KeyPress and KeyUp handlers apply
            ' the same mapping to this keystroke.
            KeysDecimal = True
            MyBase.OnKeyDown(e2)
        Else
            KeysDecimal = False
            MyBase.OnKeyDown(e)
        End If
    End Sub
    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        If e.KeyCode = Keys.Decimal And KeysDecimal = True Then
            Dim e2 = New KeyEventArgs(Keys.Oemcomma)
            MyBase.OnKeyUp(e2)
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        ' The keypad produces "." here, and it is rewritten to the comma the culture expects.
        If e.KeyChar = "." And KeysDecimal = True Then
            e.KeyChar = ","
        End If
        MyBase.OnKeyPress(e)
    End Sub

End Class
