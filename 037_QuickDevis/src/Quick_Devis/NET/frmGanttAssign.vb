' Dialog for assigning completion percentages to Gantt tasks in a two-column worksheet: task text
' in column 0, percent in column 1, with row 0 as the header. On load it builds a drop-down of
' known task IDs for column 0 and fills rows from the caller-supplied GanttImage. Each edit is
' checked in MyEndEdit. On OK a new GanttImage is built from the valid rows, so the caller reads
' it back only after DialogResult.OK.
Imports SpreadsheetGear
Namespace Quick_Devis.NET
Partial Public Class frmGanttAssign
    Private currentEstimate As QDAPI.Estimate
    Private GanttTaskKeys As Dictionary(Of String, QDAPI.Estimate.GanttInfo)
    Private GanttTaskIDs As Dictionary(Of String, String) 'TaskID to Key
    Private Sheet As SpreadsheetGear.IWorksheet
    Public GanttImage As QDAPI.GanttImage

    Private ValidationList As SortedList(Of Integer, List(Of String))

    Public Sub New(ByVal estimateForm As frmEstimate)
        Me.frmestimate = estimateForm
        Me.currentEstimate = estimateForm.MatchingEstimate
        InitializeComponent()
        Me.GanttView.ContextMenuStrip = Nothing
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.GanttImage = New QDAPI.GanttImage
        ' Row 0 holds the header, so data exists only when the used range covers more than one
        ' row.
        If Sheet.UsedRange.RowCount > 1 Then
            For i = 1 To Sheet.UsedRange.RowCount - 1
                Dim TextInGantt = Sheet.Cells(i, 0).Text
                ' Rows with unknown task text or a non-numeric percent are dropped without a
                ' message.
                If GanttTaskIDs.ContainsKey(TextInGantt) And IsNumeric(Sheet.Cells(i, 1).Value) Then
                    Dim GanttImg As New QDAPI.GanttImage.GanttImg
                    GanttImg.Percent = CDbl(Sheet.Cells(i, 1).Value)
                    ' GanttTaskIDs maps the task ID shown in the grid back to the task key.
                    GanttImg.Key = GanttTaskIDs.Item(TextInGantt)
                    GanttImg.TaskID = TextInGantt
                    Me.GanttImage.Tasks.Add(GanttImg)
                End If
            Next
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Localize()
        Me.Text = My.Resources.Resources.GanttAssign_Caption
        btnOK.Text = My.Resources.Resources.General_OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
        With Me.GanttView.ActiveWorksheet
            .Cells(0, 0).Value = My.Resources.Resources.Field_TaskInGantt
        End With
    End Sub
    Private Sub frmGanttAssign_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Both lookups are reloaded on each load, so the drop-down follows the estimate's current
        ' Gantt tasks.
        Me.GanttTaskKeys = currentEstimate.GetAllGanttTaskInfo(True, False, False)
        Me.GanttTaskIDs = currentEstimate.GetAllGanttTaskIDs(False)
        Dim All = New List(Of String)
        Dim GanntIDs = GanttTaskIDs.Keys.ToArray()
        All.AddRange(GanntIDs)
        ' The empty string is added so that a blank cell is a valid choice; after sorting it comes
        ' first in the list.
        If Not All.Contains("") Then
            All.Add("")
        End If
        All.Sort()
        Me.ValidationList = New SortedList(Of Integer, List(Of String))
        ' Only column 0 gets a list, so ValidationCheck lets any column 1 entry through.
        ValidationList.Add(0, All)
        Me.GanttView.BackgroundCalculation = False
        Me.GanttView.ValidationList = MelneRia.MyWorkbookView.ConvertToValidationListInfos(ValidationList)
        Dim viewBehavior = Me.GanttView.GetBehavior
        viewBehavior.OwnEdit = True
        Me.GanttView.SetBehavior(viewBehavior)
        Sheet = GanttView.ActiveWorksheet
        'Set up
        Dim i = 1
        ' GanttImage must be assigned before the form loads, because its tasks seed the grid here.
        For Each task As QDAPI.GanttImage.GanttImg In Me.GanttImage.Tasks

            ' Tasks whose key has no Gantt info are skipped and take no row, so the filled rows
            ' stay contiguous from row 1.
            If GanttTaskKeys.ContainsKey(task.Key) Then
                Sheet.Cells(i, 0).Value = GanttTaskKeys(task.Key).TextInGantt
                Sheet.Cells(i, 1).Value = task.Percent
                i += 1
            End If


        Next


        Localize()
    End Sub

    Private Sub GanttView_MyEndEdit(ByVal sender As MelneRia.MyWorkbookView, ByVal e As MelneRia.MyWorkbookView.myEventParams) Handles GanttView.MyEndEdit
        ' A non-empty entry in a listed column must match a list item exactly, or the edit is
        ' cancelled.
        If e.entry <> "" AndAlso ValidationCheck(GanttView.ActiveCell.Column, e.entry) = False Then
            e.cancel = True
        Else
            If GanttView.ActiveCell.Column = 1 Then
                If IsNumeric(e.entry) Then
                    Dim percentValue As Double = CDbl(e.entry)
                    ' Only numbers from 0 to 100 inclusive are written to the cell; for example,
                    ' 42.5 is stored, while 150 only shows the warning.
                    If percentValue >= 0 And percentValue <= 100 Then
                        GanttView.ActiveCell.Value = percentValue
                    Else
                        MdlCommonQDV.MsgBox(My.Resources.Resources.Gantt_PercentLimits, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                Else
                    ' An empty entry is not numeric, so clearing a percent cell also shows this
                    ' warning.
                    MdlCommonQDV.MsgBox(My.Resources.Resources.Gantt_PercentLimits, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                End If

            Else
                GanttView.ActiveCell.Value = e.entry
            End If

        End If
    End Sub
    Private Function ValidationCheck(ByVal column As Object, ByVal entryText As Object) As Boolean
        ' Columns without a validation list always pass; matching is an exact, case-sensitive
        ' string comparison.
        If Me.ValidationList.ContainsKey(CInt(column)) Then
            If Me.ValidationList(CInt(column)).Contains(CStr(entryText)) Then
                Return True
            End If
            MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_EnteredTextNotValid, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub frmGanttAssign_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        MelneRia.clHelp.GetHelp(Me, "View_Minutes", "")
        ' Setting Handled stops the help request from being passed on after the topic is shown.
        hlpevent.Handled = True
    End Sub
End Class
End Namespace
