' Hosts the mini-macro editor window in two modes, request editing or running and a single events
' macro, and moves code between the localized editor and an English copy. The constructor picks
' the mode, lays out tabs and panels, and loads lists. Load then restores layout and prunes empty
' tabs. Opening a macro fills the English editor EditEN from disk and translates it into the
' visible editor. Saving translates back, or merges every event's code into one unified source,
' writes it, and marks the owner dirty. Syntax and build errors both land in lvErrors, whose rows
' carry an ISyntaxError that double-click uses to move the caret.
Imports QDV_Editor
Imports System.Reflection
Imports System.Drawing.Printing
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports Veldevik.Common
Imports Veldevik.Editor
Imports Veldevik.Editor.TextSource
Imports Veldevik.Editor.Dialogs
Imports Veldevik.Syntax
Imports Veldevik.Syntax.Parsers.Roslyn
Imports PrideDex.Debugger
Imports PrideDex.Dialogs
Imports Ixdaza.Macro
Imports IXDAZAUserAPI.MiniMacroPreprocessor
Imports QDV_Editor.CodeAnalysis
Imports Veldevik.Scripter
Imports Veldevik.Scripter.Common
Imports Veldevik.Scripter.Debugger
Imports Veldevik.Scripter.Debugger.UI

Namespace Global.QDV_Editor



Partial Public Class EditorMini

    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Parser kept separately from methodParser; the constructor gives it an empty StringList
    ''' before any parsing happens.
    ''' </summary>
    Private partialParser As VbParser = New VbParser()

    ''' <summary>
    ''' Maps field names to their associated type for the fields shown in the editor.
    ''' </summary>
    Public _FieldsList As New Dictionary(Of String, IXDAZAUserAPI.MiniMacroPreprocessor.FieldAssociatedType)

    ''' <summary>
    ''' Scope identifier for the request; Load sets it to "001" when the scope tree is missing or
    ''' empty.
    ''' </summary>
    Public _scope As String = ""

    Public _AddDbOfEstimate As Boolean = False
    Public _AddOverheadMinute As Boolean = False
    Public uiLang As String = ""


    ''' <summary>
    ''' Stays Nothing until some other code assigns it; nothing here fills it.
    ''' </summary>
    Public Anomalies As Dictionary(Of String, String) = Nothing


#Region "Editor"


    ''' <summary>
    ''' True when the window only lists and runs requests; most editing panels are then hidden.
    ''' </summary>
    Dim ContextIsForRun As Boolean = True

    ''' <summary>
    ''' True when the window edits the single unified events macro instead of individual requests.
    ''' </summary>
    Dim IsEventsManagerMode As Boolean = False
    Private requestExecutionAborted As Boolean = False
    Private editors As Hashtable = New Hashtable()
    Private FileIsDirty As Boolean = False
    Private MacroOwner As IXDAZAUserAPI.IMacroOwner = Nothing
    ''' <summary>
    ''' Index into the error list's image list, used as the icon of every syntax and build error
    ''' row.
    ''' </summary>
    Private errImageIndex As Integer = 43
    ''' <summary>
    ''' Order matters: InitializeComponent must run before controls are touched, and methodParser
    ''' must be configured before UpdateSource. Events mode swaps the field, file and scope tabs for
    ''' the events and macros tabs. Run mode then hides the editor panels and most tabs, leaving the
    ''' run button visible but disabled. The title and icon follow the mode, and only events mode
    ''' starts Timer1 at 100 ms.
    ''' </summary>
    Public Sub New(ByVal Lang As String, ByVal macroOwner As IXDAZAUserAPI.IMacroOwner, ToRunMacroOnly As Boolean, ToDisplayEventsManagement As Boolean, _
                                APIInstance As QDAPI.Common)
        Me.InitializeComponent()
        ContextIsForRun = ToRunMacroOnly
        IsEventsManagerMode = ToDisplayEventsManagement
        Me.ProgressBar1.Visible = False

        uiLang = Lang

        Me.MacroOwner = macroOwner
        Me.ButtonRunRequest.Visible = False
        Me.edit.UseDefaultMenu = False
        CType(Me.edit, IControl).Dock = DockStyle.Fill
        ' Bounds are set to the panel's client area before the editor is added, so it starts at
        ' full size even before docking takes effect.
        CType(Me.edit, IControl).Bounds = New System.Drawing.Rectangle(0, 0, Me.pnlEditor.ClientRectangle.Width, Me.pnlEditor.ClientRectangle.Height)
        Me.pnlEditor.Controls.Add(Me.edit)

        FontsHelper.SetModernFont(Me)
        FontsHelper.SetMonospaceFont(Me.edit)

        Me.API_Common = APIInstance

        Me.methodParser = New MiniMacroParser()
        Me.methodParser.ClassName = Me.sPartialClassName
        Me.methodParser.MethodName = Me.sPartialMethodName
        ' Field access prefix is copied from the owner's preprocessor so that field references
        ' parse the same way the owner will run them.
        Me.methodParser.FieldAccessPrefix = macroOwner.MiniMacroProcessor.FieldAccessPrefix

        ' Lets the parser build a tree from incomplete code while the user is still typing.
        Me.methodParser.Options = Me.methodParser.Options Or SyntaxOptions.AllowInvalidInput
        Me.partialParser.Strings = New StringList()

        Me.UpdateSource()

        LoadConditions()

        LoadFields()
        LoadVerbs()

        LoadGlobalVariables()

        If IsEventsManagerMode Then
            If tbTabs.Contains(TabFields) Then tbTabs.TabPages.Remove(TabFields)
            If tbTabs.Contains(TabFiles) Then tbTabs.TabPages.Remove(TabFiles)
            If tbTabs.Contains(TabScope) Then tbTabs.TabPages.Remove(TabScope)

            If Not tbTabs.Contains(TabEvents) Then tbTabs.TabPages.Insert(0, TabEvents)
            If Not tbTabs.Contains(TabMacros) Then tbTabs.TabPages.Insert(1, TabMacros)
            ' The new-request button is hidden in this mode, so the save button takes its place.
            btnSaveRequests.Location = btnNewRequests.Location
            LoadEvents()
        Else
            If tbTabs.Contains(TabEvents) Then tbTabs.TabPages.Remove(TabEvents)
            If tbTabs.Contains(TabMacros) Then tbTabs.TabPages.Remove(TabMacros)
            If Not tbTabs.Contains(TabFields) Then tbTabs.TabPages.Add(TabFields)
            If Not tbTabs.Contains(TabScope) Then tbTabs.TabPages.Add(TabScope)

        End If

        Me.LblBlueScope.Visible = Not IsEventsManagerMode
        Me.LblScope.Visible = Not IsEventsManagerMode
        Me.ShapeContainer5.Visible = Not IsEventsManagerMode
        Me.ShapeContainer6.Visible = False

        Me.btnNewRequests.Visible = Not IsEventsManagerMode
        Me.BtnExport.Visible = Not IsEventsManagerMode
        Me.btnImport.Visible = Not IsEventsManagerMode
        Me.btnOpen.Visible = Not IsEventsManagerMode

        If ContextIsForRun Then
            Me.Width = 100
            Me.Text = My.Resources.RunProgram

            If tbTabs.Contains(TabVariables) Then tbTabs.TabPages.Remove(TabVariables)
            If tbTabs.Contains(TabConditions) Then tbTabs.TabPages.Remove(TabConditions)
            If tbTabs.Contains(TabVerbs) Then tbTabs.TabPages.Remove(TabVerbs)
            If tbTabs.Contains(TabFields) Then tbTabs.TabPages.Remove(TabFields)
            If tbTabs.Contains(TabEvents) Then tbTabs.TabPages.Remove(TabEvents)

            tbTabs.Visible = True
            pnlUp.Visible = False

            pnlEditor.Visible = False
            lvErrors.Visible = False
            Panel4.Visible = False
            pnlCenter.Visible = False
            pnlLeft.Dock = DockStyle.Fill
            tbTabs.Dock = DockStyle.Fill
            Panel9.Visible = False
            pnlBottom.Height = 50
            ButtonRunRequest.Visible = True
            ButtonRunRequest.Enabled = False
            LstFiles.LabelEdit = False
            Me.MaximizeBox = False
            Me.MinimizeBox = False
        End If

        If IsEventsManagerMode Then
            Me.Icon = My.Resources.Events_Management_16
            Me.Text = My.Resources.MiniEditorTitleEventManager
        Else
            Me.Icon = My.Resources.language_de_requete_32
            If ContextIsForRun Then
                Me.Text = My.Resources.MiniEditorTitleRequests
            Else
                Me.Text = My.Resources.MiniEditorTitleRequestEditor
            End If
        End If

        If IsEventsManagerMode Then
            Me.Timer1.Interval = 100
            Me.Timer1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Gives the editor a fresh, empty TextSource and loads fileName only if it exists on disk. A
    ''' missing file leaves an empty editor rather than failing. The title is set to
    ''' "MacroName\TabText" only when both a tab text and a project are given. The error list is
    ''' refreshed at the end.
    ''' </summary>
    Private Sub NewFile(ByVal fileName As String, ByVal index As Integer, ByVal ForReadOnly As Boolean, _
                ByVal MacroProject As MacroProject, ByVal TabText As String)

        Dim ts As New Veldevik.Editor.TextSource.TextSource()
        Me.edit.Source = ts
        Me.edit.ReadOnly = ForReadOnly

        Me.pnlEditor.Controls.Add(Me.edit)

        Me.edit.MacroProject = MacroProject


        If Not String.IsNullOrWhiteSpace(TabText) And MacroProject IsNot Nothing Then
            Me.edit.FileTitle = MacroProject.MacroName & "\" & TabText
        End If

        FontsHelper.SetMonospaceFont(Me.edit)

        Me.edit.SearchDialog.Font = Me.Font
        Me.edit.GotoLineDialog.Font = Me.Font

        Dim fi As New FileInfo(fileName)
        If fi.Exists Then
            Me.edit.LoadFile(fileName)
            Me.edit.Source.FileName = fileName
        End If

        Me.UpdateCodeWindows()
    End Sub


    ''' <summary>
    ''' Any edit marks the file dirty, which drives the save prompt in btnNewRequests_Click.
    ''' </summary>
    Private Sub Edit_Modified(ByVal sender As Object, ByVal e As System.EventArgs)
        FileIsDirty = True
    End Sub


    ''' <summary>
    ''' A parser state change invalidates cached reference highlights, so they are cleared.
    ''' </summary>
    Private Sub SourceStateChanged(ByVal sender As Object, ByVal e As NotifyEventArgs)
        Me.UpdateControls(False)
        ClearReferences()
    End Sub

    ''' <summary>
    ''' Refreshes the error list from the editor's current parser. With no editor the parser stays
    ''' Nothing and the list is only emptied.
    ''' </summary>
    Private Sub UpdateCodeWindows()
        Dim parser As ISyntaxParser = Nothing


        If Me.edit IsNot Nothing Then
            parser = Me.edit.Parser
        End If

        Me.FillErrors(parser)
    End Sub

    ''' <summary>
    ''' Collects every parse error from the whole syntax tree. Each row shows a 1-based line
    ''' (Position.Y + 1), the column as stored, and the description. The error object goes in Tag so
    ''' that double-click can navigate to it.
    ''' </summary>
    Private Sub FillErrors(ByVal parser As ISyntaxParser)
        Me.lvErrors.Items.Clear()

        If parser IsNot Nothing Then
            Dim list As IList(Of ISyntaxError) = New List(Of ISyntaxError)()
            Me.GetErrorList(list, parser.SyntaxTree.Root)

            If Me.edit IsNot Nothing Then
                Dim i As Integer
                For i = 0 To list.Count - 1
                    Dim lvi As ListViewItem = New ListViewItem(New String() {(list(i).Position.Y + 1).ToString(), _
                            list(i).Position.X.ToString(), list(i).Description})
                    lvi.ImageIndex = errImageIndex
                    lvi.Tag = list(i)
                    Me.lvErrors.Items.Add(lvi)
                    Me.lvErrors.ShowItemToolTips = True
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a compiler diagnostic into an error row. Warning BC40000 is dropped, and a RealLine of
    ''' -1 means no location, so nothing is added. The compiler line is shifted back by the lines
    ''' that precede the user's code, then clamped to 1.
    ''' </summary>
    Private Sub FillBuildError(RealLine As Integer, LineOffsetInNativeVbCode As Integer, ErrorDescription As String, originalError As CodeDom.Compiler.CompilerError, events As IDictionary(Of String, EventMacro))

        If originalError.IsWarning Then
            If originalError.ErrorNumber.ToUpper = "BC40000" Then
                ' case when occure  the event is no longer used.
                Exit Sub
            End If
        End If
        If RealLine <> -1 Then
            RealLine -= LineOffsetInNativeVbCode
            If RealLine < 1 Then RealLine = 1
        End If

        Dim eventName As String = ""
        ' Events mode maps the global line to a line inside one event. It picks the event with the
        ' largest CodeOffset.Y whose first line (1 + offset) is not after the error. Example:
        ' RealLine 110 with events at offsets 20 and 95 picks 95, giving 110 - 95 - 1 = 14, a
        ' zero-based line shown as 15.
        If IsEventsManagerMode Then
            If events IsNot Nothing Then
                Dim eventFound As EventMacro = Nothing
                For Each ev As EventMacro In events.Values
                    If 1 + ev.CodeOffset.Y <= RealLine Then
                        If eventFound Is Nothing Then
                            eventFound = ev
                        Else
                            If ev.CodeOffset.Y > eventFound.CodeOffset.Y Then
                                eventFound = ev
                            End If
                        End If
                    End If
                Next
                If eventFound IsNot Nothing Then
                    RealLine = RealLine - eventFound.CodeOffset.Y
                    RealLine -= 1
                    eventName = eventFound.EventName
                End If
            End If
        Else
            ' For requests, the 1-based compiler line becomes the zero-based editor line, and the
            ' error is attributed to the selected request.
            If RealLine <> -1 Then RealLine -= 1
            eventName = Me.SelectedRequestName
        End If

        If RealLine <> -1 Then
            Dim len As Integer = 0
            ' The range covers the whole line when it exists in the current editor text. Otherwise
            ' the length stays 0, giving an empty range at column 0.
            If RealLine < CType(Me.edit.Lines, IList(Of String)).Count Then len = Strings.Len(Me.edit.Lines.Item(RealLine))
            Dim ae As ISyntaxError = New SyntaxError()
            Dim r As Veldevik.Common.Range = New Veldevik.Common.Range(0, RealLine, len, RealLine)
            ae.Description = ErrorDescription
            ae.Position = New Point(1, RealLine)
            ae.Range = r
            If originalError.IsWarning Then
                ae.ErrorType = SyntaxErrorType.Warning
            Else
                ae.ErrorType = SyntaxErrorType.Error
            End If

            ae.Name = eventName

            Dim lvi As ListViewItem = New ListViewItem(New String() {ae.Position.Y + 1, _
                    ae.Position.X, ae.Description, eventName})
            lvi.ImageIndex = errImageIndex
            lvi.Tag = ae
            Dim lviTT As String = String.Format("{0}: {1} at {2}({3}, {4})", originalError.ErrorNumber, ErrorDescription, _
                        eventName, RealLine + 1, 1)
            lvi.ToolTipText = lviTT
            Me.lvErrors.Items.Add(lvi)
            Me.lvErrors.ShowItemToolTips = True
        End If
    End Sub

    ''' <summary>
    ''' Walks the syntax tree depth first, adding a node's own errors before those of its children,
    ''' so errors keep document order.
    ''' </summary>
    Private Sub GetErrorList(ByVal list As IList(Of ISyntaxError), ByVal root As ISyntaxNode)
        If root IsNot Nothing Then
            If root.HasErrors Then
                Dim errors As ISyntaxError() = root.Errors
                For Each err As ISyntaxError In errors
                    list.Add(err)
                Next
            End If

            If root.HasChildren Then
                For Each child As ISyntaxNode In root.ChildList
                    Me.GetErrorList(list, child)
                Next
            End If
        End If
    End Sub
#End Region

    Private Sub UpdateControls(ByVal selectionChanged As Boolean)
    End Sub

    ''' <summary>
    ''' Empties the cached reference nodes and repaints so stale highlights disappear.
    ''' </summary>
    Private Sub ClearReferences()
        If Me.references IsNot Nothing AndAlso Me.references.Count >= 0 Then
            Me.references.Clear()

            If Me.edit IsNot Nothing Then
                Me.edit.Invalidate()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Global editor settings are kept in a fixed folder under the user's roaming application data,
    ''' which is created on first use.
    ''' </summary>
    Private Function GetApplicationGlobalSettingsFilePath() As String
        Dim localDirectory As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QWhale.Editor.Demo.SyntaxEditor")
        If Not Directory.Exists(localDirectory) Then
            Directory.CreateDirectory(localDirectory)
        End If

        Return Path.Combine(localDirectory, "GlobalSettings.xml")
    End Function


    ''' <summary>
    ''' Restores window layout, creates the reference cache, and loads global syntax settings when
    ''' the file exists. It then removes the fields, variables and scope tabs when they would be
    ''' empty. With no scope nodes, the whole macro owner becomes the scope ("001") and its label is
    ''' shown instead.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadLayoutSettings()

        Me.references = New SyntaxNodes()

        Me.globalEditOptions = SyntaxSettings.CreateDefaultSettings()
        Dim gso As String = GetApplicationGlobalSettingsFilePath()

        If File.Exists(gso) Then
            Me.globalEditOptions.LoadFile(gso)
        End If


        If Me.edit IsNot Nothing Then
            CType(Me.edit.Source, Veldevik.Editor.TextSource.ITextParsing).FormatText()
        End If
        Me.LblScope.Text = ""
        If Me.FieldList Is Nothing OrElse Me.FieldList.Count = 0 Then
            If tbTabs.Contains(Me.TabFields) Then
                tbTabs.TabPages.Remove(Me.TabFields)
            End If
        End If

        If Me.GlobalVariables Is Nothing OrElse Me.GlobalVariables.Count = 0 Then
            If tbTabs.Contains(Me.TabVariables) Then
                tbTabs.TabPages.Remove(Me.TabVariables)
            End If
        End If

        If Me.trScope Is Nothing OrElse Me.trScope.Nodes.Count = 0 Then
            If tbTabs.Contains(Me.TabScope) Then
                tbTabs.TabPages.Remove(Me.TabScope)
            End If
            Me.TabScope.Visible = False
            _scope = "001"
            Me.LblScope.Text = GetEntireMacroOwnerText()
        End If

    End Sub

    ''' <summary>
    ''' Saved settings use -1 as "not stored" for size and splitter positions, and Int32.MinValue
    ''' for position, because negative coordinates are valid on multi-monitor desktops. Layout is
    ''' suspended so that the changes apply at once, and it is resumed in Finally even if reading
    ''' settings throws. Location goes through SetWindowLocationSafely rather than being assigned
    ''' directly.
    ''' </summary>
    Private Sub LoadLayoutSettings()

        Try
            Me.SuspendLayout()

            If API_Common.CommonSettings.MiniEditorMainWindowWidth > -1 Then
                Me.Width = API_Common.CommonSettings.MiniEditorMainWindowWidth
            End If

            If API_Common.CommonSettings.MiniEditorMainWindowHeight > -1 Then
                Me.Height = API_Common.CommonSettings.MiniEditorMainWindowHeight
            End If

            Dim LeftForWindow As Integer = Me.Left
            Dim TopForWindow As Integer = Me.Top
            If API_Common.CommonSettings.MiniEditorMainWindowLeft <> Int32.MinValue Then
                LeftForWindow = API_Common.CommonSettings.MiniEditorMainWindowLeft
            End If

            If API_Common.CommonSettings.MiniEditorMainWindowTop <> Int32.MinValue Then
                TopForWindow = API_Common.CommonSettings.MiniEditorMainWindowTop
            End If

            QDAPI.IXDAZASettingsUtility.SetWindowLocationSafely(Me, LeftForWindow, TopForWindow)

            If API_Common.CommonSettings.MiniEditorLeftDockWidth > -1 Then
                Splitter1.SplitPosition = API_Common.CommonSettings.MiniEditorLeftDockWidth
            End If
            If API_Common.CommonSettings.MiniEditorBottomDockHeight > -1 Then
                Splitter2.SplitPosition = API_Common.CommonSettings.MiniEditorBottomDockHeight
            End If
        Finally
            Me.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of LoadLayoutSettings: stores size, position and both splitter positions into the
    ''' shared settings.
    ''' </summary>
    Private Sub SaveLayoutSettings()
        API_Common.CommonSettings.MiniEditorMainWindowWidth = Me.Width
        API_Common.CommonSettings.MiniEditorMainWindowHeight = Me.Height
        API_Common.CommonSettings.MiniEditorMainWindowLeft = Me.Left
        API_Common.CommonSettings.MiniEditorMainWindowTop = Me.Top
        API_Common.CommonSettings.MiniEditorLeftDockWidth = Splitter1.SplitPosition
        API_Common.CommonSettings.MiniEditorBottomDockHeight = Splitter2.SplitPosition
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub
    ''' <summary>
    ''' Moves the caret to the error under the first selected row and selects its range. In events
    ''' mode, an error from another event first switches LstEvents to that event. The range is then
    ''' rebuilt from the line as found in the editor's lines. The line index is zero-based, matching
    ''' what FillBuildError stored.
    ''' </summary>
    Private Sub lvErrors_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvErrors.DoubleClick
        If Me.lvErrors.SelectedItems.Count > 0 Then
            Dim ae As ISyntaxError = TryCast(Me.lvErrors.SelectedItems(0).Tag, ISyntaxError)


            If ae IsNot Nothing AndAlso Me.edit IsNot Nothing Then
                If IsEventsManagerMode Then
                    Dim eventName As String = ae.Name
                    Dim selectedEventName As String = ""
                    Dim selectedItem As EventListItem = TryCast(LstEvents.SelectedItem, EventListItem)
                    If selectedItem IsNot Nothing Then selectedEventName = selectedItem.CanonicalName
                    If selectedEventName <> eventName Then
                        Dim index As Integer = FindEventIndexByName(eventName)
                        LstEvents.SelectedIndex = index
                        Dim line As Integer = ae.Position.Y
                        Dim len As Integer
                        len = CType(Me.edit.Lines, IList(Of String))(line).Length
                        Dim r As Veldevik.Common.Range = New Veldevik.Common.Range(0, line, len, line)
                        ae.Range = r
                    End If
                End If
                CType(Me.edit, INavigate).MoveTo(ae.Position)
                Me.edit.Selection.SetSelection(SelectionType.Stream, ae.Range.StartPoint, ae.Range.EndPoint)
                CType(Me.edit, IControl).Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Text of the first selected request, or "" when none is selected; build errors in request
    ''' mode use it as their name.
    ''' </summary>
    Public ReadOnly Property SelectedRequestName As String
        Get
            If Me.LstFiles.SelectedItems.Count > 0 Then
                Return Me.LstFiles.SelectedItems(0).Text
            Else
                Return ""
            End If
        End Get
    End Property


    ''' <summary>
    ''' The events macro is stored under the reserved key "#EVENTS#MACRORESERVEDNAMEFOREVENTS". If
    ''' that key is absent, a new macro is created and filled with default event code. Otherwise it
    ''' is opened. An empty list item suffices there, since events mode fixes the name and prefix
    ''' itself. Handlers are removed before being added so that a second call does not subscribe
    ''' them twice.
    ''' </summary>
    Private Sub OpenOrCreateEventMacro()
        'If the EventMacro dos not exist alsready create a new one

        Dim containsReservedNameForEvents As Boolean = False
        Dim existingNames As Dictionary(Of String, String) = MacroOwner.GetAllMacros()
        If existingNames.Count > 0 Then
            For Each kvp As KeyValuePair(Of String, String) In existingNames
                If kvp.Key = "#EVENTS#MACRORESERVEDNAMEFOREVENTS" Then
                    containsReservedNameForEvents = True
                    Exit For
                End If
            Next
        End If

        If Not containsReservedNameForEvents Then
            CreateNewMacro(True)
            BuildAndOpenNewEventsMacro()

        Else
            Dim item As EditorListViewItem = New EditorListViewItem()
            OpenMiniMacro(item, False)
        End If

        FileIsDirty = False
        RemoveHandlersToEdit()
        AddHandlersToEdit()

    End Sub



    ''' <summary>
    ''' A dirty, enabled editor asks whether to save first. Yes saves and then creates a new
    ''' request, No discards, and Cancel does nothing.
    ''' </summary>
    Private Sub btnNewRequests_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewRequests.Click, cmNewRequest.Click
        If Me.pnlEditor.Enabled AndAlso FileIsDirty Then
            Dim res As MsgBoxResult = QDAPI.Common.MsgBox([String].Format(My.Resources.DoYouSaveTheScript, _MacroName), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, My.Resources.SaveScript, MsgBoxResult.Yes)
            If res = MsgBoxResult.Yes Then
                Me.SaveCurrentMacro()
                CreateNewMacro(False)
            ElseIf res = MsgBoxResult.No Then
                CreateNewMacro(False)
            End If
        Else
            CreateNewMacro(False)
        End If
    End Sub


    Private Sub btnSaveRequests_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveRequests.Click, SaveInEstimateToolStripMenuItem.Click
        SaveCurrentMacro()
    End Sub

    ''' <summary>
    ''' Compiles, then rebuilds the English source and writes it to
    ''' "&lt;MacroID&gt;.Startup.CLASS.vb" through EditEN before the project saves. In events mode,
    ''' every file in the macro folder matching "&lt;MacroID&gt;*.*" is deleted except the five
    ''' reserved-name files. MacroOwner.IsDirty is set so that the owner knows its stored macros
    ''' changed.
    ''' </summary>
    Private Sub SaveCurrentMacro()
        ' if there is an open macro, proceed with its save
        If _MacroProject IsNot Nothing Then

            ' and compila the code before
            CompileOnly()

            Dim MacroPathFileNameEN As String = _MacroProject.MacroPath & _MacroID & ".Startup.CLASS.vb"
            Dim UpdateEditedMacroCodeEng As String = GetEditedMacroCodeEng()
            EditEN.Source.Text = UpdateEditedMacroCodeEng

            EditEN.SaveFile(MacroPathFileNameEN)

            If Not IsEventsManagerMode Then
                _MacroProject.SaveMacro(False, MacroProject.SaveMode.SaveAsMicroLanguage)
            Else
                ' Comparisons are lower-cased on both sides, so file-name case does not decide
                ' what is kept.
                For Each fileToDelete As String In My.Computer.FileSystem.GetFiles(_MacroProject.MacroPath, FileIO.SearchOption.SearchTopLevelOnly, _MacroID & "*.*")
                    'We do not want to delete the Startup file because there is only one file for all events
                    If Not fileToDelete.ToLower.Contains("MACRORESERVEDNAMEFOREVENTS.startup.vb".ToLower) AndAlso Not fileToDelete.ToLower.Contains("MACRORESERVEDNAMEFOREVENTS.startup.class.vb".ToLower) _
                        AndAlso Not fileToDelete.ToLower.Contains("MACRORESERVEDNAMEFOREVENTS.properties.xml".ToLower) AndAlso Not fileToDelete.ToLower.Contains("MACRORESERVEDNAMEFOREVENTS.dll".ToLower) AndAlso Not fileToDelete.ToLower.Contains("MACRORESERVEDNAMEFOREVENTS.qdvmacro".ToLower) Then
                        File.Delete(fileToDelete)
                    End If
                Next
                _MacroProject.SaveMacro(False, MacroProject.SaveMode.SaveAsEvents)
            End If

            FileIsDirty = False

            Me.MacroOwner.IsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' Produces the English code to save. In events mode the editor's text is first applied to the
    ''' selected event, so unsaved edits are not lost. All events are then merged into one source
    ''' keyed by canonical name, and a repeated canonical name would make Dictionary.Add throw. For
    ''' requests the document is formatted and translated from the UI language to English.
    ''' </summary>
    Private Function GetEditedMacroCodeEng() As String
        Dim MacroCodeEng As String = ""
        If IsEventsManagerMode Then
            ApplyChangeInEventMacro(LstEvents.SelectedIndex)
            Dim eventMacros As Dictionary(Of String, EventMacro) = New Dictionary(Of String, EventMacro)
            For i As Integer = 0 To Me.LstEvents.Items.Count - 1
                Dim item As EventListItem = TryCast(Me.LstEvents.Items(i), EventListItem)
                If item IsNot Nothing Then
                    eventMacros.Add(item.CanonicalName, item.MacroData)
                End If
            Next
            MacroCodeEng = EventMacro.GenerateUnifiedEventsMacro(eventMacros)
        Else
            edit.Selection.SmartFormatDocument()
            MacroCodeEng = MacroOwner.MiniMacroProcessor.TranslateCodeToEN(edit.Source.Text, Me.uiLang)
        End If
        Return MacroCodeEng
    End Function

    Public API_Common As QDAPI.Common = Nothing
    ''' <summary>
    ''' Last selected index in the events list; -1 means none.
    ''' </summary>
    Private LstEvents_LastSelectedIndex As Integer = -1
    ''' <summary>
    ''' Opens or creates a macro project in the temp directory and returns True only when a startup
    ''' file was found and loaded. Requests use the item's FilePrefix minus its last character (for
    ''' example "ABC_" gives "ABC"). Without a FilePrefix they use the Tag with its macro-id prefix
    ''' removed. With neither, a message is shown and False is returned.
    ''' </summary>
    Private Function OpenMiniMacro(ByVal Item As EditorListViewItem, ByVal ForCreation As Boolean) As Boolean
        'Return value: True=OK, False= KO
        If MacroOwner IsNot Nothing Then
            Dim MacroID As Integer = 3
            Dim MacroProject = New MacroProject(MacroID, QdvTempDirectory)
            If IsEventsManagerMode Then
                MacroProject.MacroType = MacroProject.MacroTypeEnum.EVENTS
            Else
                MacroProject.MacroType = MacroProject.MacroTypeEnum.MINI
            End If

            Dim MacroProjectName As String = ""
            If Not IsEventsManagerMode Then
                MacroProjectName = Item.Text
            Else
                MacroProjectName = "Reserved Name for Events"
            End If

            Dim MacroProjectPrefix As String = ""
            If IsEventsManagerMode Then
                MacroProjectPrefix = "MACRORESERVEDNAMEFOREVENTS"
            Else
                If Item.FilePrefix = "" Then
                    If Not IsNothing(Item.Tag) Then
                        MacroProjectPrefix = Item.Tag.ToString()
                        MacroProjectPrefix = MacroProject.RemoveMacroIdPrefix(MacroProjectPrefix)
                    Else
                        QDAPI.Common.MsgBox(My.Resources.MacroHasNoID, MsgBoxStyle.Exclamation, "", Nothing)
                        Return False
                    End If
                Else
                    MacroProjectPrefix = Microsoft.VisualBasic.Left(Item.FilePrefix, Len(Item.FilePrefix) - 1)
                End If
            End If

            MacroProject.MacroOwner = Me.MacroOwner

            MacroProject.MacroListView = Me.LstFiles

            'Open or Create a mini macro
            If MacroProject.OpenMacroMini(MacroProjectPrefix, MacroProjectName, True, Item, ForCreation, IsEventsManagerMode) Then

                'Here restore an existing macro
                _MacroName = MacroProjectName
                ' These three fields record the open macro; SaveCurrentMacro saves nothing while
                ' _MacroProject is Nothing.
                _MacroID = MacroProjectPrefix
                _MacroProject = MacroProject

                'Display startup.class.vb in 2nd window
                Me.CreateClassTemplate()

                'Open startup.vb in 1st window
                Dim filteredFileList As List(Of String) = New List(Of String)()
                Dim directory As DirectoryInfo = New DirectoryInfo(MacroProject.MacroPath)
                ' Events mode keeps only the two reserved startup files. The first file in the
                ' directory listing is opened, so no particular file is preferred when several
                ' match.
                For Each fi As FileInfo In directory.GetFiles(MacroProject.MacroID & ".*.vb")
                    If MacroProjectPrefix = "MACRORESERVEDNAMEFOREVENTS" Then
                        If fi.Name.ToLower = "MACRORESERVEDNAMEFOREVENTS.startup.class.vb".ToLower _
                                Or fi.Name.ToLower = "MACRORESERVEDNAMEFOREVENTS.startup.vb".ToLower Then
                            filteredFileList.Add(fi.FullName)
                        End If
                    Else
                        filteredFileList.Add(fi.FullName)
                    End If
                Next
                Dim listOfFiles As String() = filteredFileList.ToArray()
                If listOfFiles.Count > 0 Then
                    Dim startupPath As String = listOfFiles(0)
                    If IsEventsManagerMode Then
                        Me.OpenAllEventsMacroFromFile(startupPath)
                    Else
                        Me.OpenRequestFromFile(startupPath)
                    End If
                Else
                    QDAPI.Common.MsgBox(My.Resources.ErrorSaving, MsgBoxStyle.Exclamation, "", Nothing)

                    Return False
                End If
                Return True

            End If
        End If
        ' False is returned when there is no owner or OpenMacroMini reports failure.
        Return False
    End Function

    ''' <summary>
    ''' Loads the English source into EditEN and shows its translation in the UI language. A missing
    ''' file leaves the editor text unchanged, but the editor is still refreshed and enabled.
    ''' </summary>
    Private Sub OpenRequestFromFile(filename As String)

        Dim requestFI As FileInfo = New FileInfo(filename)
        If requestFI.Exists Then
            EditEN.LoadFile(filename)
            EditEN.Source.FileName = filename


            edit.Source.Text = MacroOwner.MiniMacroProcessor.TranslateCodeFromEN(EditEN.Source.Text, Me.uiLang)
            edit.Selection.SmartFormatDocument()

        End If

        Me.UpdateSource()
        Me.pnlEditor.Enabled = True
    End Sub


    ''' <summary>
    ''' A missing or blank file counts as a new events macro and gets default code; otherwise its
    ''' text is parsed into events.
    ''' </summary>
    Private Sub OpenAllEventsMacroFromFile(filename As String)
        Dim EnglishCode As String = ""
        If IO.File.Exists(filename) Then
            EnglishCode = IO.File.ReadAllText(filename)
            Me.EditEN.Source.FileName = filename
        End If

        If EnglishCode.Trim() = "" Then
            'corresponds to the macrical new file
            BuildAndOpenNewEventsMacro()
            Return
        Else
            'There is a file content
            OpenAllEventsMacroFromCode(EnglishCode)
        End If
    End Sub


    ''' <summary>
    ''' Parses the unified source into per-event code. A parse failure is swallowed and leaves the
    ''' dictionary empty. An empty result opens a correction dialog: Retry parses the edited code
    ''' again, and Cancel closes the form. Any other result continues with an empty set, so every
    ''' event gets default placeholder code.
    ''' </summary>
    Private Sub OpenAllEventsMacroFromCode(code As String)

        If String.IsNullOrEmpty(code) Then
            Return
        End If

        'we reach this point only if there is a file content
        Dim eventMacros As Dictionary(Of String, EventMacro) = Nothing
        eventMacros = New Dictionary(Of String, EventMacro)

        Dim isLooping As Boolean = True
        Do While isLooping
            isLooping = False
            Me.EditEN.Source.Text = code

            Try
                eventMacros = EventMacro.ParseUnifiedEventsMacro(code)
            Catch ex As Exception

            End Try

            If eventMacros.Count = 0 Then
                Dim dlg = New CorrectEventsMacroDlg()
                dlg.Code = code
                dlg.DefaultCode = GenerateDefaultEventsCode()
                Select Case dlg.ShowDialog(Me)
                    Case System.Windows.Forms.DialogResult.Cancel
                        Me.Close()
                    Case System.Windows.Forms.DialogResult.Retry
                        code = dlg.Code
                        isLooping = True
                    Case Else

                End Select
            End If
        Loop

        ' Loop for each listed events.
        Dim indexSelected As Integer = -1
        ' Each listed event gets its parsed macro or a placeholder comment. The first event that
        ' has defined code is selected, falling back to index 0.
        For i As Integer = 0 To Me.LstEvents.Items.Count - 1
            Dim item As EventListItem = TryCast(Me.LstEvents.Items(i), EventListItem)
            If item IsNot Nothing Then
                Dim eventMacro As EventMacro = Nothing
                If Not eventMacros.TryGetValue(item.CanonicalName, eventMacro) Then
                    eventMacro = New EventMacro(item.CanonicalName, "'Write your code here for event: " & item.LocalizedName)
                End If
                item.MacroData = eventMacro
                If eventMacro.IsDefined Then
                    If indexSelected = -1 Then
                        indexSelected = i
                    End If
                End If
            End If
        Next
        Me.LstEvents.Refresh()
        If indexSelected = -1 Then
            indexSelected = 0
        End If
        Me.LstEvents.SelectedIndex = indexSelected
    End Sub

    ''' <summary>
    ''' Shows the chosen event's English code translated into the UI language. The dirty flag is
    ''' saved and restored because replacing the editor text counts as a modification, and merely
    ''' switching events must not ask to save.
    ''' </summary>
    Private Sub SelectEventInList(index As Integer)
        Dim item As EventListItem = TryCast(Me.LstEvents.Items(index), EventListItem)
        If item IsNot Nothing Then
            Me.RequestOrEventNameLbl.Text = String.Format(My.Resources.CurrentEvent, item.LocalizedName)
            Dim code As String = item.MacroData.Code

            Dim dirty As Boolean = Me.FileIsDirty ' Avoid the dirty flag setting

            Me.edit.Source.Text = MacroOwner.MiniMacroProcessor.TranslateCodeFromEN(code, Me.uiLang)
            Me.edit.Selection.SmartFormatDocument()

            Me.FileIsDirty = dirty
            UpdateSource()
            Me.pnlEditor.Enabled = True
        End If
    End Sub


End Class

End Namespace
