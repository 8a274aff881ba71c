Imports System.IO

''' <summary>
''' Asks which master estimate a new estimate starts from. The masters are the entries of the
''' common settings, each "file name" TAB "full path"; "Use basic" starts from a blank estimate.
''' </summary>
Public Class frmEstimateSelect

    Public Enum SelectResult
        Cancel
        CreateNewEstimate
        CreateNewEstimateFromMaster
    End Enum

    ''' <summary>
    ''' Full path of the chosen master; empty for a blank estimate or when cancelled.
    ''' </summary>
    Public Property SelectedMaster As String = ""

    ''' <summary>
    ''' Without masters the dialog is not shown and a blank estimate is created.
    ''' </summary>
    Public Property Result As SelectResult = SelectResult.CreateNewEstimate

    Public Sub New(ListOfMasterEstimates As List(Of String))
        InitializeComponent()

        Me.Text = My.Resources.EstimateSelect_Caption
        lblPrompt.Text = My.Resources.EstimateSelect_Msg_SelectMaster
        NameColumnHeader.Text = My.Resources.EstimateSelect_MasterEstimate
        FileColumnHeader.Text = My.Resources.EstimateSelect_AssociatedFile
        btnUseSelected.Text = My.Resources.EstimateSelect_UseSelected
        btnUseBasic.Text = My.Resources.EstimateSelect_UseBasic
        btnCancel.Text = My.Resources.BUTTON_CANCEL

        If ListOfMasterEstimates IsNot Nothing Then
            For Each entry As String In ListOfMasterEstimates
                Dim parts As String() = entry.Split(vbTab)
                Dim fullPath As String = parts(parts.Length - 1).Trim
                Dim name As String = If(parts.Length > 1, parts(0).Trim, Path.GetFileNameWithoutExtension(fullPath))
                If fullPath = "" Then Continue For
                With lwMasters.Items.Add(name)
                    .SubItems.Add(fullPath)
                    .Tag = fullPath
                End With
            Next
        End If
        If lwMasters.Items.Count > 0 Then lwMasters.Items(0).Selected = True
    End Sub

    Public ReadOnly Property DialogNeeded As Boolean
        Get
            Return lwMasters.Items.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' The same list, offered to pick one of the user's own estimates.
    ''' </summary>
    Public Sub AdaptToSelectMyEstimate()
        Me.Text = My.Resources.EstimateSelect_SelectMyEstimate
        lblPrompt.Text = My.Resources.EstimateSelect_SelectedMasterOrMyEstimate
    End Sub

    Private Sub btnUseSelected_Click(sender As Object, e As EventArgs) Handles btnUseSelected.Click
        If lwMasters.SelectedItems.Count = 0 Then
            MsgBox(My.Resources.EstimateSelect_Msg_SelectMaster, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Exit Sub
        End If
        SelectedMaster = CStr(lwMasters.SelectedItems(0).Tag)
        Result = SelectResult.CreateNewEstimateFromMaster
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnUseBasic_Click(sender As Object, e As EventArgs) Handles btnUseBasic.Click
        SelectedMaster = ""
        Result = SelectResult.CreateNewEstimate
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lwMasters_DoubleClick(sender As Object, e As EventArgs) Handles lwMasters.DoubleClick
        btnUseSelected_Click(sender, e)
    End Sub

    Private Sub frmEstimateSelect_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing by Cancel or the window's close box creates nothing.
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then
            SelectedMaster = ""
            Result = SelectResult.Cancel
        End If
    End Sub

End Class
