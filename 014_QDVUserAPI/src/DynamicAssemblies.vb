' Loads macro assemblies from raw bytes, caches them for the whole process by content checksum,
' and runs a named entry method on a late-bound instance of a startup class. GetOrCreateAssembly
' fills the shared AssemblyInstances dictionary through CacheAssembly. The AssemblyResolve
' handler, registered by RunCompiledMacro, reads that same dictionary to find satellite resource
' assemblies next to a cached parent or embedded in it. RunCompiledMacro and RunCompiledMiniMacro
' push the assembly name onto the proxy's executing-macro stack, force silent mode and forward the
' instance's Tick event, then restore the flags and pop the stack in Finally blocks.
' ReferencedAssembliesAreOK and AnalyzeExecutionError let callers check an assembly before running
' it and classify a failure afterwards.
Imports System.Reflection
Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports QDVUserAPI.My.Resources

Friend Class DynamicAssemblies
    ''' <summary>
    ''' Supplies the QdvProxy and the cancellation token used by the instance run methods; the
    ''' Shared loading methods do not use it.
    ''' </summary>
    Private ReadOnly executionContextProvider As QDVUserAPI.IExecutionContextProvider


#Region "Cached assemblies"

    ''' <summary>
    ''' Cache entry; CreationTime is when the entry was cached, not the file's timestamp, and
    ''' DllFileFullPath may be a virtual "parent@resource" path for an embedded satellite.
    ''' </summary>
    Private Class AssemblyInstanceInfo

        Public Property Assembly As Assembly
        Public Property DllFileFullPath As String
        Public Property DllCrc As String
        Public Property CreationTime As DateTime

    End Class

    ''' <summary>
    ''' Shared cache keyed by checksum string, so two paths with identical bytes share one loaded
    ''' assembly and keep the path of whichever was stored first; nothing here removes entries.
    ''' </summary>
    Private Shared ReadOnly Property AssemblyInstances As New System.Collections.Generic.Dictionary(Of String, AssemblyInstanceInfo)

#End Region


#Region "Properties"
    Private ReadOnly Property QdvProxy As QdvProxy
        Get
            Return executionContextProvider.QdvProxy
        End Get
    End Property
#End Region


#Region "Constructor"

    Public Sub New(ByVal callingContextProvider As QDVUserAPI.IExecutionContextProvider)
        Me.executionContextProvider = callingContextProvider
    End Sub

#End Region


#Region "dll methods"


#Region "GetOrCreateAssembly"

    ''' <summary>
    ''' Loads the file's bytes rather than the file, so the DLL on disk stays unlocked.
    ''' FirstLoadInThisSession is True when the bytes were newly loaded, or on a cache hit that is
    ''' older than another entry cached for the same path. Example: A.dll with checksum X is loaded
    ''' at 10:00, edited and loaded as checksum Y at 10:05, then reverted to X; the X entry is
    ''' returned with the flag True because the Y entry for that path is newer.
    ''' </summary>
    Public Shared Function GetOrCreateAssembly(ByVal DLLFileFullPath As String, ByRef FirstLoadInThisSession As Boolean) As Assembly

        FirstLoadInThisSession = False
        ' The content is hashed before any cache lookup, so a missing or unreadable file throws
        ' here.
        Dim crc As String = GetChecksum(DLLFileFullPath)
        Dim assyInfo As AssemblyInstanceInfo = Nothing
        Dim assy As Assembly = Nothing
        If AssemblyInstances.TryGetValue(crc, assyInfo) Then
            If CBool(ExistsNewerAssembly(DLLFileFullPath, assyInfo.CreationTime)) Then
                FirstLoadInThisSession = True
            End If
            assy = assyInfo.Assembly
        Else
            Dim dllContentBytes = File.ReadAllBytes(DLLFileFullPath)
            ' A .pdb with the same base name beside the DLL is loaded with it, so symbols are
            ' available for the in-memory assembly.
            Dim pdbFile = System.IO.Path.ChangeExtension(DLLFileFullPath, ".pdb")
            If File.Exists(pdbFile) Then
                Dim symbols = File.ReadAllBytes(pdbFile)
                assy = System.Reflection.Assembly.Load(dllContentBytes, symbols)
            Else
                assy = System.Reflection.Assembly.Load(dllContentBytes)
            End If
            ' Reached only on a cache miss, so the Dictionary.Add inside CacheAssembly never meets
            ' a duplicate key from this path.
            CacheAssembly(assy, DLLFileFullPath, crc)
            FirstLoadInThisSession = True
        End If
        Return assy

    End Function

    ''' <summary>
    ''' Stream variant used for embedded satellites: copies the whole stream into memory, keys the
    ''' cache with the common checksum helper, and records the virtual path so ExistsNewerAssembly
    ''' can compare entries from the same resource; no symbols are loaded.
    ''' </summary>
    Private Shared Function GetOrCreateAssembly(stream As Stream, virtualDLLFileFullPath As String, ByRef FirstLoadInThisSession As Boolean) As Assembly

        FirstLoadInThisSession = False
        Dim dllContentBytes As Byte()
        Using ms As New MemoryStream()
            stream.CopyTo(ms)
            dllContentBytes = ms.ToArray()
        End Using
        Dim dllCrc As String = LorsaTro.Common.CommonUtility.GetChecksum(dllContentBytes)
        Dim assyInfo As AssemblyInstanceInfo = Nothing
        Dim assy As Assembly = Nothing
        If AssemblyInstances.TryGetValue(dllCrc, assyInfo) Then
            If CBool(ExistsNewerAssembly(virtualDLLFileFullPath, assyInfo.CreationTime)) Then
                FirstLoadInThisSession = True
            End If
            assy = assyInfo.Assembly
        Else
            Dim diskAssembly = System.Reflection.Assembly.Load(dllContentBytes)
            CacheAssembly(diskAssembly, virtualDLLFileFullPath, dllCrc)
            FirstLoadInThisSession = True
            assy = diskAssembly
        End If
        Return assy

    End Function

#End Region


#Region "GetChecksum"

    ''' <summary>
    ''' Returns the SHA-1 of the file content as 40 uppercase hex digits: BitConverter yields
    ''' "A1-B2-...", and removing the hyphens leaves "A1B2...".
    ''' </summary>
    Private Shared Function GetChecksum(ByVal FileName As String) As String
        Using stream As FileStream = File.OpenRead(FileName)
            Dim sha As New System.Security.Cryptography.SHA1Managed()
            Return BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", String.Empty)
        End Using
    End Function

#End Region


#Region "ExistsNewerAssembly"

    ''' <summary>
    ''' True when any cache entry with the same path (culture-aware, case-insensitive) was cached
    ''' later than timeToCompare; the return type is untyped Object, hence CBool at the call sites.
    ''' </summary>
    Private Shared Function ExistsNewerAssembly(ByVal dllFullFile As String, timeToCompare As DateTime)
        Return AssemblyInstances.Values.Any(Function(i) i.DllFileFullPath.Equals(dllFullFile, StringComparison.CurrentCultureIgnoreCase) _
                                                        AndAlso timeToCompare < i.CreationTime)
    End Function

#End Region


#Region "CacheAssembly"

    ''' <summary>
    ''' Stamps the entry with the current local time; Add throws if the checksum is already a key,
    ''' so callers must look it up first.
    ''' </summary>
    Private Shared Sub CacheAssembly(assembly As System.Reflection.Assembly, dllFullFile As String, crc As String)
        Dim assyInfo As New AssemblyInstanceInfo()
        assyInfo.Assembly = assembly
        assyInfo.CreationTime = DateTime.Now
        assyInfo.DllCrc = crc
        assyInfo.DllFileFullPath = dllFullFile
        AssemblyInstances.Add(crc, assyInfo)
    End Sub

#End Region

    ''' <summary>
    ''' Returns False when the assembly references any blocked name (trimmed, case-insensitive), or
    ''' references a DLL that also sits in the application startup folder with a different version;
    ''' the listed API names skip that version check, and an assembly with no references passes.
    ''' </summary>
    Public Shared Function ReferencedAssembliesAreOK(ByVal ParentAssembly As System.Reflection.Assembly) As Boolean

        Dim refAssyNames As New List(Of AssemblyReference)
        Dim assyName As AssemblyName = Nothing
        For Each assyName In ParentAssembly.GetReferencedAssemblies()
            Dim refInfo As New AssemblyReference
            refInfo.Name = assyName.Name
            refInfo.FullName = assyName.FullName
            refInfo.Version = assyName.Version
            refAssyNames.Add(refInfo)
        Next

        If refAssyNames.Count > 0 Then
            For Each refAssyName As AssemblyReference In refAssyNames
                If refAssyName.Name.Trim.ToLower = "lorsatroapi" Then
                    Return False
                ElseIf refAssyName.Name.Trim.Equals("SpreadsheetGear2012.Core", StringComparison.OrdinalIgnoreCase) Then
                    Return False
                ElseIf refAssyName.Name.Trim.Equals("SpreadsheetGear2012.Drawing", StringComparison.OrdinalIgnoreCase) Then
                    Return False
                ElseIf refAssyName.Name.Trim.Equals("SpreadsheetGear2012.Windows.Forms", StringComparison.OrdinalIgnoreCase) Then
                    Return False
                ElseIf refAssyName.Name.Trim.ToLower <> "qdvuserapi" AndAlso refAssyName.Name.Trim.ToLower <> "lorsatroapi" AndAlso refAssyName.Name.Trim.ToLower <> "qdv.commonapi" AndAlso refAssyName.Name.Trim.ToLower <> "qdv.userapi" AndAlso IO.File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\" & refAssyName.Name.Trim & ".dll") Then
                    ' GetAssemblyName reads the manifest only, without loading that DLL into the
                    ' domain.
                    Dim qdvAssyName As AssemblyName = AssemblyName.GetAssemblyName(LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\" & refAssyName.Name.Trim & ".dll")
                    If Not qdvAssyName.Version.Equals(refAssyName.Version) Then
                        Return False
                    End If
                End If
            Next
        End If
        Return True

    End Function

    ''' <summary>
    ''' Classifies a macro failure. When an inner exception exists it supplies both the message and
    ''' the type tests, since reflection Invoke wraps the macro's own exception in a
    ''' TargetInvocationException. Example: a wrapper around MissingMethodException gives the inner
    ''' message, IsMissingAssembly True and TypeWasChanged False; any unlisted type leaves both
    ''' flags False.
    ''' </summary>
    Public Shared Function AnalyzeExecutionError(ByVal ex As Exception) As ExecutionErrorInfo
        Dim res As New ExecutionErrorInfo()
        res.Exception = ex
        res.ErrorMessage = ex.Message
        res.IsMissingAssembly = False
        res.TypeWasChanged = False
        If Not IsNothing(ex.InnerException) Then
            res.ErrorMessage = ex.InnerException.Message

            If TypeOf ex.InnerException Is IO.FileLoadException Then
                res.IsMissingAssembly = True
            ElseIf TypeOf ex.InnerException Is MissingMethodException OrElse TypeOf ex.InnerException Is MissingMemberException Then
                res.IsMissingAssembly = True
            ElseIf TypeOf ex.InnerException Is TypeLoadException Then
                res.TypeWasChanged = True
            End If
        Else
            res.ErrorMessage = ex.Message

            If TypeOf ex Is IO.FileLoadException Then
                res.IsMissingAssembly = True
            ElseIf TypeOf ex Is MissingMethodException OrElse TypeOf ex Is MissingMemberException Then
                res.IsMissingAssembly = True
            ElseIf TypeOf ex Is TypeLoadException Then
                res.TypeWasChanged = True
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Copy of each referenced AssemblyName; the check reads only Name and Version.
    ''' </summary>
    Private Structure AssemblyReference
        Public Name As String
        Public FullName As String
        Public Version As Version
    End Structure


    ''' <summary>
    ''' Result of AnalyzeExecutionError; Exception keeps the outer exception even when ErrorMessage
    ''' comes from the inner one.
    ''' </summary>
    Class ExecutionErrorInfo
        Property Exception As Exception
        Property ErrorMessage As String
        Property IsMissingAssembly As Boolean
        Property TypeWasChanged As Boolean
    End Class


#Region "RunCompiledMacro"

    ''' <summary>
    ''' Runs entryMethodName on a new instance of startupClassName and returns its result. It
    ''' returns Nothing when an event macro is skipped because events are disabled. With silent
    ''' True, a failure propagates after the flags are restored; otherwise it is shown in a message
    ''' box.
    ''' </summary>
    Public Function RunCompiledMacro(assy As System.Reflection.Assembly, ByVal startupClassName As String, ByVal entryMethodName As String, ByVal parameters() As Object,
                                     macroKind As MacroKind, ByVal silent As Boolean, assemblyDllHintPath As String) As Object


        Dim result As Object
        If Me.QdvProxy.DoNotFireEvents AndAlso macroKind = MacroKind.EventMacro Then
            result = Nothing
        Else

            Try
                ' This Push and the Pop in the outer Finally bracket the run; a failure of either
                ' is ignored so the macro still runs.
                Me.QdvProxy.ExecutingMacrosStack.Push(assy.FullName)
            Catch ex As Exception

            End Try

            ' The resolver is registered before the instance is created, so resource lookups made
            ' during the macro can find satellite files.
            InitializeAssemblyResolveForMacroEmbeddedDlls()

            Dim myTypeInstance As Object = Nothing
            Dim res As Object = Nothing
            Dim myMethodInfo As MethodInfo
            Dim myType As Type
            Dim cancelToken As CancellationToken = executionContextProvider.CancellationToken

            Try
                Dim canUseCancellationToken As Boolean = False
                ' Cancellation needs both a cancellable token and the DLL path. The assembly is
                ' reloaded from that path with checks injected, replacing the assy argument, so
                ' the type comes from the instrumented copy.
                If cancelToken.CanBeCanceled AndAlso Not String.IsNullOrEmpty(assemblyDllHintPath) Then
                    'inject code checks
                    assy = Ixdaza.DynamicCompilation.AssemblyInjector.InjectCancellationChecks(assemblyDllHintPath) 'instrument the main module code to make it cancellable
                    canUseCancellationToken = True
                End If
                ' When the class name is not found CreateInstance returns Nothing and GetType
                ' throws; that exception passes only through the outer Finally and reaches the
                ' caller whatever silent is.
                myTypeInstance = assy.CreateInstance(startupClassName)
                myType = myTypeInstance.GetType
                myMethodInfo = myType.GetMethod(entryMethodName)


                ' Silent mode is forced for the run and restored to its earlier value in the inner
                ' Finally, so nested runs unwind correctly.
                Dim prevMustBeSilent As Boolean = QDAPI.Common.MustBeSilent
                QDAPI.Common.MustBeSilent = True
                ' Forwards the macro's Tick event, if it has one, to ExecutionProgressTick for the
                ' duration of the call.
                AddEventHandler(myTypeInstance, myType, "Tick", "TickHandler")
                Dim prevDoNotFireEvents As Boolean = Me.QdvProxy.DoNotFireEvents
                Try

                    ' Normal macros run with events disabled, so event macros triggered meanwhile
                    ' are skipped by the check at the top; the earlier value is restored in
                    ' Finally.
                    If macroKind = MacroKind.NormalMacro Then
                        Me.QdvProxy.DoNotFireEvents = True
                    End If
                    ' The field name must match the one emitted by the injector; if GetField finds
                    ' no such field, SetValue throws.
                    If canUseCancellationToken Then
                        'The instrumented generated code uses a non public static field called CancellationToken_ + guid.
                        SetNonPublicSharedField(myType, "CancellationToken_BC85DAB719FD4C4189EA49EC37567434", executionContextProvider.CancellationToken)
                    End If
                    res = myMethodInfo.Invoke(myTypeInstance, parameters)
                    ' The injected checks end the macro early once cancellation is requested. This
                    ' turns that early end into an exception handled like any other failure; when
                    ' not silent, the value the macro returned is still passed back after the
                    ' message box.
                    If canUseCancellationToken Then
                        If executionContextProvider.CancellationToken.IsCancellationRequested Then
                            Throw New Exception("The macro was aborted by user.")
                        End If
                    End If

                Catch exx As Exception
                    If silent Then
                        Throw exx
                    Else
                        ' A non-empty inner message is preferred, since for reflection calls it is
                        ' the macro's own exception.
                        QDAPI.Common.MsgBox(ErrorRunningMacro & " " & ControlChars.NewLine & ControlChars.NewLine & If(Not IsNothing(exx.InnerException) AndAlso exx.InnerException.Message <> "", exx.InnerException.Message, exx.Message), MsgBoxStyle.Exclamation)
                    End If
                Finally
                    Me.QdvProxy.DoNotFireEvents = prevDoNotFireEvents
                    RemoveEventHandler(myTypeInstance, myType, "Tick", "TickHandler")
                    QDAPI.Common.MustBeSilent = prevMustBeSilent
                End Try
            Finally
                If Not IsNothing(myTypeInstance) Then
                    Try
                        ' Late-bound Dispose; an instance without one raises an error that is
                        ' ignored.
                        myTypeInstance.dispose()

                    Catch ex As Exception

                    End Try
                End If

                Try
                    Me.QdvProxy.ExecutingMacrosStack.Pop()
                Catch ex As Exception

                End Try


            End Try
            result = res
        End If

        Return result
    End Function

    ''' <summary>
    ''' The method is Shared, so this Static flag exists once per process and the handler is added
    ''' only once however many macros run.
    ''' </summary>
    Private Shared Sub InitializeAssemblyResolveForMacroEmbeddedDlls()
        Static resolverAdded As Boolean = False
        If Not resolverAdded Then
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, New ResolveEventHandler(AddressOf AssemblyResolveForMacroEmbeddedDlls)
            resolverAdded = True
        End If
    End Sub


    ''' <summary>
    ''' Answers only requests coming from a cached macro assembly for names ending in ".resources";
    ''' anything else returns Nothing so the runtime keeps searching. It first looks in the culture
    ''' subfolder beside the parent DLL, then for a resource embedded in the parent.
    ''' </summary>
    Private Shared Function AssemblyResolveForMacroEmbeddedDlls(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        Dim parentInstanceInfo = AssemblyInstances.Values.FirstOrDefault(
            Function(i) i.Assembly Is args.RequestingAssembly)
        If parentInstanceInfo Is Nothing Then
            Return Nothing
        End If
        Dim nameToFind As New AssemblyName(args.Name)
        'satellite assembly or dll
        If nameToFind.Name.EndsWith(".resources", StringComparison.CurrentCultureIgnoreCase) Then
            'resources
            ' Create filename that is passed into the LoadAssembly
            Dim path = IO.Path.Combine(IO.Path.Combine(IO.Path.GetDirectoryName(parentInstanceInfo.DllFileFullPath), nameToFind.CultureName), nameToFind.Name & ".dll")
            ' Example: parent macros\Calc.dll asking for "Calc.resources" with culture "es" looks
            ' for macros\es\Calc.resources.dll, which is then loaded through the same checksum
            ' cache.
            If File.Exists(path) Then
                Dim firstLoad As Boolean = True
                Return GetOrCreateAssembly(path, firstLoad)
            Else
                'try embedded
                'EMBEDDED_SATELLITE_ASSEMBLY PREFIX CONVENTION ON COMPILING
                'the name of this resource in the embedded assembly must be called [EMBEDDED_SATELLITE_ASSEMBLY.es.resources.dll] with [.es.resources.dll] as the extension
                Dim embeddedResName = $"EMBEDDED_SATELLITE_ASSEMBLY.{nameToFind.CultureName}.resources.dll"
                ' The embedded resource name contains only the culture, so a parent holds at most
                ' one embedded satellite per culture.
                Using strm = args.RequestingAssembly.GetManifestResourceStream(embeddedResName)
                    If strm IsNot Nothing Then
                        Dim firstLoad As Boolean = True
                        ' Joining the parent path and resource name with "@" gives the embedded
                        ' satellite a stable path for the newer-entry check.
                        Dim embeddedVirtualFullPath = $"{parentInstanceInfo.DllFileFullPath}@{embeddedResName}"
                        Return GetOrCreateAssembly(strm, embeddedVirtualFullPath, firstLoad)
                    End If
                End Using
            End If
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Variant for requests: the same instance creation, stack push and pop, silent mode and
    ''' Dispose as RunCompiledMacro, but without cancellation injection or any change to
    ''' DoNotFireEvents. With forEvents True the Tick handler is not attached, yet the removal still
    ''' runs and any failure there is swallowed.
    ''' </summary>
    Public Function RunCompiledMiniMacro(assy As System.Reflection.Assembly, ByVal startupClassName As String, ByVal entryMethodName As String, ByVal parameters() As Object, ByVal forEvents As Boolean, ByVal silent As Boolean) As Object

        Try
            Me.QdvProxy.ExecutingMacrosStack.Push(assy.FullName)
        Catch ex As Exception

        End Try


        Dim myTypeInstance As Object = Nothing
        Dim res As Object = Nothing
        Dim myMethodInfo As MethodInfo
        Dim myType As Type
        Try
            myTypeInstance = assy.CreateInstance(startupClassName)
            myType = myTypeInstance.GetType
            myMethodInfo = myType.GetMethod(entryMethodName)

            Dim prevMustBeSilent As Boolean = QDAPI.Common.MustBeSilent
            QDAPI.Common.MustBeSilent = True
            If Not forEvents Then
                AddEventHandler(myTypeInstance, myType, "Tick", "TickHandler")
            End If
            Try

                res = myMethodInfo.Invoke(myTypeInstance, parameters)
            Catch exx As Exception
                If silent Then
                    Throw exx
                Else
                    Dim msg As String = exx.Message
                    If Not IsNothing(exx.InnerException) AndAlso exx.InnerException.Message <> "" Then
                        msg = exx.InnerException.Message
                    End If
                    QDAPI.Common.MsgBox(ErrorRunningRequest & " " & ControlChars.NewLine & ControlChars.NewLine & msg, MsgBoxStyle.Exclamation)
                End If
            Finally
                RemoveEventHandler(myTypeInstance, myType, "Tick", "TickHandler")
                QDAPI.Common.MustBeSilent = prevMustBeSilent
            End Try
        Finally
            If Not IsNothing(myTypeInstance) Then
                Try
                    myTypeInstance.dispose()

                Catch ex As Exception

                End Try
            End If
            Try
                Me.QdvProxy.ExecutingMacrosStack.Pop()
            Catch ex As Exception

            End Try

        End Try

        Return res

    End Function


    ''' <summary>
    ''' Sets a static field of any visibility on objectType; value is passed to it as given.
    ''' </summary>
    Private Shared Sub SetNonPublicSharedField(objectType As Type, fieldName As String, value As Object)
        Const BF_ALL = BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim info = objectType.GetField(fieldName, BF_ALL)
        info.SetValue(Nothing, value)
    End Sub

    ''' <summary>
    ''' Attaches this object's TickHandler to the target's named event by reflection. The delegate
    ''' is built from the event's own handler type, so it binds only when TickHandler's signature
    ''' matches. Any failure, including a missing event, is swallowed and the macro runs without
    ''' progress forwarding.
    ''' </summary>
    Private Sub AddEventHandler(target As Object, type As Type, eventName As String, localHandlerMethodName As String)
        Try
            ' Get the EventInfo object for the desired event.
            Dim eventInfo As System.Reflection.EventInfo = type.GetEvent(eventName)
            If eventInfo IsNot Nothing Then
                ' Get the Type object for the delegate attached to the event.
                Dim delegateType As Type = eventInfo.EventHandlerType()
                Dim handlerMethodInfo = Me.GetType().GetMethod(localHandlerMethodName, BindingFlags.NonPublic Or BindingFlags.Instance)
                ' Create a delegate for the local method.
                Dim handler As [Delegate] = [Delegate].CreateDelegate(delegateType, Me, handlerMethodInfo)
                ' Get the "add" method of the event.
                Dim addHandlerMethodInfo As MethodInfo = eventInfo.GetAddMethod()
                ' Create an array of arguments to pass to the "add" method of the event.
                Dim addHandlerInvokeParameters(0) As [Object]
                addHandlerInvokeParameters(0) = handler
                ' Invoke the "add" method of the event to attach the event handler.
                addHandlerMethodInfo.Invoke(target, addHandlerInvokeParameters)

                If (Not GetDelegateReturnType(delegateType) Is GetType(Void)) Then
                    Throw New ApplicationException("Delegate has a return type.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors AddEventHandler; a delegate rebuilt from the same target and method equals the
    ''' attached one, so the remove call detaches it.
    ''' </summary>
    Private Sub RemoveEventHandler(target As Object, type As Type, eventName As String, localHandlerMethodName As String)
        Try
            ' Get the EventInfo object for the desired event.
            Dim eventInfo As System.Reflection.EventInfo = type.GetEvent(eventName)
            If eventInfo IsNot Nothing Then
                ' Get the Type object for the delegate attached to the event.
                Dim delegateType As Type = eventInfo.EventHandlerType()
                Dim handlerMethodInfo = Me.GetType().GetMethod(localHandlerMethodName, BindingFlags.NonPublic Or BindingFlags.Instance)
                ' Create a delegate for the local method.
                Dim handler As [Delegate] = [Delegate].CreateDelegate(delegateType, Me, handlerMethodInfo)
                ' Get the "remove" method of the event.
                Dim removeHandlerMethodInfo As MethodInfo = eventInfo.GetRemoveMethod()
                ' Create an array of arguments to pass to the "remove" method of the event.
                Dim removeHandlerInvokeParameters(0) As [Object]
                removeHandlerInvokeParameters(0) = handler
                ' Invoke the "remove" method of the event to detach the event handler.
                removeHandlerMethodInfo.Invoke(target, removeHandlerInvokeParameters)

                If (Not GetDelegateReturnType(delegateType) Is GetType(Void)) Then
                    Throw New ApplicationException("Delegate has a return type.")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the parameter types of the delegate's Invoke method and rejects a type whose direct
    ''' base is not MulticastDelegate. With no parameters the array's upper bound is -1, so it is
    ''' empty.
    ''' </summary>
    Private Function GetDelegateParameterTypes(d As System.Type) As Type()
        If d.BaseType IsNot Type.GetType("System.MulticastDelegate") Then
            Throw New ApplicationException("Not a delegate.")
        End If

        Dim invoke As MethodInfo = d.GetMethod("Invoke")
        If invoke Is Nothing Then
            Throw New ApplicationException("Not a delegate.")
        End If

        Dim parameters As ParameterInfo() = invoke.GetParameters()
        Dim typeParameters As Type() = New Type(parameters.Length - 1) {}
        Dim i As Integer = 0
        Do While i < parameters.Length
            typeParameters(i) = parameters(i).ParameterType
            i += 1
        Loop

        Return typeParameters
    End Function

    ''' <summary>
    ''' Return type of Invoke; AddEventHandler and RemoveEventHandler compare it with Void.
    ''' </summary>
    Private Function GetDelegateReturnType(d As System.Type) As Type
        If d.BaseType IsNot Type.GetType("System.MulticastDelegate") Then
            Throw New ApplicationException("Not a delegate.")
        End If

        Dim invoke As MethodInfo = d.GetMethod("Invoke")
        If invoke Is Nothing Then
            Throw New ApplicationException("Not a delegate.")
        End If

        Return invoke.ReturnType
    End Function

    ''' <summary>
    ''' Raised for each Tick from the running macro; a subscriber that sets exitRequested writes
    ''' back through both ByRef parameters into the macro's own event call.
    ''' </summary>
    Public Event ExecutionProgressTick(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)
    Private Sub TickHandler(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)
        RaiseEvent ExecutionProgressTick(currentTick, maxTick, exitRequested)
    End Sub
    ''' <summary>
    ''' NormalMacro disables events during its run and EventMacro is skipped while events are
    ''' disabled; Request and Unknown get neither treatment in RunCompiledMacro.
    ''' </summary>
    Enum MacroKind
        NormalMacro
        EventMacro
        Request
        Unknown
    End Enum

#End Region


#End Region


End Class
