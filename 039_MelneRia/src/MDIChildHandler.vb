' Keeps a shared registry of forms hosted as MDI children of one main form, and keeps that form's
' window-selection menu in step with the registry. Initialize must run first so the main form is
' known. AddForm sets the parent, optionally places the form below and right of the open children,
' then records it. RemoveForm drops the form, resets the ribbon when no children remain, and
' rebuilds the menu. In that menu, each toggle button carries its form in Tag, and the
' command-data handler uses that to activate the form.
Imports Elegant.Ui
Imports QDAPI
Imports QDAPI.Common
Imports Ixdaza.UserApi.ExtensionMethods
Imports LorsaTro.Common
Imports LorsaTro.Common.Dev

Public Class MDIChildHandler

    Private Shared MainFormInstance As MainForm


    ''' <summary>
    ''' Set while the menu is rebuilt, so the handler ignores command changes raised by setting
    ''' Pressed on new buttons.
    ''' </summary>
    Private Shared FillSelectionBusy As Boolean = False

    Private Shared MDIChildForms As New List(Of Form)

    ''' <summary>
    ''' RemoveForm sets this around its ribbon reset and then restores the earlier value instead of
    ''' clearing it, so an outer caller's setting survives.
    ''' </summary>
    Public Shared AdaptRibbonBusy As Boolean = False


    Public Shared Sub Initialize(MyMainForm As MainForm)
        MainFormInstance = MyMainForm
    End Sub

    Public Shared Sub AdaptWindowsSelection()
        If MainFormInstance IsNot Nothing Then
            FillSelectionBusy = True

            Try
                Dim MyMainForm As MainForm = MainFormInstance

                Dim NewToggleButtons As New List(Of Elegant.Ui.ToggleButton)

                ' Create a sortedList. Otherwise the selection buttons are sorted when controls are added
                Dim NewWIndowList As New SortedList(Of String, Form)

                For Each MDIChild In MDIChildForms
                    ' The button text is the last backslash segment of the caption; for example,
                    ' "C:\Jobs\Plan" gives "Plan".
                    Dim MyNameParts As String() = MDIChild.Text.Split("\"c)
                    Dim FormNAme As String = MyNameParts(UBound(MyNameParts))
                    Dim addText As Integer = 0
                    ' Repeated names get a counter suffix: a second "Plan" becomes "Plan1" and a
                    ' third "Plan2", so the SortedList keys stay unique.
                    While NewWIndowList.ContainsKey(FormNAme)
                        addText += 1
                        FormNAme = MyNameParts(UBound(MyNameParts)) & addText
                    End While
                    NewWIndowList.Add(FormNAme, MDIChild)
                Next


                Dim ButtonCounter As Integer = 1

                For Each MyKey In NewWIndowList.Keys
                    Dim CurMDIChild As Form = NewWIndowList(MyKey)
                    ' Children no longer parented to this main form get no button and do not
                    ' advance the counter.
                    If Not CurMDIChild.MdiParent Is Nothing AndAlso CurMDIChild.MdiParent Is MyMainForm Then
                        Dim NewButton As New Elegant.Ui.ToggleButton
                        NewButton.Text = MyKey
                        NewButton.Tag = CurMDIChild
                        ' Command names are numbered from 1 in sorted key order; the handler
                        ' matches them only by the "WindowSelection" prefix.
                        Dim MyCommand As New Command("WindowSelection" & ButtonCounter)
                        NewButton.Command = MyCommand
                        NewButton.Pressed = CurMDIChild Is CurMDIChild.MdiParent.ActiveMdiChild
                        NewButton.Enabled = True
                        NewToggleButtons.Add(NewButton)
                        ButtonCounter += 1
                    End If
                Next

                MyMainForm.FillWindowsSelectionMenu(NewToggleButtons)

            Catch EX As Exception
                Utility.MyError(EX, False)
            Finally
                FillSelectionBusy = False
            End Try
        End If
    End Sub


    Public Shared Sub PositionNewForm(newForm As Form)
        If QDAPI.Common.UsageOfAPI <> Usage.OddballTool Then 'For OddballTools there are no child forms
            ' Search top and left
            Dim TopMost As Long = 0
            Dim LeftMost As Long = 0
            Dim Anodyn As Boolean = False

            Dim myBottom As Long = 0
            Dim myRight As Long = 0

            Dim maximize As Boolean = SingleAPI.QDVModuleSettings.ChildsMaximized

            ' Minimized children are ignored. The largest top and the largest left are taken
            ' separately, so they may come from different forms.
            For Each eachForm As Form In MDIChildForms
                If eachForm.WindowState <> FormWindowState.Minimized Then
                    If eachForm.Top > TopMost Then TopMost = eachForm.Top
                    If eachForm.Left > LeftMost Then LeftMost = eachForm.Left
                    If eachForm.Bottom > myBottom Then
                        myBottom = eachForm.Bottom
                    End If
                    If eachForm.Right > myRight Then
                        myRight = eachForm.Right
                    End If
                    Anodyn = True
                End If
            Next
            Dim BottomExtent As Integer = 0
            Dim RightExtent As Integer = 0

            ' If existing children reach more than 3 pixels past the parent, 17 pixels are held
            ' back from the new size.
            If myBottom > (newForm.Parent.Height + 3) Then
                BottomExtent = 17
            End If

            If myRight > (newForm.Parent.Width + 3) Then
                RightExtent = 17
            End If

            ' Worked example: with no visible children the form sits at 10,10 and is 20 pixels
            ' narrower than the parent. With a largest left of 40 it sits at 55, and its width is
            ' parent width minus 65 minus RightExtent.
            newForm.Left = CInt(LeftMost + (If(Anodyn, 15, 10)))
            newForm.Top = CInt(TopMost + (If(Anodyn, 15, 10)))
            newForm.Width = CInt((newForm.Parent.Width - 10) - (LeftMost + (If(Anodyn, 15, 10))) - RightExtent)
            newForm.Height = CInt((newForm.Parent.Height - 10) - (TopMost + (If(Anodyn, 15, 10))) - BottomExtent)

            If maximize Then
                newForm.WindowState = FormWindowState.Maximized
            End If
        End If
    End Sub


    Public Shared Sub AddForm(frm As Form, Optional adaptWinSelection As Boolean = True)
        ' MdiParent is set before positioning because PositionNewForm reads the parent's size.
        frm.MdiParent = MainFormInstance
        If adaptWinSelection Then
            PositionNewForm(frm)
        End If
        ' The form is added after positioning, so it is not measured as one of its own
        ' predecessors. This method does not rebuild the selection menu.
        MDIChildForms.Add(frm)
    End Sub

    Public Shared Sub RemoveForm(frm As Form)
        MDIChildForms.Remove(frm)
        If MDIChildForms.Count = 0 Then
            Dim prevStatus As Boolean = AdaptRibbonBusy
            AdaptRibbonBusy = True
            If MainFormInstance IsNot Nothing Then
                ' The Haustechnik case leaves the controls unchanged; BV_Handwerk and BV reset
                ' them with the FormClosed context.
                Select Case MainFormInstance.CurrentQDVModule
                    Case CommonFunctions.EQDVModule.Haustechnik
                    Case CommonFunctions.EQDVModule.BV_Handwerk
                        MainFormInstance.EnableDisableControls(Nothing, Nothing, Common.QDVView.NONE, Context.FormClosed, Nothing, Nothing, Context.FormClosed, "", True, 0, Nothing, "")
                    Case CommonFunctions.EQDVModule.BV
                        MainFormInstance.EnableDisableControls(Nothing, Nothing, Common.QDVView.NONE, Context.FormClosed, Nothing, Nothing, Context.FormClosed, "", True, 0, Nothing, "")
                End Select
            End If
            AdaptRibbonBusy = prevStatus
        End If

        AdaptWindowsSelection()
    End Sub


    Public Shared Sub SwitchMDIMode(frm As Form, mdiModeOn As Boolean)
        If mdiModeOn Then
            MainFormInstance.SuspendLayout()
            ' Stores each child's z-order index in the single MdiClient (Single throws if there is
            ' none or more than one) and its location, so both can be restored after hiding.
            Dim IndexList As New SortedList(Of Integer, Form)
            Dim LocationList As New Dictionary(Of Form, Point)
            For Each MDIChild In MDIChildForms
                IndexList.Add(CType(MainFormInstance, System.Windows.Forms.Control).Controls.OfType(Of MdiClient)().Single().Controls.GetChildIndex(MDIChild), MDIChild)
                LocationList.Add(MDIChild, MDIChild.Location)
            Next

            For Each MDIChild In MDIChildForms
                MDIChild.Visible = False
            Next

            ' The new form is attached while the others are hidden, and positioning is deferred
            ' until after they are shown again.
            AddForm(frm, False)

            ' Children are shown again in ascending child-index order and put back at their saved
            ' locations.
            For Each MDIChild In IndexList.Values
                MDIChild.Visible = True
                MDIChild.Location = LocationList(MDIChild)
            Next

            PositionNewForm(frm)
            frm.Activate()

            MainFormInstance.ResumeLayout()
        Else
            ' The form is taken out of the registry and menu first, then detached and given the
            ' main form as owner, so it stays above it.
            RemoveForm(frm)
            frm.MdiParent = Nothing
            frm.Owner = MainFormInstance
        End If
    End Sub


    Public Shared ReadOnly Property Childs As Integer
        Get
            Return MDIChildForms.Count
        End Get
    End Property

    Public Shared Function GetChilds() As List(Of Form)
        ' Returns a copy, so callers cannot change the registry through it.
        Return MDIChildForms.ToList
    End Function


    Public Shared Sub CommandManager_CommandDataChanged(sender As Object, e As CommandDataEventArgs)
        If Not FillSelectionBusy AndAlso e.Command.Name.StartsWith("WindowSelection") Then
            Dim SelectedForm As Form = DirectCast(DirectCast(e.Invoker, Elegant.Ui.ToggleButton).Tag, Form)
            ' A minimized form is restored before activation so it becomes visible.
            If SelectedForm.WindowState = FormWindowState.Minimized Then
                SelectedForm.WindowState = FormWindowState.Normal
            End If
            SelectedForm.Activate()
        End If
    End Sub

    Public Shared Sub WindowArrange_Executed(MdiParent As MainForm, sender As Object, e As CommandExecutedEventArgs)
        Dim MyTag As Object = DirectCast(e.Invoker, Elegant.Ui.Button).Tag
        ' Tag is compared as Object against fixed strings; any other tag does nothing.
        If MyTag = "Horizontal" Then
            CType(MdiParent, Form).LayoutMdi(MdiLayout.TileHorizontal)
        ElseIf MyTag = "Vertical" Then
            CType(MdiParent, Form).LayoutMdi(MdiLayout.TileVertical)
        ElseIf MyTag = "Cascade" Then
            CType(MdiParent, Form).LayoutMdi(MdiLayout.Cascade)
        ElseIf MyTag = "ArrangeIcons" Then
            CType(MdiParent, Form).LayoutMdi(MdiLayout.ArrangeIcons)
        End If
    End Sub

End Class
