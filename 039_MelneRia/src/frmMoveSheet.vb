' Dialog that lists the given sheet names and returns the one picked, under a "move before" label,
' in SelectedSheet with DialogResult.OK. The list is stored by the constructor and loaded into the
' list box on Load.
Imports System.Collections.Generic
Public Class frmMoveSheet
    Dim Sheets As List(Of String)
    Public SelectedSheet As String

    Public Sub New(ByVal Sheets As List(Of String))

        Me.Sheets = Sheets

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Private Sub frmUnhideSheet_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        '# lokalisieren
        Localize()

        '# die Tabellennamen eintragen
        lstSheets.Items.AddRange(Sheets.ToArray)

    End Sub
    Private Sub Localize()

        '# Schaltflächen
        BtnOK.Text = My.Resources.General_OK
        BtnCancel.Text = My.Resources.General_Cancel

        '# Titelzeile des Formulars
        Text = My.Resources.Formatting_Move

        '# Bezeichnungsfeld
        lblMoveSheet.Text = My.Resources.Formatting_MoveSheetBefore

    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        ' OK with nothing selected closes as Cancel and leaves SelectedSheet unchanged.
        If lstSheets.SelectedItem IsNot Nothing Then
            SelectedSheet = CStr(lstSheets.SelectedItem)
            DialogResult = DialogResult.OK
        Else
            DialogResult = DialogResult.Cancel
        End If
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
