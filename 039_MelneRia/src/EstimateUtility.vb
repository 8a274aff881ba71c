' Lets the user pick a master estimate file from a list through frmEstimateSelect, then checks
' that the chosen path exists on disk. The dialog is shown only when the caller asks for the
' select-my-estimate layout or when the form reports that a dialog is needed. A missing file
' produces a warning, worded according to fromProMo, and returns Cancel; otherwise the form's own
' result is returned.
Imports System.IO
Imports MelneRia.QdvEnums
Imports Excel = Microsoft.Office.Interop.Excel

Public Class EstimateUtility
    Public Shared Function SelectMasterTemplate(ListOfMasterEstimates As List(Of String), fromProMo As Boolean, ByRef masterFile As String, Optional adaptToSelectMyEstimate As Boolean = False) As frmEstimateSelect.SelectResult

        'Select the master template
        Using frm As New frmEstimateSelect(ListOfMasterEstimates)
            If (adaptToSelectMyEstimate) OrElse (frm.DialogNeeded) Then
                If (adaptToSelectMyEstimate) Then
                    frm.AdaptToSelectMyEstimate()
                End If
                frm.ShowDialog()
            End If
            ' masterFile is filled even when no dialog was shown, so the form's default selection
            ' is used in that case.
            masterFile = frm.SelectedMaster

            'Check existence
            If (Not masterFile = "") Then
                If Not File.Exists(masterFile) Then
                    If fromProMo Then
                        MsgBox(String.Format(My.Resources.TheSelectedMasterDoesNotExistPromo, masterFile), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Else
                        MsgBox(String.Format(My.Resources.TheSelectedMasterDoesNotExist, masterFile), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    End If

                    ' On this path masterFile still holds the path that does not exist.
                    Return MelneRia.frmEstimateSelect.SelectResult.Cancel
                End If
            End If

            ' An empty selection skips the existence check and returns the form's result
            ' unchanged.
            Return frm.Result
        End Using


    End Function
End Class
