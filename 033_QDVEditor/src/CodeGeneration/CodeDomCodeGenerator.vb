' Rewrites form source through CodeDom so that a component's event has a handler method and is
' wired up in the form's constructor. GetOrInsertEventhandler parses the text into a compile unit
' and takes its first type through FindFirstClass. It asks FindEventHandler for existing wiring
' and uses MethodContainsMethodInvocation to find the constructor that calls InitializeComponent.
' It then changes that type tree as needed and prints the whole unit back in the language held in
' langCode. GenerateCode is a separate path that round-trips text through Parser and Provider with
' Options.
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.IO

Namespace CodeGeneration
Friend Class CodeDomCodeGenerator

    Inherits CodeGenerator

    ''' <summary>
    ''' Language key compared with "VB.NET" for the VB-only cleanup, and passed to the loader both
    ''' when parsing and when printing the code back.
    ''' </summary>
    Private langCode As String

    Public Property Parser As ICodeParser
    Public Property Provider As CodeDomProvider
    Public Property Options As CodeGeneratorOptions

    ''' <summary>
    ''' Takes its options from GetDefaultOptions, so generated text gets C-style braces, tab indents
    ''' and no blank lines between members.
    ''' </summary>
    Public Sub New(parser As ICodeParser, provider As CodeDomProvider, langCode As String)
        Me.Options = GetDefaultOptions()
        Me.Parser = parser
        Me.Provider = provider
        Me.langCode = langCode
    End Sub

    Public Sub New(parser As ICodeParser, provider As CodeDomProvider, options As CodeGeneratorOptions, langCode As String)
        Me.Options = options
        Me.Parser = parser
        Me.Provider = provider
        Me.langCode = langCode
    End Sub

    ''' <summary>
    ''' Operation is always Insert and the cursor is 0, even when the handler already exists.
    ''' UserData carries either the found handler name or the newly created one, and FinalCode is
    ''' the whole regenerated file.
    ''' </summary>
    Public Overrides Function GetOrInsertEventhandler(origSrcCode As String, component As EventTargetDescriptor, [event] As System.ComponentModel.EventDescriptor) As CodeGeneratorResult
        Dim result As New CodeGeneratorResult
        result.OriginalCode = origSrcCode
        result.FinalCode = origSrcCode
        result.CursorPositionAbsolute = 0
        result.Operation = CodeGeneratorOperation.Insert

        Dim cu As CodeCompileUnit = FormEditorLoader.CodeDomHostLoader.GetCodeCompileUnit(origSrcCode, Me.langCode)
        Dim t As CodeTypeDeclaration = FindFirstClass(cu) '//assume that form class is the first Class defined in file->brittle, but good enough
        t.IsPartial = True '//forms make sure it is partial
        Dim eventHandlerExists As Boolean = False
        Dim eventHandlerName As String = ""
        ' Nothing means no matching wiring was found in the first constructor, or the wiring's
        ' listener was not an object creation; in both cases a new handler is generated below.
        eventHandlerName = FindEventHandler(t, component.Name, [event].DisplayName)
        If eventHandlerName IsNot Nothing Then
            eventHandlerExists = True
        Else
            eventHandlerExists = False
            eventHandlerName = ""
        End If

        '//Get Constructor (in which place we will insert the eventhandler) - Attention: It must be "InitializeComponent" for all forms
        Dim ctor As CodeConstructor = Nothing
        Dim containsInitializeComponent As Boolean = False
        ' Stops at the first constructor that calls InitializeComponent. When none does, ctor
        ' keeps the last constructor seen and the call is appended to it. Type names are compared
        ' exactly, so only plain CodeConstructor members count.
        For Each ctorObject In t.Members
            If ctorObject.GetType().Name = "CodeConstructor" Then
                ctor = DirectCast(ctorObject, CodeConstructor)
                containsInitializeComponent = MethodContainsMethodInvocation(ctor, "InitializeComponent")
                If containsInitializeComponent Then Exit For
            End If
        Next
        '//1.3 Insert Constructor if required
        If ctor Is Nothing Then
            ctor = New CodeConstructor
            ctor.Name = ".ctor"
            ctor.Attributes = MemberAttributes.Public
            t.Members.Add(ctor)
        End If

        '//1.3 Insert method call "InitializeComponent" if required
        If Not containsInitializeComponent Then
            Dim thisRef As CodeExpression = New CodeThisReferenceExpression()
            Dim methodRef As New CodeMethodReferenceExpression(thisRef, "InitializeComponent")
            Dim invokeMethodeExpr As New CodeMethodInvokeExpression(methodRef)    '//create invoke expression for method "InitializeComponent"
            Dim statementOfMethodeExpr As New CodeExpressionStatement()
            statementOfMethodeExpr.Expression = invokeMethodeExpr
            ctor.Statements.Add(statementOfMethodeExpr)     '//add invoke expression with method "InitializeComponent" to constructor
        End If

        '//For VB.NET - we must remove "New" => target, we need only "InitializeComponent()"
        If langCode = "VB.NET" Then
            If ctor.Statements.Count > 0 Then
                Dim stm As CodeStatement = ctor.Statements(0)
                If TypeOf (stm) Is CodeExpressionStatement Then
                    Dim expr As CodeExpression = DirectCast(stm, CodeExpressionStatement).Expression
                    ' Only statement 0 is examined, and it is dropped only when it is a call whose
                    ' method name is exactly New. A freshly created constructor starts with
                    ' InitializeComponent, so it is left alone.
                    If (TypeOf (expr) Is CodeMethodInvokeExpression) AndAlso (DirectCast(expr, CodeMethodInvokeExpression).Method.MethodName = "New") Then
                        ctor.Statements.RemoveAt(0)
                    End If
                End If
            End If
        End If

        '//1.4 Insert eventhandler if required
        If Not eventHandlerExists Then

            Dim mainEventHandlerName As String
            Dim [loop] As Boolean
            Dim count As Integer

            '//1.4.1 Create method for eventhandler    
            '//Use name <component>_<eventname> (<component>_<eventname>1, <component>_<eventname>2,... if <component>_<eventname>1 exists).      

            mainEventHandlerName = component.Name & "_" & [event].DisplayName
            [loop] = False
            count = 1
            ' Tries <component>_<event> first, then appends 1, 2, ... until no method has that
            ' name. For button1 and Click, with button1_Click and button1_Click1 present, the loop
            ' tests button1_Click, then button1_Click1, and settles on button1_Click2. Only
            ' members whose runtime type is exactly CodeMemberMethod or CodeEntryPointMethod are
            ' compared, so fields, properties and constructors never block a name.
            While Not [loop]
                Dim nameExists As Boolean = False
                For Each member In t.Members
                    Dim memberType As String = member.GetType().Name
                    Dim memberName As String = ""
                    If memberType = "CodeMemberMethod" Then
                        memberName = DirectCast(member, CodeMemberMethod).Name
                    ElseIf memberType = "CodeEntryPointMethod" Then
                        memberName = DirectCast(member, CodeEntryPointMethod).Name
                    End If
                    If memberName = mainEventHandlerName Then
                        nameExists = True
                    End If
                Next
                If nameExists Then
                    mainEventHandlerName = component.Name & "_" & [event].DisplayName & count
                    count += 1
                Else
                    [loop] = True
                End If
            End While

            Dim method As New CodeMemberMethod
            method.Name = mainEventHandlerName
            ' The handler always gets the (Object, EventArgs) signature and is wired through
            ' System.EventHandler, whatever delegate type the event itself declares.
            Dim sender As New CodeParameterDeclarationExpression("System.Object", "sender")
            Dim args As New CodeParameterDeclarationExpression("System.EventArgs", "e")
            method.Parameters.Add(sender)
            method.Parameters.Add(args)
            '//1.4.2 Add method to Type
            t.Members.Add(method)



            '//1.4.3 Create delegate for eventhandler und set eventhandler for eventregistration
            Dim createDeleg As New CodeDelegateCreateExpression(New CodeTypeReference("System.EventHandler"), New CodeThisReferenceExpression(), mainEventHandlerName)

            '//1.4.4 Add eventsubscribing to Constructor    
            Dim statement1 As New CodeVariableReferenceExpression()
            statement1.VariableName = component.Name
            Dim eventExt As New CodeEventReferenceExpression(statement1, [event].DisplayName)
            ' The target and name given here are replaced on the next line by an event reference
            ' whose target is a variable named after the component, so the event is attached on
            ' the component and not on the form instance.
            Dim attachEvent As New CodeAttachEventStatement(New CodeThisReferenceExpression(), [event].DisplayName, createDeleg)
            '//so now we know the CodeEventReferenceExpression:
            attachEvent.Event = eventExt
            'then add the statement, we do this for all events,
            'but you should create the CodeEventReferenceExpression or get the existing
            ctor.Statements.Add(attachEvent)

            ctor.Attributes = MemberAttributes.Public

            '//For C#: Use the Current syntax - e.g. label1.click += Label1_Click;
            For Each statement In ctor.Statements
                If statement.GetType().Name = "CodeAttachEventStatement" Then
                    Dim eventAttachStmt As CodeAttachEventStatement = DirectCast(statement, CodeAttachEventStatement)
                    If TypeOf (eventAttachStmt.Listener) Is CodeObjectCreateExpression Then
                        Dim c = DirectCast(DirectCast(eventAttachStmt.Listener, CodeObjectCreateExpression).Parameters(0), CodeMethodReferenceExpression)
                        Dim crea As New CodeDelegateCreateExpression(New CodeTypeReference("System.EventHandler"), New CodeThisReferenceExpression, c.MethodName)
                        eventAttachStmt.Listener = crea
                    End If
                End If
            Next

            eventHandlerName = mainEventHandlerName
        End If

        Dim sb As String = FormEditorLoader.CodeDomHostLoader.GetCode(Me.langCode, cu)

        ' When the output contains "Imports", it is cut to start at the first occurrence of that
        ' word, dropping whatever was printed before it. Text without the word is kept whole.
        If sb.Contains("Imports") Then
            sb = sb.Substring(sb.IndexOf("Imports"))
        End If
        result.FinalCode = sb
        result.UserData = eventHandlerName

        Return result
    End Function

    ''' <summary>
    ''' Indexes position 0 of both the namespace and the type collections, so a unit without a
    ''' namespace or without types raises an out-of-range exception.
    ''' </summary>
    Protected Overridable Function FindFirstClass(ccu As CodeCompileUnit) As CodeTypeDeclaration
        '//If the compilationUnit is a form, then we can assume the form class is the first class defined 
        Return ccu.Namespaces(0).Types(0)
    End Function

    ''' <summary>
    ''' Searches only the first constructor of the type and returns the handler name from the first
    ''' attach statement that matches both the event name and the owner variable. The event's target
    ''' must be a variable reference, or DirectCast throws. It also sets that constructor to Public,
    ''' and this change carries into the regenerated code.
    ''' </summary>
    Protected Overridable Function FindEventHandler(t As CodeTypeDeclaration, eventOwnerName As String, eventName As String) As String
        Dim eventHandlerName As Object = Nothing
        Dim ctor As CodeConstructor = Nothing
        Dim eventWiringFound As Boolean = False
        For Each ctorObject In t.Members
            If ctorObject.GetType().Name = "CodeConstructor" Then
                ctor = DirectCast(ctorObject, CodeConstructor)
                ctor.Attributes = MemberAttributes.Public
                For Each ctorstmt In ctor.Statements
                    If ctorstmt.GetType().Name = "CodeAttachEventStatement" Then

                        Dim cur As CodeAttachEventStatement = DirectCast(ctorstmt, CodeAttachEventStatement)
                        If cur.Event.EventName = eventName AndAlso DirectCast(cur.Event.TargetObject, CodeVariableReferenceExpression).VariableName = eventOwnerName Then
                            eventWiringFound = True
                            If TypeOf (cur.Listener) Is CodeObjectCreateExpression Then
                                eventHandlerName = DirectCast(DirectCast(cur.Listener, CodeObjectCreateExpression).Parameters(0), CodeMethodReferenceExpression).MethodName
                            End If
                            Exit For
                        End If
                    End If
                Next
                Exit For
            End If
        Next

        If Not eventWiringFound Then eventHandlerName = Nothing
        Return CType(eventHandlerName, String)
    End Function

    '//CAUTION: This comparison works don't work for everything. It can be too sloppy!
    Protected Overridable Function MethodContainsMethodInvocation(callingMethod As CodeMemberMethod, invokedMethodName As String) As Boolean
        ' Checks only top-level expression statements and compares method names alone, so targets,
        ' arguments and calls nested in other statements are ignored; other.InitializeComponent()
        ' would also count.
        For Each stmt In callingMethod.Statements
            If stmt.GetType().Name = "CodeExpressionStatement" Then
                Dim exprStmt As CodeExpressionStatement = DirectCast(stmt, CodeExpressionStatement)
                If TypeOf (exprStmt.Expression) Is CodeMethodInvokeExpression Then
                    Dim methodInvocation As CodeMethodInvokeExpression = DirectCast(exprStmt.Expression, CodeMethodInvokeExpression)
                    If methodInvocation.Method.MethodName = invokedMethodName Then Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Parses all of reader and prints it with Options. It then closes the reader and flushes and
    ''' closes the writer, so the caller can use neither afterwards.
    ''' </summary>
    Public Overridable Sub GenerateCode(reader As TextReader, writer As TextWriter)
        '//This will do a round trip of the code, which found endings should be fixed
        Dim ccu As CodeCompileUnit = Parser.Parse(reader)
        Provider.GenerateCodeFromCompileUnit(ccu, writer, Options)
        reader.Close()
        writer.Flush()
        writer.Close()
    End Sub

    Protected Overridable Function GetDefaultOptions() As CodeGeneratorOptions
        Dim options As New CodeGeneratorOptions
        options.BracingStyle = "C"
        options.BlankLinesBetweenMembers = False
        options.IndentString = vbTab
        Return options
    End Function


End Class
End Namespace
