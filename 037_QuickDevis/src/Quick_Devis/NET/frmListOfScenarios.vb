' A modal picker that maps a list position back to a scenario key. The constructor fills the list
' box and the parallel Keys list together, so position i in one matches position i in the other.
' OK and double-click read the key at the selected index, while Cancel, Escape or closing leave
' selectedScenarioId empty.
Namespace Quick_Devis.NET
''' <summary>
''' Lets the user pick one of the scenarios of the estimate (each shown as "parent - name");
''' selectedScenarioId is the key of the one chosen, "" when cancelled.
''' </summary>
Public Class frmListOfScenarios
    Inherits System.Windows.Forms.Form

    Private ReadOnly Scenarios As Dictionary(Of String, QDAPI.clScenarios.ScenarioInfo)
    ''' <summary>The keys of the scenarios in the order of the list.</summary>
    Private ReadOnly Keys As New List(Of String)

    Private WithEvents lstScenarios As New ListBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>The key of the scenario chosen ("" until OK is clicked).</summary>
    Public selectedScenarioId As String = ""

    Public Sub New(Scenarios As Dictionary(Of String, QDAPI.clScenarios.ScenarioInfo))
        Me.Scenarios = Scenarios
        InitializeComponent()
        If Scenarios IsNot Nothing Then
            ' Keys grows in the same enumeration order as the list items, which lets btnOK_Click
            ' index Keys by SelectedIndex; a Nothing dictionary leaves both empty.
            For Each Item As KeyValuePair(Of String, QDAPI.clScenarios.ScenarioInfo) In Scenarios
                Keys.Add(Item.Key)
                Dim Name As String = If(Item.Value Is Nothing, Item.Key, Item.Value.scenarioName)
                Dim Parent As String = If(Item.Value Is Nothing, "", Item.Value.scenarioParentName)
                ' For parent Base and name Var1 the item reads "Base - Var1"; an empty parent
                ' shows the name alone.
                lstScenarios.Items.Add(If(String.IsNullOrEmpty(Parent), Name, Parent & " - " & Name))
            Next
        End If
        ' Preselecting the first row lets OK or Enter return a key without a click.
        If lstScenarios.Items.Count > 0 Then lstScenarios.SelectedIndex = 0
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        lstScenarios.SetBounds(12, 12, 360, 250)
        lstScenarios.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        lstScenarios.IntegralHeight = False
        btnOK.SetBounds(196, 272, 85, 27)
        btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.SetBounds(287, 272, 85, 27)
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({lstScenarios, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(384, 311)
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmListOfScenarios"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmListOfScenarios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.ListOfScenarios
        btnOK.Text = My.Resources.Resources.General_OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' With an empty list the index stays -1, so the dialog closes with OK but an empty id.
        selectedScenarioId = If(lstScenarios.SelectedIndex < 0, "", Keys(lstScenarios.SelectedIndex))
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lstScenarios_DoubleClick(sender As Object, e As EventArgs) Handles lstScenarios.DoubleClick
        If lstScenarios.SelectedIndex >= 0 Then btnOK_Click(sender, e)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        selectedScenarioId = ""
        Me.Close()
    End Sub
End Class
End Namespace
