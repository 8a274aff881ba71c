''' <summary>
''' Dialog hosting the worksheet that EditMultiLanguageString fills and reads back. Its buttons set
''' Canceled, which the caller checks after ShowDialog returns. Its size is restored from module
''' settings on construction and saved on close, only when Settings was assigned.
''' </summary>
Public Class LocalizeUserStrings
    Friend Settings As QDAPI.QDVSettingsMain
    Friend Canceled As Boolean = False
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Canceled = True
        Me.Dispose()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        WorkbookView1.ActiveWorksheet.Cells(1, 1).Activate()
        Me.Canceled = False
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Marking the error handled keeps the view from showing its own error box.
    ''' </summary>
    Private Sub WorkbookView1_ShowError(sender As Object, e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles WorkbookView1.ShowError
        e.Handled = True
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        WorkbookView1.ActiveWorkbookSet.BackgroundCalculation = False
        ' Add any initialization after the InitializeComponent() call.
        If TypeOf QDAPI.Common.SingleAPI.QDVModuleSettings Is QDAPI.QDVSettingsManagement Then
        Else
            Settings = QDAPI.Common.SingleAPI.QDVModuleSettings
            ' A stored value of -1 means no saved size, so the designer size is kept.
            Me.Width = If(Settings.LocalizeUserStringWidth <> -1, Settings.LocalizeUserStringWidth, Me.Width)
            Me.Height = If(Settings.LocalizeUserStringHeight <> -1, Settings.LocalizeUserStringHeight, Me.Height)
        End If
        Me.Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Me.Bounds)
    End Sub

    Private Sub LocalizeUserStrings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If Settings IsNot Nothing Then
            Settings.LocalizeUserStringWidth = Me.Width
            Settings.LocalizeUserStringHeight = Me.Height
        End If
    End Sub
End Class
