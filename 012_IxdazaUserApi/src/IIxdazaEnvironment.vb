Imports SpreadsheetGear

#Region "IIxdazaEnvironment"

''' <summary>
''' Provides access to environment for macros. Date and time used are those of the PC.
''' </summary>
''' <remarks>
''' To use this object from a macro just create a member variable of type <see cref="IIxdazaEnvironment"/>.
''' (e.g. "Dim environment as Ixdaza.UserApi.IIxdazaEnvironment").
''' GIVEN OBJECT IS META-PARAMETERED, so this requires that your macro procedure has a "ByVal" argument of an object type.
'''  Generally we name it "Context" and it is passed as ByVal. Use this device to let it be filled with the required object.
'''  e.g.
'''       public sub YOUR_SUB(ByVal context as ICallingContext)
'''          Dim environment as IIxdazaEnvironment
'''          environment = context.IxdazaManager.GetIxdazaEnvironment()
'''  that's all, now you can use it.
''' </remarks>
Public Interface IIxdazaEnvironment
    ''' <summary>
    ''' Values are typed Object and must be cast when read back.
    ''' </summary>
    ReadOnly Property UserData As IDictionary(Of String, Object)
    ReadOnly Property InterfaceLocale As String
    ''' <summary>
    ''' All three parameters are optional. Without arguments the defaults ".tmp" and "QDVtemp_"
    ''' apply.
    ''' </summary>
    Function GetIxdazaTempFileName(Optional extension As String = ".tmp", Optional filePrefix As String = "QDVtemp_", Optional getAlternateTemp As Boolean = False) As String
    ''' <summary>
    ''' PathNumber is the same Integer path number taken by IEstimate.RecordArticle and
    ''' IMinute.InsertSetAtRow.
    ''' </summary>
    Function GetDatabasePath(PathNumber As Integer) As String
    Function GetLatestDatabaseInDirectory(FullPathToDatabase As String) As String
    ''' <summary>
    ''' The id of the program's process (the macro editor's debugger attaches to it).
    ''' </summary>
    ReadOnly Property MainApplicationProcessId As Integer
    ''' <summary>
    ''' The full path of the program's executable; macros can refer to the libraries beside it.
    ''' </summary>
    ReadOnly Property MainApplicationExecutablePath As String
    ''' <summary>
    ''' The program's temporary folder (where macros are extracted and compiled).
    ''' </summary>
    ReadOnly Property QdvTemDirectory As String
End Interface

#End Region
