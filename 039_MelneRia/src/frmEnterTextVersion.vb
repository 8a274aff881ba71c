Imports System.Data.SQLite

Public Class frmEnterTextVersion

    Public CloseComment As String = ""
    Public OpenComment As String = ""
    Public CopyBoQ As Boolean = False
    Public CopyTechDoc As Boolean = False


    ' Inisialisasikan nilai awal dengan cara mengisi properti LblEndVersion.Text.
    Public Sub New(EndVersion As String, BeginVersion As String, IsFreeze As Integer, estimate As QDAPI.Estimate)
        InitializeComponent()

        LblEndVersion.Text = EndVersion
        LblBeginVersion.Text = BeginVersion
        _IsFreeze = IsFreeze
        Me.estimate = estimate
    End Sub


    Private _IsFreeze As Integer
    Private estimate As QDAPI.Estimate


    Private Sub frmEnterText_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '_IsFreeze = 0 normal freeze
        '_IsFreeze = 1 do not remove comment
        '_IsFreeze = 2 new version

        Dim IsOpenEnable = False
        ' Mode 0 keeps the designer state of both boxes. Mode 1 enables only the opening comment
        ' and mode 2 only the closing comment, each with its matching line shape.
        If _IsFreeze = 1 Then IsOpenEnable = True
        If _IsFreeze <> 0 Then
            TxbOpen.Enabled = IsOpenEnable
            LineShape3.Visible = IsOpenEnable
            TxbEnd.Enabled = Not IsOpenEnable
            LineShape4.Visible = Not IsOpenEnable
        End If


        ' If the wbs is not activated, disabled checkbox chkBoq
        If estimate.WBSFeature Then
            ' A new version (mode 2) always leaves the bill of quantities unchecked and locked.
            chkBoq.Enabled = Not _IsFreeze = 2
            chkBoq.Checked = Not _IsFreeze = 2
        Else
            chkBoq.Enabled = False
            chkBoq.Checked = False
        End If

        ' If there is no wordTemplate from the last build
        Dim selectCmd = "Select Count(*) from Environ Where ProgressStatementItBelongs = @ProgressStatement AND ID Like 'TechDoc_%'"
        Dim result As Object
        Using command = New SQLiteCommand(selectCmd, estimate.EstimateConnection)
            command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
            result = command.ExecuteScalar()
        End Using
        ' Template copy starts unchecked. It can be ticked only when the current progress
        ' statement has at least one TechDoc_ row and the mode is not 2; a null or DBNull count
        ' counts as none.
        chkWordTemplates.Checked = False
        If result IsNot Nothing AndAlso Not (IsDBNull(result)) AndAlso CInt(result) > 0 Then
            chkWordTemplates.Enabled = Not _IsFreeze = 2
        Else
            chkWordTemplates.Enabled = False
        End If

        If TxbOpen.Enabled Then
            TxbOpen.Select()
        End If

        ' This runs after the opening box, so when both are enabled the closing comment gets
        ' focus.
        If TxbEnd.Enabled Then
            TxbEnd.Select()
        End If
    End Sub


    ' Event handler yang di jalankan ketika tombol OK di klick
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The public results are set only here. After Cancel they keep their defaults of empty and
        ' False.
        CloseComment = TxbEnd.Text
        OpenComment = TxbOpen.Text
        CopyBoQ = chkBoq.Checked
        CopyTechDoc = chkWordTemplates.Checked
        DialogResult = Windows.Forms.DialogResult.OK

        ' Tutup form
        Close()
    End Sub

    ' Event handler yang di jalankan ketika tombol cancel di klick
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Cancel the operation, close the form
        DialogResult = Windows.Forms.DialogResult.Cancel

        ' Tutup form
        Close()
    End Sub

End Class
