''' <summary>
''' Dialog that lists files with check boxes, all ticked at first, and on Save returns the ticked
''' names in TickedFiles with an OK result; otherwise the result stays Cancel. The list comes in
''' through the constructor and is shown on Load, and the Save button is enabled only while at least
''' one item is ticked.
''' </summary>
Friend Class SaveFiles
    Dim _FilesToSave As List(Of String) = Nothing
    Dim _TickedFiles As New List(Of String)
    ''' <summary>
    ''' Holds the result to report; it becomes OK only in btnSave_Click.
    ''' </summary>
    Dim DResult As DialogResult = DialogResult.Cancel
    Property TickedFiles() As List(Of String)
        Get
            Return _TickedFiles
        End Get
        Set(ByVal value As List(Of String))
            _TickedFiles = value
        End Set
    End Property
    Private Sub SaveFiles_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' On a close by the user, the stored result is applied again, so Cancel is reported unless
        ' Save ran first.
        If e.CloseReason = CloseReason.UserClosing Then
            Me.DialogResult = DResult
        End If
    End Sub

    Private Sub SaveFiles_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' _FilesToSave must not be Nothing here, because the loop reads it directly.
        For Each F As String In _FilesToSave
            Dim LvItem As New ListViewItem
            LvItem.Text = F
            LvItem.Checked = True
            Me.lvFiles.Items.Add(LvItem)
        Next
    End Sub

    Private Sub lvFiles_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvFiles.ItemChecked
        Dim Found As Boolean = False
        For Each lvi As ListViewItem In Me.lvFiles.Items
            If lvi.Checked Then
                Found = True
                Exit For
            End If
        Next
        If Found Then
            Me.btnSave.Enabled = True
        Else
            Me.btnSave.Enabled = False
        End If
    End Sub

    Private Sub lvFiles_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFiles.Resize
        Try
            ' Stretches the single column to the list's width; any exception, such as when no
            ' column exists, is ignored.
            Me.lvFiles.Columns(0).Width = Me.lvFiles.Width
        Catch
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Clearing first keeps names from an earlier run out of the result.
        TickedFiles.Clear()
        For Each Li As ListViewItem In Me.lvFiles.Items
            If Li.Checked Then
                Me.TickedFiles.Add(Li.Text)
            End If
        Next
        DResult = DialogResult.OK
        Me.DialogResult = DResult
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Public Sub New(FilesToSave As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' https://www.faqforge.com/csharp/scale-windows-forms-applications-higher-windows-display-settings/
        Call FormFontAndScaleFixer.FixFont(Me)
        Call FormFontAndScaleFixer.FixDpiScale(Me)
        ' Add any initialization after the InitializeComponent() call.
        _FilesToSave = FilesToSave
    End Sub
End Class
