' A Windows Forms dialog that lets the user choose between deleting the selected database,
' deleting the obsolete databases that match its short name, or deleting all obsolete databases in
' its folder. The constructor splits the given path and, when the path has no extension, forces
' the all-obsolete mode. Checking either obsolete radio button asks QDAPI for candidate files and
' fills the checked list with each entry ticked. After OK the caller reads
' DeleteObsoleteDatabases, SelectedObsoleteDatabases and BaseDbName, and the StopCheck flag keeps
' programmatic select-all changes from rewriting the list.
Imports System.Collections.Generic

Public Class DeleteDatabaseDialog
  Private _baseDbName As String
  Private _dirName As String
  Private _qdvPath As QDAPI.QdvDatabasePath
  Private _ext As String


  Public Sub New(fullFileName As String)

    ' This call is required by the designer.
    InitializeComponent()

    _ext = System.IO.Path.GetExtension(fullFileName)
    _dirName = System.IO.Path.GetDirectoryName(fullFileName)
    _qdvPath = New QDAPI.QdvDatabasePath(0, fullFileName)

    ' With no extension, _ext falls back to the article database extension, the two options tied
    ' to one database are disabled, and _baseDbName stays Nothing. Checking rbDeleteAllObsoleteDbs
    ' here raises its CheckedChanged handler, which fills the list.
    If String.IsNullOrEmpty(_ext) Then
      _ext = QDAPI.Common.ArticleDatabaseExtension
      rbDeleteSelDb.Enabled = False
      rbDeleteObsoleteDbs.Enabled = False
      rbDeleteAllObsoleteDbs.Checked = True
    Else
      ' The name is rebuilt from the directory, QDAPI's short name and the original extension, not
      ' taken directly from fullFileName.
      _baseDbName = System.IO.Path.Combine(_dirName, _qdvPath.ShortName & _ext)
      lblSelDb.Text = fullFileName
    End If

    lblPath.Text = _dirName
    clbObsoleteDatabases.Enabled = rbDeleteObsoleteDbs.Checked OrElse rbDeleteAllObsoleteDbs.Checked
    ChkAll.Enabled = rbDeleteObsoleteDbs.Checked OrElse rbDeleteAllObsoleteDbs.Checked
  End Sub


  Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
    ' In either obsolete mode, OK leaves the dialog open until at least one item is ticked.
    If DeleteObsoleteDatabases AndAlso clbObsoleteDatabases.CheckedItems.Count = 0 Then
      Exit Sub
    End If
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub


  Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub


  Public ReadOnly Property DeleteObsoleteDatabases() As Boolean
    Get
      ' This is True for both obsolete modes, because it only tests that the selected-database
      ' option is off.
      Return Not rbDeleteSelDb.Checked
    End Get
  End Property


  Public ReadOnly Property SelectedObsoleteDatabases() As List(Of String)
    Get
      Dim res As List(Of String) = New List(Of String)
      Dim j As Integer
      ' For an empty list n is -1, so the loop does not run and an empty list is returned.
      Dim n As Integer = clbObsoleteDatabases.Items.Count - 1
      For j = 0 To n
        If clbObsoleteDatabases.GetItemChecked(j) Then
          res.Add(CStr(clbObsoleteDatabases.Items.Item(j)))
        End If
      Next
      Return res
    End Get
  End Property


  Public ReadOnly Property BaseDbName() As String
    Get
      Return _baseDbName
    End Get
  End Property

  Dim StopCheck As Boolean

  Private Sub btnSelectAll_Click(sender As System.Object, e As System.EventArgs) Handles ChkAll.CheckedChanged
    Dim j As Integer
    ' The selection handler sets StopCheck so that its own CheckState change does not tick or
    ' untick every item.
    If StopCheck Then Exit Sub
    Select Case ChkAll.CheckState
      Case CheckState.Checked
        For j = 0 To clbObsoleteDatabases.Items.Count - 1
          clbObsoleteDatabases.SetItemChecked(j, True)
        Next

      Case CheckState.Unchecked
        For j = 0 To clbObsoleteDatabases.Items.Count - 1
          clbObsoleteDatabases.SetItemChecked(j, False)
        Next

      Case System.Windows.Forms.CheckState.Indeterminate
        ChkAll.Checked = True
    End Select
  End Sub

  Private Sub rbDeleteObsoleteDbs_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbDeleteObsoleteDbs.CheckedChanged
    Try
      clbObsoleteDatabases.Enabled = rbDeleteObsoleteDbs.Checked OrElse rbDeleteAllObsoleteDbs.Checked
      ChkAll.Enabled = rbDeleteObsoleteDbs.Checked OrElse rbDeleteAllObsoleteDbs.Checked
      ' The handler runs when the button is both checked and unchecked, so enabling is updated
      ' first and only the newly checked button reloads the list.
      If Not rbDeleteObsoleteDbs.Checked Then Exit Sub

      Cursor = Cursors.WaitCursor
      ' Every candidate is added already ticked, so OK deletes all of them unless the user unticks
      ' some.
      Dim lst As List(Of String) = QDAPI.QdvDatabasePath.ObsoleteDatabases(_dirName, _qdvPath.ShortName, _ext)
      clbObsoleteDatabases.BeginUpdate()
      clbObsoleteDatabases.Items.Clear()

      For Each dbName As String In lst
        clbObsoleteDatabases.Items.Add(dbName, True)
      Next

    Catch ex As Exception
      Utility.MyError(ex, True)

    Finally
      clbObsoleteDatabases.EndUpdate()
      ' The cursor is restored even when the lookup fails and the error has been reported.
      Cursor = Cursors.Default
    End Try

  End Sub

  Private Sub rbDeleteAllObsoleteDbs_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbDeleteAllObsoleteDbs.CheckedChanged
    Try
      clbObsoleteDatabases.Enabled = rbDeleteObsoleteDbs.Checked OrElse rbDeleteAllObsoleteDbs.Checked
      ChkAll.Enabled = rbDeleteObsoleteDbs.Checked OrElse rbDeleteAllObsoleteDbs.Checked
      If Not rbDeleteAllObsoleteDbs.Checked Then Exit Sub

      Cursor = Cursors.WaitCursor
      ' This overload has no short name, so it returns the obsolete databases with this extension
      ' across the whole folder.
      Dim lst As List(Of String) = QDAPI.QdvDatabasePath.ObsoleteDatabases(_dirName, _ext)
      clbObsoleteDatabases.BeginUpdate()
      clbObsoleteDatabases.Items.Clear()

      For Each dbName As String In lst
        clbObsoleteDatabases.Items.Add(dbName, True)
      Next

    Catch ex As Exception
      Utility.MyError(ex, True)

    Finally
      clbObsoleteDatabases.EndUpdate()
      Cursor = Cursors.Default
    End Try
  End Sub

  Private Sub clbObsoleteDatabases_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles clbObsoleteDatabases.SelectedIndexChanged
    ' The select-all box shows indeterminate while any row is selected, and StopCheck blocks its
    ' handler during the change.
    StopCheck = True
    If clbObsoleteDatabases.SelectedItems.Count > 0 Then
      ChkAll.CheckState = System.Windows.Forms.CheckState.Indeterminate
    Else
      ChkAll.CheckState = System.Windows.Forms.CheckState.Unchecked
    End If
    StopCheck = False
  End Sub
End Class
