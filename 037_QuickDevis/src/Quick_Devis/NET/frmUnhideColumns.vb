' Lets the user check which columns stay hidden. The constructor copies the caller's dictionary
' into a new one, but the HiddenColumnInfo objects inside are shared. On OK their Hidden flags are
' rewritten from the check boxes, so the caller's objects change as well. Cancel changes nothing.
Namespace Quick_Devis.NET
Public Class frmUnhideColumns


    Public Class HiddenColumnInfo
        Public Column As Integer
        Public ColumnId As Integer
        Public Description As String
        Public Hidden As Boolean

    End Class

    Private _ColumnInfo As Dictionary(Of Integer, HiddenColumnInfo)
    Public ReadOnly Property ColumnInfo As Dictionary(Of Integer, HiddenColumnInfo)
        Get
            Return _ColumnInfo
        End Get
    End Property

    Public Sub New(ByVal HiddenColumnInfo As Dictionary(Of Integer, HiddenColumnInfo))

        ' This call is required by the designer.


        InitializeComponent()
        _ColumnInfo = New Dictionary(Of Integer, HiddenColumnInfo)(HiddenColumnInfo)
        ' Add any initialization after the InitializeComponent() call.
        ListView1.Items.Clear()

        For Each MyColumnInfo As HiddenColumnInfo In HiddenColumnInfo.Values

            Dim NewItem = ListView1.Items.Add(MyColumnInfo.Description)
            ' The column number is kept as sub-item text so that OK can find the matching
            ' dictionary entry.
            NewItem.SubItems.Add(CStr(MyColumnInfo.Column))
            NewItem.Checked = MyColumnInfo.Hidden
        Next

    End Sub


    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' All entries are cleared first, so any column left unchecked ends up visible.
        For Each MyColumnInfo In _ColumnInfo.Values
            MyColumnInfo.Hidden = False
        Next
        For Each MyCheckedItem As ListViewItem In ListView1.CheckedItems
            ' Uses the column number as the dictionary key, so the dictionary must be keyed by
            ' Column. Otherwise the lookup throws KeyNotFoundException.
            _ColumnInfo.Item(CInt(MyCheckedItem.SubItems(1).Text)).Hidden = True

        Next
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
