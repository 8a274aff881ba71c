''' <summary>
''' Asks the mnemonic and the full name under which a user curve is saved, and finds its row in
''' the first sheet of CallingWorkbook: the row already holding that mnemonic (after the user
''' agrees to replace it) or the first free row from row 3. FormValidated is True only when a row
''' was chosen.
''' </summary>
Public Class SaveCurveAs

    Friend CallingWorkbook As SpreadsheetGear.IWorkbook
    Friend PositionOfGraphicPoints(50, 1) As Integer
    Friend ValueComboLine As Integer = 0
    Friend FormValidated As Boolean = False
    Friend LineToSaveOn As Integer = -1
    Friend Mnemonic As String = ""
    Friend FullName As String = ""

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click

        Dim NewMnemonic As String = Trim(UCase(TextBoxMnemonic.Text))
        Dim NewFullName As String = Trim(TextBoxFullName.Text)
        ' Mnemonics of system curves are shown with a leading backslash, so a user mnemonic
        ' cannot start with one.
        If NewMnemonic = "" OrElse NewMnemonic.StartsWith("\") OrElse NewFullName = "" Then
            QDAPI.Common.MsgBox(My.Resources.MnemonicAndNameRequired, MsgBoxStyle.Exclamation, "", 0)
            Exit Sub
        End If

        Dim ws As SpreadsheetGear.IWorksheet = CallingWorkbook.Worksheets(0)
        Dim FreeLine As Integer = -1
        For lineI As Integer = 3 To Math.Max(3, ws.UsedRange.RowCount)
            Dim ExistingMnemonic As String = Trim(UCase(ws.Cells(lineI, 0).Text))
            If ExistingMnemonic = "" Then
                If FreeLine = -1 Then FreeLine = lineI
                Continue For
            End If
            If ExistingMnemonic = NewMnemonic Then
                Dim rApprove As MsgBoxResult = QDAPI.Common.MsgBox(String.Format(My.Resources.CurveExistsReplace, NewMnemonic, vbNewLine),
                                                                  MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question,
                                                                  My.Resources.ReplaceExistingDef, 0)
                If rApprove <> MsgBoxResult.Yes Then Exit Sub
                FreeLine = lineI
                Exit For
            End If
        Next

        Mnemonic = NewMnemonic
        FullName = NewFullName
        LineToSaveOn = FreeLine
        FormValidated = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        FormValidated = False
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
