''' <summary>
''' Dialog editing the group database's HideLevels: the constructor selects the combo entry for the
''' stored value, OK writes the mapped choice back, and Cancel closes without saving.
''' </summary>
Public Class frmHideLevels

    Private GroupDB As QDAPI.GroupDatabase

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim nLevelCount As Integer = cmbLevels.SelectedIndex
        If nLevelCount > 0 Then
            ' Index 0 stays 0 and higher indexes store one more, so index 2 stores 3.
            nLevelCount += 1
        End If
        GroupDB.HideLevels = nLevelCount
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Public Sub New(ByVal GroupDB As QDAPI.GroupDatabase)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.GroupDB = GroupDB

        Dim nIndex As Integer = GroupDB.HideLevels

        If nIndex > 1 Then
            ' Reverses the OK mapping, so a stored 3 selects index 2.
            nIndex -= 1
        End If

        cmbLevels.SelectedIndex = nIndex

    End Sub

End Class
