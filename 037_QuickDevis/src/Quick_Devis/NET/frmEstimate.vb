' Lets macros and API callers drive the estimate window. They can switch tabs, select cells in the
' workbook control of the current view and translate the view code from WhereAmI into a QDVView
' value. They can also commit a typed entry through that view's own EndEdit handler and forward
' row and sheet commands to CurrentConnector. Methods that change the selection return
' GetViewAndContext, which reads clGuiWrapper.ContextInfo. The sheet and row commands do nothing
' while CurrentConnector is Nothing, and SetCurrentConnector assigns it only for command-line or
' microservice usage.
Imports Dispatcher
Imports Elegant.Ui
Imports QDAPI
Imports QDAPI.Common
Imports QDVUserAPI
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
	Inherits System.Windows.Forms.Form
	Implements MelneRia.IEstimateOptions
	Implements IMacrosFrmEstimate
	Implements IExecutionContextProvider
	Friend WithEvents ColorDialog1 As Elegant.Ui.ColorDialog

	''' <summary>
	''' For any usage other than APICommandLine or APIMicroservice, the call is ignored and the
	''' existing connector stays as it was.
	''' </summary>
	Public Sub SetCurrentConnector(CurrentConnector As MelneRia.clGuiConnector)
		Dim method As Common.Usage = UsageOfAPI()
		If method = Common.Usage.APICommandLine OrElse method = Common.Usage.APIMicroservice Then
			Me.CurrentConnector = CurrentConnector
		Else : End If
	End Sub

	''' <summary>
	''' Tabs maps a view name to a tab index. When the name is unknown, or its tab is already
	''' selected, an empty ContextInfo comes back instead of the current context. For example, if
	''' Tabs(View) is 2 and SelectedIndex is 2, Changed stays False.
	''' </summary>
	Public Function SelectMainView(View As String) As Common.ContextInfo Implements IMacrosFrmEstimate.SelectMainView
		'Current View MUST MATCH
		Dim Changed As Object = False
		Dim EstimateTab As Object = -1
		Logger.LogEventToAzure("before Tabs.ContainsKey")
		Logger.LogEventToAzure("tab nothing " & (Tabs Is Nothing).ToString())
		If Tabs.ContainsKey(View) Then
			Logger.LogEventToAzure("after Tabs.ContainsKey")
			Logger.LogEventToAzure("TabControl1 nothing " & (TabControl1 Is Nothing).ToString())
			' Reading Handle creates the tab control's window handle if it does not exist yet,
			' before SelectedIndex is read and later set.
			Dim h As IntPtr = TabControl1.Handle
			EstimateTab = Tabs(View)
			Changed = EstimateTab <> TabControl1.SelectedIndex
		End If
		If Changed Then
			Logger.LogEventToAzure("in SelectMainView changed")
			TabControl1.SelectedIndex = EstimateTab
			Return GetViewAndContext()
		Else
			Return New Common.ContextInfo()
		End If
	End Function
	''' <summary>
	''' A single cell is a range whose start and end corners are the same row and column.
	''' </summary>
	Public Function SelectCell(Sheet As String, Row As Integer, Column As Integer) As Common.ContextInfo
		Return SelectRange(Sheet, Row, Column, Row, Column)
	End Function
	''' <summary>
	''' The view code from WhereAmI(True) chooses the workbook control and worksheet. Sheet is used
	''' only for the overhead view "O"; every other branch uses a fixed worksheet index and ignores
	''' it.
	''' </summary>
	Public Function SelectRange(Sheet As String, StartRow As Integer, StartColumn As Integer, EndRow As Integer, EndColumn As Integer) As Common.ContextInfo Implements IMacrosFrmEstimate.SelectRange
		Dim View As String = WhereAmI(True)
		Select Case View
			' Views "A" and "B" share wbViewBoQ and differ only in worksheet, index 0 versus 1.
			Case "A"
				wbViewBoQ.Select()
				wbViewBoQ.ActiveWorkbook.Worksheets(0).Select()
				wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(StartRow, StartColumn, EndRow, EndColumn).Select()
			Case "B"
				wbViewBoQ.Select()
				wbViewBoQ.ActiveWorkbook.Worksheets(1).Select()
				wbViewBoQ.ActiveWorkbook.Worksheets(1).Cells(StartRow, StartColumn, EndRow, EndColumn).Select()
			' C1, P1, PRC, PR, PSK and R select nothing, yet the current context is still returned
			' below.
			Case "C1"

			Case "C2"
				wbViewWBSMinutes.Select()
				wbViewWBSMinutes.ActiveWorkbook.Worksheets(0).Select()
				wbViewWBSMinutes.ActiveWorkbook.Worksheets(0).Cells(StartRow, StartColumn, EndRow, EndColumn).Select()
			Case "M"
				wbViewMinutes.Select()
				wbViewMinutes.ActiveWorkbook.Worksheets(0).Select()
				wbViewMinutes.ActiveWorkbook.Worksheets(0).Cells(StartRow, StartColumn, EndRow, EndColumn).Select()
			Case "N"
				wbViewNomen.Select()
				wbViewNomen.ActiveWorkbook.Worksheets(0).Select()
				wbViewNomen.ActiveWorkbook.Worksheets(0).Cells(StartRow, StartColumn, EndRow, EndColumn).Select()
			Case "O"
				wbViewOverhead.Select()
				wbViewOverhead.ActiveWorkbook.Worksheets(Sheet).Select()
				wbViewOverhead.ActiveWorkbook.Worksheets(Sheet).Cells(StartRow, StartColumn, EndRow, EndColumn).Select()
			Case "P1"

			Case "P2"
				wbViewGantt.Select()
				wbViewGantt.ActiveWorkbook.Worksheets(0).Select()
				wbViewGantt.ActiveWorkbook.Worksheets(0).Cells(StartRow, StartColumn, EndRow, EndColumn).Select()
			Case "PRC"

			Case "PR"

			Case "PSK"

			Case "R"
		End Select
		Return GetViewAndContext()
	End Function

	Public Function GetViewAndContext() As Common.ContextInfo Implements IMacrosFrmEstimate.GetViewAndContext
		Return clGuiWrapper.ContextInfo
	End Function
	''' <summary>
	''' Each single-letter view code maps to one QDVView value. The report view "R" is refined using
	''' the current report header and, for the main report, its report type.
	''' </summary>
	Public Function GetView() As Common.QDVView
		Dim View As String = WhereAmI(True, True)
		Select Case View
			Case "A"
				Return Common.QDVView.BoQ
			Case "B"
				Return Common.QDVView.Quantity
			Case "C1"
				Return Common.QDVView.WBS
			Case "C2"
				Return Common.QDVView.WBSDetails
			Case "D"
				Return Common.QDVView.GlobalRatios
			Case "H"
				Return Common.QDVView.SubLot
			Case "M"
				Return Common.QDVView.Minutes
			Case "N"
				Return Common.QDVView.Nomenclature
			Case "O"
				Return Common.QDVView.Chargeout
			Case "P1"
				Return Common.QDVView.ChargeoutIndexation
			Case "P2"
				Return Common.QDVView.Gantt
			Case "PRC"
				Return Common.QDVView.ProjectReconciliation
			Case "PR"
				Return Common.QDVView.ProfitRiskAnalysis
			Case "PSK"
				Return Common.QDVView.ParametersUsedTheContext
			Case "R"
				Select Case clReports.Header
					Case clReportsBase.EHeader.MainReport
						Select Case clReports.ReportSettings.ReportType
							Case clReportSettings.ReportTypes.WBS
								' A WBS report with detailed rows counts as a WBS report; without
								' them it is reported as a BoQ report.
								If clReports.ReportSettings.ReportDetailedRows Then
									Return Common.QDVView.WBSReport
								Else
									Return Common.QDVView.BoQReport
								End If
							Case clReportSettings.ReportTypes.Minutes
								Return Common.QDVView.MinutesReport
							Case clReportSettings.ReportTypes.Nomenclatures
								Return Common.QDVView.NomenclaturesReport
							Case clReportSettings.ReportTypes.Overhead
								Return Common.QDVView.OverheadReport
							Case clReportSettings.ReportTypes.Pivot
								Return Common.QDVView.PivotTableView
							Case clReportSettings.ReportTypes.CallOffContract
								Return Common.QDVView.CallOffContractView
							' Report types not listed here are treated as BoQ reports.
							Case Else
								Return Common.QDVView.BoQReport
						End Select
					Case clReportsBase.EHeader.FirstHeader
						Return Common.QDVView.TitleReport
					Case clReportsBase.EHeader.NextHeader
						Return Common.QDVView.FollowingHeaderTableReport
					Case clReportsBase.EHeader.BottomHeader
						Return Common.QDVView.BottomTableReport
					Case clReportsBase.EHeader.OptionHeader
						Return Common.QDVView.OptionReport
					Case clReportsBase.EHeader.WBSBottomHeader
						Return Common.QDVView.WBSBottomTableReport
				End Select
			Case Else
				Return Common.QDVView.WhereAmI
		End Select
	End Function
	''' <summary>
	''' Entry is passed ByRef, so a view handler may rewrite it before it is stored. The result
	''' tells the caller whether the edit was accepted.
	''' </summary>
	Public Function EndEdit(ByRef Entry As String) As Boolean Implements IMacrosFrmEstimate.EndEdit
		Dim Sheet As String = WhereAmI(True)
		Logger.LogEventToAzure("WhereAmI: " & WhereAmI())
		Select Case Sheet
			Case "A", "B"
				With wbViewBoQ.ActiveCell
					Dim r As Integer = .Row
					Dim c As Integer = .Column
					Dim f As Object = .Value
				End With
				Logger.LogEventToAzure("wbViewBoQ.ActiveCell.Row " & wbViewBoQ.ActiveCell.Row)
				Logger.LogEventToAzure("wbViewBoQ.ActiveCell.Column " & wbViewBoQ.ActiveCell.Column)
				Logger.LogEventToAzure("wbViewBoQ.ActiveCell.AllowEdit " & wbViewBoQ.ActiveCell.AllowEdit)
				' Cells the grid marks as not editable are rejected before the BoQ logic runs.
				If wbViewBoQ.ActiveCell.AllowEdit = False Then
					Return False
				End If
				Dim Cancel As Boolean = False
				' EndEditBOQ can veto the entry by setting Cancel. Only when it does not does the
				' text reach the cell.
				clBoq.EndEditBOQ(wbViewBoQ.ActiveCell.Row, wbViewBoQ.ActiveCell.Column, Entry, Cancel, False, "", Nothing, False, False)
				Logger.LogEventToAzure("Cancel: " & Cancel)
				If Not Cancel Then
					Logger.LogEventToAzure(" wbViewBoQ.ActiveCell.Locked: " & wbViewBoQ.ActiveCell.Locked)
					' A locked cell still yields True when not cancelled, but nothing is written
					' to it.
					If wbViewBoQ.ActiveCell.Locked = False Then
						If Entry.StartsWith("=") Then
							' Skipping an identical formula avoids rewriting the cell. For
							' example, Entry "=A1+1" over an existing "=A1+1" leaves the cell
							' untouched.
							If wbViewBoQ.ActiveCell.Formula <> Entry Then
								wbViewBoQ.ActiveCell.Formula = Entry
							End If
						Else
							' Text without a leading "=" is stored as a plain value, not parsed as
							' a formula.
							wbViewBoQ.ActiveCell.Value = Entry
						End If
					End If
				Else : End If
				Return Not Cancel
			Case "M"
				' The Minutes, Nomenclature, Gantt and WBS details views handle their own
				' validation and storage and return their own result.
				Return clMinutes.EndEdit(Entry, False, Nothing, Nothing, False)
			Case "N"
				Return clNomen.EndEdit(Entry, False)
			Case "P2"
				Return clGantt.EndEdit(Entry, False)
			Case "C2"
				Return clWBSMinutes.EndEdit(Entry, False)
			' Views without an edit handler report that no edit took place.
			Case Else
				Return False
		End Select
	End Function
	''' <summary>
	''' The connector's command handlers are invoked directly with Nothing as sender and arguments,
	''' acting as if the command had been executed.
	''' </summary>
	Public Sub HideRows() Implements IMacrosFrmEstimate.HideRows
		If CurrentConnector IsNot Nothing Then
			CurrentConnector.HideRows_Executed(Nothing, Nothing)
		End If
	End Sub
	Public Sub UnHideRows() Implements IMacrosFrmEstimate.UnHideRows
		If CurrentConnector IsNot Nothing Then
			CurrentConnector.UnhideRows_Executed(Nothing, Nothing)
		End If
	End Sub

	Public Sub HideSheet() Implements IMacrosFrmEstimate.HideSheet
		If CurrentConnector IsNot Nothing Then
			CurrentConnector.HideSheet_Executed(Nothing, Nothing)
		End If
	End Sub

	''' <summary>
	''' Without a connector, an empty list comes back rather than Nothing, so callers can iterate it
	''' without a null check.
	''' </summary>
	Public Function GetHiddenSheets() As List(Of String) Implements IMacrosFrmEstimate.GetHiddenSheets
		If CurrentConnector IsNot Nothing Then
			Return CurrentConnector.GetHiddenSheets()
		Else : Return New List(Of String)
		End If
	End Function

	''' <summary>
	''' SheetName is passed through unchecked; what happens for an unknown name is up to the
	''' connector.
	''' </summary>
	Public Sub UnhideSheet(SheetName As String) Implements IMacrosFrmEstimate.UnhideSheet
		If CurrentConnector IsNot Nothing Then
			CurrentConnector.UnhideSheet(SheetName)
		End If
	End Sub

	Public Sub RenameSheet() Implements IMacrosFrmEstimate.RenameSheet
		If CurrentConnector IsNot Nothing Then
			CurrentConnector.RenameSheet()
		End If
	End Sub

	Public Sub InsertSheet() Implements IMacrosFrmEstimate.InsertSheet
		If CurrentConnector IsNot Nothing Then
			CurrentConnector.InsertSheet()
		End If
	End Sub

	Public Sub DeleteSheet() Implements IMacrosFrmEstimate.DeleteSheet
		If CurrentConnector IsNot Nothing Then
			CurrentConnector.DeleteSheet()
		End If
	End Sub

End Class
End Namespace
