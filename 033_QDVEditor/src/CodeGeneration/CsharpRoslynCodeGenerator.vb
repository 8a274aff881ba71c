' Generates event-handler source code inside the first class of C# or VB text by parsing that text
' with a Roslyn-based parser and splicing generated snippets into it.
' RoslynCodeGenerator.GetOrInsertEventhandler is the entry point: it loads the text, looks for an
' existing handler for the component's event, and either returns a cursor move to that handler or
' calls the language-specific InsertEventHandler. The Text property is shared state, and each
' write that changes the text replaces the parser's strings and reparses, so later offset lookups
' see the newest edit. The C# path makes two edits in order: a "+=" subscription after
' InitializeComponent calls, then a handler method. The VB path makes one edit, because it uses a
' Handles clause. VbCodeTemplate builds skeleton VB macro files, and SimpleEventDescriptor carries
' event type data without attributes.
Imports System.Text
Imports Microsoft.CodeAnalysis.CSharp.Syntax
Imports Microsoft.CodeAnalysis.CSharp
Imports QDV_Editor.CodeAnalysis
Imports System.Reflection
Imports System.ComponentModel
Imports Veldevik.Syntax.Parsers
Imports Veldevik.Syntax.Parsers.Roslyn
Imports Microsoft.CodeAnalysis.Diagnostics

Namespace CodeGeneration
    Friend Class CsharpRoslynCodeGenerator

        Inherits RoslynCodeGenerator

        Public Sub New()
            ' The default constructor pairs the generator with a C# parser. Other overloads accept
            ' any RoslynParser.
            Me.New(New Veldevik.Syntax.Parsers.Roslyn.CsParser)
        End Sub

        Public Sub New(parser As RoslynParser)
            MyBase.New(parser, CodeAnalyzerFactory.GetCodeAnalyzer("C#"))
        End Sub


        ''' <summary>
        ''' Only the first class declaration found is used, so in a file with several classes every
        ''' handler goes into that first one.
        ''' </summary>
        Protected Overrides Function FindFirstClass(synTree As Microsoft.CodeAnalysis.SyntaxTree) As Microsoft.CodeAnalysis.SyntaxNode
            Return Analyzer.FindFirstNodeRecursively(synTree.GetRoot, Microsoft.CodeAnalysis.CSharp.SyntaxKind.ClassDeclaration)
        End Function

        ''' <summary>
        ''' Returns the absolute offset in the current Text of the class's closing brace, so
        ''' inserted text lands just inside the class body. It maps the Roslyn span start to a
        ''' document point and then to an offset, using a TextSource built from the current Text. It
        ''' returns -1 when the node is not a class or has no closing brace token.
        ''' </summary>
        Protected Overrides Function GetClassInnerBodyEnd(typ As Microsoft.CodeAnalysis.SyntaxNode) As Integer
            Dim txt = New Veldevik.Editor.TextSource.TextSource()
            txt.Text = Text
            If typ.Kind <> Microsoft.CodeAnalysis.CSharp.SyntaxKind.ClassDeclaration Then Return -1
            ' A class declaration owns its own closing brace as a direct child token. Taking the
            ' last such token picks the brace that ends the class.
            Dim tok = typ.ChildTokens.Where(Function(item) item.Kind = Microsoft.CodeAnalysis.CSharp.SyntaxKind.CloseBraceToken)
            If tok.Count = 0 Then Return -1
            Dim cbrace = tok.Last()
            Dim pt = RoslynHelper.GetPointFromPosition(Parser.Repository.Document, cbrace.SpanStart)
            Return txt.TextPointToAbsolutePosition(pt)
        End Function

        ''' <summary>
        ''' Picks a unique name such as "button1_Click", then adds the subscription statements,
        ''' which rewrites Text and reparses. Because the tree behind t is now stale, it fetches a
        ''' new model and tree and finds the class again before adding the method. If the new model
        ''' cannot be obtained, only the subscription edit is returned.
        ''' </summary>
        Protected Overrides Function InsertEventHandler(t As Microsoft.CodeAnalysis.Diagnostics.SyntaxNodeAnalysisContext, component As EventTargetDescriptor, e As ComponentModel.EventDescriptor) _
            As CodeGeneratorResult
            Dim res As New CodeGeneratorResult

            Dim componentName = component.Name
            Dim eventName = e.DisplayName

            ' The unique name is computed from the class as it was before any edit. The method
            ' does not exist yet, so the later edits cannot affect this check.
            Dim methodName = GenerateUniqueMethodName(t.Node, componentName & "_" & eventName)
            res = InsertEventHandlerAddition(t, component, e, methodName)

            Dim currSem As Microsoft.CodeAnalysis.SemanticModel = Nothing
            Dim currTree As Microsoft.CodeAnalysis.SyntaxTree = Nothing

            If Not RoslynHelper.GetModelAndTree(Parser.Repository.Document, currSem, currTree) Then Return res
            Dim node = FindFirstClass(currTree)
            If node IsNot Nothing Then
                ' A context is rebuilt from the new tree so that offsets come from text that
                ' already contains the subscription lines. Reusing the old node would put the
                ' method at a position shifted by those lines.
                t = RoslynHelper.CreateAnalysisContext(node, currSem)
                res = InsertEventHandlerMethod(t, component, e, methodName)
            End If
            ' The result covers two separate edits, so a single inserted snippet and its position
            ' would be misleading. Callers should rely on FinalCode and the cursor position, which
            ' both refer to the final text.
            res.InsertedCode = Nothing
            res.InsertedCodePositionAbsolute = 0
            Return res
        End Function

        ''' <summary>
        ''' Builds the handler method text and inserts it before the class's closing brace. With
        ''' method "button1_Click" and the default parameters, the snippet is two line breaks,
        ''' "private void button1_Click(object sender, System.EventArgs e)", a line with "{", a line
        ''' holding the cursor marker, a line with "}", and two more line breaks. The doubled braces
        ''' in the format string produce literal braces.
        ''' </summary>
        Protected Overrides Function InsertEventHandlerMethod(t As Microsoft.CodeAnalysis.Diagnostics.SyntaxNodeAnalysisContext, component As EventTargetDescriptor, e As EventDescriptor,
                                                              methodName As String) As CodeGeneratorResult
            Dim res = New CodeGeneratorResult
            res.OriginalCode = Text
            res.FinalCode = Text
            res.Operation = CodeGeneratorOperation.Insert
            Dim handlerParams = GetEventParametersAsString(e)
            Dim s = String.Format("{0}{0}private void {1}({2}){0}{{" &
                                      "{0}{3}{0}}}{0}{0}", vbCrLf, methodName, handlerParams, CodeGenerator.CursorMarker)
            ' The marker's index is read before the marker is removed, so it becomes the cursor
            ' offset within the snippet, on the empty line inside the body. If no marker is found,
            ' the cursor falls back to the snippet start.
            Dim cursorPos = s.IndexOf(CodeGenerator.CursorMarker)
            If cursorPos >= 0 Then
                s = s.Replace(CodeGenerator.CursorMarker, "")
            Else
                cursorPos = 0
            End If

            ' t.Node must be the class node of the current tree, because the offset is converted
            ' against the current Text.
            Dim intPos = GetClassInnerBodyEnd(t.Node)
            res.InsertedCode = s
            res.FinalCode = res.FinalCode.Insert(intPos, s)
            res.InsertedCodePositionAbsolute = intPos
            ' The cursor's absolute position is the insertion offset plus the marker offset within
            ' the snippet.
            res.CursorPositionAbsolute = intPos + cursorPos
            res.UserData = methodName
            ' Writing Text reparses, so the new method is visible to any later analysis.
            Text = res.FinalCode
            Return res
        End Function

        ''' <summary>
        ''' For each constructor that calls InitializeComponent, inserts a line such as
        ''' "this.button1.Click += new System.EventHandler(this.button1_Click);" right after that
        ''' call. For the root component the target is "this" itself, for example "this.Click +=
        ''' ...". Constructors that already attach a handler with this method name are skipped.
        ''' </summary>
        Private Function InsertEventHandlerAddition(t As Microsoft.CodeAnalysis.Diagnostics.SyntaxNodeAnalysisContext, component As EventTargetDescriptor, e As EventDescriptor,
                                                              methodName As String) As CodeGeneratorResult
            Dim res = New CodeGeneratorResult
            res.OriginalCode = Text
            res.FinalCode = Text
            res.Operation = CodeGeneratorOperation.Insert
            Dim componentName = "this." & component.Name
            If component.IsRootComponent Then componentName = "this"
            Dim eventName = e.DisplayName
            Dim s = String.Format("{0}{1}.{2} += new {4}(this.{3});", vbCrLf, componentName, eventName, methodName, GetCsTypeName(e.EventType))

            ' Offsets come from the parse made before any insertion, and each insertion pushes
            ' later text forward. DescendantNodes yields constructors in document order, so each
            ' later offset is shifted by the total inserted so far. With two matching constructors
            ' and a 70-character line, the second insertion moves 70 characters further.
            Dim insertedLength = 0
            Dim txt = New Veldevik.Editor.TextSource.TextSource()
            txt.Text = Text

            For Each method In t.Node.DescendantNodes.OfType(Of ConstructorDeclarationSyntax)
                Dim it = RoslynHelper.CreateAnalysisContext(method, t.SemanticModel)
                Dim foundEventHandlerName As String = Nothing
                foundEventHandlerName = Analyzer.FindEventHandlerAddition(it, component, eventName)

                ' SymbolEqual applies the parser's case rule, so an existing subscription to the
                ' same method name is not added twice.
                If foundEventHandlerName IsNot Nothing AndAlso SymbolEqual(foundEventHandlerName, methodName) Then
                    Continue For
                End If

                Dim initialize = Analyzer.FindMethodInvocation(it, "InitializeComponent")
                ' Constructors that do not call InitializeComponent get no subscription.
                If initialize.Node Is Nothing Then Continue For
                ' The insertion point is the end of the span of the found invocation node's
                ' parent, so the new line follows the statement containing the call.
                Dim methNode = initialize.Node.Parent
                Dim pp = RoslynHelper.GetPointFromPosition(Parser.Repository.Document, methNode.Span.End)
                Dim intPos = txt.TextPointToAbsolutePosition(pp)
                intPos += insertedLength
                res.FinalCode = res.FinalCode.Insert(intPos, s)
                insertedLength += s.Length
            Next
            ' Zero, one or several lines may have been inserted at different places, so no single
            ' inserted snippet or position is reported.
            res.InsertedCode = Nothing
            res.InsertedCodePositionAbsolute = 0
            res.UserData = methodName
            ' If no constructor matched, FinalCode equals Text and the setter does not reparse.
            Text = res.FinalCode
            Return res
        End Function

        ''' <summary>
        ''' Converts a reflection type to a C# type name for the "new X(...)" expression. For a
        ''' generic type the arity suffix after the backtick is removed and the arguments are
        ''' converted recursively. For example, the definition name "System.EventHandler`1" with a
        ''' MouseEventArgs argument becomes
        ''' "System.EventHandler&lt;System.Windows.Forms.MouseEventArgs&gt;".
        ''' </summary>
        Private Function GetCsTypeName(typ As Type) As String
            If Not typ.IsGenericType Then Return typ.FullName
            Dim name = typ.GetGenericTypeDefinition().FullName
            Dim idx = name.IndexOf("`"c)
            If idx >= 0 Then name = name.Substring(0, idx)
            Return name & "<" & String.Join(", ", typ.GetGenericArguments().Select(Function(a) GetCsTypeName(a))) & ">"
        End Function

        ''' <summary>
        ''' Builds a C# parameter list from the delegate's Invoke signature. System.EventHandler
        ''' yields "object sender, System.EventArgs e". If any step throws, for example when there
        ''' is no Invoke method, the default list is kept.
        ''' </summary>
        Private Function GetEventParametersAsString(evt As ComponentModel.EventDescriptor) As String
            Dim s = "object sender, System.EventArgs e"
            Try
                Dim invoke = evt.EventType.GetMethod("Invoke")
                Dim sb = New StringBuilder
                Dim first = True
                For Each prm In invoke.GetParameters
                    If Not first Then sb.Append(", ")
                    If prm.ParameterType.IsByRef Then
                        ' A by-reference parameter is written as "out" when reflection marks it as
                        ' out, and as "ref" otherwise.
                        If prm.IsOut Then sb.Append("out ") Else sb.Append("ref ")
                    End If
                    ' For a by-reference parameter, the element type's name is used, so the type
                    ' name appears without the by-reference marker.
                    Dim t = If(prm.ParameterType.IsByRef, prm.ParameterType.GetElementType().FullName, prm.ParameterType.FullName)
                    If t = "System.Object" Then t = "object"
                    sb.Append(t)
                    sb.Append(" ")
                    sb.Append(prm.Name)
                    first = False
                Next
                ' The default is replaced only after the whole loop succeeds. Partial output from
                ' a failing loop is discarded.
                s = sb.ToString
            Catch ex As Exception

            End Try
            Return s
        End Function

    End Class

    ''' <summary>
    ''' Produces skeleton VB source files for macro projects. Each file goes in the QDV_Macro
    ''' namespace and names its type after fileName with spaces removed, so "My Form" becomes
    ''' "MyForm". The API version chosen at construction decides which user API namespace is
    ''' imported.
    ''' </summary>
    Class VbCodeTemplate
        Inherits CodeTemplate

        Public Sub New(apiVersion As Ixdaza.Macro.UserApiVersion)
            MyBase.New(apiVersion)
        End Sub

        Public Overrides Function GetClassCode(ByVal fileName As String) As String
            Dim sb = New StringBuilder
            sb.AppendLine("Imports System.Windows.Forms")
            sb.AppendLine("Imports System.Collections.Generic")
            ' Api1 imports QDVUserAPI; every other API version imports Ixdaza.UserApi.
            Select Case apiVersion
                Case Ixdaza.Macro.UserApiVersion.Api1
                    sb.AppendLine("Imports QDVUserAPI")
                Case Else
                    sb.AppendLine("Imports Ixdaza.UserApi")
            End Select
            sb.AppendLine("")
            sb.AppendLine("Namespace QDV_Macro")
            sb.AppendLine("")
            sb.AppendLine(vbTab & "Public Class " & fileName.Replace(" ", ""))
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine(vbTab & "End Class")
            sb.AppendLine("")
            sb.AppendLine("End Namespace")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Emits the designer half of a partial form class. It holds a Dispose override and an
        ''' InitializeComponent that creates the components container. GetFormCode must receive the
        ''' same fileName, so that both partial declarations name the same class.
        ''' </summary>
        Public Overrides Function GetDesignerCode(ByVal fileName As String) As String
            Dim sb = New StringBuilder
            sb.AppendLine("Imports System.Drawing")
            sb.AppendLine("Imports Microsoft.VisualBasic")
            sb.AppendLine("Imports System.Windows.Forms")
            sb.AppendLine("")
            sb.AppendLine("Namespace QDV_Macro")
            sb.AppendLine("")

            sb.AppendLine(vbTab & "Partial Public Class " & fileName.Replace(" ", ""))
            sb.AppendLine(vbTab & vbTab & "Inherits System.Windows.Forms.Form")
            sb.AppendLine("")
            sb.AppendLine(vbTab & vbTab & "Protected Overrides Sub Dispose(ByVal disposing As Boolean)")
            sb.AppendLine(vbTab & vbTab & vbTab & "If disposing Then")
            ' The empty Then branch leaves only the Else branch, so components is disposed only
            ' when it is not Nothing.
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & "If components Is Nothing Then")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & "Else")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & "components.Dispose()")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & "End If")
            sb.AppendLine(vbTab & vbTab & vbTab & "End If")
            sb.AppendLine(vbTab & vbTab & vbTab & "MyBase.Dispose(disposing)")
            sb.AppendLine(vbTab & vbTab & "End Sub")
            sb.AppendLine("")
            sb.AppendLine(vbTab & vbTab & "Private components As System.ComponentModel.IContainer = Nothing")
            sb.AppendLine("")
            sb.AppendLine(vbTab & vbTab & "Private Sub InitializeComponent()")
            sb.AppendLine(vbTab & vbTab & vbTab & "Me.components = New System.ComponentModel.Container")
            sb.AppendLine(vbTab & vbTab & "End Sub")
            sb.AppendLine("")

            sb.AppendLine(vbTab & "End Class")
            sb.AppendLine("")
            sb.AppendLine("End Namespace")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Emits the user half of the partial form. Its Sub New calls the InitializeComponent
        ''' defined by GetDesignerCode.
        ''' </summary>
        Public Overrides Function GetFormCode(ByVal fileName As String) As String
            Dim sb = New StringBuilder
            sb.AppendLine("Imports System.Drawing")
            sb.AppendLine("Imports Microsoft.VisualBasic")
            sb.AppendLine("Imports System.Windows.Forms")
            Select Case apiVersion
                Case Ixdaza.Macro.UserApiVersion.Api1
                    sb.AppendLine("Imports QDVUserAPI")
                Case Else
                    sb.AppendLine("Imports Ixdaza.UserApi")
            End Select
            sb.AppendLine("")
            sb.AppendLine("Namespace QDV_Macro")
            sb.AppendLine("")

            sb.AppendLine(vbTab & "Partial Public Class " & fileName.Replace(" ", ""))
            sb.AppendLine(vbTab & vbTab & "Inherits System.Windows.Forms.Form")
            sb.AppendLine("")
            sb.AppendLine(vbTab & vbTab & "Sub New()")
            sb.AppendLine(vbTab & vbTab & vbTab & "InitializeComponent()")
            sb.AppendLine(vbTab & vbTab & "End Sub")
            sb.AppendLine("")

            sb.AppendLine(vbTab & "End Class")
            sb.AppendLine("")
            sb.AppendLine("End Namespace")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Same layout as GetClassCode, but declares a Module instead of a class.
        ''' </summary>
        Public Overrides Function GetModuleCode(ByVal fileName As String) As String
            Dim sb = New StringBuilder
            sb.AppendLine("Imports System.Windows.Forms")
            sb.AppendLine("Imports System.Collections.Generic")
            Select Case apiVersion
                Case Ixdaza.Macro.UserApiVersion.Api1
                    sb.AppendLine("Imports QDVUserAPI")
                Case Else
                    sb.AppendLine("Imports Ixdaza.UserApi")
            End Select
            sb.AppendLine("")
            sb.AppendLine("Namespace QDV_Macro")
            sb.AppendLine("")
            sb.AppendLine(vbTab & "Public Module " & fileName.Replace(" ", ""))
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine(vbTab & "End Module")
            sb.AppendLine("")
            sb.AppendLine("End Namespace")
            Return sb.ToString
        End Function
    End Class

    ''' <summary>
    ''' An EventDescriptor that holds only a name, a component type, an event type and a multicast
    ''' flag, with an empty attribute array. Adding and removing handlers throws, so it can describe
    ''' an event but cannot attach to one.
    ''' </summary>
    Class SimpleEventDescriptor
        Inherits ComponentModel.EventDescriptor

        Private _ComponentType As Type = Nothing
        ''' <summary>
        ''' Defaults apply when an instance is built from a name only: EventType is
        ''' System.EventHandler, there is no component type, and the event is not multicast.
        ''' </summary>
        Private _EventType As Type = GetType(EventHandler)
        Private _IsMulticast As Boolean = False

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return _ComponentType
            End Get
        End Property

        Public Overrides ReadOnly Property EventType As Type
            Get
                Return _EventType
            End Get
        End Property

        Public Overrides ReadOnly Property IsMulticast As Boolean
            Get
                Return _IsMulticast
            End Get
        End Property

        Public Overrides Sub AddEventHandler(component As Object, value As [Delegate])
            Throw New NotImplementedException()
        End Sub

        Public Overrides Sub RemoveEventHandler(component As Object, value As [Delegate])
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Copies type data from another descriptor but drops its attributes.
        ''' </summary>
        Public Sub New(evt As EventDescriptor)
            MyBase.New(evt.Name, New Attribute(-1) {})
            _ComponentType = evt.ComponentType
            _EventType = evt.EventType
            _IsMulticast = evt.IsMulticast
        End Sub

        ''' <summary>
        ''' Takes the event type from the reflection EventHandlerType. The generators read that
        ''' type's Invoke method to build handler parameter lists.
        ''' </summary>
        Public Sub New(evt As System.Reflection.EventInfo, componentType As Type)
            MyBase.New(evt.Name, New Attribute(-1) {})
            _ComponentType = componentType
            _EventType = evt.EventHandlerType
            _IsMulticast = evt.IsMulticast
        End Sub

        Public Sub New(name As String)
            MyBase.New(name, New Attribute(-1) {})
        End Sub
    End Class

    ''' <summary>
    ''' Base class for the Roslyn generators. It owns the parser and the analyzer, and it exposes
    ''' the parser's text as the shared Text buffer that every edit reads and writes.
    ''' </summary>
    Friend MustInherit Class RoslynCodeGenerator
        Inherits CodeGenerator

        Protected MustOverride Function FindFirstClass(synTree As Microsoft.CodeAnalysis.SyntaxTree) As Microsoft.CodeAnalysis.SyntaxNode

        ''' <summary>
        ''' Implementations return the absolute offset in the current Text where a handler method is
        ''' inserted, or -1 when no suitable position is found.
        ''' </summary>
        Protected MustOverride Function GetClassInnerBodyEnd(t As Microsoft.CodeAnalysis.SyntaxNode) As Integer

        Protected MustOverride Function InsertEventHandler(t As Microsoft.CodeAnalysis.Diagnostics.SyntaxNodeAnalysisContext, component As EventTargetDescriptor, e As System.ComponentModel.EventDescriptor) _
            As CodeGeneratorResult

        Protected MustOverride Function InsertEventHandlerMethod(t As Microsoft.CodeAnalysis.Diagnostics.SyntaxNodeAnalysisContext, component As EventTargetDescriptor, e As System.ComponentModel.EventDescriptor,
                                                              methodName As String) As CodeGeneratorResult

        Friend ReadOnly Property Parser As RoslynParser
            Get
                Return _Parser
            End Get
        End Property
        Private _Parser As RoslynParser

        Protected Property Text As String
            Get
                Return Parser.Strings.Text
            End Get
            Set(value As String)
                ' Reparsing happens only when the text differs. A change that only alters letter
                ' case also triggers a reparse.
                If Not String.Equals(Parser.Strings.Text, value, StringComparison.Ordinal) Then
                    ' A new TextStrings object replaces the parser's strings instead of changing
                    ' the old one, and ReparseText then rebuilds the tree from that object.
                    Dim tlist = New Veldevik.Editor.TextSource.TextStrings()
                    tlist.Text = value
                    Parser.Strings = tlist
                    Parser.ReparseText()
                End If
            End Set
        End Property

        Protected ReadOnly Property Analyzer As CodeAnalyzer
            Get
                Return _Analyzer
            End Get
        End Property
        Private _Analyzer As CodeAnalyzer

        Protected Sub New(parser As RoslynParser, analyzer As CodeAnalyzer)
            _Parser = parser
            ' The parser gets a new TextStrings object at construction, before any text is
            ' assigned.
            parser.Strings = New Veldevik.Editor.TextSource.TextStrings
            _Analyzer = analyzer
        End Sub

        ''' <summary>
        ''' Entry point for the designer. Assigning Text loads and parses the source. If no model
        ''' and tree can be obtained, an Insert result with unchanged code is returned. An existing
        ''' handler for the event's display name and component produces a MoveCursor result at that
        ''' handler's start. Otherwise the subclass inserts a new handler.
        ''' </summary>
        Public Overrides Function GetOrInsertEventhandler(origSrcCode As String, component As EventTargetDescriptor, e As ComponentModel.EventDescriptor) _
            As CodeGeneratorResult
            Dim res = New CodeGeneratorResult
            res.OriginalCode = origSrcCode
            res.FinalCode = origSrcCode
            res.Operation = CodeGeneratorOperation.Insert
            Text = origSrcCode
            Dim currSem As Microsoft.CodeAnalysis.SemanticModel = Nothing
            Dim currTree As Microsoft.CodeAnalysis.SyntaxTree = Nothing
            If Not RoslynHelper.GetModelAndTree(Parser.Repository.Document, currSem, currTree) Then Return res
            Dim node = FindFirstClass(currTree)
            Dim txt = New Veldevik.Editor.TextSource.TextSource()
            ' This TextSource matches the parsed text, because Text was just set to origSrcCode.
            txt.Text = origSrcCode
            Dim foundNode As Microsoft.CodeAnalysis.SyntaxNode = Nothing
            Dim evi = New CodeAnalysis.EventInfo(e.DisplayName, component)
            foundNode = Analyzer.FindEventHandler(RoslynHelper.CreateAnalysisContext(node, currSem), evi).Node
            If foundNode IsNot Nothing Then
                res.Operation = CodeGeneratorOperation.MoveCursor
                res.CursorPositionAbsolute = txt.TextPointToAbsolutePosition(RoslynHelper.GetPointFromPosition(Parser.Repository.Document, foundNode.SpanStart))
                ' UserData carries the existing handler's name, matching the method name that
                ' insertion results carry.
                res.UserData = RoslynHelper.GetName(foundNode)
                Return res
            Else
                res = InsertEventHandler(RoslynHelper.CreateAnalysisContext(node, currSem), component, e)
                Return res
            End If

        End Function

        ''' <summary>
        ''' When the parser is not case-sensitive, names are compared ignoring case, so in VB
        ''' "Button1_Click" matches "button1_click". String.Compare with a Boolean argument uses the
        ''' current culture.
        ''' </summary>
        Protected Function SymbolEqual(str1 As String, str2 As String) As Boolean
            Return String.Compare(str1, str2, Not Parser.CaseSensitive) = 0
        End Function

        ''' <summary>
        ''' Appends an increasing number to the base name until no method in the class matches. If
        ''' "button1_Click" and "button1_Click1" both exist, the result is "button1_Click2". The
        ''' method list is read once, and the loop ends because that list is finite.
        ''' </summary>
        Protected Function GenerateUniqueMethodName(t As Microsoft.CodeAnalysis.SyntaxNode, methodName As String) As String
            Dim method = methodName
            Dim methods = Analyzer.FindMethods(t)
            Dim ok = False
            Dim ind = 0
            While Not ok
                Dim found = False
                For Each meth As Microsoft.CodeAnalysis.SyntaxNode In methods
                    If SymbolEqual(RoslynHelper.GetName(meth), method) Then
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    ind += 1
                    method = methodName & ind
                Else
                    ok = True
                End If
            End While
            Return method
        End Function

    End Class


    Class VbRoslynCodeGenerator

        Inherits RoslynCodeGenerator


        Public Sub New()
            ' The default constructor pairs the generator with a VB parser.
            Me.New(New Veldevik.Syntax.Parsers.Roslyn.VbParser)
        End Sub

        Public Sub New(parser As RoslynParser)
            MyBase.New(parser, CodeAnalyzerFactory.GetCodeAnalyzer("VB.NET"))
        End Sub

        Protected Overrides Function FindFirstClass(synTree As Microsoft.CodeAnalysis.SyntaxTree) As Microsoft.CodeAnalysis.SyntaxNode
            Return Analyzer.FindFirstNodeRecursively(synTree.GetRoot, Microsoft.CodeAnalysis.VisualBasic.SyntaxKind.ClassBlock)
        End Function

        ''' <summary>
        ''' Returns the absolute offset where the End Class statement starts, so new methods go just
        ''' before it. It returns -1 when the node is not a class block or has no End Class
        ''' statement.
        ''' </summary>
        Protected Overrides Function GetClassInnerBodyEnd(typ As Microsoft.CodeAnalysis.SyntaxNode) As Integer
            Dim txt = New Veldevik.Editor.TextSource.TextSource()
            txt.Text = Text
            If Microsoft.CodeAnalysis.VisualBasic.VisualBasicExtensions.Kind(typ) <> Microsoft.CodeAnalysis.VisualBasic.SyntaxKind.ClassBlock Then Return -1
            Dim endt = typ.ChildNodes.Where(Function(item) Microsoft.CodeAnalysis.VisualBasic.VisualBasicExtensions.Kind(item) = Microsoft.CodeAnalysis.VisualBasic.SyntaxKind.EndClassStatement).FirstOrDefault()
            If endt Is Nothing Then Return -1
            Dim pt = RoslynHelper.GetPointFromPosition(Parser.Repository.Document, endt.SpanStart)
            Return txt.TextPointToAbsolutePosition(pt)
        End Function

        ''' <summary>
        ''' Only one edit is needed, because the generated method's Handles clause wires the event
        ''' without changing any constructor.
        ''' </summary>
        Protected Overrides Function InsertEventHandler(t As Microsoft.CodeAnalysis.Diagnostics.SyntaxNodeAnalysisContext, component As EventTargetDescriptor, e As ComponentModel.EventDescriptor) _
            As CodeGeneratorResult
            Dim res = New CodeGeneratorResult

            Dim componentName = component.Name
            Dim eventName = e.DisplayName

            Dim methodName = GenerateUniqueMethodName(t.Node, componentName & "_" & eventName)

            Return InsertEventHandlerMethod(t, component, e, methodName)

        End Function

        ''' <summary>
        ''' Builds a VB handler such as "Private Sub Button1_Click(ByVal sender As Object, ByVal e
        ''' As System.EventArgs) Handles Button1.Click", followed by a marker line and End Sub, and
        ''' inserts it before End Class. The cursor is placed where the marker was.
        ''' </summary>
        Protected Overrides Function InsertEventHandlerMethod(t As Microsoft.CodeAnalysis.Diagnostics.SyntaxNodeAnalysisContext, component As EventTargetDescriptor, e As EventDescriptor,
                                                              methodName As String) As CodeGeneratorResult
            Dim res = New CodeGeneratorResult
            res.OriginalCode = Text
            res.FinalCode = Text
            res.Operation = CodeGeneratorOperation.Insert
            Dim componentName = component.Name
            ' The root component is the class itself, so its events are handled through "MyBase".
            If component.IsRootComponent Then componentName = "MyBase"
            Dim eventName = e.DisplayName
            Dim handlerParams = GetEventParametersAsString(e)
            Dim s = String.Format("{0}{0}Private Sub {1}({2}) Handles {3}.{4}{0}{5}{0}End Sub{0}{0}", vbCrLf, methodName, handlerParams, componentName, eventName, CodeGenerator.CursorMarker)
            Dim cursorPos = s.IndexOf(CodeGenerator.CursorMarker)
            If cursorPos >= 0 Then
                s = s.Replace(CodeGenerator.CursorMarker, "")
            Else
                cursorPos = 0
            End If

            Dim intPos = GetClassInnerBodyEnd(t.Node)
            res.InsertedCode = s
            res.FinalCode = res.FinalCode.Insert(intPos, s)
            res.InsertedCodePositionAbsolute = intPos
            res.CursorPositionAbsolute = intPos + cursorPos
            res.UserData = methodName
            Text = res.FinalCode
            Return res
        End Function

        ''' <summary>
        ''' Builds a VB parameter list from the delegate's Invoke signature, in "ByVal name As Type"
        ''' order. Every by-reference parameter becomes ByRef, including out parameters. If any step
        ''' throws, the default list is kept.
        ''' </summary>
        Private Function GetEventParametersAsString(evt As ComponentModel.EventDescriptor) As String
            Dim s = "ByVal sender As Object, ByVal e As System.EventArgs"
            Try
                Dim invoke = evt.EventType.GetMethod("Invoke")
                Dim sb = New StringBuilder
                Dim first = True
                For Each prm In invoke.GetParameters
                    If Not first Then sb.Append(", ")
                    If prm.ParameterType.IsByRef Then
                        sb.Append("ByRef ")
                    Else
                        sb.Append("ByVal ")
                    End If
                    sb.Append(prm.Name)
                    sb.Append(" As ")
                    Dim t = If(prm.ParameterType.IsByRef, prm.ParameterType.GetElementType().FullName, prm.ParameterType.FullName)
                    If t = "System.Object" Then t = "Object"
                    sb.Append(t)
                    first = False
                Next
                s = sb.ToString
            Catch ex As Exception

            End Try
            Return s
        End Function

    End Class

End Namespace
