' Mirrors a Windows Forms form as a JSON-ready DataClass snapshot so that, in web-server mode, a
' remote client can show and drive it instead of a native window. CtrlsToWebData walks the control
' tree into WebData and records each control by name in FormControls. Show or ShowDialog then send
' that snapshot as a SHOW_FORM_DATA action. The client's reply is deserialized back into WebData,
' and WebDataToCtrls writes it onto the live controls and runs the Click handler of the button
' that triggered the reply. ShowDialog repeats this round trip until the form is flagged closed,
' while non-modal forms get their replies through HandleEvent; outside web-server mode the calls
' fall through to the normal Form behaviour.
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports QDAPI.Common
Imports Dispatcher

Public Class WebForm
	Inherits Form
    ''' <summary>
    ''' Shared registry filled by Show: managed thread ID maps to dialog GUID maps to the non-modal
    ''' form shown under that ID. Access is guarded with SyncLock on this dictionary itself.
    ''' </summary>
    Public Shared dict As New Dictionary(Of Integer, Dictionary(Of Guid, WebForm))
    ''' <summary>
    ''' Shape of the snapshot sent to and deserialized from the client with Newtonsoft.Json. Every
    ''' control dictionary is keyed by the control's Name, so two controls with the same name share
    ''' one entry.
    ''' </summary>
    Public Class DataClass
		Public Text As String
		Public AcceptButton As String
		Public CancelButton As String
		Public Labels As New Dictionary(Of String, WebLabel)
		Public CheckBoxes As New Dictionary(Of String, WebCheckBox)
		Public RadioButtons As New Dictionary(Of String, WebRadiobutton)
		Public TextBoxes As New Dictionary(Of String, WebTextBox)
		Public CheckedListBoxes As New Dictionary(Of String, WebCheckedListBox)
		Public Buttons As New Dictionary(Of String, WebButton)
		Public HooverButtons As New Dictionary(Of String, WebHooverButton)
        ''' <summary>
        ''' Holds ListView data, reusing the WebCheckedListBox shape with only Text and Selected
        ''' filled in.
        ''' </summary>
        Public ListBoxes As New Dictionary(Of String, WebCheckedListBox)
        Public TreeViews As New Dictionary(Of String, WebTreeView)
    End Class


    ''' <summary>
    ''' Common state for every serialized control. Text and Enabled are copied from the control, and
    ''' Visible comes from the hidden flag rather than from the control.
    ''' </summary>
    Public Class WebControl
		Public Text As String
		Public Visible As Boolean = True
		Public Enabled As Boolean = True
		''' <summary>
		''' True when the control is listed in CallBackControls or, for buttons, check boxes and
		''' radio buttons, when a handler for its main event is attached.
		''' </summary>
		Public Callback As Boolean = False
	End Class

	Public Class WebRadiobutton
		Inherits WebControl
		Public [Checked] As Boolean = False
		''' <summary>
		''' Set to the parent container's Name, so radios in containers that share a name fall into
		''' one group.
		''' </summary>
		Public GroupName As String
	End Class

	Public Class WebCheckBox
		Inherits WebControl
		Public [Checked] As Boolean = False
	End Class

	Public Class WebListItem
		Public Text As String
		Public [Checked] As Boolean = False
        Public Selected As Boolean = False
    End Class

    Public Class WebCheckedListBox
        Inherits WebControl
        Public IsListBox As Boolean = False
        Public Items As New List(Of WebListItem)
    End Class

    Public Class WebNode
        ''' <summary>
        ''' Child nodes in the same order as the TreeNode collection, built recursively by FillTree.
        ''' </summary>
        Public Nodes As New List(Of WebNode)
        Public Text As String
        Public ToolTipText As String
        Public Selected As Boolean = False
    End Class

    Public Class WebTreeView
        Inherits WebControl
        Public Name As String
        Public Nodes As New List(Of WebNode)
    End Class


    Public Class WebButton
		Inherits WebControl

	End Class
	Public Class WebHooverButton
		Inherits WebButton
		''' <summary>
		''' Text of the control paired with this button in the form's HooverButtons map.
		''' </summary>
		Public HooverText As String
	End Class

	Public Class WebLabel
		Inherits WebControl
	End Class

    Public Class WebTextBox
        Inherits WebControl
    End Class

    ''' <summary>
    ''' Controls whose web entry gets Callback = True regardless of any attached handler.
    ''' </summary>
    Public CallBackControls As New List(Of Control)
	''' <summary>
	''' Maps a button to the control whose Text becomes its HooverText; a Label used as a value here
	''' is left out of WebData.Labels.
	''' </summary>
	Public HooverButtons As New Dictionary(Of Control, Control)
	''' <summary>
	''' Controls reported to the client as not visible, maintained by SetControlVisible; a hidden
	''' container hides everything beneath it in the snapshot.
	''' </summary>
	Private HiddenControls As New List(Of Control)
	''' <summary>
	''' Current snapshot: created on the first CtrlsToWebData call and replaced by each deserialized
	''' client reply.
	''' </summary>
	Private WebData As DataClass
	''' <summary>
	''' Live controls by name, filled during serialization; write-back can only reach controls that
	''' have been serialized at least once.
	''' </summary>
	Private FormControls As New Dictionary(Of String, Control)
	''' <summary>
	''' Set by the Closing handler or an aborted reply; it ends the ShowDialog loop.
	''' </summary>
	Private FormIsClosed As Boolean = False
	Private isDialog As Boolean = False
	Private isVisible As Boolean = False


	''' <summary>
	''' Reads the protected Events list of a control through reflection. Any reflection failure is
	''' swallowed and yields Nothing.
	''' </summary>
	Private Function GetEventHandlers(ctrl As System.Windows.Forms.Control) As System.ComponentModel.EventHandlerList
		Dim handlers As System.ComponentModel.EventHandlerList = Nothing
		Try
			Dim p19 As System.Reflection.PropertyInfo = GetType(System.Windows.Forms.Control).GetProperty("Events", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
			If Not p19 Is Nothing Then
				handlers = DirectCast(p19.GetValue(ctrl), System.ComponentModel.EventHandlerList)
			End If
		Catch ex As Exception
		End Try
		Return handlers
	End Function

	Private Function GetEventHandler(ctrl As System.Windows.Forms.Control, eventName As String) As System.Delegate
		Try
			Dim handlers As System.ComponentModel.EventHandlerList = GetEventHandlers(ctrl)

			' Looks up the static non-public key field named "Event" plus the event name, for
			' example "EventClick" for "Click"; its value is the key into the handler list.
			Dim f18 As System.Reflection.FieldInfo = GetType(System.Windows.Forms.Control).GetField("Event" & eventName, System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static)
			If Not f18 Is Nothing Then
				Dim o17 As Object = f18.GetValue(ctrl)
				' If the handler list is Nothing, this line throws and the Catch returns Nothing,
				' so callers treat every failure as "no handler".
				GetEventHandler = handlers.Item(o17)
			Else
				GetEventHandler = Nothing
			End If
		Catch ex As Exception
			GetEventHandler = Nothing
		End Try
	End Function
    ''' <summary>
    ''' Same lookup as GetEventHandler, but for the CheckedChanged key, which is searched on the
    ''' CheckBox type with hierarchy flattening.
    ''' </summary>
    Private Function GetEventHandlerForCheckBox(ctrl As System.Windows.Forms.CheckBox) As System.Delegate
        Try
            Dim handlers As System.ComponentModel.EventHandlerList = GetEventHandlers(ctrl)

            Dim f18 As System.Reflection.FieldInfo = GetType(System.Windows.Forms.CheckBox).GetField("EVENT_CHECKEDCHANGED", System.Reflection.BindingFlags.FlattenHierarchy Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Instance)
            If Not f18 Is Nothing Then
                Dim o17 As Object = f18.GetValue(ctrl)
                GetEventHandlerForCheckBox = handlers.Item(o17)
            Else
                GetEventHandlerForCheckBox = Nothing
            End If
        Catch ex As Exception
            GetEventHandlerForCheckBox = Nothing
        End Try

    End Function

    ''' <summary>
    ''' RadioButton counterpart of GetEventHandlerForCheckBox, using the same key field name on the
    ''' RadioButton type.
    ''' </summary>
    Private Function GetEventHandlerForRadioButton(ctrl As System.Windows.Forms.RadioButton) As System.Delegate
        Try
            Dim handlers As System.ComponentModel.EventHandlerList = GetEventHandlers(ctrl)

            Dim f18 As System.Reflection.FieldInfo = GetType(System.Windows.Forms.RadioButton).GetField("EVENT_CHECKEDCHANGED", System.Reflection.BindingFlags.FlattenHierarchy Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Instance)
            If Not f18 Is Nothing Then
                Dim o17 As Object = f18.GetValue(ctrl)
                GetEventHandlerForRadioButton = handlers.Item(o17)
            Else
                GetEventHandlerForRadioButton = Nothing
            End If
        Catch ex As Exception
            GetEventHandlerForRadioButton = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Recursively copies the state of every child of the given control into WebData. Hidden
    ''' carries down from hidden ancestors, so a control is marked hidden if it or any container
    ''' above it is in HiddenControls.
    ''' </summary>
    Private Sub CtrlsToWebData(control As Control, Hidden As Boolean)
        ' The form-level fields are captured only when WebData is first built; later calls keep
        ' the stored Text and Accept/Cancel names, while payloads read the form's current Text
        ' separately.
        If WebData Is Nothing Then
            WebData = New DataClass
            WebData.Text = Me.Text
            If Me.AcceptButton IsNot Nothing Then
                If TypeOf Me.AcceptButton Is Windows.Forms.Button Then
                    WebData.AcceptButton = DirectCast(Me.AcceptButton, Windows.Forms.Button).Name
                ElseIf TypeOf Me.AcceptButton Is Elegant.Ui.Button Then
                    WebData.AcceptButton = DirectCast(Me.AcceptButton, Elegant.Ui.Button).Name
                End If
            End If

            If Me.CancelButton IsNot Nothing Then
                If TypeOf Me.CancelButton Is Windows.Forms.Button Then
                    WebData.CancelButton = DirectCast(Me.CancelButton, Windows.Forms.Button).Name
                ElseIf TypeOf Me.CancelButton Is Elegant.Ui.Button Then
                    WebData.CancelButton = DirectCast(Me.CancelButton, Elegant.Ui.Button).Name
                End If
            End If
        End If

        ' Only direct children are visited here; recursion happens through the Case Else branch,
        ' so matched controls such as TreeView or TextBox never have their own children walked.
        For Each ctrl As Control In control.Controls
            Select Case True

                Case TypeOf ctrl Is Label
                    ' A label that serves as the hover partner of a button is skipped because its
                    ' text is already carried in that button's HooverText.
                    If Not HooverButtons.ContainsValue(ctrl) Then
                        If Not WebData.Labels.ContainsKey(ctrl.Name) Then WebData.Labels.Add(ctrl.Name, New WebLabel)
                        FillWebLabel(WebData.Labels(ctrl.Name), DirectCast(ctrl, Label), Hidden OrElse HiddenControls.Contains(ctrl))
                    End If
                Case TypeOf ctrl Is RadioButton
                    If Not WebData.RadioButtons.ContainsKey(ctrl.Name) Then WebData.RadioButtons.Add(ctrl.Name, New WebRadiobutton)
                    FillWebRadiobutton(WebData.RadioButtons(ctrl.Name), DirectCast(ctrl, RadioButton), Hidden OrElse HiddenControls.Contains(ctrl))
                Case TypeOf ctrl Is CheckBox
                    If Not WebData.CheckBoxes.ContainsKey(ctrl.Name) Then WebData.CheckBoxes.Add(ctrl.Name, New WebCheckBox)
                    FillWebCheckBox(WebData.CheckBoxes(ctrl.Name), DirectCast(ctrl, CheckBox), Hidden OrElse HiddenControls.Contains(ctrl))
                Case TypeOf ctrl Is Elegant.Ui.CheckBox
                    If Not WebData.CheckBoxes.ContainsKey(ctrl.Name) Then WebData.CheckBoxes.Add(ctrl.Name, New WebCheckBox)
                    FillWebCheckBox(WebData.CheckBoxes(ctrl.Name), DirectCast(ctrl, Elegant.Ui.CheckBox), Hidden OrElse HiddenControls.Contains(ctrl))
                Case TypeOf ctrl Is CheckedListBox
                    If Not WebData.CheckedListBoxes.ContainsKey(ctrl.Name) Then WebData.CheckedListBoxes.Add(ctrl.Name, New WebCheckedListBox)
                    FillWebCheckedListBox(WebData.CheckedListBoxes(ctrl.Name), DirectCast(ctrl, CheckedListBox), Hidden OrElse HiddenControls.Contains(ctrl))
                Case TypeOf ctrl Is ListView
                    If Not WebData.ListBoxes.ContainsKey(ctrl.Name) Then WebData.ListBoxes.Add(ctrl.Name, New WebCheckedListBox)
                    FillListBox(WebData.ListBoxes(ctrl.Name), DirectCast(ctrl, ListView), Hidden OrElse HiddenControls.Contains(ctrl))
                Case TypeOf ctrl Is TreeView
                    If Not WebData.TreeViews.ContainsKey(ctrl.Name) Then WebData.TreeViews.Add(ctrl.Name, New WebTreeView)
                    FillTreeView(WebData.TreeViews(ctrl.Name), DirectCast(ctrl, TreeView), Hidden OrElse HiddenControls.Contains(ctrl))
                ' A button registered as a key in HooverButtons goes to the HooverButtons
                ' dictionary; any other button goes to Buttons. The Elegant.Ui branch below
                ' applies the same rule.
                Case TypeOf ctrl Is Windows.Forms.Button
                    If HooverButtons.ContainsKey(ctrl) Then
                        If Not WebData.HooverButtons.ContainsKey(ctrl.Name) Then WebData.HooverButtons.Add(ctrl.Name, New WebHooverButton)
                        FillWebHooverButton(WebData.HooverButtons(ctrl.Name), DirectCast(ctrl, Windows.Forms.Button), Hidden OrElse HiddenControls.Contains(ctrl))
                    Else
                        If Not WebData.Buttons.ContainsKey(ctrl.Name) Then WebData.Buttons.Add(ctrl.Name, New WebButton)
                        FillWebButton(WebData.Buttons(ctrl.Name), DirectCast(ctrl, Windows.Forms.Button), Hidden OrElse HiddenControls.Contains(ctrl))
                    End If

                Case TypeOf ctrl Is Elegant.Ui.Button
                    If HooverButtons.ContainsKey(ctrl) Then
                        If Not WebData.HooverButtons.ContainsKey(ctrl.Name) Then WebData.HooverButtons.Add(ctrl.Name, New WebHooverButton)
                        FillWebHooverButton(WebData.HooverButtons(ctrl.Name), DirectCast(ctrl, Elegant.Ui.Button), Hidden OrElse HiddenControls.Contains(ctrl))
                    Else
                        If Not WebData.Buttons.ContainsKey(ctrl.Name) Then WebData.Buttons.Add(ctrl.Name, New WebButton)
                        FillWebButton(WebData.Buttons(ctrl.Name), DirectCast(ctrl, Elegant.Ui.Button), Hidden OrElse HiddenControls.Contains(ctrl))
                    End If

                Case TypeOf ctrl Is TextBox
                    If Not WebData.TextBoxes.ContainsKey(ctrl.Name) Then WebData.TextBoxes.Add(ctrl.Name, New WebTextBox)
                    FillWebTextBox(WebData.TextBoxes(ctrl.Name), DirectCast(ctrl, TextBox), Hidden OrElse HiddenControls.Contains(ctrl))
                ' Any other control, such as a panel or group box, is treated as a container and
                ' walked recursively. The control itself is not serialized.
                Case Else
                    CtrlsToWebData(ctrl, Hidden OrElse HiddenControls.Contains(ctrl))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Applies WebData to every known control, holding the triggering control back until last so
    ''' its Click handler sees every other value already updated. For example, with Invoker "btnOk",
    ''' all other controls are set first and then btnOk's Click runs.
    ''' </summary>
    Private Sub WebDataToCtrls(TriggeringControl As String)
		For Each ControlName In FormControls.Keys
			If ControlName <> TriggeringControl Then
                WebDataToCtrl(ControlName, False)
            End If
		Next
        WebDataToCtrl(TriggeringControl, True)
    End Sub

	''' <summary>
	''' Writes one control's web value back; names unknown in FormControls or absent from the
	''' matching WebData dictionary are ignored.
	''' </summary>
	Private Sub WebDataToCtrl(NameOfControl As String, IsTriggeringControl As Boolean)
		If Not FormControls.ContainsKey(NameOfControl) Then Exit Sub
		Dim ctrl = FormControls(NameOfControl)
		Select Case True
			Case TypeOf ctrl Is CheckBox AndAlso WebData.CheckBoxes.ContainsKey(NameOfControl)
				DirectCast(ctrl, CheckBox).Checked = WebData.CheckBoxes(NameOfControl).Checked
			Case TypeOf ctrl Is Elegant.Ui.CheckBox AndAlso WebData.CheckBoxes.ContainsKey(NameOfControl)
				If WebData.CheckBoxes(NameOfControl).Checked Then
					DirectCast(ctrl, Elegant.Ui.CheckBox).CheckState = CheckState.Checked
				Else
					DirectCast(ctrl, Elegant.Ui.CheckBox).CheckState = CheckState.Unchecked
				End If
			' Only a checked radio is applied: WinForms clears the other radios in the same
			' container when one is checked, so unchecked entries need no write.
			Case TypeOf ctrl Is RadioButton AndAlso WebData.RadioButtons.ContainsKey(NameOfControl)
				If WebData.RadioButtons(NameOfControl).Checked Then
					DirectCast(ctrl, RadioButton).Checked = True
				End If
			Case TypeOf ctrl Is TextBox AndAlso WebData.TextBoxes.ContainsKey(NameOfControl)
				DirectCast(ctrl, TextBox).Text = WebData.TextBoxes(NameOfControl).Text
			Case TypeOf ctrl Is CheckedListBox AndAlso WebData.CheckedListBoxes.ContainsKey(NameOfControl)
                Dim clb = DirectCast(ctrl, CheckedListBox)
                ' Items are matched by index, so the web list must have at least as many items as
                ' the control and in the same order, which holds when it came from
                ' FillWebCheckedListBox.
                For i = 0 To clb.Items.Count - 1
					clb.SetItemChecked(i, WebData.CheckedListBoxes(NameOfControl).Items(i).Checked)
                Next
            Case TypeOf ctrl Is ListView AndAlso WebData.ListBoxes.ContainsKey(NameOfControl)
                Dim lb = DirectCast(ctrl, ListView)
                ' Same index-matched copy as above, transferring only selection for ListView
                ' items.
                For i = 0 To lb.Items.Count - 1
                    lb.Items(i).Selected = WebData.ListBoxes(NameOfControl).Items(i).Selected
                Next
            ' Buttons are acted on only when they triggered the reply. Labels, tree views and
            ' hover texts have no case here, so their web values never reach the controls.
            Case (TypeOf ctrl Is Button OrElse TypeOf ctrl Is Elegant.Ui.Button) AndAlso IsTriggeringControl
                Dim f = GetEventHandler(ctrl, "Click")
                If f IsNot Nothing Then
                    ' The handler is called directly with sender set to the button and Nothing for
                    ' the EventArgs, so handlers must not rely on e.
                    f.DynamicInvoke(New Object() {ctrl, Nothing})
                End If

        End Select
	End Sub

	''' <summary>
	''' In web-server mode, runs a modal round trip with the client instead of opening a window. It
	''' returns once the form is flagged closed, with Cancel when the client aborts.
	''' </summary>
	Public Shadows Function ShowDialog(Optional Owner As IWin32Window = Nothing) As DialogResult
		If UsageOfAPI = Usage.AS_WEBSERVER Then
            ' Load handlers are raised by hand because no native window is shown in this mode.
            OnLoad(New EventArgs)
            Dim HandleCreated = Name
            Dim DialogID As Guid
            Dim action As ClientAction
            Dim Callbacks As ClientsCallbacks
			While True
				' The snapshot is refreshed on every round so changes made by the previous round's
				' handlers reach the client.
				CtrlsToWebData(Me, False)
				' When the Windows user name equals the fixed test name, the client exchange is
				' replaced by a local message box and a write-back for the control named
				' "PlusLevel".
				If Environment.UserName = "TestUser" Then
					MsgBox("Test", MsgBoxStyle.Exclamation)
                    WebDataToCtrls("PlusLevel")
                    If FormIsClosed Then Return DialogResult
                Else
					isDialog = True
                    ' A new dialog ID per round names the work queue that this round's reply is
                    ' read from.
                    DialogID = Guid.NewGuid
                    action = New ClientAction
                    action.type = "SHOW_FORM_DATA"
                    action.payload = New With {.dialogID = DialogID, .data = WebData, .title = Text, .helpPage = GetHelpPage(), .name = Name, .isDialog = True}
                    ClientConnection.Log("ShowDialog: " & Text)
                    With ClientConnection.GetClientConnectionFromCurrentThread
                        Callbacks = .Callbacks
                        Callbacks.dispatchToCaller.Invoke(action)
                        With .WorkQueuesConnection
                            ' The queue is registered under the dialog ID before reading from it
                            ' and removed right after, so each ID serves exactly one reply.
                            .Add(DialogID.ToString, New WorkQueue(New System.Collections.Concurrent.ConcurrentQueue(Of WorkTask)))
                            Dim result = .Item(DialogID.ToString).GetResultFromWorkQueue
                            .Remove(DialogID.ToString)
                            ' An aborted reply, or one with no invoking control, closes the dialog
                            ' with Cancel.
                            If result.Abort OrElse result.Invoker Is Nothing Then
                                FormIsClosed = True
                                DialogResult = DialogResult.Cancel
                            Else
                                ' The reply replaces WebData wholesale, and write-back then runs
                                ' the triggering button's Click handler, which may close the form
                                ' through Close.
                                Dim retWebData As DataClass = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataClass)(result.Result)
                                WebData = retWebData
                                WebDataToCtrls(result.Invoker)
                            End If
                        End With
                    End With


                    ' FormIsClosed is set either above or by WebForm_Closing when a handler calls
                    ' Close; otherwise the loop sends the updated form again.
                    If FormIsClosed Then Exit While
                End If
			End While
            ' The last action is reused to send the final result with data Nothing, so the client
            ' learns the DialogResult as text.
            action.payload = New With {.name = Name, .data = Nothing, .result = DialogResult.ToString}
            Callbacks.dispatchToCaller.Invoke(action)
            Return DialogResult
        Else
            If Owner Is Nothing Then
                Return MyBase.ShowDialog
            Else
                Return MyBase.ShowDialog(Owner)
            End If
        End If
	End Function

    
    ''' <summary>
    ''' In web-server mode, sends the form once as a non-modal dialog and registers it in dict under
    ''' the current thread ID and a new dialog ID; later replies arrive through HandleEvent.
    ''' </summary>
    Public Shadows Sub Show(Optional Owner As IWin32Window = Nothing)
        If UsageOfAPI = Usage.AS_WEBSERVER Then
            ' Load handlers are raised by hand because no native window is shown in this mode.
            OnLoad(New EventArgs)
            CtrlsToWebData(Me, False)
            Dim DialogID = Guid.NewGuid

            Dim action As New ClientAction
            action.type = "SHOW_FORM_DATA"
            action.payload = New With {.dialogID = DialogID, .data = WebData, .title = Text, .helpPage = GetHelpPage(), .name = Name, .isDialog = False}
            Dim ThreadID = AppDomain.GetCurrentThreadId
            ' dict is shared by every form, so both the thread entry and the form entry are added
            ' under the lock.
            SyncLock dict
                If Not dict.ContainsKey(ThreadID) Then
                    dict.Add(ThreadID, New Dictionary(Of Guid, WebForm))
                End If
                dict(ThreadID).Add(DialogID, Me)
            End SyncLock
            ClientConnection.Log("Show: " & Text)
            With ClientConnection.GetClientConnectionFromCurrentThread
                With .Callbacks
                    .dispatchToCaller.Invoke(action)
                End With
            End With
            ' HandleEvent checks this flag to decide whether to resend the form after applying a
            ' reply.
            isVisible = True
        Else
            If Owner Is Nothing Then
                MyBase.Show()
            Else
                MyBase.Show(Owner)
            End If
        End If
    End Sub



    ''' <summary>
    ''' Applies a client reply to a non-modal form. Replies for modal dialogs are ignored here
    ''' because ShowDialog reads its own work queue.
    ''' </summary>
    Public Sub HandleEvent(result As FormDialogResult)
        If Not isDialog Then
            ' An aborted reply hides the form, which tells the client to drop it, and disposes it.
            If result.Abort Then
                Me.Hide()
                MyBase.Dispose()
            Else
                Dim retWebData As DataClass = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataClass)(result.WebData)
                WebData = retWebData
                WebDataToCtrls(result.Invoker)
                ' A handler run by WebDataToCtrls may have called Hide, which clears isVisible; in
                ' that case nothing is resent.
                If isVisible Then
                    CtrlsToWebData(Me, False)
                    Dim action As New ClientAction
                    action.type = "SHOW_FORM_DATA"
                    ' The reply's own dialog ID is reused, so the client updates the same form
                    ' rather than opening a new one.
                    action.payload = New With {.dialogID = result.DialogID, .data = WebData, .title = Text, .helpPage = GetHelpPage(), .name = Name, .isDialog = False}
                    ClientConnection.Log("HandleEvent: " & Text)
                    With ClientConnection.GetClientConnectionFromCurrentThread
                        With .Callbacks
                            .dispatchToCaller.Invoke(action)
                        End With
                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For a non-modal form in web-server mode, also tells the client to remove the form; the base
    ''' Hide runs in every mode.
    ''' </summary>
    Public Sub Hide()
        If UsageOfAPI = Usage.AS_WEBSERVER Then
            If Not isDialog Then
                Dim action As New ClientAction
                action.type = "SHOW_FORM_DATA"
                ' A payload with data Nothing and no dialog ID is the removal signal, matched on
                ' the client by form Name.
                action.payload = New With {.name = Name, .data = Nothing}

                ClientConnection.Log("Hide: " & Text)
                With ClientConnection.GetClientConnectionFromCurrentThread
                    With .Callbacks
                        .dispatchToCaller.Invoke(action)
                    End With
                End With
                isVisible = False
            End If
        End If
        MyBase.Hide()
    End Sub

    ''' <summary>
    ''' Copies the state shared by all controls and registers the control by name. The first control
    ''' seen under a name keeps the FormControls slot.
    ''' </summary>
    Private Sub FillWebControl(WebControl As WebControl, control As Control, Hidden As Boolean)
        ' Reading Handle creates the native window if it doesn't exist yet, since the form itself
        ' is never shown in web-server mode.
        If Not control.IsHandleCreated Then Dim handle = control.Handle
        WebControl.Text = control.Text
        WebControl.Enabled = control.Enabled
        ' Taken from the hidden flag rather than control.Visible, because Visible reads False
        ' whenever a parent isn't shown, and here the form never is.
        WebControl.Visible = Not Hidden
        WebControl.Callback = CallBackControls.Contains(control)
        If Not FormControls.ContainsKey(control.Name) Then FormControls.Add(control.Name, control)
    End Sub

    ''' <summary>
    ''' The web entry's Callback becomes True if a CheckedChanged handler is attached, in addition
    ''' to membership in CallBackControls.
    ''' </summary>
    Private Sub FillWebCheckBox(WebCheckBox As WebCheckBox, Checkbox As CheckBox, Hidden As Boolean)
        FillWebControl(WebCheckBox, Checkbox, Hidden)
        WebCheckBox.Checked = Checkbox.Checked
        If GetEventHandlerForCheckBox(Checkbox) IsNot Nothing Then WebCheckBox.Callback = True
    End Sub

    ''' <summary>
    ''' Elegant.Ui check boxes have no handler lookup, so Callback depends only on CallBackControls;
    ''' Indeterminate maps to False.
    ''' </summary>
    Private Sub FillWebCheckBox(WebCheckBox As WebCheckBox, Checkbox As Elegant.Ui.CheckBox, Hidden As Boolean)
        FillWebControl(WebCheckBox, Checkbox, Hidden)
        WebCheckBox.Checked = Checkbox.CheckState = CheckState.Checked
    End Sub
    ''' <summary>
    ''' Parent is never Nothing here because the radio was reached through its parent's Controls
    ''' collection.
    ''' </summary>
    Private Sub FillWebRadiobutton(WebRadiobutton As WebRadiobutton, RadioButton As RadioButton, Hidden As Boolean)
        FillWebControl(WebRadiobutton, RadioButton, Hidden)
        WebRadiobutton.Checked = RadioButton.Checked
        WebRadiobutton.GroupName = RadioButton.Parent.Name
        If GetEventHandlerForRadioButton(RadioButton) IsNot Nothing Then WebRadiobutton.Callback = True
    End Sub


    ''' <summary>
    ''' The item list is cleared and rebuilt on every call, so its count and order always mirror the
    ''' control as index-matched write-back needs.
    ''' </summary>
    Private Sub FillWebCheckedListBox(WebCheckedListBox As WebCheckedListBox, CheckedListBox As CheckedListBox, Hidden As Boolean)
        FillWebControl(WebCheckedListBox, CheckedListBox, Hidden)
        WebCheckedListBox.Items.Clear()
        For i = 0 To CheckedListBox.Items.Count - 1
            Dim item = CheckedListBox.Items(i)
            Dim WebListItem As New WebListItem
            WebListItem.Text = item.ToString
            ' Checked and selected state are tested by item rather than by index.
            WebListItem.Checked = CheckedListBox.CheckedItems.Contains(item)
            WebListItem.Selected = CheckedListBox.SelectedItems.Contains(item)
            WebCheckedListBox.Items.Add(WebListItem)
        Next
    End Sub

    ''' <summary>
    ''' Copies a ListView's item texts and selection; Checked stays False for every item.
    ''' </summary>
    Private Sub FillListBox(WebListBox As WebCheckedListBox, ListBox As ListView, Hidden As Boolean)
        FillWebControl(WebListBox, ListBox, Hidden)
        WebListBox.Items.Clear()
        For i = 0 To ListBox.Items.Count - 1
            Dim item = ListBox.Items(i)
            Dim WebListItem As New WebListItem
            WebListItem.Text = item.Text
            WebListItem.Selected = ListBox.SelectedItems.Contains(item)
            WebListBox.Items.Add(WebListItem)
        Next
    End Sub


    ''' <summary>
    ''' Rebuilds the whole node tree on every call; selection is captured but never written back.
    ''' </summary>
    Private Sub FillTreeView(WebTreeView As WebTreeView, TreeView As TreeView, Hidden As Boolean)
        FillWebControl(WebTreeView, TreeView, Hidden)
        WebTreeView.Nodes.Clear()
        WebTreeView.Name = TreeView.Name
        For Each node As TreeNode In TreeView.Nodes
            WebTreeView.Nodes.Add(FillTree(node))
        Next
    End Sub

    ''' <summary>
    ''' Converts a node and, depth-first, all its descendants in their original order.
    ''' </summary>
    Private Function FillTree(node As TreeNode) As WebNode
        Dim WebNode As New WebNode
        WebNode.Text = node.Text
        WebNode.ToolTipText = node.ToolTipText
        WebNode.Selected = node.IsSelected
        For Each subnode As TreeNode In node.Nodes
            WebNode.Nodes.Add(FillTree(subnode))
        Next
        Return WebNode
    End Function
    ''' <summary>
    ''' Callback becomes True when a Click handler is attached, which lets the client report clicks
    ''' on it.
    ''' </summary>
    Private Sub FillWebButton(WebButton As WebButton, Button As Windows.Forms.Button, Hidden As Boolean)
        FillWebControl(WebButton, Button, Hidden)
        If GetEventHandler(Button, "Click") IsNot Nothing Then WebButton.Callback = True
    End Sub

    Private Sub FillWebButton(WebButton As WebButton, Button As Elegant.Ui.Button, Hidden As Boolean)
        FillWebControl(WebButton, Button, Hidden)
        If GetEventHandler(Button, "Click") IsNot Nothing Then WebButton.Callback = True
    End Sub

    ''' <summary>
    ''' Called only for buttons that are keys in HooverButtons, so the lookup cannot miss; hover
    ''' buttons get Callback only from CallBackControls.
    ''' </summary>
    Private Sub FillWebHooverButton(WebButton As WebHooverButton, Button As Windows.Forms.Button, Hidden As Boolean)
        FillWebControl(WebButton, Button, Hidden)
        WebButton.HooverText = HooverButtons(Button).Text
    End Sub
    Private Sub FillWebHooverButton(WebButton As WebHooverButton, Button As Elegant.Ui.Button, Hidden As Boolean)
        FillWebControl(WebButton, Button, Hidden)
        WebButton.HooverText = HooverButtons(Button).Text
    End Sub

    Private Sub FillWebLabel(WebLabel As WebLabel, Label As Label, Hidden As Boolean)
        FillWebControl(WebLabel, Label, Hidden)
    End Sub
    Private Sub FillWebTextBox(WebTextBox As WebTextBox, TextBox As TextBox, Hidden As Boolean)
        FillWebControl(WebTextBox, TextBox, Hidden)
    End Sub

    ''' <summary>
    ''' In web-server mode, Close does not dispose the form; it only flags it closed, and the
    ''' ShowDialog loop exits after the current round.
    ''' </summary>
    Private Sub WebForm_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If UsageOfAPI = Usage.AS_WEBSERVER Then
            FormIsClosed = True
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps the real Visible property and the web-side hidden list in step; use this rather than
    ''' setting Visible directly, or the client will not see the change.
    ''' </summary>
    Public Sub SetControlVisible(ctrl As Control, Visible As Boolean)
        ctrl.Visible = Visible
        If Visible Then
            If HiddenControls.Contains(ctrl) Then HiddenControls.Remove(ctrl)
        Else
            If Not HiddenControls.Contains(ctrl) Then HiddenControls.Add(ctrl)
        End If
    End Sub


    ''' <summary>
    ''' Fixed help address sent with every SHOW_FORM_DATA payload that carries form data.
    ''' </summary>
    Private Function GetHelpPage() As String
        Return "http://www.product-help.example/helper/HTML/index.html"
    End Function
    ''' <summary>
    ''' Neither paint override calls the base method, so the form draws no background and raises no
    ''' Paint event.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    Protected Overrides Sub OnPaintBackground(e As System.Windows.Forms.PaintEventArgs)

    End Sub
End Class
