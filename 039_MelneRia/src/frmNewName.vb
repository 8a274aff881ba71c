' Dialog for creating or editing a defined name in a SpreadsheetGear workbook, showing the name
' without its category prefix. The constructor finds the prefix, fills the name, refers-to and
' comment boxes, and decides whether the refers-to box can be edited. On OK, the stored prefix is
' put back in front of the typed text, and the name is added, renamed or updated. The caller reads
' the result from DefName after the dialog closes.
Imports System.Windows.Forms

Imports MelneRia.frmNameManager
Imports SpreadsheetGear
Public Class frmNewName
    Dim wbook As IWorkbook

    Dim _DefName As SpreadsheetGear.IName
   Public ReadOnly Property DefName As SpreadsheetGear.IName

      Get
         Return _DefName
      End Get

   End Property

   Sub New(ByVal Name As String, ByVal wbook As IWorkbook, ByVal prefixes As Dictionary(Of frmNameManager.namefilters, List(Of String)), ByVal prefix As String)
      Me.wbook = wbook
      Me.prefixes = prefixes

      Me.InitializeComponent()

      Me.prefix = ""
      ' Each category is tested only against the first string in its list, ignoring case. For
      ' example, "Parent_Total" with prefix "Parent_" shows "Total".
      For Each key As namefilters In prefixes.Keys
         Dim pref As String = prefixes(key)(0)
         If Name.ToUpper.StartsWith(pref.ToUpper) Then
            Me.prefix = pref
            Me.txtName.Text = Name.Substring(pref.Length)
            Me.txtRefersto.Enabled = AllowedNew.Contains(key) Or AllowedDelete.Contains(key)
            Exit For
         End If
      Next
      If Me.prefix = "" Then
         Me.txtName.Text = Name
         Me.txtRefersto.Enabled = AllowedNew.Contains(frmNameManager.namefilters.UserDefined)
      ElseIf Me.prefix.ToUpper = "Parent_".ToUpper Then
         Me.txtRefersto.Enabled = True
      End If

      If Name <> "" Then
         ' If the workbook has no such name, _DefName stays Nothing, and OK then adds the name
         ' instead of editing it.
         _DefName = wbook.Names(Name)
         If _DefName IsNot Nothing Then
            Me.txtComment.Text = Me._DefName.Comment
            Me.txtRefersto.Text = Me._DefName.RefersTo
         End If
      Else
         ' For a new name, the caller's prefix replaces the detected one, and the refers-to box
         ' starts as "=" plus the address of the active sheet's selection.
         Me.prefix = prefix
         Me.txtRefersto.Text = "=" & wbook.ActiveWorksheet.WindowInfo.RangeSelection.Address
      End If

   End Sub

   Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
      Try
         If Me.txtName.Text <> "" Then
            If Me._DefName Is Nothing Then
               ' An existing name whose RefersTo is empty does not count as a conflict.
               If wbook.Names(prefix & Me.txtName.Text) IsNot Nothing AndAlso wbook.Names(prefix & Me.txtName.Text).RefersTo <> "" Then
                  MsgBox(My.Resources.Resources.NameAlreadyExists, vbExclamation + vbOKOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                  Exit Sub
               Else
                  Me._DefName = wbook.Names.Add(prefix & Me.txtName.Text, Me.txtRefersto.Text)
                  _DefName.Comment = Me.txtComment.Text
               End If
            Else
               If _DefName.Name.ToUpper <> (prefix & Me.txtName.Text).ToUpper Then
                  If wbook.Names(prefix & Me.txtName.Text) IsNot Nothing Then
                     If wbook.Names(prefix & Me.txtName.Text).RefersTo = "" Then
                        ' The replacement is added before the old name is deleted, and the rest of
                        ' this branch then works on the new object.
                        Dim added As SpreadsheetGear.IName = wbook.Names.Add(prefix & Me.txtName.Text, Me.txtRefersto.Text)
                        _DefName.Delete()
                        _DefName = added
                     Else
                        MsgBox(My.Resources.Resources.NameAlreadyExists, vbExclamation + vbOKOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                        Exit Sub
                     End If
                  End If
               End If
               Me._DefName.Name = prefix & Me.txtName.Text
               Me._DefName.RefersTo = Me.txtRefersto.Text
               Me._DefName.Comment = Me.txtComment.Text
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
         End If
         ' The form also closes when the name box is empty; DialogResult is then not set to OK.
         Me.Close()
      Catch ex As Exception
         ' An exception from any of the workbook calls above keeps the dialog open and shows a
         ' warning.
         MsgBox(My.Resources.Resources.NameOrReferenceInvalid, vbExclamation + vbOKOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))

      End Try
   End Sub

   Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Close()
   End Sub

   Private Sub frmNewName_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
      clHelp.GetHelp(Me, "Range_Cells", "")
      hlpevent.Handled = True
   End Sub

   Dim prefix As String = ""
   Dim prefixes As Dictionary(Of frmNameManager.namefilters, List(Of String))
End Class
