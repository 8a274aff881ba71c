' Shows the given database names in a list and lets the user pick one by double-click, Enter or
' digit keys, where Ctrl plus a digit first shifts the digits to a block of ten. The pick is
' resolved through FavoritesUtility.GetDatabaseInfo, loaded, and the form closes with OK. The
' constructor resolves the entry at FastAccessPosition up front, so the selection properties have
' a value before any pick. After the dialog, a caller can ask DatabaseCanBeOpened, which checks
' the choice against databases MyAPI already has open.
Imports System.Windows.Forms
Imports QDAPI

Public Class frmFastAccess
    Inherits Form

    Private MyAPI As QDAPI.Common
    Private DbaseList As List(Of String)
    Sub New(ByVal MyAPI As QDAPI.Common, DbaseList As List(Of String), Optional FastAccessPosition As Integer = 0)
        Me.MyAPI = MyAPI
        Me.DbaseList = DbaseList
        Me.InitializeComponent()
        ' Guards the list lookup, which would throw on an empty list; FastAccessPosition itself is
        ' not range-checked.
        If DbaseList.Count >= 1 Then
            GetDatabaseInfo(FastAccessPosition)
        End If
    End Sub
    Private _selectedDatabaseInfo As QDAPI.QDVDatabaseInfo
    ''' <summary>
    ''' Offset of the block of ten chosen with Ctrl plus a digit, added to plain digits in KeyPress;
    ''' starts at 0.
    ''' </summary>
    Private SelectedKey As Integer

    Public ReadOnly Property SelectedDatabaseInfo As QDVDatabaseInfo
        Get
            Return _selectedDatabaseInfo
        End Get
    End Property

    Private Sub frmFastAccess_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only Ctrl alone matches; Ctrl+5 to Ctrl+9 leave the offset unchanged.
        If e.Modifiers = Keys.Control Then
            If e.KeyCode = Keys.D0 Or e.KeyCode = Keys.NumPad0 Then
                SelectedKey = 0
            ElseIf e.KeyCode = Keys.D1 Or e.KeyCode = Keys.NumPad1 Then
                SelectedKey = 10
            ElseIf e.KeyCode = Keys.D2 Or e.KeyCode = Keys.NumPad2 Then
                SelectedKey = 20
            ElseIf e.KeyCode = Keys.D3 Or e.KeyCode = Keys.NumPad3 Then
                SelectedKey = 30
            ElseIf e.KeyCode = Keys.D4 Or e.KeyCode = Keys.NumPad4 Then
                SelectedKey = 40
            End If
            ' An offset past the list falls back to 0. With 25 databases, Ctrl+3 gives 30, which
            ' resets to 0 and highlights the first entry without loading it.
            If SelectedKey >= Me.DbaseList.Count Then
                SelectedKey = 0
            End If
            Me.lstDbases.SelectedIndex = SelectedKey
        End If

    End Sub

    Private Sub frmFastAccess_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim x = e.Control
    End Sub

    Private Sub frmFastAccess_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            Dim idx As Integer = Val(e.KeyChar)
            ' A digit picks offset plus digit: after Ctrl+1, pressing 4 loads index 14 if there
            ' are at least 15 entries, otherwise nothing happens.
            If idx >= 0 And idx + SelectedKey < Me.DbaseList.Count Then
                Me.selectDatabase(idx + SelectedKey)
            End If
        End If
        If e.KeyChar = ChrW(13) Then
            Me.selectDatabase(Me.lstDbases.SelectedIndex)
        End If
    End Sub
    Private Sub frmFastAccess_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim idx As Integer = 0
        For Each item In Me.DbaseList
            ' Each entry shows its index as "[n] name", matching the digit to press in the first
            ' block.
            Me.lstDbases.Items.Add("[" & idx & "] " & item)
            idx += 1
        Next
        Dim lstHeight = Me.lstDbases.Height
        ' Sizes the list to fit every item plus 4 pixels.
        Me.lstDbases.Height = Me.lstDbases.ItemHeight * Me.lstDbases.Items.Count + 4
        If (Me.lstDbases.Items.Count > 0) Then
            Me.lstDbases.SelectedIndex = 0
        End If
        ' Grows or shrinks the form by the list's size change less 8 pixels per item; with item
        ' height 13 and 3 items the list becomes 43, so from 100 the form changes by 43 - 100 - 24
        ' = -81.
        Me.Height += (Me.lstDbases.Height - lstHeight - Me.lstDbases.Items.Count * 8)
        ' Up to ten entries fit single digits, so the hint shows the highest index; longer lists
        ' get the Ctrl hint.
        If Me.DbaseList.Count - 1 < 10 Then
            Me.lblHit.Text = String.Format(My.Resources.HitAKey, Me.DbaseList.Count - 1)
        Else
            Me.lblHit.Text = My.Resources.HitCtrlKey
        End If
    End Sub

    Private Sub lstDbases_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDbases.DoubleClick
        If Me.lstDbases.SelectedIndex >= 0 Then
            Me.selectDatabase(Me.lstDbases.SelectedIndex)
        End If
    End Sub
    Private Sub selectDatabase(ByVal idx As Integer)
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.GetDatabaseInfo(idx)
            ' Load runs before DialogResult is set, so if it throws the error is reported and the
            ' dialog stays open; Finally always restores the cursor.
            _selectedDatabaseInfo.Load()
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
    Private Sub GetDatabaseInfo(ByVal index As Integer)
        Me._selectedDatabaseInfo = FavoritesUtility.GetDatabaseInfo(MyAPI, Me.DbaseList.Item(index))
    End Sub

    Public ReadOnly Property TypeOfSelectedDatabase As QDAPI.Common.DatabaseType
        Get
            Return _selectedDatabaseInfo.QDVDatabaseType
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when an already-open, non-permanent database of the same type shares the
    ''' full path and the user answers No (the default button); the first match decides, and other
    ''' types return True.
    ''' </summary>
    Public Function DatabaseCanBeOpened() As Boolean
        If TypeOfSelectedDatabase = Common.DatabaseType.Article Then
            For Each db As ArticleDatabase In MyAPI.ArticleDatabases
                If _selectedDatabaseInfo.FullName = db.FullPathToDb AndAlso Not db.PermanentlyOpen Then
                    If MessageBox.Show(String.Format(My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN, db.DatabaseInfo.QdvDbPath.FriendlyName, Environment.NewLine), My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
        ElseIf TypeOfSelectedDatabase = Common.DatabaseType.Group Then
            For Each db As GroupDatabase In MyAPI.GroupDatabases
                If _selectedDatabaseInfo.FullName = db.FullPathToDb AndAlso Not db.PermanentlyOpen Then
                    If MessageBox.Show(String.Format(My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN, db.DatabaseInfo.QdvDbPath.FriendlyName, Environment.NewLine), My.Resources.SELECTDATABASE_MSGBOX_ALREADY_OPEN_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
        End If
        Return True
    End Function

End Class
