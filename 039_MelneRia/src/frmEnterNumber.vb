''' <summary>
''' Dialog that asks for one number, checks it against an inclusive range and hands it back in
''' NewValue with DialogResult.OK. The constructor stores caption, old value and bounds, and Load
''' shows them, with an old value of -1 leaving the box empty. OK with an empty box acts as cancel,
''' non-numeric text is cleared with a warning, and an out-of-range value is selected for retyping.
''' The key overrides cooperate through KeysDecimal so that, where the culture's separator is a
''' comma, the numeric keypad's decimal key types a comma.
''' </summary>
Public Class frmEnterNumber

    Dim DecimalSeparator As Char = CChar(My.Application.Culture.NumberFormat.NumberDecimalSeparator)
    Dim MyName As String
    Dim OldValue As Double
    Dim MinValue As Double
    Dim MaxValue As Double
    Public NewValue As Double
    ''' <summary>
    ''' Set in OnKeyDown when the keypad decimal key is remapped and read by OnKeyUp and OnKeyPress,
    ''' so all three events of one keystroke are treated alike.
    ''' </summary>
    Dim KeysDecimal As Boolean = False

    Public Sub New(ByVal Name As String, ByVal Oldvalue As Double, ByVal MinValue As Double, ByVal MaxValue As Double)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyName = Name
        Me.OldValue = Oldvalue
        Me.MinValue = MinValue
        Me.MaxValue = MaxValue

    End Sub

    Private Sub frmEnterNumber_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        '# lokalisieren
        Localize()

        '# den alten Wert eintragen
        If OldValue = -1 Then
            txtRowHeight.Text = ""
        Else
            txtRowHeight.Text = OldValue.ToString
        End If

    End Sub
    Private Sub Localize()

        Text = MyName

        lblColumnWidth.Text = MyName

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If txtRowHeight.Text = "" Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Exit Sub
        ElseIf Not IsNumeric(txtRowHeight.Text) Then
            MdlCommonIXDAZA.MsgBox(My.Resources.General_Msg_OnlyNumericAllowed,
                   MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            txtRowHeight.Text = ""
            txtRowHeight.Focus()
            Exit Sub
        End If
        NewValue = CDbl(txtRowHeight.Text)
        ' Both bounds are inclusive: with MinValue 0 and MaxValue 100, 100 closes with OK, while
        ' 100.5 keeps the dialog open.
        If NewValue >= MinValue And NewValue <= MaxValue Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
            Exit Sub
        Else
            MdlCommonIXDAZA.MsgBox(String.Format(My.Resources.General_ValueOutsideRange,
                                 MyName, MinValue.ToString, MaxValue.ToString),
                                 MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            txtRowHeight.SelectAll()
            Exit Sub
        End If

    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' Only when the culture's separator is a comma is the keypad key passed on as Oemcomma.
        If e.KeyCode = Keys.Decimal And DecimalSeparator = "," Then
            Dim fakeEvent As KeyEventArgs = New KeyEventArgs(Keys.Oemcomma)
            KeysDecimal = True
            MyBase.OnKeyDown(fakeEvent)
        Else
            KeysDecimal = False
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Decimal And KeysDecimal = True Then
            Dim fakeEvent As KeyEventArgs = New KeyEventArgs(Keys.Oemcomma)
            MyBase.OnKeyUp(fakeEvent)
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' The keypad key yields the character "."; it becomes "," so IsNumeric and CDbl in
        ' btnOK_Click read it as the decimal separator.
        If CStr(e.KeyChar) = "." And KeysDecimal = True Then
            e.KeyChar = ","c
        End If
        MyBase.OnKeyPress(e)
    End Sub
End Class
