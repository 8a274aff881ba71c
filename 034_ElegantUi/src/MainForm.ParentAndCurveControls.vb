' Holds one group of the main form's controls as fields, declared WithEvents so that Handles
' clauses anywhere in the partial MainForm class can bind to their events.
Imports System.Drawing
Imports System.Windows.Forms
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.Threading
Imports Elegant.Ui.Enums
Imports Elegant.Ui.Extensions
Imports Elegant.Ui.QDV
Imports Elegant.Ui.Menus
Imports Elegant.Ui.Ribbon
Imports QDAPI

Imports System.Threading.Thread
Imports System
Imports System.ComponentModel

Imports Elegant.Ui.MyMessageBoxes

Imports QDVAnalytics
Imports LorsaTro.Common
Imports LorsaTro.Models
Imports Microsoft.VisualBasic

Partial Public Class MainForm

    Inherits System.Windows.Forms.Form
    Implements IProgressStatus
    Implements ImacrosMDIMenus
    Implements IGuiInterface
    Implements IMyWWMainform

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Assigning a new control to any of these WithEvents fields detaches Handles-bound handlers
    ''' from the previous instance and reattaches them to the new one.
    ''' </summary>
    Public WithEvents ButtonInsertParent2 As Button
    Public WithEvents ButtonDeleteParent2 As Button
    Public WithEvents ButtonCashFlowCurve As Button
    Public WithEvents ButtonArrangeItems As Button
    Public WithEvents PictureBoxCurve As PictureBox
    ''' <summary>
    ''' Private, unlike its neighbours, so only MainForm's own code can reach it.
    ''' </summary>
    Private WithEvents Separator112 As Separator
    Public WithEvents ToggleAssignParent As ToggleButton
    Public WithEvents Label3 As Label
    Public WithEvents Label12 As Label
    Public WithEvents Label13 As Label
    Public WithEvents LblTime As Label
#End Region

End Class
