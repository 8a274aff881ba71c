' Keeps two owner-drawn combo boxes in step with a Roslyn-parsed VB or C# document. cbClasses
' lists three kinds of entry: type declarations, a synthetic "(Name Events)" entry for each type
' that has events, and fields whose types have events. cbMethods lists either the selected type's
' members or the selected target's events. Initialize stores the parser and event resolver, clears
' all annotation state, and fills cbClasses before cbMethods. Setting CursorPositionInCode walks
' up from the node at the caret to reselect matching entries. Synthetic entries are detached
' syntax nodes whose data lives in two annotation dictionaries. SuppressRaiseEvents keeps
' programmatic reselection from raising SelectedCodeElementChanged, which otherwise reports a
' Navigate, ShowOrCreateEventHandler or None result.
Imports QDV_Editor
Imports System.Collections.Immutable
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports Veldevik.Syntax.Parsers.Roslyn
Imports Microsoft.VisualBasic
Imports QDV_Editor.CodeAnalysis
Imports QDV_Editor.CodeGeneration
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.CSharp
Imports Microsoft.CodeAnalysis.Diagnostics
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Microsoft.CodeAnalysis.VisualBasic.Syntax

Namespace Global.QDV_Editor
''' <summary>
''' Everything shown is rebuilt from Parser.Repository.Document, and entries are matched back to the
''' caret only by node identity. Lists filled from one tree therefore never match nodes taken from
''' another tree.
''' </summary>
Friend Class CodeElementSelector
    Inherits UserControl

    ''' <summary>
    ''' None tells the host there is nothing to do. Navigate comes with a caret point.
    ''' ShowOrCreateEventHandler comes with an event target and an event descriptor.
    ''' </summary>
    Public Enum CodeElementAction
        None
        Navigate
        ShowOrCreateEventHandler
    End Enum

    Public Class SelectedCodeElementChangedEventArgs
        Inherits EventArgs
        Sub New(data As SelectionResult)
            SelectedCodeElementData = data
        End Sub

        Public ReadOnly Property SelectedCodeElementData As SelectionResult
    End Class

    ''' <summary>
    ''' Result passed out with SelectedCodeElementChanged; which properties are filled depends on
    ''' Action, as set in cbMethods_SelectedIndexChanged.
    ''' </summary>
    Public Class SelectionResult
        Public Sub New()
            Action = CodeElementAction.None
            EventTarget = Nothing
            EventDescriptor = Nothing
        End Sub

        Public Property Action As CodeElementAction

        ''' <summary>
        ''' Filled only for Navigate: the start of the chosen member, converted from an absolute
        ''' offset to a point by RoslynHelper.GetPointFromPosition.
        ''' </summary>
        Public Property CursorPositionInCode As Point

        ''' <summary>
        ''' Filled together with EventDescriptor only for ShowOrCreateEventHandler, from the
        ''' annotations FillEvents put on the event entry.
        ''' </summary>
        Public Property EventTarget As EventTargetDescriptor

        Public Property EventDescriptor As EventDescriptor

    End Class

    ''' <summary>
    ''' Orders entries by the text the combo shows, so synthetic nodes sort by their annotated
    ''' display name. It needs the owning control because GetFormattedText reads that control's
    ''' annotation dictionaries. String.Compare here is culture-sensitive and case-sensitive.
    ''' </summary>
    Private Class SyntaxNodesComparer
        Implements IComparer(Of SyntaxNode)


        Sub New(parentSelector As CodeElementSelector)
            Me.parentSelector = parentSelector
        End Sub

        Private parentSelector As CodeElementSelector

        Public Function Compare(x As SyntaxNode, y As SyntaxNode) As Integer Implements IComparer(Of SyntaxNode).Compare
            Return String.Compare(parentSelector.GetFormattedText(x), parentSelector.GetFormattedText(y))
        End Function
    End Class

    ''' <summary>
    ''' Orders member nodes by plain name from RoslynHelper.GetName; used when cbMethods lists a
    ''' type's members.
    ''' </summary>
    Private Class SyntaxNodesByNameComparer
        Implements IComparer(Of SyntaxNode)

        Public Function Compare(x As SyntaxNode, y As SyntaxNode) As Integer Implements IComparer(Of SyntaxNode).Compare
            Return String.Compare(RoslynHelper.GetName(x), RoslynHelper.GetName(y))
        End Function
    End Class

    ''' <summary>
    ''' Entry type of both combo boxes. Node drives the text, the caret matching and the annotation
    ''' lookups. Symbol only feeds the icon's scope offset. Model is reused to build analysis
    ''' contexts for the selected entry.
    ''' </summary>
    Private Class ComboBoxItem
        Public Property Node As SyntaxNode

        Public Property Symbol As ISymbol

        Public Property Model As SemanticModel

        Public Sub New(node As SyntaxNode, symbol As ISymbol, model As SemanticModel)
            Me.Node = node
            Me.Symbol = symbol
            Me.Model = model
        End Sub
    End Class

    ''' <summary>
    ''' Side record for data attached to a real tree node. WithAdditionalAnnotations would return a
    ''' new node, and real nodes must keep their identity so NodesEqual can still find them from the
    ''' caret.
    ''' </summary>
    Private Class SafeNodeAnnotation

        Public Sub New(node As SyntaxNode)
            _Node = node
        End Sub

        Public ReadOnly Property Node As SyntaxNode

        ''' <summary>
        ''' Maps an annotation kind to its value; a later add of the same kind replaces the earlier
        ''' value.
        ''' </summary>
        Public ReadOnly Property Annotations As New Dictionary(Of String, Object)
    End Class

    ''' <summary>
    ''' Raised from the selection handlers only while SuppressRaiseEvents is False.
    ''' </summary>
    Public Event SelectedCodeElementChanged As EventHandler(Of SelectedCodeElementChangedEventArgs)

    ''' <summary>
    ''' Values behind Roslyn annotations. A SyntaxAnnotation can only carry a string, so that string
    ''' is the key here and the object itself lives in this dictionary.
    ''' </summary>
    Private ReadOnly syntaxNodeAnnotations As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Non-destructive annotations, keyed by the tree node itself.
    ''' </summary>
    Private ReadOnly safeSyntaxNodeAnnotations As New Dictionary(Of SyntaxNode, SafeNodeAnnotation)
    ''' <summary>
    ''' nodesComparer sorts types in cbClasses and eventsComparer sorts event entries in cbMethods;
    ''' both order by displayed text.
    ''' </summary>
    Private nodesComparer As New SyntaxNodesComparer(Me)
    Private eventsComparer As New SyntaxNodesComparer(Me)
    Private membersComparer As New SyntaxNodesByNameComparer()

    Private ReadOnly normalFont As Font
    Private ReadOnly boldFont As Font
    ''' <summary>
    ''' True while code, not the user, changes the selections. The SelectedIndexChanged handlers
    ''' then still refill lists but don't raise SelectedCodeElementChanged.
    ''' </summary>
    Private SuppressRaiseEvents As Boolean = False

    ''' <summary>
    ''' Pixels left between the two combo boxes in Resize; each box gets half of the remaining
    ''' width.
    ''' </summary>
    Private cSizeGap As Integer = 6

    ''' <summary>
    ''' Kind under which an event entry carries the handler method context found by
    ''' EventResolver.FindEventHandler. A context whose Node is Nothing means no handler was found.
    ''' </summary>
    Private Const EVENT_HANDLER_METHOD_NODE_ATTR As String = "Event Handler Method Node"
    ''' <summary>
    ''' Kind for the analysis context of the owning type. It is put on the "(Name Events)" entry, on
    ''' event-target fields and on each event entry; FillEvents gives up without it.
    ''' </summary>
    Private Const PARENT_TYPE_NODE_ATTR As String = "Parent Type Node"
    ''' <summary>
    ''' Kind for the EventDescriptor of an event entry; its presence is what turns a cbMethods pick
    ''' into ShowOrCreateEventHandler.
    ''' </summary>
    Private Const EVENT_HANDLER_DESCRIPTOR_ATTR As String = "Event Handler Descriptor"
    ''' <summary>
    ''' Kind for the EventTargetDescriptor of an event entry, passed on as
    ''' SelectionResult.EventTarget.
    ''' </summary>
    Private Const EVENT_TARGET_DESCRIPTOR_ATTR As String = "Event Target Descriptor"

    ''' <summary>
    ''' Identifier given to every synthetic node; IsVirtualNode recognizes one by this name on a
    ''' VariableDeclarator.
    ''' </summary>
    Private Const VIRTUAL_NODE_IDENTIFIER As String = "IxdazaVirtualNode__ForEvents"
    ''' <summary>
    ''' Annotation kind holding a synthetic node's display text, which GetFormattedText returns in
    ''' place of Roslyn's text.
    ''' </summary>
    Private Const VIRTUAL_NODE_DISPLAY_NAME As String = "IxdazaVirtualNode__DisplayName"

    ''' <summary>
    ''' VB kinds treated as type declarations; delegates appear as statements because they have no
    ''' block.
    ''' </summary>
    Private Shared ReadOnly TypeNodeKindsVb As VisualBasic.SyntaxKind() = {
                VisualBasic.SyntaxKind.ClassBlock,
                VisualBasic.SyntaxKind.StructureBlock,
                VisualBasic.SyntaxKind.InterfaceBlock,
                VisualBasic.SyntaxKind.EnumBlock,
                VisualBasic.SyntaxKind.DelegateFunctionStatement,
                VisualBasic.SyntaxKind.DelegateSubStatement
            }

    ''' <summary>
    ''' C# counterparts of TypeNodeKindsVb, used by FillClasses and IsNodeTypeDeclaration.
    ''' </summary>
    Private Shared ReadOnly TypeNodeKindsCs As CSharp.SyntaxKind() = {
                CSharp.SyntaxKind.ClassDeclaration,
                CSharp.SyntaxKind.StructDeclaration,
                CSharp.SyntaxKind.InterfaceDeclaration,
                CSharp.SyntaxKind.EnumDeclaration,
                CSharp.SyntaxKind.DelegateDeclaration
            }

    ''' <summary>
    ''' Initialize resets this field directly, bypassing the setter, so clearing the position does
    ''' not trigger an update.
    ''' </summary>
    Private _CursorPositionInCode As Point = Point.Empty

    Public Property CursorPositionInCode As Point
        Get
            Return _CursorPositionInCode
        End Get
        Set(value As Point)
            ' Only an actual change reselects entries; setting the same point again does nothing.
            ' Exceptions from the update are swallowed so that a caret move can't fail in the
            ' host.
            If value <> _CursorPositionInCode Then
                _CursorPositionInCode = value

                Try
                    UpdateComboBoxes()
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set only through Initialize; while it is Nothing, fills and updates return without doing
    ''' anything.
    ''' </summary>
    Public ReadOnly Property Parser As RoslynParser = Nothing

    ''' <summary>
    ''' Decides which methods are event handlers and finds the handler of each listed event;
    ''' FillEvents skips the handler lookup when this is Nothing.
    ''' </summary>
    Public ReadOnly Property EventResolver As IEventResolver

    ''' <summary>
    ''' Width of the icon cell, capped by the item width when drawing.
    ''' </summary>
    Private ImageSize As Integer = 16

    ''' <summary>
    ''' The bold font is derived from the class combo's font. It is used for class entries without
    ''' the child indent, for members, and for events that already have a handler.
    ''' </summary>
    Sub New()
        InitializeComponent()
        imageList = CodeExplorer.DefaultImages
        normalFont = cbClasses.Font
        boldFont = New Font(normalFont, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Both annotation stores are cleared because their keys and nodes belong to the previous fill;
    ''' AddNodeAnnotation's counter key restarts at 0 along with them. FillClasses must run before
    ''' FillMembers, since FillMembers lists whatever cbClasses has selected.
    ''' </summary>
    Public Sub Initialize(parser As RoslynParser, eventResolver As IEventResolver)
        _Parser = parser
        _EventResolver = eventResolver
        _CursorPositionInCode = Point.Empty
        syntaxNodeAnnotations.Clear()
        safeSyntaxNodeAnnotations.Clear()

        ' A disabled control or a missing parser leaves the lists as they are; OnEnabledChanged
        ' has already emptied them if the control is disabled.
        If Not Enabled OrElse Parser Is Nothing Then
            Return
        End If

        Try
            ' Filling changes the selections, which fires SelectedIndexChanged. Suppression keeps
            ' those changes from reaching the host, and the Finally clears the flag even if a fill
            ' throws.
            SuppressRaiseEvents = True

            FillClasses()
            FillMembers()
        Catch ex As Exception
        Finally
            SuppressRaiseEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Synthetic nodes show their annotated display name; real nodes are formatted by the
    ''' language-specific helper.
    ''' </summary>
    Private Function GetFormattedText(node As SyntaxNode) As String
        Dim virtualDisplayName As String = Nothing
        If IsVirtualNode(node, virtualDisplayName) Then
            Return virtualDisplayName
        End If
        If RoslynHelper.IsCsharp(node) Then
            Return RoslynCsHelper.GetFormattedText(node)
        Else
            Return RoslynVbHelper.GetFormattedText(node)
        End If
    End Function

    ''' <summary>
    ''' Paints a cbClasses entry as icon then text. A text starting with two spaces marks a child
    ''' entry, such as "  (Form1 Events)". Such an entry is drawn 16 pixels in with the normal font,
    ''' while other entries are bold.
    ''' </summary>
    Private Sub OnDrawItemClasses(combo As ComboBox, e As DrawItemEventArgs)

        ' DrawItem can arrive with index -1 when the list is empty or nothing is selected.
        If e.Index < 0 OrElse e.Index >= combo.Items.Count Then
            Return
        End If

        e.DrawBackground()
        Dim isDisabled As Boolean = (e.State And DrawItemState.Disabled) <> 0
        ' The focus rectangle is drawn only when the item is focused and the NoFocusRect cue is
        ' not set.
        Dim isFocused As Boolean = (e.State And DrawItemState.Focus) <> 0 AndAlso (e.State And DrawItemState.NoFocusRect) = 0
        Dim isSelected As Boolean = (e.State And DrawItemState.Selected) <> 0

        If isFocused Then
            e.DrawFocusRectangle()
        End If

        Dim o = combo.Items(e.Index)
        Dim itemText As String = String.Empty

        If Not o Is Nothing AndAlso TypeOf o Is ComboBoxItem Then

            Dim item = DirectCast(o, ComboBoxItem)
            itemText = GetFormattedText(item.Node)
            Dim textIndent As Integer = 0

            ' Requiring more than two characters keeps a text of only two spaces from being cut
            ' down to nothing.
            If itemText.Length > 2 AndAlso itemText.StartsWith("  ") Then
                textIndent = 16
                itemText = itemText.Substring(2)
            End If

            ' Example with bounds Left 0, Width 200 and indent 16: the icon sits at x 16 with
            ' width 16, ending at 32. The text then starts at x 33 with width 200 - 32 - 1 = 167.
            Dim imageBounds As Rectangle = New Rectangle(e.Bounds.Left + textIndent, e.Bounds.Top, Math.Min(e.Bounds.Width, ImageSize), e.Bounds.Height)
            Dim textBounds As Rectangle = New Rectangle(imageBounds.Right + 1, e.Bounds.Top, e.Bounds.Width - imageBounds.Right - 1, e.Bounds.Height)

            ' This is an equality test, not a flag test: the fill applies only when HotLight is
            ' the sole state bit.
            If e.State = DrawItemState.HotLight Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
            End If

            ' Synthetic entries always get the Event icon with the Public scope offset. Other
            ' nodes get their kind's icon shifted by the symbol's scope offset, and a negative
            ' index means no icon.
            Dim imageIndex As Integer = 0
            Dim virtualDisplayName As String = Nothing
            If IsVirtualNode(item.Node, virtualDisplayName) Then
                imageIndex = CodeExplorer.MemberImageIndex.[Event]
                imageIndex += CodeExplorer.GetImageIndexScopeOffset(Microsoft.CodeAnalysis.Accessibility.Public)
            Else
                imageIndex = CodeExplorer.GetNodeImageIndex(item.Node)
                If imageIndex >= 0 Then
                    imageIndex += CodeExplorer.GetImageIndexScopeOffset(item.Symbol, imageIndex)
                End If
            End If

            ' Guards the image list against indexes that the offsets push past its end.
            If imageIndex >= 0 AndAlso imageIndex < imageList.Images.Count Then
                e.Graphics.DrawImage(imageList.Images(imageIndex), imageBounds)
            End If

            Dim foreBrush As New SolidBrush(combo.ForeColor)
            Dim textBrush As Brush = foreBrush

            ' Disabled wins over selected. The shared Brushes and SystemBrushes instances are not
            ' disposed; only the brush created here is.
            If isDisabled Then
                textBrush = Brushes.Gray
            ElseIf isSelected Then
                textBrush = SystemBrushes.HighlightText
            End If

            Dim textFont = normalFont
            If textIndent = 0 Then
                textFont = boldFont
            End If

            e.Graphics.DrawString(itemText, textFont, textBrush, CType(textBounds, RectangleF))
            foreBrush.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Paints a cbMethods entry like OnDrawItemClasses but never indents it. Real members are bold.
    ''' Event entries use the normal font unless the event already has a handler, in which case they
    ''' are bold too. Text stays on one line and is centered vertically.
    ''' </summary>
    Private Sub OnDrawItemMembers(combo As ComboBox, e As DrawItemEventArgs)

        If e.Index < 0 OrElse e.Index >= combo.Items.Count Then
            Return
        End If

        e.DrawBackground()
        Dim isDisabled As Boolean = (e.State And DrawItemState.Disabled) <> 0
        Dim isFocused As Boolean = (e.State And DrawItemState.Focus) <> 0 AndAlso (e.State And DrawItemState.NoFocusRect) = 0
        Dim isSelected As Boolean = (e.State And DrawItemState.Selected) <> 0

        If isFocused Then
            e.DrawFocusRectangle()
        End If

        Dim o = combo.Items(e.Index)
        Dim itemText As String = String.Empty

        If Not o Is Nothing AndAlso TypeOf o Is ComboBoxItem Then

            Dim item = DirectCast(o, ComboBoxItem)
            itemText = GetFormattedText(item.Node)
            Dim textIndent As Integer = 0

            ' Two leading spaces are stripped here but, unlike in the class list, cause no indent.
            If itemText.Length > 2 AndAlso itemText.StartsWith("  ") Then
                itemText = itemText.Substring(2)
            End If

            Dim imageBounds As Rectangle = New Rectangle(e.Bounds.Left + textIndent, e.Bounds.Top, Math.Min(e.Bounds.Width, ImageSize), e.Bounds.Height)
            Dim textBounds As Rectangle = New Rectangle(imageBounds.Right + 1, e.Bounds.Top, e.Bounds.Width - imageBounds.Right - 1, e.Bounds.Height)

            If e.State = DrawItemState.HotLight Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
            End If

            Dim imageIndex As Integer = 0
            Dim virtualDisplayName As String = Nothing
            Dim isHandlerNode = False
            If IsVirtualNode(item.Node, virtualDisplayName) Then
                isHandlerNode = True
                imageIndex = CodeExplorer.MemberImageIndex.[Event]
                imageIndex += CodeExplorer.GetImageIndexScopeOffset(Microsoft.CodeAnalysis.Accessibility.Public)
            Else
                imageIndex = CodeExplorer.GetNodeImageIndex(item.Node)
                If imageIndex >= 0 Then
                    imageIndex += CodeExplorer.GetImageIndexScopeOffset(item.Symbol, imageIndex)
                End If
            End If

            If imageIndex >= 0 AndAlso imageIndex < imageList.Images.Count Then
                e.Graphics.DrawImage(imageList.Images(imageIndex), imageBounds)
            End If


            Dim foreBrush As New SolidBrush(combo.ForeColor)
            Dim textBrush As Brush = foreBrush

            If isDisabled Then
                textBrush = Brushes.Gray
            ElseIf isSelected Then
                textBrush = SystemBrushes.HighlightText
            End If

            Dim textFont = normalFont
            If Not isHandlerNode Then
                textFont = boldFont
            End If

            ' For a non-event entry, or an event without a handler, this is a default context
            ' whose Node is Nothing.
            Dim handlerNode = GetNodeAnnotation(Of SyntaxNodeAnalysisContext)(item.Node, EVENT_HANDLER_METHOD_NODE_ATTR)

            If handlerNode.Node IsNot Nothing Then
                textFont = boldFont
            End If


            ' NoWrap keeps long signatures on one line; the format object is disposed after
            ' drawing.
            Dim s As New StringFormat()
            s.FormatFlags = s.FormatFlags Or StringFormatFlags.NoWrap
            s.LineAlignment = StringAlignment.Center
            e.Graphics.DrawString(itemText, textFont, textBrush, CType(textBounds, RectangleF), s)
            s.Dispose()
            foreBrush.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Painting errors are swallowed here so they stay inside the control.
    ''' </summary>
    Private Sub cbClasses_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cbClasses.DrawItem
        Try
            OnDrawItemClasses(DirectCast(sender, ComboBox), e)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cbMethods_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cbMethods.DrawItem
        Try
            OnDrawItemMembers(DirectCast(sender, ComboBox), e)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Supplies the item text wherever the combo box formats items itself. It matches
    ''' GetFormattedText, leading spaces included.
    ''' </summary>
    Private Sub ComboBoxes_Format(sender As Object, e As System.Windows.Forms.ListControlConvertEventArgs) Handles cbClasses.Format, cbMethods.Format
        Try
            If e.ListItem Is Nothing OrElse Not TypeOf e.ListItem Is ComboBoxItem Then
                Return
            End If

            Dim item = DirectCast(e.ListItem, ComboBoxItem)
            e.Value = GetFormattedText(item.Node)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Classes come first because selecting in cbClasses refills cbMethods through its
    ''' SelectedIndexChanged handler, and UpdateMembers then picks within that new list. The Finally
    ''' sets the flag to False, not to its previous value.
    ''' </summary>
    Private Sub UpdateComboBoxes()
        Try
            SuppressRaiseEvents = True

            UpdateClasses()
            UpdateMembers()
        Finally
            SuppressRaiseEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Walks from the node at the caret up through its parents to the first one that is an entry in
    ''' cbClasses, remembering the outermost method and type passed on the way. If that method is an
    ''' event handler, the selection moves from the type to the entry for the handled event's
    ''' target, so cbMethods will list that target's events.
    ''' </summary>
    Private Sub UpdateClasses()

        If Parser Is Nothing Then
            Return
        End If

        Dim eventHandlerMethod As SyntaxNode = Nothing
        Dim parentTypeNode As SyntaxNode = Nothing
        Dim newIndex As Integer = -1

        Dim node As SyntaxNode = GetNodeAt(Parser.Repository.Document, CursorPositionInCode)

        ' Both checks run before the match test, so a matched node that is a type becomes
        ' parentTypeNode itself. Nodes further up are never reached.
        Do While node IsNot Nothing
            If IsMethodDeclaration(node) Then
                eventHandlerMethod = node
            End If

            If IsNodeTypeDeclaration(node) Then
                parentTypeNode = node
            End If

            newIndex = GetIndexOfNodeInCombo(node, cbClasses)

            If newIndex >= 0 Then
                Exit Do
            End If

            node = node.Parent
        Loop

        If newIndex >= 0 Then

            Dim item = TryCast(cbClasses.Items(newIndex), ComboBoxItem)

            If item Is Nothing Then
                Return
            End If

            Dim model As SemanticModel = item.Model
            Dim validHandler As Boolean = False
            Dim eventTargetDesc As EventTargetDescriptor = Nothing

            If eventHandlerMethod IsNot Nothing Then

                Dim foundHandlerEvents As IList(Of CodeAnalysis.EventInfo) = Nothing

                ' Asks the resolver whether the method handles events within its type, using the
                ' model stored with the matched entry.
                If EventResolver.IsMethodEventHandler(RoslynHelper.CreateAnalysisContext(parentTypeNode, model),
                                                      RoslynHelper.CreateAnalysisContext(eventHandlerMethod, model),
                                                      foundHandlerEvents) Then

                    eventTargetDesc = foundHandlerEvents.FirstOrDefault().EventTarget

                    If eventTargetDesc IsNot Nothing AndAlso eventTargetDesc.Name IsNot Nothing Then
                        validHandler = True
                    End If
                End If
            End If

            If validHandler Then
                Dim newIndex2 As Integer

                ' A handler for the type's own events selects the next entry, which is the "(Name
                ' Events)" entry FillClasses places right after each type that has events.
                ' Otherwise the target is found by name from the type's index onward. Example:
                ' caret in Button1_Click of Form1 at index 3 with target Button1; the search from
                ' index 3 finds field Button1 at index 5 and selects it.
                If eventTargetDesc.IsRootComponent Then
                    If cbClasses.Items.Count > newIndex + 1 Then
                        newIndex2 = newIndex + 1
                    End If
                Else
                    newIndex2 = GetIndexOfNodeInCombo(eventTargetDesc.Name, newIndex, cbClasses)
                End If

                If newIndex2 >= 0 Then
                    newIndex = newIndex2
                End If
            End If

            ' Setting the index fires cbClasses_SelectedIndexChanged, which refills cbMethods; the
            ' suppression set by the callers keeps the host from being told.
            cbClasses.SelectedIndex = newIndex
            cbClasses.ForeColor = SystemColors.WindowText
        ElseIf cbClasses.Items.Count > 0 Then
            cbClasses.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Maps a caret point to the node that covers a zero-length span at that offset. Offsets below
    ''' 0 or past the end of the root return Nothing; an offset equal to the end is accepted.
    ''' </summary>
    Private Function GetNodeAt(document As Document, position As Point) As SyntaxNode
        Dim tree As SyntaxTree = RoslynHelper.GetTree(document)

        If tree Is Nothing Then
            Return Nothing
        End If

        Dim root As SyntaxNode = tree.GetRoot
        Dim pos As Integer = RoslynHelper.GetPositionFromPoint(document, position)

        If pos < 0 OrElse pos > root.Span.End Then
            Return Nothing
        End If

        Dim span As New Microsoft.CodeAnalysis.Text.TextSpan(pos, 0)

        Return root.FindNode(span)
    End Function

    ''' <summary>
    ''' Same upward walk as UpdateClasses but against cbMethods, matching either a listed member or
    ''' the handler method stored on an event entry. Inside an event handler, the event entry is
    ''' therefore selected when the events list is shown.
    ''' </summary>
    Private Sub UpdateMembers()
        If Parser Is Nothing Then
            Return
        End If

        Dim newIndex As Integer = -1

        Dim node As SyntaxNode = GetNodeAt(Parser.Repository.Document, CursorPositionInCode)

        Do While node IsNot Nothing
            newIndex = FindIndexOfMemberInCombo(node, cbMethods)

            If newIndex >= 0 Then
                Exit Do
            End If

            node = node.Parent
        Loop

        If newIndex >= 0 Then
            cbMethods.SelectedIndex = newIndex
            cbMethods.ForeColor = SystemColors.WindowText
        ElseIf cbMethods.Items.Count > 0 Then
            cbMethods.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Matches by node identity, not by text.
    ''' </summary>
    Private Function GetIndexOfNodeInCombo(node As SyntaxNode, cb As ComboBox) As Integer

        For nodeIndex = 0 To cb.Items.Count - 1
            Dim item As ComboBoxItem = TryCast(cb.Items(nodeIndex), ComboBoxItem)

            If item IsNot Nothing AndAlso NodesEqual(item.Node, node) Then
                Return nodeIndex
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Name lookup starting at startIndex, so a same-named field belonging to an earlier type isn't
    ''' chosen. Names are trimmed and compared with the parser's case rules.
    ''' </summary>
    Private Function GetIndexOfNodeInCombo(nodeName As String, startIndex As Integer, cb As ComboBox) As Integer

        For nodeIndex = startIndex To cb.Items.Count - 1
            Dim item As ComboBoxItem = TryCast(cb.Items(nodeIndex), ComboBoxItem)

            If item IsNot Nothing AndAlso item.Node IsNot Nothing Then
                If SymbolEqual(RoslynHelper.GetName(item.Node).Trim(), nodeName) Then
                    Return nodeIndex
                End If
            End If
        Next

        Return -1
    End Function

    Private Function FindIndexOfMemberInCombo(memberNode As SyntaxNode, cb As ComboBox) As Integer

        For index = 0 To cb.Items.Count - 1
            Dim item As ComboBoxItem = TryCast(cb.Items(index), ComboBoxItem)

            If item IsNot Nothing Then
                Dim node As SyntaxNode = item.Node

                If node IsNot Nothing Then
                    If NodesEqual(node, memberNode) Then
                        Return index
                    Else
                        ' Event entries match through their handler annotation; a default context
                        ' has no Node and is skipped.
                        Dim eventHandlerMethod As SyntaxNodeAnalysisContext = GetNodeAnnotation(Of SyntaxNodeAnalysisContext)(node, EVENT_HANDLER_METHOD_NODE_ATTR)

                        If eventHandlerMethod.Node IsNot Nothing AndAlso NodesEqual(eventHandlerMethod.Node, memberNode) Then
                            Return index
                        End If
                    End If
                End If
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Compares by reference identity only. A node from a reparsed tree never equals the stored
    ''' one, even with identical text, so matching needs the lists to be filled from the same tree
    ''' the caret is looked up in.
    ''' </summary>
    Private Function NodesEqual(node1 As SyntaxNode, node2 As SyntaxNode) As Boolean

        If node1 Is Nothing OrElse node2 Is Nothing Then
            Return False
        End If

        If node1 Is node2 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Rebuilds cbClasses with every type declaration in the document, sorted by displayed text.
    ''' Each type is followed by its "(Name Events)" entry when it has events, then by the fields
    ''' whose types have events. Only the types are sorted, so the extra entries always stay right
    ''' after their type.
    ''' </summary>
    Private Sub FillClasses()
        cbClasses.Items.Clear()

        If Parser IsNot Nothing Then
            Dim nodes As IList(Of SyntaxNode) = New List(Of SyntaxNode)()
            Dim model As SemanticModel = Nothing
            Dim tree As SyntaxTree = Nothing
            Dim isCsharp = False

            ' Without a model and a tree, the list stays empty and no reselection happens.
            If Not RoslynHelper.GetModelAndTree(Parser.Repository.Document, model, tree) Then
                Return
            End If

            Dim root As SyntaxNode = tree.GetRoot()
            isCsharp = RoslynHelper.IsCsharp(root)

            If isCsharp Then
                RoslynCsHelper.GetNodeList(nodes, root, TypeNodeKindsCs)
            Else
                RoslynVbHelper.GetNodeList(nodes, root, TypeNodeKindsVb)
            End If

            Dim allTyes As New List(Of SyntaxNode)

            allTyes.AddRange(nodes)
            allTyes.Sort(nodesComparer)

            For Each typeNode In allTyes
                ' Each type entry keeps the document-wide model for later analysis contexts.
                cbClasses.Items.Add(New ComboBoxItem(typeNode, model.GetDeclaredSymbol(typeNode), model))

                Dim context = RoslynHelper.CreateAnalysisContext(typeNode, model)

                ' Events are looked up at the type's declaration, so inherited events accessible
                ' there count too.
                If GetTypeEvents(context).Count > 0 Then
                    ' The two leading spaces mark this as a child entry, which OnDrawItemClasses
                    ' indents.
                    Dim eventsText = $"  ({RoslynHelper.GetName(typeNode)} Events)"
                    Dim vn = CreateVirtualNode(eventsText, isCsharp)

                    ' AddNodeAnnotation returns a new node, so its result replaces vn. The type's
                    ' context lets FillEvents list this type's own events.
                    vn = AddNodeAnnotation(vn, PARENT_TYPE_NODE_ATTR, context)
                    cbClasses.Items.Add(New ComboBoxItem(vn, model.GetDeclaredSymbol(vn), model))
                End If

                Dim ls As New List(Of EventTargetDescriptor)
                ls.AddRange(GetWithEventsFieldsOfType(context))

                If ls.Count > 0 Then
                    ' Fields are ordered by EventTargetDescriptor's own comparison before being
                    ' listed under their type.
                    ls.Sort()

                    For Each c In ls

                        Dim itm As SyntaxNodeAnalysisContext

                        ' Tag holds the field's analysis context set by GetWithEventsFieldsOfType.
                        ' Otherwise itm stays a default context with no Node, and the field is
                        ' skipped.
                        If TypeOf c.Tag Is SyntaxNodeAnalysisContext Then
                            itm = DirectCast(c.Tag, SyntaxNodeAnalysisContext)
                        End If

                        If itm.Node IsNot Nothing Then

                            Dim fldNode = itm.Node

                            ' Non-destructive, so the field entry stays the very node of the tree,
                            ' which the identity match in UpdateClasses relies on. FillEvents
                            ' reads the parent type from this annotation.
                            AddNodeAnnotationNonDestructive(fldNode, PARENT_TYPE_NODE_ATTR, context)

                            Dim context2 = RoslynHelper.CreateAnalysisContext(fldNode, itm.SemanticModel)

                            ' Uses the field's own model, which may belong to another tree of a
                            ' partial type.
                            cbClasses.Items.Add(New ComboBoxItem(itm.Node, itm.SemanticModel.GetDeclaredSymbol(itm.Node), itm.SemanticModel))
                        End If
                    Next
                End If
            Next
        End If

        ' Selects by the current caret; after Initialize that is Point.Empty.
        UpdateClasses()
    End Sub

    ''' <summary>
    ''' Builds a detached declarator with the marker identifier in the document's language, so
    ''' language checks and helpers still work on it. Each call yields a new node with its own
    ''' display annotation.
    ''' </summary>
    Private Function CreateVirtualNode(displayName As String, isCsharp As Boolean) As SyntaxNode
        Dim virtualNode As SyntaxNode

        If isCsharp Then
            virtualNode = CSharp.SyntaxFactory.VariableDeclarator(CSharp.SyntaxFactory.Identifier(VIRTUAL_NODE_IDENTIFIER))
            virtualNode = AddNodeAnnotation(virtualNode, VIRTUAL_NODE_DISPLAY_NAME, displayName)
        Else
            virtualNode = VisualBasic.SyntaxFactory.VariableDeclarator(VisualBasic.SyntaxFactory.ModifiedIdentifier(VIRTUAL_NODE_IDENTIFIER))
            virtualNode = AddNodeAnnotation(virtualNode, VIRTUAL_NODE_DISPLAY_NAME, displayName)
        End If

        Return virtualNode
    End Function

    ''' <summary>
    ''' A synthetic node is recognized by kind plus marker name. displayName comes from its
    ''' annotation, and it is Nothing for any other node.
    ''' </summary>
    Private Function IsVirtualNode(node As SyntaxNode, ByRef displayName As String) As Boolean

        If RoslynHelper.IsCsharp(node) Then
            If node.IsKind(CSharp.SyntaxKind.VariableDeclarator) AndAlso RoslynHelper.GetName(node) = VIRTUAL_NODE_IDENTIFIER Then
                displayName = GetNodeAnnotation(Of String)(node, VIRTUAL_NODE_DISPLAY_NAME)
                Return True
            End If

        ElseIf node.RawKind = VisualBasic.SyntaxKind.VariableDeclarator AndAlso RoslynHelper.GetName(node) = VIRTUAL_NODE_IDENTIFIER Then
            displayName = GetNodeAnnotation(Of String)(node, VIRTUAL_NODE_DISPLAY_NAME)
            Return True

        End If

        displayName = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Refills cbMethods from the cbClasses selection. Declarator and field entries are event
    ''' targets, so their events are listed. Type entries get their methods, constructors, fields,
    ''' properties and events, sorted by name. In VB, methods the resolver reports as event handlers
    ''' are left out, since they are reached through the event entries.
    ''' </summary>
    Private Sub FillMembers()
        cbMethods.Items.Clear()
        Dim node As SyntaxNode

        If Parser IsNot Nothing Then

            Dim selectedClass = TryCast(cbClasses.SelectedItem, ComboBoxItem)

            If selectedClass Is Nothing Then
                Return
            End If

            node = selectedClass.Node

            If node Is Nothing Then
                Return
            End If

            Dim isVirtual = False

            If RoslynHelper.IsCsharp(node) Then
                ' The kinds that count as event-target entries differ per language; FillEvents
                ' later splits them again into the type's own events and a field's events.
                Select Case CType(node.RawKind, CSharp.SyntaxKind)
                    Case CSharp.SyntaxKind.VariableDeclaration,
                         CSharp.SyntaxKind.VariableDeclarator,
                         CSharp.SyntaxKind.EventFieldDeclaration
                        isVirtual = True
                End Select
            Else
                Select Case CType(node.RawKind, VisualBasic.SyntaxKind)
                    Case VisualBasic.SyntaxKind.FieldDeclaration,
                         VisualBasic.SyntaxKind.VariableDeclarator
                        isVirtual = True
                End Select
            End If

            If isVirtual Then
                FillEvents(RoslynHelper.CreateAnalysisContext(node, selectedClass.Model))
            Else

                Dim members As IList(Of SyntaxNode) = New List(Of SyntaxNode)

                If RoslynHelper.IsCsharp(node) Then
                    RoslynCsHelper.GetNodeList(members, node, CSharp.SyntaxKind.MethodDeclaration,
                                               CSharp.SyntaxKind.ConstructorDeclaration,
                                               CSharp.SyntaxKind.DestructorDeclaration,
                                               CSharp.SyntaxKind.FieldDeclaration,
                                               CSharp.SyntaxKind.PropertyDeclaration,
                                               CSharp.SyntaxKind.EventDeclaration)

                Else
                    RoslynVbHelper.GetNodeList(members, node, VisualBasic.SyntaxKind.FunctionBlock,
                                               VisualBasic.SyntaxKind.SubBlock,
                                               VisualBasic.SyntaxKind.ConstructorBlock,
                                               VisualBasic.SyntaxKind.FieldDeclaration,
                                               VisualBasic.SyntaxKind.PropertyBlock,
                                               VisualBasic.SyntaxKind.EventBlock)
                End If
                Dim genList As New List(Of SyntaxNode)

                genList.AddRange(members)
                genList.Sort(membersComparer)

                For Each m In genList
                    ' When set, the member is left out of the list.
                    Dim addToCombo As Boolean = False

                    If Not RoslynHelper.IsCsharp(m) AndAlso IsMethodDeclaration(m) Then
                        Dim foundHandlerEvents As IList(Of CodeAnalysis.EventInfo) = Nothing

                        If EventResolver.IsMethodEventHandler(RoslynHelper.CreateAnalysisContext(node, selectedClass.Model),
                                                                    RoslynHelper.CreateAnalysisContext(m, selectedClass.Model),
                                                                    foundHandlerEvents) Then
                            addToCombo = True
                        End If
                    End If

                    If addToCombo = False Then
                        cbMethods.Items.Add(New ComboBoxItem(m, selectedClass.Model.GetDeclaredSymbol(m), selectedClass.Model))
                    End If
                Next
            End If
        End If

        ' Selects the entry for the caret within the new list.
        UpdateMembers()
    End Sub

    ''' <summary>
    ''' Lists the events of the chosen target as synthetic entries. A "(Name Events)" entry lists
    ''' the type's own events with a root-component target descriptor. A field lists its type's
    ''' events with a descriptor holding the field name and, when one is loaded, a Reflection type.
    ''' Each entry carries its EventDescriptor, plus the found handler, parent type and target
    ''' descriptor when a resolver is set.
    ''' </summary>
    Private Sub FillEvents(eventTarget As SyntaxNodeAnalysisContext)
        Dim eventsList As List(Of SyntaxNode) = New List(Of SyntaxNode)
        Dim targetEvents As IList(Of EventDescriptor) = Nothing
        Dim model As SemanticModel = eventTarget.SemanticModel
        ' Every target entry built by FillClasses carries its type's context; without it there is
        ' nothing to list.
        Dim typeNode = GetNodeAnnotation(Of SyntaxNodeAnalysisContext)(eventTarget.Node, PARENT_TYPE_NODE_ATTR)

        If typeNode.Node Is Nothing Then
            Return
        End If

        Dim eventTargetDesc As EventTargetDescriptor = Nothing
        Dim isVirtual = False

        If RoslynHelper.IsCsharp(eventTarget.Node) Then
            Select Case CType(eventTarget.Node.RawKind, CSharp.SyntaxKind)
                Case CSharp.SyntaxKind.VariableDeclaration,
                     CSharp.SyntaxKind.VariableDeclarator
                    isVirtual = True
            End Select
        Else
            Select Case CType(eventTarget.Node.RawKind, VisualBasic.SyntaxKind)
                Case VisualBasic.SyntaxKind.VariableDeclarator
                    isVirtual = True
            End Select
        End If

        If isVirtual Then
            If Not typeNode.Node Is Nothing Then
                targetEvents = GetTypeEvents(typeNode)
                ' Named after the type, with no Reflection type, and marked as the root component.
                eventTargetDesc = New EventTargetDescriptor(RoslynHelper.GetName(typeNode.Node), Nothing, True)
            End If
        Else
            targetEvents = GetFieldEvents(eventTarget)
            ' Named after the field; TryGetReflectionType finds a Type only if an assembly
            ' defining that full name is loaded.
            eventTargetDesc = New EventTargetDescriptor(RoslynHelper.GetName(eventTarget.Node), TryGetReflectionType(GetNodeTypeSymbol(eventTarget)), False)
        End If

        If targetEvents IsNot Nothing Then
            Dim vn As SyntaxNode
            Dim eh As SyntaxNodeAnalysisContext

            For Each targetEvent In targetEvents
                ' The event name becomes the display text, so eventsComparer orders the entries by
                ' event name.
                vn = CreateVirtualNode(targetEvent.Name, RoslynHelper.IsCsharp(eventTarget.Node))
                vn = AddNodeAnnotation(vn, EVENT_HANDLER_DESCRIPTOR_ATTR, targetEvent)

                If Me.EventResolver IsNot Nothing AndAlso eventTargetDesc IsNot Nothing Then
                    ' The resolver's answer is stored on the entry; OnDrawItemMembers and
                    ' FindIndexOfMemberInCombo read it back.
                    eh = Me.EventResolver.FindEventHandler(typeNode, New CodeAnalysis.EventInfo(targetEvent.Name, eventTargetDesc))
                    vn = AddNodeAnnotation(vn, EVENT_HANDLER_METHOD_NODE_ATTR, eh)
                    vn = AddNodeAnnotation(vn, PARENT_TYPE_NODE_ATTR, typeNode)
                    vn = AddNodeAnnotation(vn, EVENT_TARGET_DESCRIPTOR_ATTR, eventTargetDesc)
                End If

                eventsList.Add(vn)
            Next

            eventsList.Sort(eventsComparer)

            For Each eventNode In eventsList
                ' The entries use the target's model.
                cbMethods.Items.Add(New ComboBoxItem(eventNode, model.GetDeclaredSymbol(eventNode), model))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Comparison is case-insensitive when the parser is not case-sensitive; for such a parser,
    ''' "button1" matches "Button1".
    ''' </summary>
    Protected Function SymbolEqual(str1 As String, str2 As String) As Boolean
        Return String.Compare(str1, str2, Not Parser.CaseSensitive) = 0
    End Function

    ''' <summary>
    ''' Stores value under the next counter key ("0", "1", ...) and tags a copy of node with kind
    ''' and that key. Keys stay unique because the dictionary only grows until Initialize clears it.
    ''' Callers must use the returned node; the node passed in carries nothing.
    ''' </summary>
    Protected Function AddNodeAnnotation(node As SyntaxNode, kind As String, value As Object) As SyntaxNode
        Dim val = syntaxNodeAnnotations.Count.ToString()
        node = node.WithAdditionalAnnotations(New SyntaxAnnotation(kind, val))
        syntaxNodeAnnotations.Add(val, value)
        Return node
    End Function

    ''' <summary>
    ''' Attaches value to the node itself without creating a new node; a second call with the same
    ''' kind replaces the value.
    ''' </summary>
    Protected Sub AddNodeAnnotationNonDestructive(node As SyntaxNode, kind As String, value As Object)
        Dim safeAnnotation As SafeNodeAnnotation = Nothing

        If Not safeSyntaxNodeAnnotations.TryGetValue(node, safeAnnotation) Then
            safeAnnotation = New SafeNodeAnnotation(node)
            safeSyntaxNodeAnnotations.Add(node, safeAnnotation)
        End If

        safeAnnotation.Annotations(kind) = value
    End Sub

    ''' <summary>
    ''' Gathers the values of kind from both stores: first those behind the node's Roslyn
    ''' annotations, in their order, then the side record's value. The list is empty when the node
    ''' has neither.
    ''' </summary>
    Protected Function GetNodeAnnotations(node As SyntaxNode, kind As String) As IList(Of Object)
        Dim l As New List(Of Object)

        For Each annotation In node.GetAnnotations(kind)
            Dim val = annotation.Data
            Dim result As Object = Nothing

            If syntaxNodeAnnotations.TryGetValue(val, result) Then
                l.Add(result)
            End If
        Next
        Dim safeAnn As SafeNodeAnnotation = Nothing

        If safeSyntaxNodeAnnotations.TryGetValue(node, safeAnn) Then
            Dim result As Object = Nothing

            If safeAnn.Annotations.TryGetValue(kind, result) Then
                l.Add(result)
            End If
        End If

        Return l
    End Function

    ''' <summary>
    ''' Returns the first value of kind if it is a TAnnotationDataType, otherwise the type's
    ''' default. That default is Nothing for classes, and for SyntaxNodeAnalysisContext a context
    ''' whose Node is Nothing, which callers test.
    ''' </summary>
    Protected Function GetNodeAnnotation(Of TAnnotationDataType)(node As SyntaxNode, kind As String) As TAnnotationDataType
        Dim result As Object = GetNodeAnnotations(node, kind).FirstOrDefault()

        If result Is Nothing Then
            Return Nothing
        End If

        If TypeOf result Is TAnnotationDataType Then
            Return DirectCast(result, TAnnotationDataType)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Collects fields from every declaration of the type, including parts in other trees. It
    ''' returns a descriptor for each field whose type exposes at least one event, with Tag keeping
    ''' the field's analysis context for FillClasses.
    ''' </summary>
    Private Function GetWithEventsFieldsOfType(typeDeclaration As SyntaxNodeAnalysisContext) As IList(Of EventTargetDescriptor)
        Dim model = typeDeclaration.SemanticModel
        Dim fieldDeclarations As IList(Of SyntaxNodeAnalysisContext) = New List(Of SyntaxNodeAnalysisContext)()
        Dim typeSymbol As ISymbol = model.GetDeclaredSymbol(typeDeclaration.Node)

        If typeSymbol IsNot Nothing Then
            Dim typeReferences = typeSymbol.DeclaringSyntaxReferences

            For Each typeReference In typeReferences

                Dim typeNode = typeReference.GetSyntax()

                If typeNode IsNot Nothing Then
                    If RoslynHelper.IsCsharp(typeNode) Then
                        ' When the declaring syntax isn't itself one of the type kinds, its parent
                        ' is searched instead.
                        If Not IsNodeTypeDeclaration(typeNode) Then
                            typeNode = typeNode.Parent()
                        End If

                        If typeNode IsNot Nothing Then
                            Dim fields As IList(Of SyntaxNode) = New List(Of SyntaxNode)()
                            RoslynCsHelper.GetNodeList(fields, typeNode, CSharp.SyntaxKind.FieldDeclaration)
                            Dim typeModel = model

                            ' A part in another syntax tree needs a model of that tree from the
                            ' same compilation, because the current model only answers for nodes
                            ' in its own tree.
                            If fields.Count > 0 AndAlso Not typeNode.SyntaxTree Is model.SyntaxTree Then
                                typeModel = model.Compilation().GetSemanticModel(typeNode.SyntaxTree(), False)
                            End If

                            For Each field In fields
                                fieldDeclarations.Add(RoslynHelper.CreateAnalysisContext(field, typeModel))
                            Next
                        End If
                    Else
                        If Not IsNodeTypeDeclaration(typeNode) Then
                            typeNode = typeNode.Parent()
                        End If

                        If typeNode IsNot Nothing Then
                            Dim fields As IList(Of SyntaxNode) = New List(Of SyntaxNode)
                            RoslynVbHelper.GetNodeList(fields, typeNode, VisualBasic.SyntaxKind.FieldDeclaration)
                            Dim typeModel = model

                            If fields.Count > 0 AndAlso Not typeNode.SyntaxTree() Is model.SyntaxTree() Then
                                typeModel = model.Compilation().GetSemanticModel(typeNode.SyntaxTree(), False)
                            End If

                            For Each field In fields
                                fieldDeclarations.Add(RoslynHelper.CreateAnalysisContext(field, typeModel))
                            Next
                        End If
                    End If
                End If
            Next
        End If

        Dim result As IList(Of EventTargetDescriptor) = New List(Of EventTargetDescriptor)

        For Each fieldDeclaration In fieldDeclarations
            ' Only fields whose type has events become targets.
            If GetFieldEvents(fieldDeclaration).Count > 0 Then
                Dim fieldType = GetNodeTypeSymbol(fieldDeclaration)
                Dim nodeEvtTarget As EventTargetDescriptor = Nothing
                nodeEvtTarget = New EventTargetDescriptor(RoslynHelper.GetName(fieldDeclaration.Node), TryGetReflectionType(fieldType), False)
                nodeEvtTarget.Tag = fieldDeclaration
                result.Add(nodeEvtTarget)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Looks the symbol's default display string up in each loaded assembly and returns the first
    ''' match. Names that Reflection spells differently, such as generic types, yield Nothing.
    ''' </summary>
    Private Function TryGetReflectionType(symbol As ISymbol) As Type
        Dim fullName As String = symbol.ToDisplayString(Nothing)
        Dim typ As Type

        For Each asm As Assembly In AppDomain.CurrentDomain.GetAssemblies()
            typ = asm.GetType(fullName)

            If typ IsNot Nothing Then
                Return typ
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the type behind a node. A type declaration gives its own symbol. A VB field takes the
    ''' type from its first declarator's As clause, and a VB event block takes the first identifier
    ''' in its As clause. Other nodes, including C# fields, give Nothing.
    ''' </summary>
    Private Function GetNodeTypeSymbol(context As SyntaxNodeAnalysisContext) As ISymbol
        If context.Node Is Nothing Then
            Return Nothing
        End If

        If IsNodeTypeDeclaration(context.Node) Then
            Return context.SemanticModel.GetDeclaredSymbol(context.Node)
        End If

        If Not RoslynHelper.IsCsharp(context.Node) Then
            If RoslynVbHelper.IsNodeOfKind(context.Node, VisualBasic.SyntaxKind.FieldDeclaration) Then
                Dim fieldDeclaration = TryCast(context.Node, FieldDeclarationSyntax)

                If fieldDeclaration IsNot Nothing Then
                    Dim typeDeclaration As AsClauseSyntax = fieldDeclaration.Declarators.First().AsClause

                    If typeDeclaration IsNot Nothing Then
                        ' In a plain As clause the first descendant is the type. For As New it is
                        ' the creation expression, so the created type is taken instead; for
                        ' example, "Private WithEvents Button1 As New Button" resolves to Button.
                        Dim typeSyntax As SyntaxNode = typeDeclaration.DescendantNodes().FirstOrDefault

                        If TypeOf typeDeclaration Is AsNewClauseSyntax Then
                            typeSyntax = TryCast(DirectCast(typeDeclaration, AsNewClauseSyntax).NewExpression, ObjectCreationExpressionSyntax)?.Type
                        End If

                        If typeSyntax IsNot Nothing Then
                            Return context.SemanticModel.GetSymbolInfo(typeSyntax).Symbol
                        End If
                    End If
                End If
            ElseIf RoslynVbHelper.IsNodeOfKind(context.Node, VisualBasic.SyntaxKind.EventBlock) Then
                Dim evtBlock = TryCast(context.Node, EventBlockSyntax)

                If evtBlock IsNot Nothing Then
                    Dim asClause As SyntaxNode = evtBlock.DescendantNodes().First(Function(node1) RoslynVbHelper.IsNodeOfKind(node1, VisualBasic.SyntaxKind.SimpleAsClause))

                    If asClause IsNot Nothing Then

                        Dim typeNameSyntax As SyntaxNode = asClause.DescendantNodes().First(Function(node1) RoslynVbHelper.IsNodeOfKind(node1, VisualBasic.SyntaxKind.IdentifierName))

                        If typeNameSyntax IsNot Nothing Then
                            Return context.SemanticModel.GetSymbolInfo(typeNameSyntax).Symbol
                        End If
                    End If
                End If
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Display string of the node's type from GetNodeTypeSymbol, or Nothing when no type resolves.
    ''' </summary>
    Private Function GetNodeTypeFullName(node As SyntaxNode, model As SemanticModel) As String
        Dim result As String = Nothing
        Dim typeSymbol = GetNodeTypeSymbol(RoslynHelper.CreateAnalysisContext(node, model))

        If typeSymbol IsNot Nothing Then
            result = typeSymbol.ToDisplayString(Nothing)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Shared because it depends only on the static kind lists.
    ''' </summary>
    Private Shared Function IsNodeTypeDeclaration(node As SyntaxNode) As Boolean
        Dim result As Boolean = False

        If RoslynHelper.IsCsharp(node) Then
            result = RoslynCsHelper.IsNodeOfKind(node, TypeNodeKindsCs)
        Else
            result = RoslynVbHelper.IsNodeOfKind(node, TypeNodeKindsVb)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Only ordinary methods count as possible event handlers; constructors and property accessors
    ''' never do.
    ''' </summary>
    Private Function IsMethodDeclaration(node As SyntaxNode) As Boolean
        If RoslynHelper.IsCsharp(node) Then
            Return RoslynCsHelper.IsNodeOfKind(node, Microsoft.CodeAnalysis.CSharp.SyntaxKind.MethodDeclaration)
        Else
            Return RoslynVbHelper.IsNodeOfKind(node, VisualBasic.SyntaxKind.FunctionBlock,
                                                     VisualBasic.SyntaxKind.SubBlock)
        End If
    End Function

    ''' <summary>
    ''' Looks up the members visible on the type at its declaration start and keeps the events, by
    ''' name only. Any exception gives an empty list, which callers read as no events.
    ''' </summary>
    Private Function GetTypeEvents(typeDeclaration As SyntaxNodeAnalysisContext) As IList(Of EventDescriptor)
        Dim result As List(Of EventDescriptor) = New List(Of EventDescriptor)

        Try
            Dim typeSymbol As ITypeSymbol = TryCast(typeDeclaration.SemanticModel.GetDeclaredSymbol(typeDeclaration.Node), ITypeSymbol)

            If typeSymbol IsNot Nothing Then

                Dim typeMembers As ImmutableArray(Of ISymbol) = typeDeclaration.SemanticModel.LookupSymbols(typeDeclaration.Node.SpanStart, typeSymbol)
                Dim eventMembers = typeMembers.Where(Function(member) member.Kind = SymbolKind.Event)

                For Each e In eventMembers
                    result.Add(New SimpleEventDescriptor(e.Name))
                Next

            End If
        Catch ex As Exception
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Reflection counterpart that covers public and non-public, static and instance events;
    ''' FlattenHierarchy adds public and protected static events of base types.
    ''' </summary>
    Private Function GetTypeEvents(typ As Type) As IList(Of EventDescriptor)
        Dim result As IList(Of EventDescriptor) = New List(Of EventDescriptor)

        Try

            For Each e In typ.GetEvents(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.FlattenHierarchy)
                result.Add(New SimpleEventDescriptor(e, typ))
            Next

        Catch ex As Exception
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Same lookup as GetTypeEvents but on the field's type, at the field's position; an unresolved
    ''' type gives an empty list.
    ''' </summary>
    Private Function GetFieldEvents(fieldDeclaration As SyntaxNodeAnalysisContext) As IList(Of EventDescriptor)
        Dim result As List(Of EventDescriptor) = New List(Of EventDescriptor)

        Try
            Dim typeSymbol As ITypeSymbol = TryCast(GetNodeTypeSymbol(fieldDeclaration), ITypeSymbol)

            If typeSymbol IsNot Nothing Then

                Dim typeMembers As ImmutableArray(Of ISymbol) = fieldDeclaration.SemanticModel.LookupSymbols(fieldDeclaration.Node.SpanStart, typeSymbol)
                Dim eventMembers = typeMembers.Where(Function(member) member.Kind = SymbolKind.Event)

                For Each e In eventMembers
                    result.Add(New SimpleEventDescriptor(e.Name))
                Next

            End If
        Catch ex As Exception
        End Try

        Return result
    End Function

    Private Sub CodeElementSelector_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            ' Example: a client width of 406 gives (406 - 6) / 2 = 200 for each box. CInt rounds
            ' halves to even, so a width of 407 gives 200.5, which becomes 200.
            Dim halfWidth As Integer = CInt((ClientSize.Width - cSizeGap) / 2)

            cbClasses.Width = halfWidth
            cbMethods.Width = halfWidth
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Disabling empties both lists. Enabling again doesn't refill them; that takes another
    ''' Initialize.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        Try
            MyBase.OnEnabledChanged(e)

            If Not Enabled Then
                cbClasses.Items.Clear()
                cbMethods.Items.Clear()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A user pick in cbClasses refills cbMethods. For a type, the first member is then selected
    ''' with suppression restored, so the host is told to navigate there. For an event target, the
    ''' events are listed with nothing selected, and the host gets an Action None result.
    ''' </summary>
    Private Sub cbClasses_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbClasses.SelectedIndexChanged
        Try
            Dim selectedClass = TryCast(DirectCast(sender, ComboBox).SelectedItem, ComboBoxItem)

            If selectedClass Is Nothing Then
                Return
            End If

            Dim node As SyntaxNode = selectedClass.Node

            If node IsNot Nothing Then
                If IsNodeTypeDeclaration(node) Then
                    ' The previous flag value is restored rather than cleared, so a call made
                    ' during UpdateComboBoxes stays suppressed.
                    Dim isSuppressed = SuppressRaiseEvents
                    SuppressRaiseEvents = True
                    FillMembers()

                    If cbMethods.Items.Count > 0 Then
                        ' Clearing first makes the later set to 0 a real change, so
                        ' SelectedIndexChanged fires even when FillMembers had already left index
                        ' 0 selected.
                        cbMethods.SelectedIndex = -1
                    End If

                    SuppressRaiseEvents = isSuppressed

                    If cbMethods.Items.Count > 0 Then
                        cbMethods.SelectedIndex = 0
                    End If
                Else
                    Dim isSuppressed = SuppressRaiseEvents

                    SuppressRaiseEvents = True

                    FillMembers()
                    cbMethods.SelectedIndex = -1
                    SuppressRaiseEvents = isSuppressed

                    If Not SuppressRaiseEvents Then
                        For index = 0 To cbMethods.Items.Count - 1

                            Dim comboItem = TryCast(cbMethods.Items(index), ComboBoxItem)

                            If comboItem IsNot Nothing Then

                                Dim memberNode = comboItem.Node

                                If memberNode IsNot Nothing Then

                                    Dim eventHandlerMethod As SyntaxNodeAnalysisContext = GetNodeAnnotation(Of SyntaxNodeAnalysisContext)(memberNode, EVENT_HANDLER_METHOD_NODE_ATTR)

                                    If eventHandlerMethod.Node IsNot Nothing Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Next

                        ' None tells the host that the target changed without moving the caret.
                        Dim selectionResult = New SelectionResult() With {.Action = CodeElementAction.None}
                        RaiseEvent SelectedCodeElementChanged(Me, New SelectedCodeElementChangedEventArgs(selectionResult))
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A member pick becomes Navigate to the member's start. An event entry is recognized by its
    ''' EventDescriptor annotation. It becomes ShowOrCreateEventHandler with its target and
    ''' descriptor, or None when it has no target annotation.
    ''' </summary>
    Private Sub cbMethods_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbMethods.SelectedIndexChanged
        Try
            Dim selectedMember = TryCast(DirectCast(sender, ComboBox).SelectedItem, ComboBoxItem)

            If selectedMember Is Nothing Then
                Return
            End If

            Dim memberNode As SyntaxNode = selectedMember.Node

            If memberNode IsNot Nothing AndAlso Not SuppressRaiseEvents Then
                Dim selectionResult = New SelectionResult() With {.Action = CodeElementAction.Navigate}
                Dim eventDesc = GetNodeAnnotation(Of EventDescriptor)(memberNode, EVENT_HANDLER_DESCRIPTOR_ATTR)

                If eventDesc IsNot Nothing Then
                    selectionResult.Action = CodeElementAction.ShowOrCreateEventHandler
                End If

                Select Case selectionResult.Action
                    Case CodeElementAction.Navigate
                        selectionResult.CursorPositionInCode = RoslynHelper.GetPointFromPosition(Parser.Repository.Document, memberNode.SpanStart)
                    Case CodeElementAction.ShowOrCreateEventHandler
                        ' Falls back to None unless the entry also carries a target descriptor,
                        ' which FillEvents adds only when a resolver was set.
                        selectionResult.Action = CodeElementAction.None
                        ' Try to show delegate
                        Dim eventTarget As EventTargetDescriptor = GetNodeAnnotation(Of EventTargetDescriptor)(memberNode, EVENT_TARGET_DESCRIPTOR_ATTR)

                        If eventTarget IsNot Nothing Then
                            selectionResult.Action = CodeElementAction.ShowOrCreateEventHandler
                            selectionResult.EventTarget = eventTarget
                            selectionResult.EventDescriptor = eventDesc
                        End If
                End Select

                ' Raised for every non-suppressed pick, including the None case.
                RaiseEvent SelectedCodeElementChanged(Me, New SelectedCodeElementChangedEventArgs(selectionResult))
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
