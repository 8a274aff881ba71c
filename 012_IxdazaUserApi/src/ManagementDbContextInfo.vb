' Read-only snapshot of a selection: table, row, estimate with its version, and worksheet row, all
' fixed when the object is built.
Imports System.ComponentModel

Public Class ManagementDbContextInfo
    Public ReadOnly Property SelectedTableID As Integer = -1
    Public ReadOnly Property SelectedRowGuid As String = Nothing
    Public ReadOnly Property SelectedEstimateGuid As String = Nothing
    Public ReadOnly Property SelectedEstimateVersion As Integer = -1
    Public ReadOnly Property SelectedWorksheetRowNr As Integer = -1

    ''' <summary>
    ''' The constructor assigns all five values, so the -1 and Nothing initializers are always
    ''' replaced. The attribute only hides it from editor completion lists.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub New(selectedTableID As Integer, selectedRowGuid As String, selectedEstimateGuid As String, selectedEstimateVersion As Integer, selectedWorksheetRowNr As Integer)
        Me.SelectedTableID = selectedTableID

        Me.SelectedRowGuid = selectedRowGuid
        Me.SelectedEstimateGuid = selectedEstimateGuid
        Me.SelectedEstimateVersion = selectedEstimateVersion

        Me.SelectedWorksheetRowNr = selectedWorksheetRowNr
    End Sub
End Class
