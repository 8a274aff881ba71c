' Turns a syntax editor into a macro code editor with debugger support: F1 help lookup,
' breakpoints, execution and stack-frame highlighting, and debugger quick info. Breakpoints toggle
' through F9, a context menu item or a click in the line-number gutter. Each path goes through
' OnBreakpointToggled, which updates the debugger's breakpoint list and the line styles before
' raising BreakpointToggled. While stopped at a break, quick-info hovers are sent to the debugger
' for evaluation, and the result comes back asynchronously as a one-line popup. Dragging the
' gutter line of the current statement to another line raises SetNextStatementRequested. Editor
' lines are 0-based and debugger lines are 1-based, so every crossing between them adds or
' subtracts one.
Imports QDV_Editor.CodeAnalysis
Imports Microsoft.CodeAnalysis
Imports Veldevik.Editor
Imports Veldevik.Syntax
Imports Veldevik.Syntax.Lexer
Imports Veldevik.Syntax.Parsers.Roslyn
Imports Veldevik.Scripter
Imports Veldevik.Scripter.Debugger

''' <summary>
''' Represents a macro code editor.
''' </summary>
Friend Class QdvEdit
  Inherits SyntaxEdit
  Implements IQdvEdit

#Region "Styles"
  ' Styles in LineStyles list, see also constructor to see how these styles are added.

  Private Const TraceStyle As Integer = 0

  ''' <summary>
  ''' Each style constant is an index into LineStyles, so it must match the order in which the
  ''' constructor adds the styles.
  ''' </summary>
  Private Const BreakpointStyle As Integer = 1

  Private Const StackStyle As Integer = 2

  Private Const BreakpointDisabledStyle As Integer = 3

  ' Must same as Bookmark.Icon image index in DebuggerImages image list
  Private Const TraceBookmark As Integer = 11
  Private Const StackBookmark As Integer = 12
  Private Const DisabledBookmark As Integer = 14

#End Region

  ''' <summary>
  ''' Set from the completion request's Notify flag when an evaluation starts. Evaluate shows a
  ''' popup only while it is True, and clears it once the popup has been shown.
  ''' </summary>
  Private isQuickInfo As Boolean

  ''' <summary>
  ''' The expression whose evaluation is pending. OnNeedCompletion uses it to avoid repeating an
  ''' evaluation, and Evaluate uses it to drop results for an expression that is no longer hovered.
  ''' </summary>
  Private quickInfoExpression As String = String.Empty

  ''' <summary>
  ''' Created in InitDefaultMenu. UpdateMenu assumes it already exists.
  ''' </summary>
  Private miToggleBreakpoint As System.Windows.Forms.ToolStripMenuItem

#Region "Events"

  ''' <summary>
  ''' Occurs when pressing F1
  ''' </summary>
  Event F1HelpRequested As EventHandler(Of HelpRequestedEventArgs) Implements IQdvEdit.F1HelpRequested

  ''' <summary>
  ''' Occurs when user toggles a breakpoint
  ''' </summary>
  Event BreakpointToggled As EventHandler Implements IDebugEdit.BreakpointToggled

  ''' <summary>
  ''' Occurs when user performs a "set next statement"
  ''' </summary>
  Event SetNextStatementRequested As EventHandler(Of SetNextStatementEventArgs) Implements IDebugEdit.SetNextStatementRequested

#End Region

#Region "Implementation of IQdvEdit"
  ''' <summary>
  ''' Gets or Sets the MacroProject object in which this editor resides.
  ''' </summary>
  Public Property MacroProject As MacroProject Implements IQdvEdit.MacroProject

  ''' <summary>
  ''' The tab page containing this editor.
  ''' </summary>
  Public Property EditTabPage As System.Windows.Forms.TabPage Implements IQdvEdit.EditTabPage

  ''' <summary>
  ''' Title used to show for example in the header of the tab page.
  ''' </summary>
  Public Property FileTitle As String Implements IQdvEdit.FileTitle

  ''' <summary>
  ''' Not separate state. It reads Lexer cast to a parser and writes through Lexer, so setting it
  ''' also runs the preparation in the Lexer setter.
  ''' </summary>
  Public Shadows Property Parser As ISyntaxParser Implements IQdvEdit.Parser
    Get
      Return TryCast(Me.Lexer, ISyntaxParser)
    End Get
    Set(value As ISyntaxParser)
      Me.Lexer = value
    End Set
  End Property

  ''' <summary>
  ''' Any lexer that is also a syntax parser is prepared against the current Lines right after
  ''' assignment. Plain lexers are stored without preparation.
  ''' </summary>
  Public Overrides Property Lexer As ILexer
    Get
      Return MyBase.Lexer
    End Get
    Set(value As ILexer)
      MyBase.Lexer = value

      Dim syntaxParser As ISyntaxParser = TryCast(value, ISyntaxParser)
      If syntaxParser Is Nothing Then
        Return
      End If

      syntaxParser.Prepare(Nothing, Lines, Nothing, False)

    End Set
  End Property

  ''' <summary>
  ''' Gets or sets whether the file has changed since last load/save
  ''' </summary>
  Public Property TabIsDirty As Boolean Implements IQdvEdit.TabIsDirty

#End Region

#Region "Debugger"
  ''' <summary>
  ''' Gets the script debugger of the macro debugger
  ''' </summary>
  Private ReadOnly Property Debugger As IScriptDebugger
    Get
      ' Returns Nothing when no macro debugger is attached. Most debugging members check this and
      ' do nothing in that case.
      Return If(Me.MacroDebugger IsNot Nothing, Me.MacroDebugger.Debugger, Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Backing field for MacroDebugger. It lets the setter redraw the breakpoint styles each time a
  ''' debugger is attached.
  ''' </summary>
  Private _MacroDebugger As MacroDebugger = Nothing

  ''' <summary>
  ''' Gets or sets the macro debugger
  ''' </summary>
  Public Property MacroDebugger As MacroDebugger Implements IDebugEdit.MacroDebugger
    Get
      Return _MacroDebugger
    End Get
    Set(value As MacroDebugger)
      _MacroDebugger = value
      RedrawAllBreakpoints()
    End Set
  End Property
  ''' <summary>
  ''' Adds four styles whose positions in LineStyles become the Trace, Breakpoint, Stack and
  ''' BreakpointDisabled indices, in that order.
  ''' </summary>
  Public Sub New()
    ' Configure line styles for debugger
    Me.LineStyles.Add(New EditLineStyle(Me) With
                {.BackColor = Color.Black, .ForeColor = Color.FromArgb(255, 241, 129), .ImageIndex = StackBookmark})
    Me.LineStyles.Add(New EditLineStyle(Me) With
                {.BackColor = Color.Black, .ForeColor = Color.FromArgb(171, 97, 107), .ImageIndex = TraceBookmark})
    Me.LineStyles.Add(New EditLineStyle(Me) With
                {.BackColor = Color.Black, .ForeColor = Color.LightGreen, .ImageIndex = StackBookmark})
    Me.LineStyles.Add(New EditLineStyle(Me) With
                {.BackColor = Color.Black, .ForeColor = Color.FromArgb(222, 192, 197), .PenColor = Color.FromArgb(171, 97, 107), .ImageIndex = DisabledBookmark})
  End Sub

#Region "Help"
  Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)

    ' F1 with no modifiers raises a help request only when a symbol is found. The key is then
    ' marked handled, but base processing still runs.
    If e.KeyCode = Keys.F1 AndAlso e.Modifiers = Nothing Then
      Dim keyword As String = GetHelpKeywordAtCurrentPosition()
      If Not String.IsNullOrEmpty(keyword) Then
        RaiseEvent F1HelpRequested(Me, New HelpRequestedEventArgs(keyword))
        e.Handled = True
      End If
    End If

    MyBase.OnKeyDown(e)

    ' F9 is checked after base handling and regardless of modifiers. The toggle goes through
    ' OnBreakpointToggled so that listeners are notified.
    If e.KeyCode = Keys.F9 Then
      OnBreakpointToggled(New EventArgs)
    End If

  End Sub


  Protected Overrides Function OnNeedCompletion(
        e As CodeCompletionArgs) As Boolean

    ' Only in break mode is quick info sent to the debugger. Otherwise the base completion
    ' behavior applies unchanged.
    If e.CompletionType = CodeCompletionType.QuickInfo AndAlso
            Debugger IsNot Nothing AndAlso
             (Debugger.State = DebuggerState.Break) Then

      Dim qi As CodeCompletion.IQuickInfo = TryCast(e.Provider, CodeCompletion.IQuickInfo)

      Dim s As String
      If qi IsNot Nothing AndAlso qi.CanEvaluateSymbol Then
        s = qi.Symbol
      Else
        s = String.Empty
      End If
      ' No evaluation is started for an empty symbol, for the expression already pending, or when
      ' the debugger has not started. In those cases the completion timer is disabled so the
      ' request is not retried.
      If String.IsNullOrEmpty(s) OrElse quickInfoExpression = s OrElse
        Not Debugger.IsStarted Then
        DisableCodeCompletionTimer()
      Else
        ' The expression is remembered before Evaluate runs, so a result that comes back late can
        ' be matched against the current hover.
        isQuickInfo = e.Notify
        quickInfoExpression = s
        Evaluate(s)
        e.Handled = True
      End If

      'Unless quick info has ended, return void to 
      'avoid the declaration popup tooltip.
      Return True
    End If

    ' Reached only outside break-mode quick info.
    Return MyBase.OnNeedCompletion(e)

  End Function

  ''' <summary>
  ''' Gets the keyword for help (for F1 key)
  ''' </summary>
  ''' <returns>The keyword or empty string, if none</returns>
  Private Function GetHelpKeywordAtCurrentPosition() As String

    ' Parse or semantic failures are swallowed and leave the result empty. OnKeyDown then raises
    ' no help event.
    Dim result As String = ""
    Try
      Dim p As RoslynParser = TryCast(Parser, Veldevik.Syntax.Parsers.Roslyn.RoslynParser)
      If p IsNot Nothing Then
        Dim node As SyntaxNode = GetNodeAt(p.Repository.Document, Me.Position)
        Dim symbol As ISymbol = GetSymbolFromNode(node, RoslynHelper.GetModel(p.Repository.Document))
        If symbol IsNot Nothing Then
          ' The documentation comment ID, such as "M:Namespace.Type.Method", serves as the help
          ' keyword. A symbol without one yields an empty string.
          result = symbol.GetDocumentationCommentId()
          If result Is Nothing Then
            result = ""
          End If
        End If

      End If

    Catch ex As Exception
    End Try

    Return result
  End Function

  ''' <summary>
  ''' Gets node at (document relative) location
  ''' </summary>
  ''' <param name="position">The document relative location.</param>
  ''' <returns>A <see cref="SyntaxNode"/> object or null.</returns>
  Private Function GetNodeAt(document As Document, position As Point) As SyntaxNode

    ' Returns Nothing when the document has no tree or the caret offset lies outside the root
    ' span.
    Dim t As SyntaxTree = RoslynHelper.GetTree(document)
    If t Is Nothing Then
      Return Nothing
    End If
    Dim r As SyntaxNode = t.GetRoot

    Dim i As Integer = RoslynHelper.GetPositionFromPoint(document, position)

    If i < 0 OrElse i > r.Span.End Then Return Nothing

    Dim s As Microsoft.CodeAnalysis.Text.TextSpan =
                  New Microsoft.CodeAnalysis.Text.TextSpan(i, 0)

    ' A zero-length span at the caret offset makes FindNode return the node whose span encloses
    ' that offset.
    Return r.FindNode(s)

  End Function

  ''' <summary>
  ''' Asks the semantic model for the node's symbol. If none is found, it retries with the first
  ''' descendant node.
  ''' </summary>
  Private Function GetSymbolFromNode(
    ByVal node As SyntaxNode, ByVal model As SemanticModel) As ISymbol

    If node Is Nothing Then Return Nothing

    ' Without a node there is no lookup. The fallback below covers nodes that bind to no symbol
    ' themselves.
    Dim si As SymbolInfo = model.GetSymbolInfo(node)

    If si.Symbol Is Nothing Then
      ' Can occur if the cursor is positioned after an = sign at the end of a line
      Dim childNode As SyntaxNode = node.DescendantNodes.FirstOrDefault()
      If childNode IsNot Nothing Then
        si = model.GetSymbolInfo(childNode)
      End If
    End If

    Return si.Symbol
  End Function

  ''' <summary>
  ''' Runs a quick-info completion synchronously at the caret, with no delay, async or notification.
  ''' It returns the provider's symbol text, or an empty string when no quick-info provider results.
  ''' </summary>
  Public Function GetSymbolAtCursor() As String Implements IDebugEdit.GetSymbolAtCursor
    Dim info As CodeCompletionArgs = New CodeCompletionArgs()
    info.Init(CodeCompletionType.QuickInfo, Position)
    info.ToolTip = True
    info.Interval = 0
    info.Notify = False
    info.AllowAsync = False
    ExecuteCodeCompletion(info)
    Dim qi As CodeCompletion.IQuickInfo = TryCast(info.Provider, CodeCompletion.IQuickInfo)
    If qi Is Nothing Then
      Return String.Empty
    End If

    Return qi.Symbol

  End Function
#End Region

#Region "Update"
  Public Sub UpdateAfterExecutionStopped(ByVal executionPos As ExecutionPosition) Implements IDebugEdit.UpdateAfterExecutionStopped
    If executionPos IsNot Nothing AndAlso executionPos.StartLine >= 0 Then
      Source.LineStyles.SetLineStyle(
        New Veldevik.Common.Range(executionPos.StartColumn - 1, executionPos.StartLine - 1, executionPos.EndColumn, executionPos.EndLine - 1), TraceStyle)
      MakeVisible(New Point(0, Math.Max(0, executionPos.Line - 1)), True)
    End If
  End Sub

  ''' <summary>
  ''' Scrolls as the base does and also moves the caret to the given position.
  ''' </summary>
  Public Overrides Sub MakeVisible(ByVal position As Point, ByVal centerLine As Boolean)
    MyBase.MakeVisible(position, centerLine)
    Me.Position = position
  End Sub

  Public Sub ClearDebugStyles(ByVal executionPos As ExecutionPosition) Implements IDebugEdit.ClearDebugStyles
    If Debugger IsNot Nothing AndAlso executionPos IsNot Nothing AndAlso executionPos.StartLine >= 0 Then
      ' Removes the trace style only from the start line of the position, and only while a
      ' debugger is attached.
      Source.LineStyles.RemoveLineStyle(executionPos.StartLine - 1, TraceStyle)
    End If
  End Sub

  Public Sub UpdateAfterClearStackFrame(ByVal stackFrame As StackFrame) Implements IDebugEdit.UpdateAfterClearStackFrame
    ' A frame without a line number gets -1, and so does a missing frame. Any value of 0 or below
    ' skips the update.
    Dim frameLine As Integer = If(stackFrame IsNot Nothing AndAlso stackFrame.Line IsNot Nothing, stackFrame.Line, -1)
    If frameLine > 0 Then
      Source.LineStyles.RemoveLineStyle(frameLine - 1, StackStyle)
      Me.Selection.Clear()
    End If
  End Sub

  Public Sub UpdateAfterSwitchStackFrame(ByVal stackFrame As StackFrame, ByVal executionPos As ExecutionPosition) Implements IDebugEdit.UpdateAfterSwitchStackFrame
    If executionPos Is Nothing Then
      Return
    End If
    Dim frameLine As Integer = If(stackFrame IsNot Nothing AndAlso stackFrame.Line IsNot Nothing, stackFrame.Line, -1)
    ' When the frame's line is the current execution start line in the same file, the trace style
    ' already marks it, so only the caret moves. Otherwise the line gets the stack style, is
    ' selected and is centered.
    If frameLine > 0 Then
      ' the active statement in a stack frame is the statement after the end call instruction
      If String.Compare(executionPos.File, stackFrame.File) = 0 AndAlso frameLine = executionPos.StartLine Then
        Me.Position = New Point(0, frameLine - 1)
        MakeVisible(Me.Position)
      Else
        Source.LineStyles.SetLineStyle(frameLine - 1, StackStyle, 2)
        Me.Position = New Point(0, frameLine - 1)
        Me.Selection.SelectLine()
        MakeVisible(New Point(0, frameLine - 1), True)
      End If
    End If
  End Sub

  Public Sub UpdateAfterBreakpointStateChanged(ByVal breakpoint As Breakpoint) Implements IDebugEdit.UpdateAfterBreakpointStateChanged
    ' Both breakpoint styles are removed before one is set, so a line never carries the enabled
    ' and disabled styles at once.
    Source.LineStyles.RemoveLineStyle(breakpoint.LineNumber - 1, BreakpointStyle)
    Source.LineStyles.RemoveLineStyle(breakpoint.LineNumber - 1, BreakpointDisabledStyle)
    Source.LineStyles.SetLineStyle(breakpoint.LineNumber - 1, If(breakpoint.Enabled, BreakpointStyle, BreakpointDisabledStyle))
  End Sub

  Public Sub UpdateAfterBreakpointDeleted(ByVal breakpoint As Breakpoint) Implements IDebugEdit.UpdateAfterBreakpointDeleted
    Source.LineStyles.RemoveLineStyle(breakpoint.LineNumber - 1, BreakpointStyle)
    Source.LineStyles.RemoveLineStyle(breakpoint.LineNumber - 1, BreakpointDisabledStyle)
  End Sub
#End Region

  ''' <summary>
  ''' Asks for toggling breakpoint at the edit's current position.
  ''' </summary>
  Public Sub ToggleBreakpoint() Implements IDebugEdit.ToggleBreakpoint
    ' Uses the caret line. The gutter click and menu handlers both route through this method.
    OnBreakpointToggled(EventArgs.Empty)
  End Sub

  ''' <summary>
  ''' Redraws all breakpoint line styles. Call this after all line styles are removed
  ''' </summary>
  Public Sub RedrawAllBreakpoints() Implements IDebugEdit.RedrawAllBreakpoints

    ' Matches breakpoints to this editor by exact equality between the breakpoint path and
    ' Source.FileName. A breakpoint stored under a differently written path is not drawn.
    If Debugger Is Nothing Then Return

    For Each bp As Breakpoint In Debugger.Breakpoints.Breakpoints.
        Where(Function(b As Breakpoint) b.FilePath = Source.FileName)

      If bp.Enabled Then
        Source.LineStyles.SetLineStyle(bp.LineNumber - 1, BreakpointStyle)
      Else
        Source.LineStyles.SetLineStyle(bp.LineNumber - 1, BreakpointDisabledStyle)
      End If

    Next

  End Sub
#End Region

  Protected Overrides Sub InitDefaultMenu()
    MyBase.InitDefaultMenu()

    ' The F9 shortcut shown here is the same key that OnKeyDown handles.
    miToggleBreakpoint =
       New ToolStripMenuItem(My.Resources.ToggleBreakpoint, Nothing, AddressOf miToggleBreakpoint_Click)

    miToggleBreakpoint.ShortcutKeys = Keys.F9
    miToggleBreakpoint.ShowShortcutKeys = True

    ' Adds a separator followed by the toggle item at the end of the base menu.
    DefaultMenu.Items.Add("-")
    DefaultMenu.Items.Add(miToggleBreakpoint)

  End Sub

  Protected Overrides Sub UpdateMenu()
    MyBase.UpdateMenu()
    ' The item is usable only while a debugger is attached, matching the early return in
    ' ToggleBreakpointInternal.
    miToggleBreakpoint.Enabled = Me.Debugger IsNot Nothing
  End Sub

  Protected Overridable Sub OnBreakpointToggled(ByVal e As EventArgs)

    ' The breakpoint list and styles are updated first, so event handlers see the new state. The
    ' event is still raised when no debugger exists.
    ToggleBreakpointInternal()

    RaiseEvent BreakpointToggled(Me, e)

  End Sub

  Private Sub ToggleBreakpointInternal()

    If Debugger Is Nothing Then Return

    Dim line As Integer = Me.Position.Y + 1
    Dim filePath As String = Me.Source.FileName

    Dim bp As Veldevik.Scripter.Debugger.Breakpoint =
    Aggregate b In Debugger.Breakpoints.Breakpoints
      Where b.FilePath = filePath AndAlso b.LineNumber = line
      Into FirstOrDefault()

    ' An existing breakpoint on this file and line is removed with both of its styles. Otherwise a
    ' new breakpoint is added with the enabled style.
    If bp IsNot Nothing Then

      Debugger.Breakpoints.RemoveBreakpoint(bp)
      Source.LineStyles.RemoveLineStyle(line - 1, BreakpointStyle)
      Source.LineStyles.RemoveLineStyle(line - 1, BreakpointDisabledStyle)
      Return

    End If

    Debugger.Breakpoints.AddBreakpoint(filePath, line)
    Source.LineStyles.SetLineStyle(line - 1, BreakpointStyle)

  End Sub

  Private Sub QdvEdit_MouseClick(
      ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
    Try
      ' Toggles only for hits in the line-number area. It uses the caret line, and exceptions from
      ' the hit test or toggle are swallowed.
      If IsPointInGutter(e.Location) Then
        ToggleBreakpoint()
      End If
    Catch ex As Exception
    End Try
  End Sub

  Private Sub miToggleBreakpoint_Click(
      ByVal sender As System.Object, ByVal e As System.EventArgs)

    ToggleBreakpoint()

  End Sub


  Private dragBoxFromMouseDown As Rectangle

  Private editLineFromMouseDown As Integer = 0

  Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
    ' The selection state is captured before base handling changes it, so it can be restored when
    ' the click lands on the active statement.
    Dim state As SelectionState = Me.Selection.SelectionState

    MyBase.OnMouseDown(e)

    Try
      ' Each press clears any drag box first. A drag of the execution point can start only from
      ' the press that sets it below.
      dragBoxFromMouseDown = Rectangle.Empty

      If Debugger Is Nothing Then Return

      ' Only a left press in the gutter, on a line within the current execution range while
      ' stopped at a break, arms a drag.
      If (e.Button And MouseButtons.Left) = MouseButtons.Left AndAlso IsPointInGutter(e.Location) Then
        Dim editLine As Integer = Me.Position.Y + 1
        editLineFromMouseDown = editLine

        ' Is the breakpoint in an active statement in a stack frame?
        Dim activeBreakpoint As Boolean = False
        If Me.MacroDebugger.Debugger.IsStarted AndAlso
           Me.MacroDebugger.Debugger.State = DebuggerState.Break Then
          Dim execPos As ExecutionPosition = Me.MacroDebugger.GetExecutionPosition
          If execPos IsNot Nothing AndAlso editLine >= execPos.StartLine AndAlso
             editLine <= execPos.EndLine Then
            activeBreakpoint = True
          End If
        End If

        If activeBreakpoint Then
          If Me.Selection.SelectionState = SelectionState.Hidden Then
            Me.Selection.Clear()
            Me.Selection.SelectionState = state
          End If
          ' we don't want to move active breakpoints
          ' The DragSize is the size of the rectangle outside which a drag operation begins.
          Dim dragSize As Size = SystemInformation.DragSize
          ' Centers the drag threshold box on the press point. For example, a 4x4 DragSize and a
          ' press at (10,20) give a box at (8,18) of size 4x4.
          dragBoxFromMouseDown = New Rectangle(New Point(e.X - (dragSize.Width / 2), e.Y - (dragSize.Height / 2)), dragSize)
        End If
      End If

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when the hit flags include the line-number area and include neither the
  ''' panel nor the picture flags.
  ''' </summary>
  Private Function IsPointInGutter(ByVal p As Point) As Boolean
    If Not (Gutter Is Nothing) Then
      Dim hitTestInfo As IHitTestInfo = New HitTestInfo
      Gutter.GetHitTest(p.X, p.Y, hitTestInfo)
      Dim isPanel As Boolean = ((hitTestInfo.HitTest And HitTestCode.PanelControl) <> HitTestCode.Unknown Or ((hitTestInfo.HitTest And HitTestCode.PictureControl) <> HitTestCode.Unknown))
      Return (hitTestInfo.HitTest And HitTestCode.LineNumbers) <> HitTestCode.Unknown AndAlso Not isPanel
    Else
      Return False
    End If
  End Function

  Private Sub QdvEdit_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
    ' Releasing the button without leaving the box cancels the pending drag.
    dragBoxFromMouseDown = Rectangle.Empty
  End Sub

  ''' <summary>
  ''' Used as the drag data type, so the drop and drag-over handlers recognize only drags started by
  ''' OnMouseMove.
  ''' </summary>
  Private Class DraggedExecutionPoint
    Public Property OriginalLine As Integer
  End Class

  Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
    Try
      ' The drag starts once the left button is held and the pointer leaves the box set in
      ' OnMouseDown. Base handling is then skipped, so no text selection drag starts.
      If (e.Button And MouseButtons.Left) = MouseButtons.Left _
        AndAlso Not dragBoxFromMouseDown.IsEmpty _
        AndAlso Not dragBoxFromMouseDown.Contains(e.X, e.Y) Then

        Dim data As New DraggedExecutionPoint
        data.OriginalLine = editLineFromMouseDown

        ' DoDragDrop returns only when the drag ends. The drop handler reads the original line
        ' from the data object.
        DoDragDrop(data, DragDropEffects.Move Or DragDropEffects.Copy Or DragDropEffects.Link Or DragDropEffects.Scroll)

        Return
      End If
    Catch ex As Exception
    End Try

    MyBase.OnMouseMove(e)
  End Sub

  Private Sub QdvEdit_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
    Try
      If e.Data.GetDataPresent(GetType(DraggedExecutionPoint)) Then
        ' The caret is moved to the drop point first, so its line can be taken as the target,
        ' 1-based like OriginalLine.
        MoveCaretOnDrag()

        Dim data As DraggedExecutionPoint = DirectCast(e.Data.GetData(GetType(DraggedExecutionPoint)), DraggedExecutionPoint)

        Dim args As New SetNextStatementEventArgs()
        args.OriginalLine = data.OriginalLine
        args.TargetLine = Me.Position.Y + 1
        OnSetNextStatementRequested(args)
      End If
    Catch ex As Exception
    End Try
  End Sub

  Protected Overrides Sub OnGiveFeedback(gfbevent As GiveFeedbackEventArgs)
    MyBase.OnGiveFeedback(gfbevent)
    ' Replaces the default cursor with a hand whenever the drag allows Move.
    If (gfbevent.Effect And DragDropEffects.Move) = DragDropEffects.Move Then
      gfbevent.UseDefaultCursors = False
      Cursor.Current = Cursors.Hand
    End If
  End Sub


  Protected Overrides Sub OnDragOver(drgevent As DragEventArgs)
    MyBase.OnDragOver(drgevent)
    ' The caret follows the pointer during the drag, which previews the line where the drop will
    ' land.
    If drgevent.Data.GetDataPresent(GetType(DraggedExecutionPoint)) Then
      drgevent.Effect = DragDropEffects.Move
      MoveCaretOnDrag()
    End If
  End Sub

  Protected Overridable Sub OnSetNextStatementRequested(ByVal e As SetNextStatementEventArgs)
    RaiseEvent SetNextStatementRequested(Me, e)
  End Sub

  ''' <summary>
  ''' Async Sub: failures of the evaluation itself are swallowed. The popup work runs on the UI
  ''' thread through Invoke.
  ''' </summary>
  Private Async Sub Evaluate(ByVal text As String)

    Dim result As ExpressionEvaluationResult
    Try
      result = Await Me.Debugger.EvaluateExpressionAsync(New ExpressionEvaluationRequest(text))
    Catch ex As Exception
      Return
    End Try

    If Me.isQuickInfo Then
      Me.Invoke(
        Sub()

          ' A result whose expression no longer matches the pending one is dropped. This stops a
          ' slow evaluation from showing after the hover has moved.
          If result.Result IsNot Nothing AndAlso quickInfoExpression = result.Expression Then
            Dim expression As String = result.Result.Expression
            Dim value As String = result.Result.Value
            Me.isQuickInfo = False
            Dim l As CodeCompletion.IListMembers = New CodeCompletion.ListMembers
            Dim m As CodeCompletion.IListMember = l.AddListMember
            ' Shows a single list entry of the form "x = 42", built from the evaluated expression
            ' and its value.
            m.Name = String.Format("{0} = {1}", expression, value)
            ' Clearing the pending expression lets the same symbol be evaluated again on a later
            ' hover.
            quickInfoExpression = String.Empty
            Dim arg As New CodeCompletionArgs
            arg.Provider = l
            arg.NeedShow = True
            ' Calls the base method directly, so the break-mode interception in OnNeedCompletion
            ' does not catch this request.
            MyBase.OnNeedCompletion(arg)
          End If
        End Sub)
    End If

  End Sub


End Class
