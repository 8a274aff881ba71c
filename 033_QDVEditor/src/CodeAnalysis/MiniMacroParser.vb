' Parses macro text as the body of one generated method inside one generated class, so the base VB
' parser's parsing and completion work on a bare list of statements. ParseUnit builds a synthetic
' class named by ClassName with two private generated fields. It then adds a method named by
' MethodName and parses the whole text as that method's body. Changing ClassName, MethodName or
' FieldAccessPrefix reparses at once, and CreateThreadParser copies the three values to the
' background parser. Keywords such as If, Then and End are swapped for localized resource strings,
' both when the lexer reads them and when auto-complete or smart capitalization writes them back.
Imports System
Imports System.Drawing
Imports Veldevik.Syntax.Parsers.Advanced

Imports Veldevik.Syntax
Imports Veldevik.Syntax.Advanced
Imports Veldevik.Syntax.CodeCompletion
Imports Veldevik.Syntax.Parsers
Imports Veldevik.Syntax.Reporting
Imports Veldevik.Common
Imports Veldevik.Editor

Namespace CodeAnalysis

    ''' <summary>
    ''' The three private fields below supply the names ParseUnit puts on the generated class,
    ''' method and field nodes, and they are read again on every parse.
    ''' </summary>
    Friend Class MiniMacroParser
        Inherits VbParser

        Private _className As String = String.Empty
        Private _methodName As String = String.Empty
        ''' <summary>
        ''' Names the generated field whose type is this prefix plus FieldsClass; with the default,
        ''' the field Minutes has type MinutesFieldsClass.
        ''' </summary>
        Private _FieldAccessPrefix As String = "Minutes"

        Public Property ClassName As String
            Get
                Return _className
            End Get
            Set(value As String)
                ' Only a real change reparses, so assigning the same name again does nothing; a
                ' new name is applied to the whole text at once through ReparseText.
                If _className <> value Then
                    _className = value
                    Me.ReparseText()
                End If
            End Set
        End Property

        Public Property MethodName As String
            Get
                Return _methodName
            End Get
            Set(value As String)
                If _methodName <> value Then
                    _methodName = value
                    Me.ReparseText()
                End If
            End Set
        End Property

        Public Property FieldAccessPrefix As String
            Get
                Return _FieldAccessPrefix
            End Get
            Set(value As String)
                If _FieldAccessPrefix <> value Then
                    _FieldAccessPrefix = value
                    Me.ReparseText()
                End If
            End Set
        End Property
        ''' <summary>
        ''' The fields are copied directly rather than through the properties, so filling the new
        ''' parser does not trigger its own ReparseText; without the copy it would parse with its
        ''' initial field values instead of the current names.
        ''' </summary>
        Protected Overrides Function CreateThreadParser() As ISyntaxParser

            Dim result = MyBase.CreateThreadParser()
            ' When the base returns a parser of another type the cast gives Nothing and no values
            ' are copied.
            Dim res = TryCast(result, MiniMacroParser)
            If res IsNot Nothing Then
                res._className = Me._className
                res._methodName = Me._methodName
                res._FieldAccessPrefix = Me._FieldAccessPrefix
            End If

            Return result
        End Function

        Protected Function ParseEmptyClass() As Boolean
            Dim result = True
            ' The class node starts at the current token position, since the text has no class
            ' keyword of its own to anchor it.
            Dim clazz As ISyntaxNode = New SyntaxNode(TokenPosition, String.Empty, NetNodeType.ClassNode, SyntaxNodeOptions.Outlining)
            clazz.Name = Me._className
            clazz.Options = clazz.Options Or SyntaxNodeOptions.IsGenerated Or SyntaxNodeOptions.Empty Or SyntaxNodeOptions.UseName
            AddNode(clazz)
            ' Pushing makes the class the current parent, so the fields and method added next
            ' become its children; the Finally pops it even if parsing throws, keeping the tree
            ' stack balanced for ClearStack in ParseUnit.
            SyntaxTree.Push(clazz)
            Try
                ' With the default prefix this adds the private field Minutes of type
                ' MinutesFieldsClass, then GlobalVariables of type GlobalVariablesClass, both
                ' before the method node.
                AddMember(Me.FieldAccessPrefix, Me.FieldAccessPrefix + "FieldsClass", NetNodeType.Field, "Private")
                AddMember("GlobalVariables", "GlobalVariablesClass", NetNodeType.Field, "Private")

                If Not ParseEmptyMethod() Then
                    result = False
                End If
            Finally
                SyntaxTree.Pop()
            End Try
            ' Set after parsing, the largest possible end point makes the class range cover every
            ' line and column of the text, whatever the body parser recorded.
            clazz.Range.EndPoint = New Point(Integer.MaxValue, Integer.MaxValue)
            Return result
        End Function

        ''' <summary>
        ''' Builds a generated member node of NodeType at the current token position and stores its
        ''' type and access modifier as attributes keyed by the FieldType and Modifier enum names.
        ''' </summary>
        Private Sub AddMember(MemberName As String, MemberType As String, NodeType As Integer, Modifier As String)

            Dim field As ISyntaxNode = New SyntaxNode(TokenPosition, MemberName, NodeType, SyntaxNodeOptions.IsGenerated)
            ' The end point is set to (0, 0), so the generated field has no extent in the text.
            field.Range.EndPoint = Point.Empty
            field.AddAttribute(New SyntaxAttribute(TokenPosition, CodeCompletion.NetNodeType.FieldType.ToString(), MemberType))
            field.AddAttribute(New SyntaxAttribute(TokenPosition, CodeCompletion.NetNodeType.Modifier.ToString(), Modifier))

            AddNode(field)
        End Sub

        ''' <summary>
        ''' Same pattern as ParseEmptyClass one level down: a method node named by MethodName is
        ''' pushed, and the remaining text is parsed as its body.
        ''' </summary>
        Protected Function ParseEmptyMethod() As Boolean
            Dim result = True
            Dim method As ISyntaxNode = New SyntaxNode(TokenPosition, String.Empty, NetNodeType.MethodNode, SyntaxNodeOptions.Outlining)
            method.Name = Me._methodName
            method.Options = method.Options Or SyntaxNodeOptions.IsGenerated Or SyntaxNodeOptions.Empty Or SyntaxNodeOptions.UseName
            AddNode(method)
            SyntaxTree.Push(method)
            Try

                ' A False result is only recorded; the pop and the range fix-up below still run,
                ' so the tree stays complete even for text with errors.
                If Not ParseMethodBody(method, VbLexerToken.Identifier) Then
                    result = False
                End If
            Finally
                SyntaxTree.Pop()
            End Try
            method.Range.EndPoint = New Point(Integer.MaxValue, Integer.MaxValue)
            Return result
        End Function

        ''' <summary>
        ''' The generated wrapper has no block boundaries in the text, so an edit at any position
        ''' reparses the whole text, and True is returned regardless.
        ''' </summary>
        Public Overrides Function ReparseBlock(position As Point) As Boolean
            ReparseText()
            Return True
        End Function

        Protected Overrides Function ParseUnit() As Boolean
            Dim result = True
            Dim tree As ISyntaxNode = Me.SyntaxTree.Root
            tree.NodeType = NetNodeType.Node
            ' Position (-1, -1) places the root before the first character of the text.
            tree.Position = New Point(-1, -1)

            ' Each of ParseEmptyClass, ClearStack and FixupRegions can turn result to False, but
            ' all three steps still run.
            result = ParseEmptyClass()
            ' The root range ends at prevPosition, where parsing stopped; the same end is set
            ' again after the stack and region fix-ups.
            Me.SyntaxTree.Root.Range.EndPoint = prevPosition
            If Not ClearStack() Then
                result = False
            End If
            If Not FixupRegions(Me.SyntaxTree.Current) Then
                result = False
            End If
            tree.Range.EndPoint = prevPosition

            Return result
        End Function

        ''' <summary>
        ''' Builds the completion repository: VB type keywords map to their CLR types, so "Integer"
        ''' resolves to Int32 and "Date" to DateTime, while "__enum" maps to System.Enum.
        ''' </summary>
        Public Overrides Function CreateRepository() As ICodeCompletionRepository
            Dim result As ReflectionRepository
            result = New ReflectionRepositoryEx(CaseSensitive, SyntaxTree)
            result.RegisterType("Boolean", GetType(Boolean))
            result.RegisterType("Byte", GetType(Byte))
            result.RegisterType("Char", GetType(Char))
            result.RegisterType("Date", GetType(DateTime))
            result.RegisterType("Decimal", GetType(Decimal))
            result.RegisterType("Double", GetType(Double))
            result.RegisterType("Single", GetType(Single))
            result.RegisterType("Integer", GetType(Int32))
            result.RegisterType("Long", GetType(Int64))
            result.RegisterType("Object", GetType(Object))
            result.RegisterType("Short", GetType(Int16))
            result.RegisterType("String", GetType(String))
            result.RegisterType("__enum", GetType(System.Enum))

            InitGlobalModules(result)

            ' Snippet names cover VB keywords and CLR type names, including unsigned names such as
            ' UInteger that have no RegisterType entry above; all are registered with False.
            result.RegisterSnippet("Boolean", False)
            result.RegisterSnippet("Byte", False)
            result.RegisterSnippet("Char", False)
            result.RegisterSnippet("Date", False)
            result.RegisterSnippet("DateTime", False)
            result.RegisterSnippet("Decimal", False)
            result.RegisterSnippet("Double", False)
            result.RegisterSnippet("Int16", False)
            result.RegisterSnippet("Int32", False)
            result.RegisterSnippet("Int64", False)
            result.RegisterSnippet("Integer", False)
            result.RegisterSnippet("Long", False)
            result.RegisterSnippet("New", False)
            result.RegisterSnippet("Object", False)
            result.RegisterSnippet("SByte", False)
            result.RegisterSnippet("Short", False)
            result.RegisterSnippet("Single", False)
            result.RegisterSnippet("String", False)
            result.RegisterSnippet("UInt16", False)
            result.RegisterSnippet("UInt32", False)
            result.RegisterSnippet("UInt64", False)
            result.RegisterSnippet("UInteger", False)
            result.RegisterSnippet("ULong", False)
            result.RegisterSnippet("UShort", False)

            result.RegisterDefaultAssemblies(TechnologyEnvironment.DotNet)
            Return result
        End Function

        ''' <summary>
        ''' Maps one English keyword in code to its localized resource text. Matching uses the
        ''' trimmed lower-case text, so " End If " matches "end if" and keeps its spaces, because
        ''' Replace swaps only the trimmed part. Text that is not one of the listed keywords,
        ''' including longer phrases, is left unchanged.
        ''' </summary>
        Protected Overridable Sub LocalizeResword(ByRef code As String)
            Dim s As String = code.Trim()
            Dim value = s.ToLower()

            Select Case value

                Case "elseif", "else if"
                    code = code.Replace(s, My.Resources.StatementElseIf)
                Case "else"
                    code = code.Replace(s, My.Resources.StatementElse)
                Case "endif", "end if"
                    code = code.Replace(s, My.Resources.StatementEndIf)
                Case "then"
                    code = code.Replace(s, My.Resources.StatementThen)
                Case "if"
                    code = code.Replace(s, My.Resources.StatementIf)
                Case "end"
                    code = code.Replace(s, My.Resources.StatementEnd)
                Case "or"
                    code = code.Replace(s, My.Resources.StatementOr)
                Case "and"
                    code = code.Replace(s, My.Resources.StatementAnd)
            End Select
        End Sub
        ''' <summary>
        ''' Each English key is removed before the localized lower-case key is added with the same
        ''' token, so the lexer recognises the localized words, and adding cannot collide when both
        ''' spellings are equal. Keys are lower-case to match the lowered lookups in
        ''' SmartCapitalize.
        ''' </summary>
        Protected Overrides Sub InitReswords()
            MyBase.InitReswords()
            reswords.Remove("elseif")
            reswords.Add(My.Resources.StatementElseIf.ToLower(), VbLexerToken.ElseIf)
            reswords.Remove("else")
            reswords.Add(My.Resources.StatementElse.ToLower(), VbLexerToken.Else)
            reswords.Remove("endif")
            reswords.Add(My.Resources.StatementEndIf.ToLower(), VbLexerToken.EndIf)
            reswords.Remove("if")
            reswords.Add(My.Resources.StatementIf.ToLower(), VbLexerToken.If)
            reswords.Remove("end")
            reswords.Add(My.Resources.StatementEnd.ToLower(), VbLexerToken.End)
            reswords.Remove("then")
            reswords.Add(My.Resources.StatementThen.ToLower(), VbLexerToken.Then)
            reswords.Remove("or")
            reswords.Add(My.Resources.StatementOr.ToLower(), VbLexerToken.Or)
            reswords.Remove("and")
            reswords.Add(My.Resources.StatementAnd.ToLower(), VbLexerToken.And)

        End Sub

        ''' <summary>
        ''' Processes editor's auto-complete feature allowing complete the text contextually according to the given
        ''' position.
        ''' </summary>
        ''' <param name="text">The text which the position was applied to.</param>
        ''' <param name="position">The location in the <paramref name="text"/> for which the autocomplete feature have
        ''' to be processed.</param>
        ''' <param name="code">Contains the text completion if any exists by now; otherwise empty.</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' The <paramref name="text"/> can be the editor text or the text inside of a syntax node.
        ''' If <paramref name="position"/> point contains -1/-1 values, it means the parameter is invalid and
        ''' does not meaningful.
        ''' If <paramref name="text"/> parameter contains null/nothing reference, it means parser should use
        ''' internal editor text or text inside the node.
        ''' <para>
        ''' If ProcessAutoComplete function returns no any completion code, it means, parser does not implement the 
        ''' capability. In this case the editor uses its own auto-complete implementation.
        ''' </para>
        ''' </remarks>
        Public Overrides Function ProcessAutoComplete(text As String, position As Point, ByRef code As String) As Boolean
            ' The base computes the completion text, which is then localized, so a completed
            ' keyword such as "End If" is inserted in the resource language; other completions
            ' pass through unchanged.
            Dim Result = MyBase.ProcessAutoComplete(text, position, code)
            LocalizeResword(code)
            Return Result
        End Function

        ''' <summary>
        ''' Rewrites reserved words the user typed into their canonical, localized form. Each run of
        ''' identifier-coloured characters is looked up in reswords. The token found is turned back
        ''' into text by its enum name and localized. When that differs from the typed text, a
        ''' replacement for the span is queued in operations.
        ''' </summary>
        Protected Overrides Sub SmartCapitalize(ByVal s As String, _
           colorData As StringItemInfo(), operations As ITextUndoList)


            Dim val As String
            Dim i As Integer
            Dim j As Integer
            Dim len As Integer = s.Length()
            Dim undo As TextUndo
            i = 0
            While i < len
                ' colorData is read once per character of s, so it must hold at least len entries.
                If colorData(i).Data = VbLexerToken.Identifier Then
                    j = i
                    ' j stops on the first non-identifier character after the run (or on the last
                    ' character), so val can include that one trailing character, usually a space.
                    ' For "if x", val is "if " with leadingSpaces = 0 and trailingSpaces = 1, and
                    ' the replacement is "If" plus one space.
                    While j < len - 1 And colorData(j).Data _
                       = VbLexerToken.Identifier
                        j += 1
                    End While
                    val = s.Substring(i, j - i + 1)
                    Dim o As Object
                    ' The key is lowered and trimmed to match InitReswords entries; a Nothing
                    ' result means the run is not a reserved word, and the run is skipped.
                    o = reswords(val.ToLower().Trim())

                    If o IsNot Nothing Then
                        Dim leadingSpaces As Integer = 0
                        Dim k As Integer = 0
                        For k = 0 To val.Length - 1
                            If val.Substring(k, 1) = " " Then
                                leadingSpaces += 1
                            Else
                                Exit For
                            End If
                        Next
                        Dim trailingSpaces As Integer = 0
                        For k = val.Length - 1 To 0 Step -1
                            If val.Substring(k, 1) = " " Then
                                trailingSpaces += 1
                            Else
                                Exit For
                            End If
                        Next

                        ' res comes from the token's enum name, not the typed word; typing "then"
                        ' gives "Then" before localizing.
                        Dim res As String = o.ToString()
                        ' The EndIf token name becomes "End If" before localizing; LocalizeResword
                        ' maps both that and "endif" to the EndIf resource.
                        If res.ToLower() = VbLexerToken.EndIf.ToString().ToLower() Then
                            res = VbLexerToken.End.ToString() & " " & VbLexerToken.If.ToString()
                        End If
                        LocalizeResword(res)

                        ' This is an ordinal comparison against the untrimmed val, which still has
                        ' its surrounding spaces. Those spaces are put back through
                        ' Space(leadingSpaces) and Space(trailingSpaces), so only the keyword text
                        ' itself changes.
                        If res <> val Then

                            ' Case-insensitive mode writes the localized keyword with the original
                            ' spaces around it; case-sensitive mode queues an entry whose text is
                            ' val itself, leaving the span as typed.
                            If Not CaseSensitive Then
                                undo = New TextUndo(i, j - i + 1, _
                                   Space(leadingSpaces) & res & Space(trailingSpaces))
                            Else
                                undo = New TextUndo(i, j - i + 1, _
                                   val)
                            End If

                            operations.Add(undo)
                        End If
                    End If
                    ' i moves to j, the character after the run, and the increment below steps
                    ' past it; that character was already included in val.
                    i = j
                End If

                i += 1
            End While
        End Sub


    End Class
    ''' <summary>
    ''' Completion repository used by MiniMacroParser; it differs from ReflectionRepository only in
    ''' the CanAddMember check below.
    ''' </summary>
    Class ReflectionRepositoryEx
        Inherits ReflectionRepository
        Public Sub New(ByVal caseSensitive As Boolean,
               ByVal syntaxTree As ISyntaxTree)

            MyBase.New(caseSensitive, syntaxTree)

        End Sub
        ''' <summary>
        ''' Determines whether the given member can add
        ''' to ilistmembers object.
        ''' </summary>
        ''' <param name="members"></param>
        ''' <param name="attributes"></param>
        ''' <param name="name"></param>
        ''' <param name="index"></param>
        ''' <param name="overloads"></param>
        ''' <returns></returns>
        Protected Overrides Function CanAddMember(ByVal members As IListMembers,
            ByVal attributes As MemberAttribute,
            ByVal name As String,
            ByVal index As Integer,
            ByVal [overloads] As Boolean) As Boolean
            ' Members with an empty name are never listed; every other member goes through the
            ' base rules.
            If name = "" Then
                Return False
            End If
            Return MyBase.CanAddMember(members, attributes, name, index, [overloads])

        End Function
    End Class
End Namespace
