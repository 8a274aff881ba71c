' Abstract entry point that hands out service objects: the environment, the estimate factory, the
' article and set database factories, the worksheet manager, the directory manager and zip
' handling. Derived classes supply each service by overriding its Overridable property. A Shared
' dictionary, common to all instances, maps caller-chosen keys to managers. Obsolete private
' static properties read from that dictionary only while exactly one manager is registered, and
' throw otherwise.
Imports System.ComponentModel

Public MustInherit Class IxdazaManager
    ''' <summary>
    ''' Nothing in this class assigns these fields, so a derived class that does not override a
    ''' property gets Nothing from it.
    ''' </summary>
    Private _Environment As IIxdazaEnvironment = Nothing
    Private _EstimateFactory As IEstimateFactory = Nothing
    Private _ArticleDatabaseFactory As IArticleDatabaseFactory = Nothing
    Private _SetDatabaseFactory As ISetDatabaseFactory
    Private _WorksheetManager As IWorksheetManager = Nothing
    Private _ActiveDirectoryManager As IActiveDirectoryManager = Nothing
    Private _ZipFileManager As IZipFile = Nothing

    Public Overridable ReadOnly Property Environment As IIxdazaEnvironment
        Get
            Return _Environment
        End Get
    End Property
    Public Overridable ReadOnly Property EstimateFactory As IEstimateFactory
        Get
            Return _EstimateFactory
        End Get
    End Property
    Public Overridable ReadOnly Property ArticleDatabaseFactory() As IArticleDatabaseFactory
        Get
            Return _ArticleDatabaseFactory
        End Get
    End Property

    Public Overridable ReadOnly Property SetDatabaseFactory() As ISetDatabaseFactory
        Get
            Return _SetDatabaseFactory
        End Get
    End Property

    Public Overridable ReadOnly Property WorksheetManager As IWorksheetManager
        Get
            Return _WorksheetManager
        End Get
    End Property

    Public Overridable ReadOnly Property ActiveDirectoryManager As IActiveDirectoryManager
        Get
            Return _ActiveDirectoryManager
        End Get
    End Property

    Public Overridable ReadOnly Property ZipFileManager As IZipFile
        Get
            Return _ZipFileManager
        End Get
    End Property

    '--- Hack to ease transition with the new rule "one instance sharing between several connected users in the web application". 
    '-----------------------------------------------------------------------------------------------------------------------------
    Private Shared registeredManagers As New Dictionary(Of Object, IxdazaManager)

    ''' <summary>
    ''' Looks up a manager by key with TryGetValue. An unknown key yields Nothing rather than
    ''' throwing, while a Nothing key makes the Dictionary throw ArgumentNullException.
    ''' </summary>
    Protected Shared Function GetRegisteredManager(key As Object) As IxdazaManager
        Dim mgr As IxdazaManager = Nothing
        If registeredManagers.TryGetValue(key, mgr) Then
            Return mgr
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' The first registration for a key wins: a second call with the same key returns False and
    ''' leaves the stored manager in place. No code here removes entries, so the count only grows.
    ''' </summary>
    Protected Shared Function RegisterManager(key As Object, mgr As IxdazaManager) As Boolean
        If registeredManagers.ContainsKey(key) Then
            Return False
        Else
            registeredManagers.Add(key, mgr)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Requires exactly one registered manager. With none, Count is 0 and it throws too, so the
    ''' static getters fail before any registration and again once a second key is added (Count 2).
    ''' </summary>
    Private Shared Sub CheckSingleUserMode()
        If registeredManagers.Count <> 1 Then
            Throw New InvalidOperationException("You cannot use obsolete static (Shared) properties of IxdazaManager in this situation." & vbCrLf &
                                              "Probably more than one users may be connected to IXDAZA. Use instance properties instead." & vbCrLf &
                                              " You can get a IxdazaManager instance from Context parameter in a macro or from Ixdaza or IxdazaWeb instances in an external client.")
        End If
    End Sub


    ''' <summary>
    ''' The constructor is Protected and the class is MustInherit, so only a derived class
    ''' constructs a manager. Construction does not register it; RegisterManager must be called
    ''' separately.
    ''' </summary>
    Protected Sub New()
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use instance properties of IxdazaManager instead." & vbCrLf &
        "        You can get a IxdazaManager instance from Context parameter in a macro or from Ixdaza or IxdazaWeb instances in an external client.")>
    Private Shared ReadOnly Property EnvironmentStatic As IIxdazaEnvironment
        Get
            ' The guard runs first, so First below never runs against an empty or multi-entry
            ' dictionary.
            CheckSingleUserMode()
            ' With one entry, First returns that sole manager. The call then goes through its
            ' Overridable instance property, so an override in the derived class takes effect.
            Return registeredManagers.Values.First.Environment
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use instance properties of IxdazaManager instead." & vbCrLf &
        "        You can get a IxdazaManager instance from Context parameter in a macro or from Ixdaza or IxdazaWeb instances in an external client.")>
    Private Shared ReadOnly Property EstimateFactoryStatic As IEstimateFactory
        Get
            CheckSingleUserMode()
            Return registeredManagers.Values.First.EstimateFactory
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use instance properties of IxdazaManager instead." & vbCrLf &
        "        You can get a IxdazaManager instance from Context parameter in a macro or from Ixdaza or IxdazaWeb instances in an external client.")>
    Private Shared ReadOnly Property ArticleDatabaseFactoryStatic() As IArticleDatabaseFactory
        Get
            CheckSingleUserMode()
            Return registeredManagers.Values.First.ArticleDatabaseFactory
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use instance properties of IxdazaManager instead." & vbCrLf &
        "        You can get a IxdazaManager instance from Context parameter in a macro or from Ixdaza or IxdazaWeb instances in an external client.")>
    Private Shared ReadOnly Property WorksheetManagerStatic As IWorksheetManager
        Get
            CheckSingleUserMode()
            Return registeredManagers.Values.First.WorksheetManager
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use instance properties of IxdazaManager instead." & vbCrLf &
        "        You can get a IxdazaManager instance from Context parameter in a macro or from Ixdaza or IxdazaWeb instances in an external client.")>
    Private Shared ReadOnly Property ActiveDirectoryManagerStatic As IActiveDirectoryManager
        Get
            CheckSingleUserMode()
            Return registeredManagers.Values.First.ActiveDirectoryManager
        End Get
    End Property

End Class
