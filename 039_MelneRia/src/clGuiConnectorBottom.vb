' Connects the bottom workbook views of an estimate. The constructor picks the estimate view from
' the workbook view's control name, and PasteNames offers that view's values in a paste-name
' dialog at the active cell.
Option Explicit On 
Option Strict On

Imports IxdazaAPI.Api

Public Class clGuiConnectorBottom

    Inherits clGuiConnector
    Private estimate As QDAPI.Estimate
    Private View As QDAPI.Estimate.View
    Public Sub New(ByVal estimate As QDAPI.Estimate, ByVal mainform As Elegant.Ui.MainForm, ByVal wbview As MyWorkbookView, ByVal clUndo As clUndoBase2, ByVal SetCurrentConnector As SetCurrentConnectorDelegate)
        MyBase.New(estimate.MyAPI, mainform, wbview, clUndo, "XLTempBottom.xlsx", True, SetCurrentConnector)
        Me.estimate = estimate
        ' An unmatched view name leaves View at its default enum value.
        Select Case wbview.Name
            Case "wbViewMinutesBottom" : View = QDAPI.Estimate.View.Minutes
            Case "wbViewNomenBottom" : View = QDAPI.Estimate.View.Nomen
            Case "wbViewWBSMinutesBottom" : View = QDAPI.Estimate.View.WBSminutes
            Case "wbViewGanttBottom" : View = QDAPI.Estimate.View.Gantt
        End Select
    End Sub

    Public Overrides Sub PasteNames(Optional ByVal Filters As frmNameManager.namefilters() = Nothing, Optional ByVal globalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Nothing, Optional ByVal ExcludeReportNames As Boolean = False, Optional ByVal SetReferences() As String = Nothing, Optional ByVal AllowProgressStatement As Boolean = False)
        ' Only globalVars is used; the other filter arguments have no effect here.
        Dim dic As Dictionary(Of String, Object) = estimate.GetValuesForPasteName(View, globalVars)
        Dim frm As New frmPasteName(wbview.ActiveCell, dic, commandLauncher, False)
        frm.ShowDialog()
        frm.Dispose()
        ' Marked as changed whether or not anything was pasted in the dialog.
        ChangesDone = True
    End Sub

End Class
