' Dialog that lists the keys of a name-to-value dictionary. Confirming a selection, with OK or a
' double-click, defines a workbook name whose formula is that key's value as a constant. The
' dialog then closes with an OK result, or with Cancel from the cancel button.
Imports SpreadsheetGear
Imports System.Windows.Forms

Public Class frmAddName
    Dim values As Dictionary(Of String, Object)
    Dim wbook As IWorkbook
    Public SelectedName As String = ""

    Sub New(wbook As IWorkbook, values As Dictionary(Of String, Object))
        InitializeComponent()
        Me.wbook = wbook
        Me.values = values
    End Sub

    Private Sub frmPasteName_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ListBox1.Items.AddRange(values.Keys.ToArray)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If ListBox1.SelectedItem IsNot Nothing Then
            Dim p As String = CStr(ListBox1.SelectedItem)
            Dim l As Integer = p.IndexOf(" ")
            Dim value = values(p)
            If value IsNot Nothing Then
                ' Keys that hold "[" are cut at their first space, so "Rate [USD]" defines the
                ' name "Rate".
                If p.Contains("[") And l > 0 Then
                    p = p.Substring(0, l)
                End If
                Dim v As String = ""
                If TypeOf (value) Is Double Then
                    ' The round-trip format in invariant culture keeps full precision and a "."
                    ' decimal point, so 0.1 becomes "=0.1".
                    v = "=" & CDbl(value).ToString("R", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    ' Other values become a quoted text constant with inner quotes doubled.
                    v = "=" & Chr(34) & CStr(value).Replace("""", """""") & Chr(34)
                End If

                Dim my_name As SpreadsheetGear.IName = wbook.Names.Add(p, v)

            End If

            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        btnOK_Click(sender, e)
    End Sub
End Class
