' Wraps a GroupDatabase whose Groups table holds one row per set, with a SetImage column storing
' that set's workbook in compressed form. Query methods turn rows into QdvSetClass proxies, each
' given a calling context from the provider. Those proxies call back into ReadWorkbookForSet,
' WriteWorkbookForSet, GetFieldValueForSet and SetFieldValueForSet, so image compression and field
' access stay in this class. Legacy QdvSetDatabase members forward to the ISetDatabase members and
' cast their results. The family tree and fields repository are built on first use, while the
' macro owner is created with the object.
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Fields
Imports QDAPI
Imports MelneRia
Imports LorsaTro.Data.DataFunctions
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Globalization
Imports Ixdaza.Gantt.Const

Friend Class QdvSetDatabaseClass
  Implements QdvSetDatabase
  Implements ISetDatabase
  Implements MicroLanguageApi.ISetDatabaseForMicroLang


  ReadOnly Property FullPathToDatabase As String Implements ISetDatabase.FullPathToDatabase
    Get
      Return UnderlyingSetDB.FullPathToDb
    End Get
  End Property

  ReadOnly Property DbConnection As DbConnection Implements ISetDatabase.DbConnection
    Get
      Return UnderlyingSetDB.ConMgr.Connection
    End Get
  End Property

  ''' <summary>
  ''' The tree is built and initialized on the first call only; later calls return the same
  ''' instance.
  ''' </summary>
  Friend ReadOnly Property FamilyTree As IDatabaseTree Implements ISetDatabase.FamilyTree
      Get
          If  _FamilyTree  Is Nothing Then
              Dim tree As New SetDatabaseTree(UnderlyingSetDB)
              tree.Initialize()
              _FamilyTree = tree
          End If
          Return _FamilyTree
      End Get
  End Property
  Private _FamilyTree As IDatabaseTree = Nothing

  ''' <summary>
  ''' Every query, write, compression and macro path in this class goes through this database
  ''' object.
  ''' </summary>
  Friend ReadOnly Property UnderlyingSetDB As GroupDatabase
    Get
      Return _UnderlyingSetDB
    End Get
  End Property
  Private _UnderlyingSetDB As GroupDatabase

      ''' <summary>
      ''' Created in the constructor and used by RunQdvMacro to run and recompile macros.
      ''' </summary>
      ReadOnly Property MacroOwner As IMacroOwner
          Get
              Return _MacroOwner
          End Get
      End Property
      Private _MacroOwner As QdvSetDatabaseMacroOwner = Nothing


      ''' <summary>
      ''' Created on first access from the same underlying database, then reused.
      ''' </summary>
      Public ReadOnly Property FieldsRepository As IFieldsRepository Implements ISetDatabase.FieldsRepository
          Get
              If _FieldsRepository Is Nothing Then
                  _FieldsRepository = New SetDbFieldsRepository(UnderlyingSetDB)
              End If
              Return _FieldsRepository

          End Get
      End Property

      Private _FieldsRepository As IFieldsRepository = Nothing

      ''' <summary>
      ''' The calling context manager is required to provide the news calling context
      ''' whenever a user macro is executed.
      ''' </summary>
      ''' <remarks></remarks>
      Dim callingContextProvider As IExecutionContextProvider

      ''' <summary>
      ''' Both checks run before any field is assigned, so a rejected database never yields a partly
      ''' built object. QdvApi is required because CreateSet, ReadWorkbookForSet and
      ''' WriteWorkbookForSet use it to compress and inflate set images.
      ''' </summary>
      Friend Sub New(ByVal setDB As GroupDatabase, ByVal callingContextProvider As IExecutionContextProvider)
          If setDB Is Nothing Then
              Throw New ArgumentNullException("setDB")
          End If
          If IsNothing(setDB.QdvApi) Then
              ' Records the message globally, unless one is already set, before throwing.
              ErrorHandling.SetGlobalErrorMessageIfEmpty("New", My.Resources.Resources.CannotInitializeInterface, -1)
              Throw New InvalidOperationException(My.Resources.Resources.CannotInitializeInterface)
          End If
          _UnderlyingSetDB = setDB
          _MacroOwner = New QdvSetDatabaseMacroOwner(Me, callingContextProvider)
          Me.callingContextProvider = callingContextProvider
      End Sub

      Public Sub Close() Implements ISetDatabase.Close
          UnderlyingSetDB.Close()
      End Sub


      ''' <summary>
      ''' Proxies already handed out for this id keep their cached fields after the row is removed.
      ''' </summary>
      Public Sub DeleteSet(ByVal setId As Long) Implements QdvSetDatabase.DeleteSet, ISetDatabase.DeleteSet
          UnderlyingSetDB.DeleteGroup(setId)
      End Sub

      Public Function CreateSet(ByVal reference As String, ByVal description As String, ByVal family As String, ByVal manufacturer As String, _
                                ByVal userDefinedField As String, ByVal keepDepths As Boolean) As ISet Implements ISetDatabase.CreateSet

          ' CreateGroup inserts the row and returns its RowID, but the row has no workbook yet;
          ' the steps below store a compressed default workbook so the set's image is in the same
          ' form ReadWorkbookForSet inflates.
          Dim groupID As Long = UnderlyingSetDB.CreateGroup(reference, description, family, manufacturer, userDefinedField, keepDepths)

          'update with the contents of the set
          Dim wbook As Byte() = clGroupSupport.CreateDefaultWbook(Nothing, 0, False, False, False)
          Dim setImage As Byte() = UnderlyingSetDB.QdvApi.CompressByteArray(wbook, "MyName")
          ' WriteGroupInfo uses the "RowID" entry to pick the row; every other key names a column
          ' to overwrite.
          Dim infoToChange As New Dictionary(Of String, Object)
          infoToChange.Add("RowID", groupID)
          infoToChange.Add("SetImage", setImage)
          UnderlyingSetDB.WriteGroupInfo(infoToChange)

          ' TryCast gives Nothing if the provider returns another type; the proxy still works
          ' except that GetWorkbook returns Nothing.
          Dim callingContext As ICallingContext = TryCast(callingContextProvider.GetCallingContextForUserMacros("", False, False), ICallingContext)
          Return New QdvSetClass(Me, groupID, reference, description, family, manufacturer, userDefinedField, keepDepths, callingContext)
      End Function

      Public Function GetAllSets() As IList(Of ISet) Implements ISetDatabase.GetAllSets
          Dim setList As New List(Of ISet)()

          Using cmd As DbCommand = UnderlyingSetDB.ConMgr.CreateCommand()
              ' The same column list appears in both GetSet overloads. Values are read by name, so
              ' column order does not matter, but every listed column must exist.
              cmd.CommandText = String.Format("SELECT RowID, Reference, Description, Family, UserDefinedField, Manufacturer, KeepDepths FROM Groups")
              Dim reader As DbDataReader = cmd.ExecuteReader()
              Try
                  While reader.Read()
                      Dim setId As Long = reader.GetInt64(reader.GetOrdinal("RowID"))
                      ' CStr on a DBNull value throws InvalidCastException, so these text columns
                      ' must hold values; one bad row aborts the whole list.
                      Dim reference As String = CStr(reader("Reference"))
                      Dim description As String = CStr(reader("Description"))
                      Dim family As String = CStr(reader("Family"))
                      Dim manufacturer As String = CStr(reader("Manufacturer"))
                      Dim userDefinedField As String = CStr(reader("UserDefinedField"))
                      Dim keepDepths As Boolean = CBool(reader("KeepDepths"))
                      Dim callingContext As ICallingContext = TryCast(callingContextProvider.GetCallingContextForUserMacros("", False, False), ICallingContext)
                      Dim setProxy As New QdvSetClass(Me, setId, reference, description, family, manufacturer, userDefinedField, keepDepths, callingContext)
                      setList.Add(setProxy)
                  End While
              Finally
                  ' Closing in Finally releases the reader even when a conversion above throws
                  ' partway through the rows.
                  reader.Close()
              End Try
          End Using

          Return setList
      End Function

      ''' <summary>
      ''' Returns Nothing when no row matches. Only the first row is read, although RowID is
      ''' expected to identify a single row.
      ''' </summary>
      Public Function GetSet(setId As Long) As ISet Implements ISetDatabase.GetSet
          Dim setProxy As ISet = Nothing
          Using cmd As DbCommand = UnderlyingSetDB.ConMgr.CreateCommand()
              ' setId is a Long, so formatting inserts only its digits into the query.
              cmd.CommandText = String.Format("SELECT RowID, Reference, Description, Family, UserDefinedField, Manufacturer, KeepDepths FROM Groups WHERE RowID = {0}", setId)
              Dim reader As DbDataReader = cmd.ExecuteReader()
              Try
                  If reader.HasRows Then
                      reader.Read()
                      Dim setId1 As Long = reader.GetInt64(reader.GetOrdinal("RowID"))
                      Dim reference As String = CStr(reader("Reference"))
                      Dim description As String = CStr(reader("Description"))
                      Dim family As String = CStr(reader("Family"))
                      Dim manufacturer As String = CStr(reader("Manufacturer"))
                      Dim userDefinedField As String = CStr(reader("UserDefinedField"))
                      Dim keepDepths As Boolean = CBool(reader("KeepDepths"))
                      Dim callingContext As ICallingContext = TryCast(callingContextProvider.GetCallingContextForUserMacros("", False, False), ICallingContext)
                      setProxy = New QdvSetClass(Me, setId1, reference, description, family, manufacturer, userDefinedField, keepDepths, callingContext)
                  End If
              Finally
                  reader.Close()
              End Try
          End Using

          Return setProxy
      End Function


      Public Function GetSet(setReference As String) As ISet Implements ISetDatabase.GetSet
          Dim setProxy As ISet = Nothing
          Using cmd As DbCommand = UnderlyingSetDB.ConMgr.CreateCommand()
              ' The reference passes through SQLString before being placed in the query. If
              ' several rows share a reference, only the first row returned is used.
              cmd.CommandText = String.Format("SELECT RowID, Reference, Description, Family, UserDefinedField, Manufacturer, KeepDepths FROM Groups WHERE Reference = {0}", SQLString(setReference))
              Dim reader As DbDataReader = cmd.ExecuteReader()
              Try
                  If reader.HasRows Then
                      reader.Read()
                      Dim setId1 As Long = reader.GetInt64(reader.GetOrdinal("RowID"))
                      Dim reference As String = CStr(reader("Reference"))
                      Dim description As String = CStr(reader("Description"))
                      Dim family As String = CStr(reader("Family"))
                      Dim manufacturer As String = CStr(reader("Manufacturer"))
                      Dim userDefinedField As String = CStr(reader("UserDefinedField"))
                      Dim keepDepths As Boolean = CBool(reader("KeepDepths"))
                      Dim callingContext As ICallingContext = TryCast(callingContextProvider.GetCallingContextForUserMacros("", False, False), ICallingContext)
                      setProxy = New QdvSetClass(Me, setId1, reference, description, family, manufacturer, userDefinedField, keepDepths, callingContext)
                  End If
              Finally
                  reader.Close()
              End Try
          End Using
          Return setProxy
      End Function

      ''' <summary>
      ''' The ID comes from the current calling context, not from the database. Example: if the
      ''' context is working on set 7, the result is 7, whatever rows exist.
      ''' </summary>
      Public Function GetCurrentSetID() As Long Implements QdvSetDatabase.GetCurrentSetID, ISetDatabase.GetCurrentSetID
          Return TryCast(callingContextProvider.GetCallingContextForUserMacros("", False, False), ICallingContext).CallingContextSetInfo.ID
      End Function


      Public Sub RunQdvMacro(ByVal MacroName As String, ByRef e As Ixdaza.UserApi.MacroExecutionError, ByVal context As ICallingContext) Implements ISetDatabase.RunIxdazaMacro
          ' The macro owner fills e with the outcome of the run.
          MacroOwner.RunCompiledNormalMacroWithRecompile(MacroName, e, context)
          If Not String.IsNullOrEmpty(e.ErrorMessage) Then
              ' A message box appears only when there is both a message and a non-zero number.
              ' Example: ErrorNumber 0 with a message shows nothing, while ErrorNumber 5 with a
              ' message shows the macro name and the text.
              Select Case e.ErrorNumber
          Case 0
          Case Else
            MsgBox(String.Format(My.Resources.ErrorsReportedMacro, MacroName, vbCrLf, e.ErrorMessage), MsgBoxStyle.Critical, "")
          End Select
        End If
      End Sub

      Public Function CreateSetLegacy(ByVal reference As String, ByVal description As String, ByVal family As String, ByVal manufacturer As String, _
                                ByVal userDefinedField As String, ByVal keepDepths As Boolean) As QdvSet Implements QdvSetDatabase.CreateSet
          ' Every set created here is a QdvSetClass, which implements QdvSet, so the cast succeeds
          ' for any non-Nothing result.
          Return TryCast(CreateSet(reference, description, family, manufacturer, userDefinedField, keepDepths), QdvSet)
      End Function

      Public Function GetAllSetsLegacy() As System.Collections.Generic.IList(Of QdvSet) Implements QdvSetDatabase.GetAllSets
    Dim setList As New List(Of QdvSet)
          For Each aSet As ISet In GetAllSets()
              ' Each element keeps its position, so the legacy list matches GetAllSets one to one.
              setList.Add(TryCast(aSet, QdvSet))
          Next
          Return setList
      End Function

      Public Function GetSetLegacy(ByVal setId As Long) As QdvSet Implements QdvSetDatabase.GetSet
          ' A missing set gives Nothing from GetSet, and the cast passes that through unchanged.
          Return TryCast(GetSet(setId), QdvSet)
      End Function


      Public Function GetSetLegacy(ByVal setReference As String) As QdvSet Implements QdvSetDatabase.GetSet
          Return TryCast(GetSet(setReference), QdvSet)
   End Function

      Public Sub RunQdvMacro(ByVal MacroName As String, ByRef e As MacroExecutionError, ByRef context As QDVAPIFunctions.CallingContext) Implements MicroLanguageApi.ISetDatabaseForMicroLang.RunQdvMacro
          ' Copies the error into the type the other overload expects, runs the macro, then copies
          ' the outcome back into the caller's ByRef error. DirectCast throws InvalidCastException
          ' if the passed context does not implement ICallingContext.
          Dim newContext As New Ixdaza.UserApi.MacroExecutionError() With {.ErrorMessage = e.ErrorMessage, .ErrorNumber = e.ErrorNumber}
          RunQdvMacro(MacroName, newContext, DirectCast(context, ICallingContext))
          e.ErrorMessage = newContext.ErrorMessage
          e.ErrorNumber = newContext.ErrorNumber
      End Sub

  ''' <summary>
  ''' Reads a Workbook containing the information of a Set
  ''' </summary>
  ''' <param name="setId">The ID of the set to read.</param>
  '''<remarks></remarks>
  Public Function ReadWorkbookForSet(ByVal setId As Long) As SpreadsheetGear.IWorkbook Implements ISetDatabase.ReadWorkbookForSet
    ' Any failure below, in the query, inflation or opening, leaves this as Nothing, which is what
    ' callers test for.
    Dim wbook As SpreadsheetGear.IWorkbook = Nothing
    Try
      Dim setImageAsDBValue As Object
      Using cmd As DbCommand = UnderlyingSetDB.ConMgr.CreateCommand("Select SetImage From Groups Where RowID = " & setId)
        setImageAsDBValue = cmd.ExecuteScalar()
      End Using
          Dim setImageAsBlob As Byte()
          Dim setImageAsByteArray_NotZipped As Byte()
          ' Both a database null and a missing row fall back to a fresh default workbook. That
          ' default is already uncompressed, so it skips inflation.
          If (Not IsDBNull(setImageAsDBValue)) AndAlso setImageAsDBValue IsNot Nothing Then
              setImageAsBlob = CType(setImageAsDBValue, Byte())
              setImageAsByteArray_NotZipped = UnderlyingSetDB.QdvApi.InflateByteArray(setImageAsBlob)
          Else
              setImageAsByteArray_NotZipped = clGroupSupport.CreateDefaultWbook(Nothing, 0, False, False, False)
          End If
          ' Opens the bytes in a new workbook set built from the current thread's culture name, so
          ' number and date handling follow the caller's culture.
          wbook = SpreadsheetGear.Factory.GetWorkbookSet(New CultureInfo(Threading.Thread.CurrentThread.CurrentCulture.Name)).Workbooks.OpenFromMemory(setImageAsByteArray_NotZipped)
      Catch ex As Exception
          'do nothing as the receiver checks for nothing
      End Try
      Return wbook
  End Function

  ''' <summary>
  ''' Writes a Workbook into the information of a Set
  ''' </summary>
  ''' <param name="setId">The ID of the set to modify</param>
  ''' <param name="wbook">The SpreadsheetGear workbook to store into the setImage</param>
  Public Sub WriteWorkbookForSet(ByVal setId As Long, ByVal wbook As SpreadsheetGear.IWorkbook) Implements ISetDatabase.WriteWorkbookForSet
          'update set
          Dim setImage() As Byte = wbook.SaveToMemory(SpreadsheetGear.FileFormat.Excel8)
          ' Macro manage compression / de-compression automatically so we need to compress the content in order to create a uniform structure
          Dim compressedSetImage As Byte() = UnderlyingSetDB.QdvApi.CompressByteArray(setImage, "MyName")
          ' At this point the workbook has been saved in Excel 97-2003 format and compressed the
          ' same way CreateSet compresses, so ReadWorkbookForSet can inflate either kind of image.
          ' A Nothing workbook, or any save or write error, reaches the caller.
          Dim infoToChange As New Dictionary(Of String, Object)
          infoToChange.Add("RowID", setId)
          infoToChange.Add("SetImage", compressedSetImage)
          UnderlyingSetDB.WriteGroupInfo(infoToChange)
  End Sub

      ''' <summary>
      ''' Any failure in the lookup is rethrown as a QdvApiException with the original exception
      ''' inside.
      ''' </summary>
      Public Function GetFieldValueForSet(setID As Long, mnemonic As String) As Object Implements ISetDatabase.GetFieldValueForSet
          Try
              Dim setInfos As New Dictionary(Of String, Object)
              ' The key is added with Nothing so GetGroupInfo knows which field to fill; if that
              ' call leaves the entry unchanged, the result is Nothing.
              setInfos.Add(mnemonic, Nothing)
              UnderlyingSetDB.GetGroupInfo(setID, setInfos, False)
              Return setInfos(mnemonic)
          Catch ex As Exception
              Throw New QdvApiException("Cannot read a field value in the set.", ErrorIDs.CannotReadDBField, ex)
          End Try
      End Function

      ''' <summary>
      ''' Writes a single column for one row through the same RowID-keyed WriteGroupInfo used for
      ''' set images; failures are rethrown as a QdvApiException.
      ''' </summary>
      Public Sub SetFieldValueForSet(setID As Long, mnemonic As String, value As Object) Implements ISetDatabase.SetFieldValueForSet
          Try
              Dim setInfos As New Dictionary(Of String, Object)
              setInfos.Add("RowID", setID)
              setInfos.Add(mnemonic, value)
              UnderlyingSetDB.WriteGroupInfo(setInfos)
          Catch ex As Exception
              Throw New QdvApiException("Cannot write a field value in the set.", ErrorIDs.CannotWriteDBField, ex)
          End Try

      End Sub


  End Class
