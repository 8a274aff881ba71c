' Declares, inside the MainForm partial class, plain holder types and delegate signatures for menu
' customisation, macro insertion and printing, plus a designer-visible horizontal panel.
' CustomizedMenus and MacroInfo give every string field an empty-string default, so a new instance
' holds no Nothing strings. PrintObject gathers a worksheet, workbook, Gantt and estimate with
' delegates for getting worksheets, reading and storing page settings, and asking whether auto
' preview is allowed.
Imports System.ComponentModel

Imports QDAPI
Imports LorsaTro.Common

Imports SpreadsheetGear
Imports Elegant.Ui.QDV
Imports KS.Gantt

Partial Public Class MainForm

	Inherits System.Windows.Forms.Form
	Implements IProgressStatus,
             ImacrosMDIMenus,
             IGuiInterface,
             IMyWWMainform



#Region "Custom RT Controls"
#End Region
#Region "Combos"

#End Region

       Public Class CustomizedMenus
           Public Password As String = ""
           ''' <summary>
           ''' The list is created with each instance, so entries can be added at once without a
           ''' Nothing check.
           ''' </summary>
           Public FullyHiddenMenus As New List(Of String) ' ie: ctbMERGE_UNMERGE
       End Class

       Public Class MacroInfo
           Public MacroSource As String = ""
           Public Description As String = ""
           Public Publisher As String = ""
           Public Comment As String = ""
           Public MenuName As String = ""
           Public MenuTooltip As String = ""
           Public InsideControl As String = ""
           Public AfterControl As String = ""
           ''' <summary>
           ''' Both separator flags start False, so no separator is requested unless one is set.
           ''' </summary>
           Public AddSeparatorBefore As Boolean = False
           Public AddSeparatorAfter As Boolean = False
           Public AfterInsertionMessage As String = ""
           Public TargetFile As String = "" ' XLAM or DOCM file
           Public SmallImage As Byte() = Nothing
           Public LargeImage As Byte() = Nothing

       End Class

#Region "Event delegates"

	''' <summary>
	''' These four delegates type PrintObject's callback fields, so a PrintObject carries its
	''' worksheet and page-setting logic as calls rather than code.
	''' </summary>
	Public Delegate Function GetPageSettings(ByVal sheet As IWorksheet) As OurPageSettings
	Public Delegate Function GetWorkSheet(ByVal Name As String, ByVal PageSettings As OurPageSettings) As IWorksheet
	Public Delegate Sub StorePageSettings(ByVal sheet As IWorksheet, ByVal PageSettings As OurPageSettings)
	Public Delegate Sub GanttChanged()
	Public Delegate Function AutoPreviewAllowed() As Boolean

	''' <summary>
	''' Each handler passes a sender, or a message, together with a single typed value.
	''' </summary>
	Public Delegate Sub MyMainformCreatedEventHandler(sender As MainForm, e As EventArgs)
	Public Delegate Sub ZoomFactorChangedEventHandler(sender As Object, ZoomFactor As Integer)
	Public Delegate Sub ColorClickedEventHandler(sender As Object, clr As Color)
	Public Delegate Sub bgworkerEndedEventHandler(message As String)
#End Region

	''' <summary>
	''' As a structure it is copied on assignment, so changing a copy leaves the original's
	''' Landscape untouched.
	''' </summary>
	Public Structure PageSettings
		Public Landscape As Boolean
	End Structure

	''' <summary>
	''' Being Private, only code within MainForm can use it; it holds a control with the separators
	''' placed before and after it.
	''' </summary>
	Private Structure ControlsForExtendedFeatures
		Public Control As Control
		Public SeparatorBefore As Separator
		Public SeparatorAfter As Separator
	End Structure

	''' <summary>
	''' There is no constructor, so every field starts as Nothing or False until set.
	''' </summary>
	Public Class PrintObject
		Public Name As String
		Public WorkSheet As IWorksheet
		Public Printables As List(Of IPrintable)
		Public Workbook As IWorkbook
		Public Gantt As Gantt
		Public GetWorksheetCallBack As GetWorkSheet
		Public StorePageSettingsCallBack As StorePageSettings
		Public GetPageSettingsCallBack As GetPageSettings
		Public estimate As Estimate
		Public PageSettings As OurPageSettings
		Public AllowPathInHeaders As Boolean
		Public AutoPreviewAllowedCallback As AutoPreviewAllowed
	End Class

End Class

' -----------------------------------------------------------------------------------------
<ToolboxItem(True)>
Public Class HorizontalLayoutPanel

	Inherits ControlStrip

	''' <summary>
	''' Flow direction is set after the base constructor has run.
	''' </summary>
	Public Sub New()
		MyBase.New
		Me.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
		SetStyleEx(ControlStylesEx.VerticalLayout, True)
	End Sub

End Class
