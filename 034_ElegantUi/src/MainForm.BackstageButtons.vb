' Declares three Elegant.Ui button fields on MainForm as WithEvents, so methods with Handles
' clauses can bind to their events.
Option Explicit On


Imports DevExpress.XtraTreeList
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports System.Resources

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDV.IProgressStatus
    Implements QDAPI.ImacrosMDIMenus
    Implements QDAPI.IGuiInterface
    Implements LorsaTro.Common.IMyWWMainform

    ''' <summary>
    ''' Assigning a new control to a WithEvents field moves its Handles bindings from the old
    ''' control to the new one.
    ''' </summary>
    Private WithEvents BackstageViewButton3 As Elegant.Ui.BackstageViewButton
    Private WithEvents BackstageViewButton5 As Elegant.Ui.BackstageViewButton
    Private WithEvents Button51 As Elegant.Ui.Button


End Class
