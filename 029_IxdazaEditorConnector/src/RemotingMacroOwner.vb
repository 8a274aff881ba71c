' Forwards every macro-owner member to a wrapped owner so that an editor in another process can
' use it over remoting. The constructor captures the current SynchronizationContext. Almost every
' member then runs its call through OnOwnerThread, which uses Send to execute the work on that
' context and returns the result or rethrows the failure. The wrapper must therefore be built on
' the thread the owners expect. Compile methods with ByRef parameters copy them through locals,
' because a lambda cannot capture a ByRef parameter. InitializeLifetimeService returns Nothing, so
' the remoting lease does not expire.
Imports System.CodeDom.Compiler
Imports System.Threading
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.Macro

''' <summary>
''' A macro owner as the editor's process sees it: a reference object across the remoting channel
''' that hands each call to the owner it wraps, on the thread that made the wrapper (the program's
''' window thread), as the owners expect.
''' </summary>
Public Class RemotingMacroOwner
    Inherits MarshalByRefObject
    Implements QDVUserAPI.IMacroOwner, IDebuggableMacroOwner

    ''' <summary>
    ''' The target of every forwarded call. The constructor rejects Nothing, so it is always set.
    ''' </summary>
    Private ReadOnly macroOwner As QDVUserAPI.IMacroOwner
    ''' <summary>
    ''' Nothing when the constructor ran on a thread without a context. In that case OnOwnerThread
    ''' runs every call directly on whatever thread it arrives on.
    ''' </summary>
    Private ReadOnly ownerThread As SynchronizationContext

    Public Sub New(macroOwner As QDVUserAPI.IMacroOwner)
        If macroOwner Is Nothing Then Throw New ArgumentNullException(NameOf(macroOwner))
        Me.macroOwner = macroOwner
        ' Only the thread that calls the constructor counts. If the wrapper is created off the
        ' window thread, every later call is marshalled to that other thread's context instead.
        Me.ownerThread = SynchronizationContext.Current
    End Sub

    ''' <summary>
    ''' The owner this object stands for in the editor.
    ''' </summary>
    Public ReadOnly Property WrappedMacroOwner As QDVUserAPI.IMacroOwner
        Get
            Return macroOwner
        End Get
    End Property

    ''' <summary>
    ''' Runs work on the owner's thread and gives back its result (or its exception).
    ''' </summary>
    Private Function OnOwnerThread(Of T)(work As Func(Of T)) As T
        ' Runs the work inline when there is no context or the caller is already on it. Exceptions
        ' then propagate unwrapped. The test compares contexts by reference, so another context
        ' instance on the same thread still goes through Send.
        If ownerThread Is Nothing OrElse SynchronizationContext.Current Is ownerThread Then Return work()
        Dim result As T = Nothing
        Dim failure As Exception = Nothing
        ' Send blocks the caller until the delegate has finished on the owner's thread. That
        ' ordering is what makes result and failure safe to read after it returns.
        ownerThread.Send(Sub(state)
                             Try
                                 result = work()
                             Catch ex As Exception
                                 failure = ex
                             End Try
                         End Sub, Nothing)
        ' On the Send path only, callers get a TargetInvocationException whose InnerException is
        ' the owner's original exception, with its message copied.
        If failure IsNot Nothing Then Throw New Reflection.TargetInvocationException(failure.Message, failure)
        Return result
    End Function

    ''' <summary>
    ''' Adapts an Action to the Func overload by returning a dummy True, so both kinds of call share
    ''' one marshalling path.
    ''' </summary>
    Private Sub OnOwnerThread(work As Action)
        OnOwnerThread(Function()
                          work()
                          Return True
                      End Function)
    End Sub

    ''' <summary>
    ''' A Nothing lease means the object stays reachable for the editor's proxy until it is
    ''' disconnected, however long the editor is idle.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

#Region "IMacroContainerMinimal"

    Public ReadOnly Property UserID As String Implements IMacroContainerMinimal.UserID
        Get
            Return OnOwnerThread(Function() macroOwner.UserID)
        End Get
    End Property

    Public Sub GetMacroZipFile(macroID As String, savingLocation As String, Optional replace As Boolean = True) Implements IMacroContainerMinimal.GetMacroZipFile
        OnOwnerThread(Sub() macroOwner.GetMacroZipFile(macroID, savingLocation, replace))
    End Sub

    Public Sub SaveMacroFromZipFile(macroID As String, sourceLocation As String, Optional displayName As String = "") Implements IMacroContainerMinimal.SaveMacroFromZipFile
        OnOwnerThread(Sub() macroOwner.SaveMacroFromZipFile(macroID, sourceLocation, displayName))
    End Sub

#End Region

#Region "IMacroContainer"

    Public ReadOnly Property QdvApi As QDAPI.Common Implements IMacroContainer.QdvApi
        Get
            ' Unlike the other members, this is read on whichever thread the call arrives on, with
            ' no marshalling.
            Return macroOwner.QdvApi
        End Get
    End Property

    Public ReadOnly Property [Object] As Object Implements IMacroContainer.Object
        Get
            ' Whatever object the owner returns passes back across the channel as is, with no
            ' wrapping here.
            Return OnOwnerThread(Function() macroOwner.Object)
        End Get
    End Property

    Public ReadOnly Property Kind As MacroContainerKinds Implements IMacroContainer.Kind
        Get
            Return OnOwnerThread(Function() macroOwner.Kind)
        End Get
    End Property

    Public Property IsDirty As Boolean Implements IMacroContainer.IsDirty
        Get
            Return OnOwnerThread(Function() macroOwner.IsDirty)
        End Get
        Set(value As Boolean)
            OnOwnerThread(Sub() macroOwner.IsDirty = value)
        End Set
    End Property

    Public ReadOnly Property Name As String Implements IMacroContainer.Name
        Get
            Return OnOwnerThread(Function() macroOwner.Name)
        End Get
    End Property

    Public ReadOnly Property FullName As String Implements IMacroContainer.FullName
        Get
            Return OnOwnerThread(Function() macroOwner.FullName)
        End Get
    End Property

    Public ReadOnly Property DefaultStartupCodeVb As String Implements IMacroContainer.DefaultStartupCodeVb
        Get
            Return OnOwnerThread(Function() macroOwner.DefaultStartupCodeVb)
        End Get
    End Property

    Public ReadOnly Property DefaultStartupCodeCsharp As String Implements IMacroContainer.DefaultStartupCodeCsharp
        Get
            Return OnOwnerThread(Function() macroOwner.DefaultStartupCodeCsharp)
        End Get
    End Property

    Public Function GetAllMacros() As Dictionary(Of String, String) Implements IMacroContainer.GetAllMacros
        Return OnOwnerThread(Function() macroOwner.GetAllMacros())
    End Function

    Public Function MacroExists(macroID As String) As Boolean Implements IMacroContainer.MacroExists
        Return OnOwnerThread(Function() macroOwner.MacroExists(macroID))
    End Function

    Public Sub GetMacro(macroID As String, savingLocation As String, Optional replace As Boolean = True) Implements IMacroContainer.GetMacro
        OnOwnerThread(Sub() macroOwner.GetMacro(macroID, savingLocation, replace))
    End Sub

    Public Sub SaveMacro(macroID As String, sourceLocation As String, Optional displayName As String = "") Implements IMacroContainer.SaveMacro
        OnOwnerThread(Sub() macroOwner.SaveMacro(macroID, sourceLocation, displayName))
    End Sub

    Public Sub RenameMacro(macroID As String, newMacroName As String) Implements IMacroContainer.RenameMacro
        OnOwnerThread(Sub() macroOwner.RenameMacro(macroID, newMacroName))
    End Sub

    Public Sub RemoveMacro(macroID As String) Implements IMacroContainer.RemoveMacro
        OnOwnerThread(Sub() macroOwner.RemoveMacro(macroID))
    End Sub

    Public Function IsMacroEditableInQdv(macroName As String, macroID As String) As Boolean Implements IMacroContainer.IsMacroEditableInQdv
        Return OnOwnerThread(Function() macroOwner.IsMacroEditableInQdv(macroName, macroID))
    End Function

    Public Function CompileMacro(MacroName As String, macroFolder As String, FilesToCompile As String(), MacroID As String, MacroLanguage As String, PathToDLL As String,
                                 LinkedLibraries As Dictionary(Of String, String), compileOptions As CompileOptions,
                                 ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object Implements IMacroContainer.CompileMacro
        ' The values are copied into locals that the lambda passes ByRef to the owner, then copied
        ' back. If the owner throws, the copy-back is skipped and the caller's variables keep
        ' their incoming values.
        Dim errors As CompilerErrorCollection = compilerErrors
        Dim errorMet As Boolean = ErrorMetWhileCompiling
        Dim result As Object = OnOwnerThread(Function() macroOwner.CompileMacro(MacroName, macroFolder, FilesToCompile, MacroID, MacroLanguage, PathToDLL, LinkedLibraries, compileOptions, errors, errorMet, AvoidLicenseMessage))
        compilerErrors = errors
        ErrorMetWhileCompiling = errorMet
        Return result
    End Function

    Public Function CompileMacroForMiniEditor(MacroName As String, CodeText As String, MacroID As String, DLLFullPath As String, ForEvents As Boolean, ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object Implements IMacroContainer.CompileMacroForMiniEditor
        Dim errors As CompilerErrorCollection = compilerErrors
        Dim errorMet As Boolean = ErrorMetWhileCompiling
        Dim result As Object = OnOwnerThread(Function() macroOwner.CompileMacroForMiniEditor(MacroName, CodeText, MacroID, DLLFullPath, ForEvents, errors, errorMet))
        compilerErrors = errors
        ErrorMetWhileCompiling = errorMet
        Return result
    End Function

    Public Function RecompileMacro(FullPathToZipFile As String, MacroName As String, MacroID As String, FullPathToDLL As String, IsAMiniMacro As Boolean, IsTheEventsMacro As Boolean, TempZipFileName As String, Optional compileOptions As CompileOptions = CompileOptions.FixReferences Or CompileOptions.SilentOnCompilerErrors) As Integer Implements IMacroContainer.RecompileMacro
        Return OnOwnerThread(Function() macroOwner.RecompileMacro(FullPathToZipFile, MacroName, MacroID, FullPathToDLL, IsAMiniMacro, IsTheEventsMacro, TempZipFileName, compileOptions))
    End Function

    Public Function StoreRecompiledMacro(ZipFileToStore As String, CompleteMacroID As String, MacroName As String) As Integer Implements IMacroContainer.StoreRecompiledMacro
        Return OnOwnerThread(Function() macroOwner.StoreRecompiledMacro(ZipFileToStore, CompleteMacroID, MacroName))
    End Function

    Public Sub ShowCannotRecompileMessage(name As String, ForMiniLanguage As Boolean, context As Ixdaza.UserApi.ICommonCallingContext) Implements IMacroContainer.ShowCannotRecompileMessage
        OnOwnerThread(Sub() macroOwner.ShowCannotRecompileMessage(name, ForMiniLanguage, context))
    End Sub

    ''' <summary>
    ''' Equal to the wrapped owner and to any other wrapper of it.
    ''' </summary>
    Public Overloads Function Equals(obj As IMacroContainer) As Boolean Implements IMacroContainer.Equals
        ' Unwraps another wrapper so that the owners themselves are compared. Example: wrappers A
        ' and B around owner X give X.Equals(X). A raw owner passed in is compared unchanged.
        Dim other As RemotingMacroOwner = TryCast(obj, RemotingMacroOwner)
        If other IsNot Nothing Then obj = other.macroOwner
        Return OnOwnerThread(Function() macroOwner.Equals(obj))
    End Function

    Public Function GetAllowedMiniMacroVerbs(forEvents As Boolean) As IList(Of String) Implements IMacroContainer.GetAllowedMiniMacroVerbs
        Return OnOwnerThread(Function() macroOwner.GetAllowedMiniMacroVerbs(forEvents))
    End Function

    Public Function GetAllowedEvents() As IList(Of String) Implements IMacroContainer.GetAllowedEvents
        Return OnOwnerThread(Function() macroOwner.GetAllowedEvents())
    End Function

    Public Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As QDAPI.Estimate.ButtonMacros) Implements IMacroContainer.UpdateMacroButton
        OnOwnerThread(Sub() macroOwner.UpdateMacroButton(macroButtonNumber, macroButtonNewData))
    End Sub

#End Region

End Class
