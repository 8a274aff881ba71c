Imports System.Collections.Generic

Imports LorsaTro.ToolsUI
Imports MelneRia
Imports LorsaTro.CommonProject
Imports System.Linq

Namespace Quick_Devis.NET
Public Class frmDisplayAnomalies

    '**************************************
    '***********VARIABLES******************
    '**************************************

#Region "VARIABLES"

    Dim _estimateform As frmEstimate

Private Sub frmDisplayAnomalies_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    _estimateform.frmGantt = Nothing
End Sub

Public Sub New(ByVal estimateform As frmEstimate)
    InitializeComponent()
    Me._estimateform = estimateform    '    Initialize Temp Var
End Sub

Private Sub frmDisplayAnomalies_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    'initialisations de la listView
    RepaintLineColor(LstFiles)
End Sub


'**************************************
'***********METHODES*******************
'**************************************

#Region "METHODES"

    Private Sub LstFiles_DoubleClick(sender As Object, e As EventArgs) Handles LstFiles.DoubleClick
        Dim SelectedItem As ListViewItem = Nothing

        If LstFiles.SelectedItems.Count > 0 Then
            SelectedItem = LstFiles.SelectedItems(0)
            ' SubItems(1) must hold an integer line number and SubItems(3) the target text. A
            ' non-numeric line makes CInt throw, and the Catch shows that message.
            Try

                'sélectionner la feuille DE COUTS pour devis courant
                _estimateform.Select()

                'Passer en mode Selection cellule , colonne 5
                'Position sur cellule active 
                If _estimateform.WhereAmI(False, False) = "M" Then
                Else
                    ' The cursor move works on the minute sheet, so switch to it unless WhereAmI
                    ' already reports "M".
                    _estimateform.SwitchToMinutes(False, False)
                End If

                'Déplacer le curseur
                Dim target As String = _estimateform.MoveCursorToMinuteRowColumn(SelectedItem.SubItems(3).Text.Trim, CInt(SelectedItem.SubItems(1).Text.Trim), "LineNumber")
                ' A non-empty result is a message, and the row is then not marked as visited.
                If target <> "" Then
                    MdlCommonQDV.MsgBox(target, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    Exit Try
                End If

                SelectedItem.BackColor = Color.Beige

            Catch ex As System.Exception
                MdlCommonQDV.MsgBox(ex.Message, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Finally
                ' This runs even after Exit Try, so focus always comes back to this dialog.
                MyBase.Select()
            End Try
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

#End Region

    ''' <summary>
    ''' Rows alternate starting with Window: rows 0 and 2 get Window, rows 1 and 3 get AliceBlue.
    ''' </summary>
    Private Sub RepaintLineColor(ByRef List As ListView)
        Dim paintodd As Boolean
        With List
            For ity = 0 To .Items.Count - 1
                If paintodd Then
                    .Items(ity).BackColor = Color.AliceBlue
                Else
                    .Items(ity).BackColor = SystemColors.Window
                End If
                paintodd = Not paintodd
            Next
        End With
    End Sub

    ' this class paste the 2 cell values and compare them
    Public Class ListViewItemComparer
        Implements IComparer
        Private col As Integer
        Private order As SortOrder
        Public Sub New()
            col = 0
            order = SortOrder.Ascending
        End Sub

        Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
            col = column
            Me.order = order
        End Sub

        ' paste here the rule to compare teh 2 values
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim returnVal As Integer = -1
            ' This is a text comparison, so numbers order as strings: "10" sorts before "9".
            returnVal = [String].Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)

            ' Determine whether the sort order is descending.
            If order = SortOrder.Descending Then
                ' Invert the value returned by String.Compare.
                returnVal *= -1
            End If
            Return returnVal
        End Function
    End Class

    ''' <summary>
    ''' -1 means no column has been sorted yet, so the first click on any column sorts ascending.
    ''' </summary>
    Dim sortColumn As Integer = -1

    ''' <summary>
    ''' A new column starts ascending and a repeated click on the same column toggles the order.
    ''' Assigning ListViewItemSorter re-sorts the list, so the final order comes from the new
    ''' comparer and not from the Sort call before it.
    ''' </summary>
    Private Sub LstFiles_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles LstFiles.ColumnClick
        If (e.Column <> sortColumn) Then
            ' Set the sort column to the new column.
            sortColumn = e.Column
            ' Set the sort order to ascending by default.
            LstFiles.Sorting = Windows.Forms.SortOrder.Ascending
        Else
            ' Determine what the last sort order was and change it.
            If LstFiles.Sorting = Windows.Forms.SortOrder.Ascending Then
                LstFiles.Sorting = Windows.Forms.SortOrder.Descending
            Else
                LstFiles.Sorting = Windows.Forms.SortOrder.Ascending
            End If
        End If

        ' Call the sort method to manually sort.
        LstFiles.Sort()
        ' Set the ListViewItemSorter property to a new ListViewItemComparer
        ' object to setup the sort order.
        LstFiles.ListViewItemSorter = New ListViewItemComparer(e.Column, LstFiles.Sorting)

    End Sub

#End Region

End Class
End Namespace
