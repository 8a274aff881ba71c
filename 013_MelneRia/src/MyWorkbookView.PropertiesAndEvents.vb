' Extends the SpreadsheetGear workbook view with designer-hidden settings, custom events and two
' helpers that turn per-column validation lists into ValidationListInfo maps and back. SetBehavior
' stores a ViewBehavior and then runs MyInit, which adds the hidden ShiftPanel and the
' bottom-right check box and wires the box to checkedchanged. The check box raises
' MyCheckBoxChecked or MyCheckBoxUnChecked when the user changes it, while SetCheckBox sets it
' silently through the DisableCheckEvents flag. Wheel input is routed by the behavior's
' OwnMouseWheel setting, so listeners can scroll rows themselves or leave it to the base view.
Imports SpreadsheetGear

Imports System.Windows.Forms
Imports QDAPI.Common
Imports LorsaTro.Common

Partial Public Class MyWorkbookView
	Inherits SpreadsheetGear.Windows.Forms.WorkbookView

	#Region "myProperties"

	''' <summary>
	''' Each property here is hidden from the designer's property grid and never written into
	''' designer-generated code, so its value is only set at run time. This one has a private
	''' getter, so outside code can set it but only the class can read it.
	''' </summary>
	<System.ComponentModel.Browsable(False)> _
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property VariablesForSetColumnForEditOutsideUsingF2 As Integer
		Private Get
			Return _VariablesForSetColumnForEditOutsideUsingF2
		End Get
		Set(value As Integer)
			_VariablesForSetColumnForEditOutsideUsingF2 = value
		End Set
	End Property

	<System.ComponentModel.Browsable(False)> _
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property MyCursor As Cursor

       <System.ComponentModel.Browsable(False)>
       <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
       Public Property ValidationList As SortedList(Of Integer, ValidationListInfo)

       <System.ComponentModel.Browsable(False)>
       <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
       Public Property StructuredList As SortedList(Of Integer, StructuredListInfo)


       <System.ComponentModel.Browsable(False)>
       <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
       Public Property AutoFillList As SortedList(Of Integer, AutoFillListInfo)

       <System.ComponentModel.Browsable(False)>
       <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
       Public Property CommandLauncher As clCommandLauncher

       ''' <summary>
       ''' Mainform and BottomView only wrap backing fields with no checks, so Nothing is accepted
       ''' and stored as is.
       ''' </summary>
       <System.ComponentModel.Browsable(False)> _
       <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
       Public Property Mainform As IMyWWMainform
           Get
               Return _iMyWWMainform
           End Get
           Set(value As IMyWWMainform)
               _iMyWWMainform = value
           End Set
       End Property

	<System.ComponentModel.Browsable(False)> _
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property estimate As QDAPI.Estimate


       <System.ComponentModel.Browsable(False)> _
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property IsEditSelectionWorkbook As Boolean

	<System.ComponentModel.Browsable(False)> _
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property BottomView As MyWorkbookView
		Get
			Return _Bottomview
		End Get
		Set(value As MyWorkbookView)
			_Bottomview = value
		End Set
	End Property

       <System.ComponentModel.Browsable(False)>
       <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
       Public Property CallingForm As Object

       <System.ComponentModel.Browsable(False)>
       <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
       Public Property AllowSums As Boolean

#End Region

	Public Event MyDragDrop As MyDragDropEventHandler

	Public Event MyMouseWheel As MyMouseWheelEventHandler
	Public Event MyDelete As MyDeleteEventHandler
	Public Event MyEndEdit As MyEndEditEventHandler
	Public Event MySearchNext As MySearchNextEventHandler
	Public Event MyArrowHandling As MyArrowHandlingEventHandler
	Public Event MyDoubleClick As MyDoubleClickEventHandler
	Public Event MyDragDropCompleted As MyDragDropCompletedEventHandler
	Public Event MyCheckBoxChecked As MyCheckBoxCheckedEventHandler
       Public Event MyCheckBoxUnChecked As MyCheckBoxUnCheckedEventHandler
       Public Event MyEditEnabledChanged As MyEditEnabledChangedEventHandler
       Public Event MyEntireRowSelected As MyEntireRowSelectedEventHandler
       Public Event MyZoomChanged As MyZoomChangedEventHandler
       Public Event MyKeyPress As MyKeyPressEventHandler
	Public Event MyBeginEditWithTextBox As MyBeginEditWithTextBoxEventHandler


	''' <summary>
	''' Or evaluates both flags, and the result is True when either EditMode or ListMode is set.
	''' </summary>
	Public Function MyEditing() As Boolean
		Return EditMode Or ListMode
	End Function


	''' <summary>
	''' Places chkExtraWindow 18 pixels in from the view's bottom and right edges and sizes it 17 by
	''' 17. For a 400 by 300 view its corner lands at (382, 282). Its visibility follows
	''' Behavior.ShowCheckBox.
	''' </summary>
	Private Sub MyInit()

		AllowDrop = True
		ShiftPanel.Visible = False

		If Not Me.Controls.Contains(ShiftPanel) Then Me.Controls.Add(ShiftPanel)
		ShiftPanel.BorderStyle = BorderStyle.Fixed3D

		ShiftPanel.AllowDrop = False

		chkExtraWindow.Location = New System.Drawing.Point(Me.Width - 18, Me.Height - 18)
		chkExtraWindow.Height = 17
		chkExtraWindow.Width = 17
		chkExtraWindow.Visible = Me.Behavior.ShowCheckBox

		If Not Me.Controls.Contains(chkExtraWindow) Then
			Me.Controls.Add(chkExtraWindow)

			AddHandler chkExtraWindow.CheckedChanged, AddressOf checkedchanged
		End If

	End Sub

       ''' <summary>
       ''' Each column key maps to a List-kind entry with an empty delimiter that holds that
       ''' column's string list. A Nothing input gives Nothing, and an empty input gives an empty
       ''' map.
       ''' </summary>
       Public Shared Function ConvertToValidationListInfos(validationLists As SortedList(Of Integer, List(Of String))) As SortedList(Of Integer, ValidationListInfo)

           If validationLists Is Nothing Then Return Nothing
           Dim ret As New SortedList(Of Integer, ValidationListInfo)

           For Each iCol As Integer In validationLists.Keys
               Dim ValidationListInf As New ValidationListInfo
               ValidationListInf.ListKind = ValidationListKind.List
               ValidationListInf.ValuesDelimiter = ""
               ValidationListInf.ValidValues = validationLists(iCol)
               ret.Add(iCol, ValidationListInf)
           Next
           Return ret

       End Function

       ''' <summary>
       ''' Does the reverse of ConvertToValidationListInfos and keeps only ValidValues per column.
       ''' ListKind and ValuesDelimiter are dropped, so a round trip through both helpers comes back
       ''' as List kind with an empty delimiter, whatever they were before.
       ''' </summary>
       Public Shared Function ConvertToPlainValidationLists(validationListInfos As SortedList(Of Integer, ValidationListInfo)) As SortedList(Of Integer, List(Of String))

           If validationListInfos Is Nothing Then Return Nothing
           Dim ret As New SortedList(Of Integer, List(Of String))
           For Each iCol As Integer In validationListInfos.Keys
               ret.Add(iCol, validationListInfos(iCol).ValidValues)
           Next
           Return ret

       End Function

       ''' <summary>
       ''' DisableCheckEvents is set around the assignment so that checkedchanged exits at once.
       ''' Neither MyCheckBoxChecked nor MyCheckBoxUnChecked then fires for a change made in code,
       ''' while user clicks still raise them.
       ''' </summary>
       Public Sub SetCheckBox(checked As Boolean)

		DisableCheckEvents = True
		chkExtraWindow.Checked = checked
		DisableCheckEvents = False

	End Sub

	Public Sub ShowCheckBox(visible As Boolean)
		chkExtraWindow.Visible = visible
	End Sub



	''' <summary>
	''' Takes a CheckBox rather than Object, and VB's relaxed delegate conversion lets it attach to
	''' CheckedChanged. CheckedChanged fires only when Checked actually changes, so each toggle
	''' raises exactly one of the two events.
	''' </summary>
	Private Sub checkedchanged(sender As CheckBox, e As EventArgs)
		If DisableCheckEvents Then Exit Sub
		If sender.Checked Then
			RaiseEvent MyCheckBoxChecked(Me)
		Else
			RaiseEvent MyCheckBoxUnChecked(Me)
		End If

	End Sub

	Public Sub SetBehavior(behavior As ViewBehavior)

		Me.Behavior = behavior

		' MyInit reads Behavior.ShowCheckBox, so Behavior must be assigned first. ShiftPanel
		' and chkExtraWindow must already exist. Both controls and the CheckedChanged handler
		' are added only on the first call.
		MyInit()

	End Sub

	Public Function GetBehavior() As ViewBehavior

		Return Me.Behavior

	End Function

       ''' <summary>
       ''' With OwnMouseWheel on and Ctrl not held, the wheel delta becomes a row count for
       ''' MyMouseWheel listeners. With Ctrl held, or with OwnMouseWheel off, the base view handles
       ''' the wheel.
       ''' </summary>
       Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)

           Dim iscontrol As Boolean = Control.ModifierKeys.HasFlag(Keys.Control)
           If Me.Behavior.OwnMouseWheel AndAlso Not iscontrol Then
               ' Delta is divided as a Double and rounded into the Integer with ties to even. One
               ' downward notch (Delta -120) gives -1, which times -3 becomes 3 rows. A half notch
               ' of 60 gives 0.5, which rounds to 0 rows.
               Dim rows As Integer = e.Delta / 120
               Const MULTIPLIER As Integer = 3
               rows *= -1 * MULTIPLIER
               Dim WWde As New myEventParams
               WWde.deltarows = rows
               RaiseEvent MyMouseWheel(Me, WWde)
               ' A listener that sets handled stops the base view from also scrolling. Otherwise
               ' both the listener's action and the base scroll happen.
               If Not WWde.handled Then MyBase.OnMouseWheel(e)
           Else
               MyBase.OnMouseWheel(e)
               ' MyZoomChanged is raised after the base call, and only when Ctrl was held, whether
               ' OwnMouseWheel is on or off.
               If iscontrol Then RaiseEvent MyZoomChanged(Me)

           End If

       End Sub

       Protected Overrides Sub OnRangeChanged(e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)

           ' The base handler always runs first, before UsageOfAPI is checked.
           MyBase.OnRangeChanged(e)


		If UsageOfAPI = QDAPI.Common.Usage.SetColumnEditor Then


			' Environment.StackTrace returns the whole call stack as one string. Each Contains
			' test therefore matches any frame whose text includes the name, longer method names
			' included.
			Dim str As String = Environment.StackTrace

			If str.Contains("AutofitRowHeightInCondensed") Then Exit Sub
			If str.Contains("Initialize") Then Exit Sub
			If str.Contains("ReIndexWbs") Then Exit Sub
			If str.Contains("MoveOptionsInExpanded2") Then Exit Sub

		End If

	End Sub

   End Class
