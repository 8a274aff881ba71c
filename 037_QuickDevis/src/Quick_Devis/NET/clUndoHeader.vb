' Ties an undo/redo history to one estimate form, passing the application's undo and redo menu
' commands to the base class and refreshing the form's report display reference after every undo
' or redo.
Imports MelneRia
Imports LorsaTroAPI
Imports Elegant.Ui
Namespace Quick_Devis.NET
Public Class clUndoHeader
    Inherits clUndoBase2

#Region "Variables"
    Private frmEstimate As frmEstimate
#End Region

    Friend Sub New(frmEstimate As frmEstimate)
        MyBase.New(frmEstimate, Nothing, Nothing, ApplicationCommands.UndoMenu, ApplicationCommands.RedoMenu)
        Me.frmEstimate = frmEstimate
    End Sub

    Protected Overrides Sub AfterUndoRedo(data As Object)
        MyBase.AfterUndoRedo(data)
        Me.frmEstimate.clReports.AdaptDisplayReference()
    End Sub

End Class
End Namespace
