Imports Mono.Cecil
Imports Mono.Cecil.Cil
Imports Mono.Cecil.Rocks
Imports Mono.Collections.Generic
Imports System.IO

Public Class AssemblyInjector

    ''' <summary>
    ''' Reads the compiled macro, adds a cancellation check after every call in the methods of
    ''' non-"My." types, and loads the rewritten image from memory. The rewritten module is only
    ''' written to a stream, so the file on disk keeps its original code.
    ''' </summary>
    Public Shared Function InjectCancellationChecks(ByVal origAssemblyPath As String) As Reflection.Assembly

        Dim assembly As Reflection.Assembly = Nothing

        Dim assemblyPath As String = origAssemblyPath

        Dim readerParams As ReaderParameters = New ReaderParameters With {
            .ReadWrite = True
        }

        Using mainModule = ModuleDefinition.ReadModule(assemblyPath, readerParams)
            ' The flag is a static field added to QDV_Macro.Startup. Nothing in this file
            ' assigns it, and while it holds a default token IsCancellationRequested is false,
            ' so execution continues normally.
            Dim cancellationFlag As FieldDefinition = CreateCancellationFlag(mainModule)
            Dim cancellationMethod As MethodDefinition = CreateCancellationMethod(mainModule)
            ' Module.Types holds only top-level types, so methods of nested types get no
            ' checks.
            For Each item As TypeDefinition In mainModule.Types
                ' Types in the Visual Basic "My" namespace are left unchanged.
                If Not item.FullName.StartsWith("My.") Then
                    For Each m As MethodDefinition In item.Methods
                        InjectCancellationChecks(m, cancellationFlag)
                    Next
                End If
            Next
            Using injectedModuleStream = New MemoryStream()
                mainModule.Write(injectedModuleStream)
                assembly = Reflection.Assembly.Load(injectedModuleStream.ToArray())
            End Using
        End Using

        Return assembly
    End Function

    ''' <summary>
    ''' After each call outside a finally or filter handler, this inserts: ldsflda flag, call
    ''' IsCancellationRequested, brfalse to a nop, an optional pop, an optional ldloc, ret, and
    ''' the nop. FixReturns then routes every ret through one exit.
    ''' </summary>
    Private Shared Sub InjectCancellationChecks(ByVal method As MethodDefinition, ByVal cancelFlag As FieldDefinition)

        'Do nothing for constructors
        If Not method.IsConstructor AndAlso method.Body IsNot Nothing Then

            ' SimplifyMacros turns short branches into long forms, so the inserted code cannot
            ' push a short branch past its byte range. OptimizeMacros shortens them again at
            ' the end.
            method.Body.SimplifyMacros()
            Dim body = method.Body
            Dim bodyIl = body.GetILProcessor()

            ' This local is never stored to. It only supplies a value of the return type for
            ' the early ret.
            Dim returnVar As VariableDefinition = Nothing
            If method.ReturnType IsNot method.Module.TypeSystem.Void Then
                returnVar = New VariableDefinition(method.ReturnType)
                method.Body.Variables.Add(returnVar)
            End If

            ' Calls are collected first because inserting into the instruction list while
            ' enumerating it would change the collection mid-loop. Their offsets are still the
            ' ones read from the file at this point, which IsInsideFinallyOrFilterBlock
            ' depends on.
            Dim methodCalls = New List(Of Instruction)()
            For Each inst As Instruction In method.Body.Instructions
                Select Case inst.OpCode.Code
                    ' A calli operand is a call site, not a MethodReference. For calli, the
                    ' TryCast below yields Nothing and no pop is inserted.
                    Case Code.Call, Code.Calli, Code.Callvirt
                        'Don't process CALL instructions if they are contained in a FINALLY or FILTER block
                        If Not IsInsideFinallyOrFilterBlock(inst, method) Then
                            methodCalls.Add(inst)
                        End If
                End Select
            Next

            For Each callInst As Instruction In methodCalls
                Dim refInst As Instruction = callInst

                'get the shared cancellation flag
                Dim getFieldInst As Instruction = bodyIl.Create(OpCodes.Ldsflda,
                                                                method.Module.ImportReference(cancelFlag))
                ' The address is loaded because IsCancellationRequested is an instance member
                ' of a structure. Calling it on the address reads the field itself.
                bodyIl.InsertAfter(refInst, getFieldInst)
                refInst = getFieldInst

                Dim testFlagMethod = method.Module.ImportReference(
                    GetType(Threading.CancellationToken).GetMethod("get_IsCancellationRequested"))
                'Create a call to cancellation flag
                Dim CallGetFlagInst As Instruction = bodyIl.Create(OpCodes.Call, testFlagMethod)
                bodyIl.InsertAfter(refInst, CallGetFlagInst)
                refInst = CallGetFlagInst

                'Create a GoFalse Instruction like that (GoFalse M): Goes to method call M if the cancellation flag is false to avoid the cancellation insertion
                Dim goMethodInst As Instruction = bodyIl.Create(OpCodes.Nop)
                Dim goFalseInst As Instruction = bodyIl.Create(OpCodes.Brfalse, goMethodInst)
                bodyIl.InsertAfter(refInst, goFalseInst)
                refInst = goFalseInst

                'Remove return value
                Dim calledMethod = TryCast(callInst.Operand, MethodReference)
                ' The called method's result is dropped so that only the dummy return value,
                ' if any, is on the stack at the inserted ret.
                If calledMethod IsNot Nothing AndAlso calledMethod.ReturnType IsNot method.Module.TypeSystem.Void Then
                    Dim popInst As Instruction = bodyIl.Create(OpCodes.Pop)
                    bodyIl.InsertAfter(refInst, popInst)
                    refInst = popInst
                End If

                'Push the dummy return value on the stack, because the return instruction will pop it
                If returnVar IsNot Nothing Then
                    Dim LoadDefaultVarInst As Instruction = bodyIl.Create(OpCodes.Ldloc, returnVar)
                    bodyIl.InsertAfter(refInst, LoadDefaultVarInst)
                    refInst = LoadDefaultVarInst
                End If

                'Exit the method if cancel flag is true
                Dim retInst As Instruction = bodyIl.Create(OpCodes.Ret)
                bodyIl.InsertAfter(refInst, retInst)
                refInst = retInst


                'nop instruction thats also the target for BrFalse Instruction
                Dim assignVarInst = goMethodInst
                ' The nop goes in last so that brfalse skips the cancel path and lands on the
                ' instruction that originally followed the call.
                bodyIl.InsertAfter(refInst, assignVarInst)
                refInst = assignVarInst

            Next
            ' This must run after all insertions so the rets added above are rewritten too.
            FixReturns(method)
            method.Body.OptimizeMacros()
        End If
    End Sub


    ''' <summary>
    ''' Determines if a method call that occurs within a method body is executed inside a FINALLY or FILTER block.
    ''' </summary>
    ''' <param name="instruction">The <see cref="Instruction"/> to be looked for.</param>
    ''' <param name="method">The <see cref="MethodDefinition"/> containing the method body to be examined.</param>
    Private Shared Function IsInsideFinallyOrFilterBlock(ByVal instruction As Instruction, ByVal method As MethodDefinition) As Boolean
        For Each handler As ExceptionHandler In method.Body.ExceptionHandlers
            Select Case handler.HandlerType
                Case ExceptionHandlerType.Finally, ExceptionHandlerType.Filter
                    ' Offsets are compared as read from the module. This runs before any
                    ' instruction is inserted.
                    If instruction.Offset >= handler.HandlerStart.Offset AndAlso instruction.Offset <= handler.HandlerEnd.Offset Then
                        Return True
                    End If
                    If handler.HandlerType = ExceptionHandlerType.Filter AndAlso handler.FilterStart IsNot Nothing AndAlso
                       instruction.Offset >= handler.FilterStart.Offset AndAlso instruction.Offset < handler.HandlerStart.Offset Then
                        Return True
                    End If
            End Select
        Next

        Return False
    End Function

    Private Shared Function CreateCancellationFlag(ByVal mainModule As ModuleDefinition) As FieldDefinition
        ' Without a QDV_Macro.Startup type, no field is created and Nothing is returned.
        Dim startupType = mainModule.Types.SingleOrDefault(Function(t) t.FullName = "QDV_Macro.Startup")

        If startupType Is Nothing Then Return Nothing

        ' The fixed suffix keeps the name apart from fields declared in the macro. The field
        ' is static and visible only inside the assembly.
        Dim str As FieldDefinition = New FieldDefinition("CancellationToken_BC85DAB719FD4C4189EA49EC37567434",
                                                         FieldAttributes.Static Or FieldAttributes.Assembly,
                                                         mainModule.ImportReference(GetType(Threading.CancellationToken)))

        'Add the cancellation flag to the Startup Type
        startupType.Fields.Add(str)

        Return str
    End Function

    ''' <summary>
    ''' Adds a static, assembly-internal method to the Startup type. Returns Nothing when that
    ''' type is absent.
    ''' </summary>
    Private Shared Function CreateCancellationMethod(ByVal mainModule As ModuleDefinition) As MethodDefinition
        Dim startupType = mainModule.Types.SingleOrDefault(Function(t) t.FullName = "QDV_Macro.Startup")

        If startupType Is Nothing Then Return Nothing

        Dim method As MethodDefinition = New MethodDefinition("ThrowCancelException_BC85DAB719FD4C4189EA49EC37567434",
                                                              MethodAttributes.Static Or MethodAttributes.Assembly,
                                                              mainModule.TypeSystem.Void)

        Dim iLProcessor As ILProcessor = method.Body.GetILProcessor()

        'Create the ThrowException Instructions
        Dim loadStrInst As Instruction = iLProcessor.Create(OpCodes.Ldstr, "Macro was canceled!")
        method.Body.Instructions.Insert(0, loadStrInst)

        Dim throwInst As Instruction = iLProcessor.Create(OpCodes.Throw)
        iLProcessor.InsertAfter(loadStrInst, throwInst)

        Dim retInst As Instruction = iLProcessor.Create(OpCodes.Ret)
        iLProcessor.InsertAfter(throwInst, retInst)

        'Add the throw exception method directly to the Startup Type
        startupType.Methods.Add(method)

        Return method
    End Function

    ''' <summary>
    ''' Gives the method a single exit at the end. For void, one ret is appended and every
    ''' earlier ret becomes a leave to it. Otherwise each earlier ret becomes stloc into a new
    ''' local plus a leave to an appended "ldloc; ret". Example: [A, ret] becomes [A, stloc v,
    ''' leave L, L: ldloc v, ret].
    ''' </summary>
    Private Shared Function FixReturns(ByVal method As MethodDefinition) As Instruction

        Dim body = method.Body
        Dim bodyIl = body.GetILProcessor()

        If method.ReturnType Is method.Module.TypeSystem.Void Then
            Dim r = bodyIl.Create(OpCodes.Ret)
            body.Instructions.Add(r)

            ' Count - 2 excludes the ret that was just appended.
            For i = 0 To body.Instructions.Count - 2
                Dim inst = body.Instructions(i)
                If inst.OpCode <> OpCodes.Ret Then Continue For

                inst.OpCode = OpCodes.Leave
                inst.Operand = r
            Next
            Return r
        Else
            Dim returnVariable = New VariableDefinition(method.ReturnType)
            body.Variables.Add(returnVariable)
            Dim ret = bodyIl.Create(OpCodes.Ldloc, returnVariable)
            body.Instructions.Add(ret)
            body.Instructions.Add(bodyIl.Create(OpCodes.Ret))
            Dim i As Integer = 0
            ' The bound is re-read each pass because insertions grow the list. Count - 3
            ' excludes the appended ldloc and ret.
            Do While i <= body.Instructions.Count - 3
                Dim inst = body.Instructions(i)
                If inst.OpCode = OpCodes.Ret Then
                    inst.OpCode = OpCodes.Stloc
                    inst.Operand = returnVariable

                    bodyIl.InsertAfter(inst, bodyIl.Create(OpCodes.Leave, ret))
                    ' Skips the leave that was just inserted.
                    i += 1
                End If
                i += 1
            Loop
            Return ret
        End If
    End Function

    ''' <summary>
    ''' Writes the module back to the same file with an extra reference to an assembly named
    ''' "LorsaTro .NET", version 0.0.0.1.
    ''' </summary>
    Public Shared Sub MarkIxdazaMacroAssemblyForRecompilation(ByVal assemblyPath As String)
        'Add a false assembly reference to be sure to recompile the assembly next startup
        Dim readerParams As ReaderParameters = New ReaderParameters With {
            .ReadWrite = True
        }

        Using mainModule = ModuleDefinition.ReadModule(assemblyPath, readerParams)
            Dim falseAssemblyRef As New AssemblyNameReference("LorsaTro .NET", New Version(0, 0, 0, 1))
            mainModule.AssemblyReferences.Add(falseAssemblyRef)
            mainModule.Write()
        End Using
    End Sub

    ''' <summary>
    ''' Returns only the referenced assembly names, without versions, in module order.
    ''' </summary>
    Public Shared Function GetAssemblyReferences(ByVal assemblyPath As String) As IList(Of String)

        Dim refs As New List(Of String)

        Dim readerParams As ReaderParameters = New ReaderParameters With {
            .ReadWrite = True
        }

        Using mainModule = ModuleDefinition.ReadModule(assemblyPath, readerParams)


            For Each anRef As AssemblyNameReference In mainModule.AssemblyReferences
                refs.Add(anRef.Name)
            Next

        End Using
        Return refs
    End Function
End Class
