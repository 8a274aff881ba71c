' Shows a filterable list of group names and returns the one the user picks. The constructor
' builds the controls, restores the previous pattern, fills the list and preselects a group. Each
' edit of the search box rebuilds the list through FillList, which keeps the current selection if
' it still matches and otherwise selects the first entry. OK, Enter or a double-click stores the
' selection and the trimmed pattern, then closes with DialogResult.OK.
Namespace Quick_Devis.NET
''' <summary>
''' Lets the user pick a Windows (NT) group among those given, filtered by a search pattern ("*"
''' and "?" wildcards; a pattern without them matches the groups containing it). The pattern is
''' given back (UserSearchPattern) so the caller can remember it.
''' </summary>
Public Class SelectNTGroupDialog
    Inherits System.Windows.Forms.Form

    Private ReadOnly Groups As List(Of String)

    Private lblSearch As New Label
    Private WithEvents txtSearch As New TextBox
    Private WithEvents lstGroups As New ListBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>The group chosen ("" until OK is clicked).</summary>
    Public Property SelectedNTGroupName As String = ""
    ''' <summary>The search pattern as the user left it.</summary>
    Public Property UserSearchPattern As String = ""

    ''' <param name="NTGroups">The groups offered.</param>
    ''' <param name="SelectedGroup">The group selected at first ("" for none).</param>
    ''' <param name="SearchPattern">The pattern the user searched with last time.</param>
    Public Sub New(NTGroups As List(Of String), SelectedGroup As String, SearchPattern As String)
        ' A null list is treated as empty, so FillList never has to check for it.
        Groups = If(NTGroups, New List(Of String))
        InitializeComponent()
        UserSearchPattern = If(SearchPattern, "")
        txtSearch.Text = UserSearchPattern
        ' The list is filled here as well, so it is populated even when the pattern is empty.
        FillList()
        ' The given group is selected only if it survived the filter.
        If Not String.IsNullOrEmpty(SelectedGroup) AndAlso lstGroups.Items.Contains(SelectedGroup) Then
            lstGroups.SelectedItem = SelectedGroup
        ElseIf lstGroups.Items.Count > 0 Then
            lstGroups.SelectedIndex = 0
        End If
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        lblSearch.SetBounds(12, 15, 80, 20)
        txtSearch.SetBounds(96, 12, 276, 22)
        txtSearch.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        lstGroups.SetBounds(12, 42, 360, 260)
        lstGroups.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        lstGroups.IntegralHeight = False
        lstGroups.Sorted = True
        btnOK.SetBounds(196, 312, 85, 27)
        btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.SetBounds(287, 312, 85, 27)
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({lblSearch, txtSearch, lstGroups, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(384, 351)
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "SelectNTGroupDialog"
        Me.ResumeLayout(False)
    End Sub

    Private Sub SelectNTGroupDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.SelectNTGroup_Caption
        lblSearch.Text = My.Resources.Resources.SelectNTGroup_Search
        btnOK.Text = My.Resources.Resources.General_OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub

    ''' <summary>
    ''' Wildcard patterns use VB Like on lowercased text, so "dom*" matches "Domain Users" but not
    ''' "My Domain". Plain text is a case-insensitive substring test.
    ''' </summary>
    Private Function Matches(Group As String, Pattern As String) As Boolean
        If Pattern = "" Then Return True
        If Pattern.Contains("*") OrElse Pattern.Contains("?") Then
            Return LCase(Group) Like LCase(Pattern)
        End If
        Return Group.IndexOf(Pattern, StringComparison.CurrentCultureIgnoreCase) >= 0
    End Function

    Private Sub FillList()
        ' The selection is saved before Clear, because Clear drops it.
        Dim Selected As Object = lstGroups.SelectedItem
        lstGroups.BeginUpdate()
        lstGroups.Items.Clear()
        Dim Pattern As String = txtSearch.Text.Trim
        For Each Group As String In Groups
            ' Null entries are skipped and duplicates are added once. Sorted is set, so the
            ' display order is alphabetical.
            If Group IsNot Nothing AndAlso Matches(Group, Pattern) AndAlso Not lstGroups.Items.Contains(Group) Then lstGroups.Items.Add(Group)
        Next
        lstGroups.EndUpdate()
        If Selected IsNot Nothing AndAlso lstGroups.Items.Contains(Selected) Then
            lstGroups.SelectedItem = Selected
        ElseIf lstGroups.Items.Count > 0 Then
            lstGroups.SelectedIndex = 0
        End If
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        FillList()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' With nothing selected, for example an empty filtered list, OK leaves the dialog open.
        If lstGroups.SelectedItem Is Nothing Then Exit Sub
        SelectedNTGroupName = lstGroups.SelectedItem.ToString
        ' The pattern is stored only on OK. Cancel keeps the value passed to the constructor.
        UserSearchPattern = txtSearch.Text.Trim
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lstGroups_DoubleClick(sender As Object, e As EventArgs) Handles lstGroups.DoubleClick
        If lstGroups.SelectedItem IsNot Nothing Then btnOK_Click(sender, e)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
