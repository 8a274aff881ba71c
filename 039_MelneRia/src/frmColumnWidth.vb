' Dialog that asks for a column width. OK checks that the text is numeric and, once rounded,
' within MinValue..MaxValue, then stores it in ColumnWidth. Drag and Cancel just close. Callers
' read result ("OK", "Drag" or "Cancel") and ColumnWidth after the form closes. The key overrides
' turn the keypad decimal key into a comma when the culture uses a comma, so typed decimals still
' parse.
Imports System.Windows.Forms

Public Class frmColumnWidth
    '============================================================
    '   VARIABLES HEADER
    Private DecimalSeparator As Char = CChar(My.Application.Culture.NumberFormat.NumberDecimalSeparator)
    Private MyName As String
    Private OldValue As Double
    Private MinValue As Double
    Private MaxValue As Double
    Public NewValue As Double
    ''' <summary>
    ''' Zero means no preset width, and Load then leaves the box empty. The caller may set this
    ''' before showing the form.
    ''' </summary>
    Public ColumnWidth As UShort = 0
    Public result As String = ""
    Private KeysDecimal As Boolean = False
    Public Sub New()
        ' La méthode New de l'appelant est appelée avec des arguments par défaut
        ' Ces valeurs par défaut seront passées à la méthode New de l'appelé 
        Me.New(True, 0, 0, 255)
    End Sub
    Public Sub New(showDragOption As Boolean, Oldvalue As Double, MinValue As Double, MaxValue As Double)
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        Me.MyName = My.Resources.Formatting_ColumnWidth
        Me.OldValue = Oldvalue
        Me.MinValue = MinValue
        Me.MaxValue = MaxValue
        ' Hides the drag button together with its info button and hint text.
        If showDragOption = False Then
            Me.txtDrag.Visible = False
            Me.btnDrag.Visible = False
            Me.btnInfo.Visible = False
        End If
    End Sub


    Private Sub frmColumnWidth_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If ColumnWidth = 0 Then
            txtWidth.Text = ""
        Else
            txtWidth.Text = ColumnWidth.ToString
        End If
        txtWidth.Focus()
        txtWidth.Select()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not IsNumeric(txtWidth.Text) Then
            MdlCommonIXDAZA.MsgBox(My.Resources.General_Msg_OnlyNumericAllowed, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            txtWidth.Text = ""
        ElseIf Math.Round(CDbl(txtWidth.Text)) < Me.MinValue Or Math.Round(CDbl(txtWidth.Text)) > Me.MaxValue Then
            MdlCommonIXDAZA.MsgBox(String.Format(My.Resources.General_ValueOutsideRange, Me.MyName, Me.MinValue.ToString(), Me.MaxValue.ToString), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
        Else
            result = "OK"
            ' CInt rounds halves to even, like Math.Round, so the stored width equals the value
            ' that was checked. For example, 12.5 becomes 12.
            Me.ColumnWidth = CInt(txtWidth.Text)
            Me.Close()
        End If
        ' Runs on every branch, so after a rejected entry the text is highlighted for retyping.
        txtWidth.SelectAll()
    End Sub

    Private Sub btnDrag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDrag.Click
        result = "Drag"
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        result = "Cancel"
        Me.Close()
    End Sub

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim NewLocation As Point
        ' Puts the hint text so its right edge sits 3 pixels left of the info button and 16 pixels
        ' below the button's top.
        NewLocation.X = btnInfo.Location.X - txtDrag.Width - 3
        NewLocation.Y = btnInfo.Location.Y + 16
        txtDrag.Location = NewLocation
        txtDrag.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        txtDrag.Visible = False
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' With a comma separator, a keypad decimal press is passed on as a comma key. The flag
        ' records this so the matching KeyUp and KeyPress are translated too.
        If e.KeyCode = Keys.Decimal And DecimalSeparator = "," Then
            Dim newArgs As New KeyEventArgs(Keys.Oemcomma)
            Me.KeysDecimal = True
            MyBase.OnKeyDown(newArgs)
        Else
            Me.KeysDecimal = False
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        ' A key-up is translated only when its key-down was translated.
        If e.KeyCode = Keys.Decimal And Me.KeysDecimal Then
            Dim newArgs As New KeyEventArgs(Keys.Oemcomma)
            MyBase.OnKeyUp(newArgs)
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' The keypad key still yields a '.' character, so it is swapped for ',' to keep the text
        ' numeric under a comma culture.
        If e.KeyChar = "." And Me.KeysDecimal Then
            e.KeyChar = ","c
        End If
        MyBase.OnKeyPress(e)
    End Sub

End Class
