' Lets the editor form create, list and open MINI and event macros and fill its side lists of
' fields, global variables and conditions. OpenEditor loads the owner's macros and fields, then
' shows the form modally. CreateNewMacro adds a placeholder list item, asks for a name through
' CreateRequest unless it is building the events macro, and passes the item to
' CreateNewMacroInternal. That method picks the macro ID, checks it against the list for
' conflicts, builds the class header and footer with CreateClassTemplate, and writes and opens the
' code file. The editor's change handlers are detached for the whole creation sequence and
' reattached on every way out of it.
Imports System.IO
Imports Veldevik.Syntax
Imports Veldevik.Syntax.HighlighterModes
Imports QDV_FormEditorLoader
Imports Veldevik.Editor
Imports Veldevik.Editor.CodeCompletion
Imports Veldevik.Editor.Search
Imports Veldevik.Editor.TextSource
Imports Veldevik.UI
Imports Ixdaza.EditorConnector
Imports QDVUserAPI
Imports System.Globalization
Imports QDV_FormEditorHost


Partial Public Class EditorMini
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used both as the name of the new macro's code file and as the project's startup class name.
    ''' </summary>
    Private Const sPartialClassName As String = "Startup"

#Region "Event handling"

    ''' <summary>
    ''' A negative index, such as the -1 from FindEventIndexByName or an empty selection, leaves
    ''' every macro unchanged.
    ''' </summary>
    Private Sub ApplyChangeInEventMacro(eventIndex As Integer)
        If (eventIndex >= 0) Then
            Dim eventListItem = TryCast(Me.LstEvents.Items(eventIndex), EventListItem)
            If (eventListItem IsNot Nothing) Then
                ' The document is formatted before it is read, so the stored code is the formatted
                ' text, translated from the UI language into English.
                Me.edit.Selection.SmartFormatDocument()
                Dim translatedCode = Me.MacroOwner.MiniMacroProcessor.TranslateCodeToEN(Me.edit.Source.Text, Me.uiLang)
                eventListItem.MacroData.Code = translatedCode
                RefreshListBoxItem(Me.LstEvents, eventIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws the whole list box so that a changed item's display text shows up.
    ''' </summary>
    Private Sub RefreshListBoxItem(lstBox As ListBox, itemIndex As Integer)
        lstBox.Refresh()
    End Sub

    ''' <summary>
    ''' Linear scan that returns the first item whose CanonicalName equals the given name. It
    ''' returns -1 when nothing matches or when no item is an EventListItem.
    ''' </summary>
    Private Function FindEventIndexByName(eventName As String) As Integer

        For idx = 0 To Me.LstEvents.Items.Count - 1
            Dim eventListItem = TryCast(Me.LstEvents.Items(idx), EventListItem)
            If (eventListItem IsNot Nothing) Then
                If (eventListItem.CanonicalName = eventName) Then
                    Return idx
                End If
            End If
        Next
        Return -1
    End Function
#End Region 'Event handling

#Region "Process the MINI macro"

    Private Sub BuildAndOpenNewEventsMacro()
        OpenAllEventsMacroFromCode(Me.GenerateDefaultEventsCode())
    End Sub

    ''' <summary>
    ''' FR, ES and DE get their own resource set, and any other UI language falls back to EN, so the
    ''' event descriptions are localized.
    ''' </summary>
    Private Function GenerateDefaultEventsCode() As String
        Dim resourceSet As Object
        Select Case Me.uiLang
            Case "FR", "ES", "DE"
                resourceSet = My.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo(uiLang), True, True)
            Case Else
                resourceSet = My.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo("EN"), True, True)
        End Select

        ' Organize default code for existing events inside the unified macro
        Dim existingEventMacros As New Dictionary(Of String, EventMacro)()

        Dim allowedEventsForThisElement = Me.MacroOwner.GetAllowedEvents()
        ' A resource entry "event_X" with value V becomes the event "X" with the code "'Write your
        ' code here for event: V". This happens only when the full key "event_X", prefix included,
        ' is among the owner's allowed events.
        For Each entry In resourceSet
            Dim item As DictionaryEntry = entry
            If (Strings.Left(item.Key, 6) = "event_") AndAlso allowedEventsForThisElement.Contains(item.Key) Then
                Dim eventName = item.Key.ToString().Substring("event_".Length)
                Dim eventMacro As New EventMacro(eventName, "'Write your code here for event: " & item.Value)
                existingEventMacros.Add(eventName, eventMacro)
            End If
        Next

        ' Generate a unified macro with all events ready
        Return EventMacro.GenerateUnifiedEventsMacro(existingEventMacros)
    End Function

    ''' <summary>
    ''' Shows a dialog to give a name to the macro, and then creates the Macro in memory
    ''' Then adds it to the Listview of macros and opens an Edit tab
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateNewMacro(ForEvents As Boolean)
        Dim NewMacroResult As NewMacroResultEnum

        ' Detached so that loading and saving the new file into the editor during creation does
        ' not fire modification, source-state or code-completion handlers. Every return path below
        ' reattaches them.
        Me.RemoveHandlersToEdit()

        Dim NewMacroProject = New MacroProject(QDVUserAPI.ProxyVersion.ProxyVersionNumber, Me.QdvTempDirectory)
        If (Not Me.IsEventsManagerMode) Then
            NewMacroProject.MacroType = MacroProject.MacroTypeEnum.MINI
        Else
            NewMacroProject.MacroType = MacroProject.MacroTypeEnum.EVENTS
        End If
        NewMacroProject.MacroListView = Me.LstFiles
        ' The placeholder item is added to LstFiles before any name exists. If creation is
        ' cancelled, it is removed.
        Dim NewMacroItem = NewMacroProject.AddQDVNameItem()
        NewMacroItem.NodeMacroProject.MacroOwner = Me.MacroOwner

        If (Not ForEvents) Then
            Do
                ' Repeats the name dialog until the user confirms a non-conflicting name or
                ' cancels. CANCEL_CLICKED also comes back when the created macro cannot be opened,
                ' and that case removes the item too.
                NewMacroResult = CreateRequest(NewMacroItem)
                If NewMacroResult = NewMacroResultEnum.CANCEL_CLICKED Then
                    NewMacroItem.Remove()

                    Me.AddHandlersToEdit()

                    Return
                End If
                If NewMacroResult = NewMacroResultEnum.NAME_CONFLICT Then
                    QDAPI.Common.MsgBox(My.Resources.MacroConflicts, vbExclamation)
                    Continue Do
                End If
                If NewMacroResult = NewMacroResultEnum.OK Then
                    Exit Do
                End If
            Loop

            Me.FileIsDirty = False
        Else
            ' In events mode CreateNewMacroInternal uses this item directly instead of reading the
            ' list selection.
            NewMacroItem.Selected = True
            CreateNewMacroInternal(NewMacroItem)
        End If


        Me.pnlEditor.Enabled = True
        If (Me.EditEN.CanFocus) Then
            Me.EditEN.Focus()
        End If

        Me.AddHandlersToEdit()
    End Sub

    Private Sub AddHandlersToEdit()
        AddHandler Me.edit.ModifiedChanged, AddressOf Edit_Modified
        AddHandler Me.edit.SourceStateChanged, AddressOf SourceStateChanged
        AddHandler Me.edit.NeedCodeCompletion, AddressOf edit_NeedCodeCompletion
    End Sub

    Private Sub RemoveHandlersToEdit()
        RemoveHandler Me.edit.ModifiedChanged, AddressOf Edit_Modified
        RemoveHandler Me.edit.SourceStateChanged, AddressOf SourceStateChanged
        RemoveHandler Me.edit.NeedCodeCompletion, AddressOf edit_NeedCodeCompletion
    End Sub


#End Region 'Process the MINI macro

#Region "Prepare the macro's directory"


    ''' <summary>
    ''' In events mode LstMacros is filled with every macro except keys ending in the 27-character
    ''' "#MACRORESERVEDNAMEFOREVENTS". Keys containing "#MINI#" (case-insensitive) get image 0 and
    ''' the others image 3. Otherwise LstFiles gets only the "#MINI#" keys. In both lists the
    ''' display value becomes Text and Name, and the key goes into a subitem and the Tag.
    ''' </summary>
    Private Sub LoadAllMacros(esName As String)
        If MacroOwner Is Nothing Then
            Return
        End If
        Dim AllDirMacros = Me.MacroOwner.GetAllMacros()
        If (Me.IsEventsManagerMode = True) Then
            Me.LstMacros.Items.Clear()
            If AllDirMacros.Count > 0 Then
                For Each D As KeyValuePair(Of String, String) In AllDirMacros
                    Dim mitem As New EditorListViewItem
                    If Strings.Right(D.Key, 27) <> "#MACRORESERVEDNAMEFOREVENTS" Then
                        If InStr(D.Key, "#MINI#", CompareMethod.Text) > 0 Then
                            mitem.ImageIndex = 0
                        Else
                            mitem.ImageIndex = 3
                        End If
                        mitem.Text = D.Value
                        mitem.Name = D.Value

                        Dim esColumn As New ListViewItem.ListViewSubItem
                        Dim valueColumn = New ListViewItem.ListViewSubItem()
                        esColumn.Text = esName
                        valueColumn.Text = ""
                        mitem.SubItems.Add(D.Key)
                        mitem.Tag = D.Key
                        Me.LstMacros.Items.Add(mitem)
                    End If
                Next
            End If
        Else
            Me.LstFiles.Items.Clear()
            If AllDirMacros.Count > 0 Then
                For Each D As KeyValuePair(Of String, String) In AllDirMacros
                    Dim MItem = New EditorListViewItem
                    If InStr(D.Key, "#MINI#", CompareMethod.Text) > 0 Then
                        MItem.ImageIndex = 0
                        MItem.Text = D.Value
                        MItem.Name = D.Value
                        MItem.SubItems.Add(D.Key)
                        MItem.Tag = D.Key
                        Me.LstFiles.Items.Add(MItem)
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub LoadFieldsList()
        ' Must run before CreateClassTemplate and LoadFields, which both read the owner's field
        ' list.
        Me.FieldList = MacroOwner.GetMiniMacrosFieldsList()
    End Sub

#End Region 'Prepare the macro's directory

#Region "New macro processing"

    Public Sub OpenEditor()
        If Me.MacroOwner IsNot Nothing Then
            ' A throwaway project used only to get the QDVName for the current macro type. That
            ' value is stored in _SmallName, which later goes to NewMacro and serves as the name
            ' passed to LoadAllMacros.
            Dim shortNameSource = New MacroProject(QDVUserAPI.ProxyVersion.ProxyVersionNumber, Me.QdvTempDirectory)
            If (Not Me.IsEventsManagerMode) Then
                shortNameSource.MacroType = MacroProject.MacroTypeEnum.MINI
            Else
                shortNameSource.MacroType = MacroProject.MacroTypeEnum.EVENTS
            End If
            shortNameSource.MacroOwner = Me.MacroOwner
            Me._SmallName = shortNameSource.QDVName

            LoadAllMacros(Me._SmallName)
            LoadFieldsList()
            Me.LoadGlobalVariables()

            ' Blocks until the form closes. The form is then disposed, and any exception raised by
            ' Dispose is ignored.
            Me.ShowDialog()

            Try
                Me.Dispose()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Asks the user to give a name to the new macro, then
    ''' calls CreateNewMacroInternal()
    ''' </summary>
    ''' <param name="NewMacroItem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateRequest(NewMacroItem As EditorListViewItem) As NewMacroResultEnum
        Dim D As New CreateMacro(False, "")
        If (D.ShowDialog(Me) = DialogResult.OK) Then
            ' Surrounding spaces are trimmed, so a name of " A " is checked for conflicts and
            ' stored as "A".
            _MacroName = Trim(D.txtMacroName.Text)
            Return Me.CreateNewMacroInternal(NewMacroItem)
        Else
            Return NewMacroResultEnum.CANCEL_CLICKED
        End If
    End Function


    ''' <summary>
    ''' Sets the file extension and creates the code file of the new macro
    ''' </summary>
    ''' <param name="NewMacroItem"></param>
    ''' <returns>
    ''' OK when the macro was created and opened,
    ''' CANCEL_CLICKED when it could not be opened,
    ''' NAME_CONFLICT when a macro with the same name or ID already exists
    ''' </returns>
    ''' <remarks></remarks>
    Private Function CreateNewMacroInternal(NewMacroItem As EditorListViewItem) As NewMacroResultEnum
        Me._MacroProject = NewMacroItem.NodeMacroProject
        Dim Fn As String = Me.sPartialClassName
        Dim FileSuffix As String = ""

        ' MINI macros get a random ID. The events macro always uses one fixed ID and name, so it
        ' gets NAME_CONFLICT whenever MacroNameOrIDExistsInList reports a match on that name or
        ' ID.
        If Not Me.IsEventsManagerMode Then
            _MacroID = MacroProject.CreateRandomMacroID()
        Else
            _MacroID = "MACRORESERVEDNAMEFOREVENTS"
            _MacroName = "Reserved Name for Events"
        End If

        If Not Me.MacroNameOrIDExistsInList(_MacroName, _MacroID) Then
            _MacroProject.MacroOwner = NewMacroItem.NodeMacroProject.MacroOwner
            _MacroProject.MacroListView = Me.LstFiles
            ' With ID "abc", the file written below is MacroPath + "abc." + "Startup" +
            ' ".CLASS.vb".
            Dim NewMacro = _MacroProject.NewMacro(NewMacroItem, _MacroName, _MacroID, _SmallName)
            _MacroProject.StartupClass = Fn
            NewMacro.NodeMacroProject = Me._MacroProject
            NewMacro.FilePrefix = _MacroID & "."
            FileSuffix = ".CLASS.vb"
            ' Refreshes the field list and global variables and fills the class declaration and
            ' end boxes before the code file is created and opened.
            Me.CreateClassTemplate()
            CreateCodeFile(NewMacro, FileSuffix, Fn)
            Me.LstFiles.Items(NewMacroItem.Index).Selected = True

            Dim SelectedEditorListViewItem As EditorListViewItem = Nothing
            If (Me.IsEventsManagerMode) Then
                SelectedEditorListViewItem = NewMacroItem
            Else
                ' In MINI mode the item is read back from the selection set on the line above,
                ' which is the same list row as NewMacroItem.
                SelectedEditorListViewItem = DirectCast(Me.LstFiles.SelectedItems(0), EditorListViewItem)
            End If
            If (OpenMiniMacro(SelectedEditorListViewItem, True)) Then
                Me.EditEN.Select()
                Me.EditEN.Focus()
                Return NewMacroResultEnum.OK
            Else
                Return NewMacroResultEnum.CANCEL_CLICKED
            End If
        End If

        Return NewMacroResultEnum.NAME_CONFLICT
    End Function

    Private Sub CreateClassTemplate()
        Dim tmpdeclaration As String = ""
        Dim tmpend As String = ""
        Me.LoadFieldsList()
        Me.LoadGlobalVariables()
        ' The owner returns the declaration and end code through the two ByRef-style arguments,
        ' built from the current mode, fields and global variables.
        Me.MacroOwner.GetMiniMacroDeclarationAndEndCode(tmpdeclaration, tmpend, Me.IsEventsManagerMode, Me.FieldList, Me.GlobalVariables)
        Me.tsClassDeclaration.Text = tmpdeclaration
        Me.tsClassEnd.Text = tmpend
    End Sub

    Private Sub CreateCodeFile(MacroItem As EditorListViewItem, FileSuffix As String, CodeFileName As String)
        ' The path is plain string concatenation, so MacroPath has to end with its own separator.
        Dim NewFileName = MacroItem.NodeMacroProject.MacroPath + MacroItem.FilePrefix + CodeFileName + FileSuffix
        NewFile(NewFileName, -1, False, MacroItem.NodeMacroProject, CodeFileName)
        ' The first save writes the new file. Assigning FileName then ties the editor source to
        ' that path before the second save and UpdateSource.
        DirectCast(Me.edit.Source, IExport).SaveFile(NewFileName)

        Me.edit.Source.FileName = NewFileName
        DirectCast(Me.edit.Source, IExport).SaveFile(Me.edit.Source.FileName)
        Me.UpdateSource()
    End Sub

    ''' <summary>
    ''' Builds the conditions list from localized "Mini_Lang_" resources (10-character prefix),
    ''' appending a usage description to function entries. For example, the value of Mini_Lang_pMID
    ''' gets DescrFunction2 appended.
    ''' </summary>
    Private Sub LoadConditions()
        Dim ListOfStrings As New List(Of String)()
        Dim resourceSet As Object
        Select Case Me.uiLang
            Case "FR", "ES", "DE"
                resourceSet = My.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo(uiLang), True, True)
            Case Else
                resourceSet = My.Resources.ResourceManager.GetResourceSet(New System.Globalization.CultureInfo("EN"), True, True)
        End Select
        For Each entry In resourceSet
            Dim item As DictionaryEntry = entry
            If (Strings.Left(item.Key, 10) = "Mini_Lang_") Then
                Select Case item.Key.ToString
                    Case "Mini_Lang_pTRIM", _
                        "Mini_Lang_pLEN", _
                        "Mini_Lang_pUCASE", _
                        "Mini_Lang_pLCASE", _
                        "Mini_Lang_pBEGIN_WITH", _
                        "Mini_Lang_pCONTAINS", _
                        "Mini_Lang_pEND_WITH", _
                        "Mini_Lang_pCDATE"
                        ListOfStrings.Add(item.Value.ToString & My.Resources.DescrFunction1)

                    Case "Mini_Lang_pMID"
                        ListOfStrings.Add(item.Value.ToString & My.Resources.DescrFunction2)

                    Case "Mini_Lang_pISPROGRESS"
                        ListOfStrings.Add(item.Value.ToString & My.Resources.DescrFunction11)

                    Case "Mini_Lang_pINSTR"
                        ListOfStrings.Add(item.Value.ToString & My.Resources.DescrFunction3)

                    ' Error-message and error-number functions are offered only outside events
                    ' mode.
                    Case "Mini_Lang_pGETERRORMESSAGE",
                         "Mini_Lang_pGETERRORNUMBER"
                        If Not Me.IsEventsManagerMode Then
                            ListOfStrings.Add(item.Value.ToString)
                        End If

                    Case Else
                        ListOfStrings.Add(item.Value.ToString)
                End Select
            End If
        Next
        ' The comparison operators always come after the resource entries.
        ListOfStrings.Add("=")
        ListOfStrings.Add(">")
        ListOfStrings.Add("<")
        ListOfStrings.Add(">=")
        ListOfStrings.Add("<=")
        ' Binding replaces any earlier contents, so repeated calls do not duplicate entries.
        Me.lstConditions.DataSource = ListOfStrings
    End Sub

#End Region 'New macro processing

#Region "Resources file editing"

    Private Sub FillListGlobalVariables()
        ' Rows are added only when the list is still empty and there are variables to show, so
        ' later calls never add duplicate rows. The columns are name, read-only Yes/No and type,
        ' and any type that is neither numeric nor date is shown as text.
        If (Me.LstGlobalVariables.Items.Count = 0 AndAlso _GlobalVariables.Count <> 0) Then
            ' Fill the list control with field data
            For Each kvp In _GlobalVariables
                Dim itm = Me.LstGlobalVariables.Items.Add(kvp.Key)
                ' The first column reads Yes only for read-only access.
                If kvp.Value.Access = EGlobalVarAccess.Access_ReadOnly Then
                    itm.SubItems.Add(My.Resources.GeneralYes)
                Else
                    itm.SubItems.Add(My.Resources.GeneralNo)
                End If
                Select Case kvp.Value.VarType
                    Case EGlobalVarType.TypeNumeric
                        itm.SubItems.Add(My.Resources.IsNumeric)
                    Case EGlobalVarType.TypeDate
                        itm.SubItems.Add(My.Resources.IsDate)
                    Case Else
                        itm.SubItems.Add(My.Resources.IsText)
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the listview with fields
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadFields()
        ' Rows are added only into an empty list, and only when there are fields to show. The
        ' columns are name, read-only Yes/No and type.
        If (Me.LstFields.Items.Count = 0 AndAlso _FieldsList.Count <> 0) Then
            ' Fill the list control with field data
            For Each kvp In _FieldsList
                Dim itm = Me.LstFields.Items.Add(kvp.Key)
                If (Not kvp.Value.IsReadOnly) Then
                    itm.SubItems.Add(My.Resources.GeneralNo)
                Else
                    itm.SubItems.Add(My.Resources.GeneralYes)
                End If
                Select Case kvp.Value.FieldType
                    Case Ixdaza.CommonApi.FieldFormat.Boolean
                        itm.SubItems.Add(My.Resources.IsBoolean)
                    Case Ixdaza.CommonApi.FieldFormat.Date
                        itm.SubItems.Add(My.Resources.IsDate)
                    Case Ixdaza.CommonApi.FieldFormat.Numeric
                        itm.SubItems.Add(My.Resources.IsNumeric)
                    Case Ixdaza.CommonApi.FieldFormat.Text
                        itm.SubItems.Add(My.Resources.IsText)
                    ' char and denary are listed as numeric, while blob, clob and File_ are listed
                    ' as text. A format not matched here gets no type column.
                    Case Ixdaza.CommonApi.FieldFormat.char
                        itm.SubItems.Add(My.Resources.IsNumeric)
                    Case Ixdaza.CommonApi.FieldFormat.blob
                        itm.SubItems.Add(My.Resources.IsText)
                    Case Ixdaza.CommonApi.FieldFormat.clob
                        itm.SubItems.Add(My.Resources.IsText)
                    Case Ixdaza.CommonApi.FieldFormat.File_
                        itm.SubItems.Add(My.Resources.IsText)
                    Case Ixdaza.CommonApi.FieldFormat.denary
                        itm.SubItems.Add(My.Resources.IsNumeric)
                End Select
            Next
        End If
    End Sub

#End Region 'Resources file editing


End Class
