Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoadSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components stays Nothing when the designer added no component that needs it, so it
            ' is checked before disposal.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form and its window handle are released even if
            ' disposing the component list throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer



    'We need to have a reference to the previously selected item because if user tries to change of selected item and the selected items contains changes, we give back the focus to the user


    'Variable that indicates in the process of changing the view we display a confirmation message or not

    'If we choose a source workbook for which settings to load, we store the information for that workbook





End Class
End Namespace
