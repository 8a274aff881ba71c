' Wraps a management database object and exposes its path, name, connection, tables and macro
' operations. The estimate table and the custom tables are read together by RetrieveAllTables the
' first time either table property is used. Save writes the estimate table, then each custom
' table. SetMacroButton builds a button description, first turning an "<INTERNAL>" image path into
' a temporary copy of an embedded file, and passes it to the macro owner. RunQdvMacro runs a macro
' through that same owner and shows a message box when the macro reports an error.
Imports DatabaseC
Imports Ixdaza.UserApi.ManagementDatabase
Imports LorsaTro.Common
Imports Ixdaza

Friend Class ManagementDatabase
    Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabase, MicroLanguageApi.IManagementDatabaseForMicroLang

    Private _UnderlyingManagementDB As Database_Management_API.DB_API
    Private qdvApi As QDAPI.Common
    Private _MacroOwner As IMacroOwner = Nothing
    Private callingContextProvider As IExecutionContextProvider
    Private _EstimateTable As ManagementDatabaseEstimateTable = Nothing
    ''' <summary>
    ''' Stays Nothing until RetrieveAllTables runs, and both table properties use it as their only
    ''' load marker. After loading it is a list, empty if there are no custom tables, so the tables
    ''' are not read again.
    ''' </summary>
    Private _CustomTables As List(Of ManagementDatabaseCustomTable) = Nothing

#Region "Properties"

    ''' <summary>
    ''' Path of the database.
    ''' </summary>
    Friend ReadOnly Property Path As String Implements IManagementDatabase.Path
        Get
            Return Me.UnderlyingManagementDB.DbPath
        End Get
    End Property

    ''' <summary>
    ''' Underlying management database.
    ''' </summary>
    Friend ReadOnly Property UnderlyingManagementDB As Database_Management_API.DB_API
        Get
            Return _UnderlyingManagementDB
        End Get
    End Property

    ''' <summary>
    ''' Object which can be used to interract with macros.
    ''' </summary>
    ''' <returns>The macro owner.</returns>
    Public ReadOnly Property MacroOwner As IMacroOwner
        Get
            Return _MacroOwner
        End Get
    End Property

    ''' <summary>
    ''' Name of the database.
    ''' </summary>
    Public ReadOnly Property Database As String Implements IManagementDatabase.Database
        Get
            Return UnderlyingManagementDB.Connection.Database
        End Get
    End Property

    ''' <summary>
    ''' Estimate table of the database.
    ''' </summary>
    Public ReadOnly Property EstimateTable As IManagementDatabaseEstimateTable Implements IManagementDatabase.EstimateTable
        Get
            ' Either property loads both table kinds. If no workbook has BelongsToID 0, this
            ' stays Nothing, and the tables are not read again.
            If _CustomTables Is Nothing Then
                RetrieveAllTables()
            End If
            Return _EstimateTable
        End Get
    End Property

    ''' <summary>
    ''' Custom tables of the database.
    ''' </summary>
    Public ReadOnly Property CustomTables As IEnumerable(Of IManagementDatabaseCustomTable) Implements IManagementDatabase.CustomTables
        Get
            If _CustomTables Is Nothing Then
                RetrieveAllTables()
            End If
            Return _CustomTables
        End Get
    End Property

    ''' <summary>
    ''' Connection to the database.
    ''' </summary>
    Public ReadOnly Property DbConnection As System.Data.Common.DbConnection Implements IManagementDatabase.DbConnection
        Get
            Return UnderlyingManagementDB.Connection
        End Get
    End Property

#End Region

    ''' <summary>
    ''' A null managementDB raises ArgumentNullException. A null qdvApi first records a global error
    ''' message and then raises InvalidOperationException. callingContextProvider is not checked.
    ''' </summary>
    Friend Sub New(managementDB As Database_Management_API.DB_API, qdvApi As QDAPI.Common, callingContextProvider As IExecutionContextProvider)
        If managementDB Is Nothing Then
            Throw New ArgumentNullException("managementDB")
        End If
        If IsNothing(qdvApi) Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("New", My.Resources.CannotInitializeInterface, -1)
            Throw New InvalidOperationException(My.Resources.CannotInitializeInterface)
        End If
        _UnderlyingManagementDB = managementDB
        Me.qdvApi = qdvApi
        ' The macro owner gets the constructor argument directly, so it does not depend on the
        ' field that is assigned on the next line.
        _MacroOwner = New ManagementDatabaseMacroOwner(Me, qdvApi, callingContextProvider)
        Me.callingContextProvider = callingContextProvider
    End Sub

    ''' <summary>
    ''' Reads the estimate table and the custom tables, and links each custom table to its parent.
    ''' </summary>
    Private Sub RetrieveAllTables()
        ' The cast requires LstWorkBooks to hold exactly this dictionary type; any other type
        ' raises InvalidCastException.
        Dim workbookInfos As List(Of Database_Management_API.WorkbookInfo) = CType(UnderlyingManagementDB.LstWorkBooks, Dictionary(Of MelneRia.MyWorkbookView, Database_Management_API.WorkbookInfo)).Values.ToList()
        Dim tablesById As New Dictionary(Of Integer, ManagementDatabaseCustomTable)
        Dim parentIdsByTable As New Dictionary(Of ManagementDatabaseCustomTable, Integer)
        ' Workbooks are visited in tab order. If several have BelongsToID 0, the last one in that
        ' order becomes the estimate table.
        For Each info As Database_Management_API.WorkbookInfo In workbookInfos.OrderBy(Function(i) i.TabPosition)
            If info.BelongsToID = 0 Then
                _EstimateTable = New ManagementDatabaseEstimateTable(Me, info)
            Else
                Dim customTable As New ManagementDatabaseCustomTable(Me, info)
                ' Dictionary.Add throws ArgumentException if two custom tables share an ID.
                tablesById.Add(customTable.ID, customTable)
                ' Only positive parent ids are recorded; any other value leaves the table without
                ' a parent.
                If info.ParentBelongToId > 0 Then
                    parentIdsByTable.Add(customTable, info.ParentBelongToId)
                End If
            End If
        Next
        ' Parents are linked in a second pass, after every table exists, so a parent that comes
        ' after its child in tab order is still found. A parent id that matches no custom table
        ' leaves the child unlinked.
        For Each pair As KeyValuePair(Of ManagementDatabaseCustomTable, Integer) In parentIdsByTable
            Dim parentTable As ManagementDatabaseCustomTable = Nothing
            If tablesById.TryGetValue(pair.Value, parentTable) Then
                pair.Key.SetParentTable(parentTable)
            End If
        Next
        ' The stored list is ordered by ID, not by tab order. For example, ID 5 at tab 1 and ID 3
        ' at tab 2 give the list [3, 5].
        Me._CustomTables = tablesById.Values.OrderBy(Function(i) i.ID).ToList()
    End Sub

    ''' <summary>
    ''' Saves the estimate table and all the custom tables.
    ''' </summary>
    Public Sub Save() Implements IManagementDatabase.Save
        ' Reading EstimateTable here triggers the table load if it has not happened yet, so
        ' CustomTables below is already filled.
        If EstimateTable IsNot Nothing Then EstimateTable.Save()
        For Each table As IManagementDatabaseCustomTable In CustomTables
            table.Save()
        Next
    End Sub

    ''' <summary>
    ''' Sets the appearance of a macro button.
    ''' </summary>
    Public Sub SetMacroButton(buttonNumber As Integer, visible As Integer, text As String, toolTip As String, pngImagePath As String, size As Integer) Implements MicroLanguageApi.IManagementDatabaseForMicroLang.SetMacroButton
        Dim buttonMacro As QDAPI.Estimate.ButtonMacros
        buttonMacro = Nothing
        ' The first "=" assigns and the second compares, so Visible is True only when the value is
        ' exactly 1. A value of 2, for example, gives False.
        buttonMacro.Visible = visible = 1
        buttonMacro.ButtonName = text
        buttonMacro.ButtonTooltip = toolTip
        buttonMacro.FullPathToPNGImage = ResolvePathWithPlaceholders(pngImagePath)
        ' 0 selects Large and 1 selects Small. Any other value, including negatives, selects
        ' Medium.
        Select Case size
            Case 0
                buttonMacro.ButtonSize = QDAPI.Estimate.SizeForMacroButton.Large
            Case 1
                buttonMacro.ButtonSize = QDAPI.Estimate.SizeForMacroButton.Small
            Case Else
                buttonMacro.ButtonSize = QDAPI.Estimate.SizeForMacroButton.Medium
        End Select
        ' Changed is True only while UpdateMacroButton is called.
        buttonMacro.Changed = True
        MacroOwner.UpdateMacroButton(buttonNumber, buttonMacro)
        buttonMacro.Changed = False
    End Sub

    ''' <summary>
    ''' Replaces the internal placeholder of a path by the path of the embedded file extracted to the temporary folder.
    ''' </summary>
    Private Function ResolvePathWithPlaceholders(origPath As String) As String
        Dim resolvedPath As String = origPath
        ' Substring(10) drops exactly the 10 characters of "<INTERNAL>", so the name is whatever
        ' follows a leading placeholder. For example, "<INTERNAL>logo.png" gives "logo.png".
        If origPath.Contains("<INTERNAL>") Then
            Dim fileName As String = origPath.Substring(10)
            Dim embeddedFiles As Dictionary(Of String, String) = UnderlyingManagementDB.GetAllEmbeddedFiles()
            If embeddedFiles.Count > 0 Then
                For Each embeddedFile As KeyValuePair(Of String, String) In embeddedFiles
                    ' Only entries whose key contains "FILES" are checked. Their value is split on
                    ' "|" into a stored name and a checksum.
                    If embeddedFile.Key.Contains("FILES") Then
                        Dim parts As String() = Split(embeddedFile.Value.Trim(), "|")
                        Dim storedName As String = parts(0).Trim()
                        Dim fileKey As String = embeddedFile.Key
                        If storedName = fileName Then
                            Dim checksum As String = parts(1).Trim()
                            ' The target is a fixed temporary subfolder. If no embedded file has a
                            ' matching name, resolvedPath stays the original text with the
                            ' placeholder still in it.
                            resolvedPath = System.IO.Path.Combine(CommonUtility.AlternateTempPathWithSubDir("QDVTempFilesMain"), fileName)
                            ' An existing copy whose checksum matches is reused. Otherwise the
                            ' embedded file is extracted to the same path.
                            If System.IO.File.Exists(resolvedPath) AndAlso QDAPI.CommonFunctions.GetChecksum(resolvedPath) = checksum Then
                                Exit For
                            End If
                            UnderlyingManagementDB.GetEmbeddedFile(fileKey, resolvedPath, True)
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        ' Every path goes through this step, whether it was resolved or not.
        resolvedPath = CommonUtility.AdaptPathWithUserNameAndOtherStuff(resolvedPath)
        Return resolvedPath
    End Function

    ''' <summary>
    ''' Runs a macro and reports its errors.
    ''' </summary>
    Public Sub RunQdvMacro(macroName As String, ByRef errorInfo As Ixdaza.UserApi.MacroExecutionError, context As Ixdaza.UserApi.IManagementDbCallingContext) Implements IManagementDatabase.RunIxdazaMacro
        ' The macro owner fills errorInfo by reference, and the caller receives it whether or not
        ' a message is shown.
        MacroOwner.RunCompiledNormalMacroWithRecompile(macroName, errorInfo, context)
        If Not String.IsNullOrEmpty(errorInfo.ErrorMessage) Then
            Dim errorNumber As Integer = errorInfo.ErrorNumber
            ' A message box appears only when both the message and the error number are set. A
            ' message with number 0 is not shown.
            If errorNumber <> 0 Then
                MsgBox(String.Format(My.Resources.ErrorsReportedMacro, macroName, vbCrLf, errorInfo.ErrorMessage), MsgBoxStyle.Critical, "")
            End If
        End If
    End Sub

End Class
