' Wraps a user-API manager object behind an older, obsolete-marked interface. QDVInterface holds
' one manager instance and hands out Estimate objects, which load an estimate file (by default
' through a temporary copy) and expose calculation, export, global-variable, WBS and
' minute-editing operations. Each Estimate keeps a reference to the QDVInterface that loaded it
' and reads the manager through it on every access. Replacing the manager therefore also changes
' what already loaded estimates talk to. Most operations report failure as a returned string, an
' integer code or a ByRef message instead of throwing. The nested data classes and enums carry
' results in the older shape, and private helpers convert them to and from user-API types.
Imports System.IO

<Obsolete("Use Qdv.QdvInterface.Qdv instead.")>
Public Class QDVInterface

    ''' <summary>
    ''' The single manager instance shared by this wrapper and every Estimate it loads. It is
    ''' created with a Nothing startup path until SetStartupPathWhenQDVIsNotInApplicationFolder
    ''' replaces it.
    ''' </summary>
    Private _Qdv As Qdv.QdvInterface.Qdv = New Qdv.QdvInterface.Qdv(Nothing)

    ''' <summary>
    ''' Friend access lets nested Estimate objects reach the current manager instance without
    ''' exposing it publicly.
    ''' </summary>
    Friend ReadOnly Property Qdv As Qdv.QdvInterface.Qdv
        Get
            Return _Qdv
        End Get
    End Property

    Public Function GetSilentMessageStack() As String()
        Return Me.Qdv.GetSilentMessageStack
    End Function

    ''' <summary>
    ''' Builds a new manager instance and discards the old one, including any initialization done on
    ''' it. Call this before Initialize, because Initialize acts on whichever instance is current at
    ''' that moment.
    ''' </summary>
    Public Sub SetStartupPathWhenQDVIsNotInApplicationFolder(ApplicationStartupPath As String)
        _Qdv = New Qdv.QdvInterface.Qdv(ApplicationStartupPath)
    End Sub

    ''' <summary>
    ''' Forwards to the current manager instance, so it must come after any call to
    ''' SetStartupPathWhenQDVIsNotInApplicationFolder.
    ''' </summary>
    Public Sub Initialize(Optional SilentMode As Boolean = False, Optional LicenseCode As String = "")
        Qdv.Initialize(SilentMode, LicenseCode)
    End Sub

    ''' <summary>
    ''' Exposes the Boolean state as an Integer, 1 for initialized and 0 otherwise.
    ''' </summary>
    Public ReadOnly Property IsInitialized As Integer
        Get
            If Not Qdv.IsInitialized Then Return 0 Else Return 1
        End Get
    End Property

    ''' <summary>
    ''' Defaults WorkOnOriginalEstimate to False, so estimates opened through this overload are
    ''' worked on as a temporary copy of the file.
    ''' </summary>
    Public Function GetEstimate(ByVal FullPathToEstimate As String, ByRef ErrorMessage As String, ByVal ForReadOnly As Boolean) As Estimate
        Return GetEstimate(FullPathToEstimate, ErrorMessage, ForReadOnly, False)
    End Function

    ''' <summary>
    ''' Never throws for load failures. It returns Nothing and puts the exception message in
    ''' ErrorMessage; on success ErrorMessage is empty.
    ''' </summary>
    Public Function GetEstimate(ByVal FullPathToEstimate As String, ByRef ErrorMessage As String,
                                ByVal ForReadOnly As Boolean, ByVal WorkOnOriginalEstimate As Boolean) As Estimate

        ' Cleared first so a stale message from an earlier call is never returned with a valid
        ' estimate.
        ErrorMessage = ""
        Dim TheEstimate As New Estimate()

        Try
            TheEstimate.Load(FullPathToEstimate, ForReadOnly, WorkOnOriginalEstimate, Me)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ' The partly loaded Estimate is dropped so callers can test the result for Nothing
            ' rather than inspect ErrorMessage.
            TheEstimate = Nothing
        End Try

        Return TheEstimate

    End Function

    ''' <summary>
    ''' Delegates to the license manager's CheckLicense. The export, nomenclature and
    ''' version-changing methods of Estimate call it before doing any work.
    ''' </summary>
    Friend Sub DisplayMissingLicenseMessage()
        Qdv.LicenseManager.CheckLicense()
    End Sub

    ''' <summary>
    ''' Holds one loaded estimate and tracks both the path the caller gave and the path actually
    ''' open, which differ when a temporary copy is used. Load must run first, and GetEstimate calls
    ''' it. Save and close then copy the temporary file back or delete it. The user-API estimate
    ''' drives most members. A lower-level estimate and its form object, found by reflection, serve
    ''' the task-creation, deletion, undo, redo and workbook members with names ending in Full or
    ''' tied to the form.
    ''' </summary>
    <Obsolete("Use Qdv.QdvInterface.Qdv and Qdv.UserApi.IEstimate instead. First use Qdv.QdvInterface.Qdv.Initialize" _
    & " and the Qdv.UserApi.QdvManager.EstimateFactory to get Qdv.UserApi.IEstimate")>
    Public Class Estimate

        ''' <summary>
        ''' Set by Load, and needed by every member that touches the manager or the license check.
        ''' </summary>
        Private QDVInterface As QDVInterface = Nothing

        ''' <summary>
        ''' Filled only when the user-API estimate is the concrete type whose non-public
        ''' CurrentEstimate property can be read. It stays Nothing otherwise.
        ''' </summary>
        Private APIEstimate As QDAPI.Estimate
        ''' <summary>
        ''' The form object reached through APIEstimate. CreateNewTaskFull, CreateNewSubTaskFull,
        ''' DeleteTaskFull, Undo, Redo and GetWBSWorkbook all go through it, so they need Load to
        ''' have found it.
        ''' </summary>
        Private APIFrmEstimate As Quick_Devis.NET.frmEstimate
        ''' <summary>
        ''' The estimate object that most members operate on. It is opened on either the original
        ''' file or the temporary copy.
        ''' </summary>
        Private UserApiEstimate As Qdv.UserApi.IEstimate

        ''' <summary>
        ''' Always the path the caller passed to Load, even when a temporary copy is the file
        ''' actually open. Save and close compare the open path against it to decide whether a copy
        ''' exists.
        ''' </summary>
        Private OriginalFullPathToEstimate As String = ""

        ''' <summary>
        ''' Re-reads the wrapper's manager on each access instead of caching it.
        ''' </summary>
        Private ReadOnly Property QdvUserApiManager As Qdv.UserApi.IxdazaManager
            Get
                Return QDVInterface.Qdv.QdvUserApiManager
            End Get
        End Property

        ''' <summary>
        ''' When WorkOnOriginalEstimate is False, the file is first copied to a fresh temporary name
        ''' and that copy is opened, so edits reach the original only through SaveEstimate. The
        ''' reflection step afterwards is needed only by the members that use the form object.
        ''' </summary>
        Friend Sub Load(ByVal FilePath As String, ByVal ForReadOnly As Boolean, ByVal WorkOnOriginalEstimate As Boolean, qdvInterface As QDVInterface)

            Me.QDVInterface = qdvInterface
            OriginalFullPathToEstimate = FilePath

            ' Example: with WorkOnOriginalEstimate False and path C:\a.qdv, the estimate opens on
            ' the temporary file while OriginalFullPathToEstimate keeps C:\a.qdv.
            If Not WorkOnOriginalEstimate Then
                Dim TempFilename As String = QdvUserApiManager.Environment.GetIxdazaTempFileName(".tmp.qdv",
                                                                                              "QDVtemp_", False)
                Try
                    ' Clears any leftover file with the same name so the copy below starts clean.
                    ' Failures here are ignored because the copy overwrites anyway.
                    File.Delete(TempFilename)
                Catch
                End Try

                Try
                    ' The path is only switched after a successful copy, so the exception message
                    ' below still names the source file.
                    File.Copy(FilePath, TempFilename, True)
                    FilePath = TempFilename
                Catch ex As Exception
                    ' Wraps the failure in an IOException. GetEstimate catches it and returns its
                    ' message.
                    Throw New IOException("The file: " & FilePath & " cannot be copied to temporary file: " & TempFilename, ex)
                End Try
            End If

            ' Opens whichever path is now current, the temporary copy or the original, in the
            ' requested read-only mode.
            UserApiEstimate = QdvUserApiManager.EstimateFactory.GetEstimate(FilePath, ForReadOnly)

            ' TryCast yields Nothing for any other IEstimate implementation, and then both
            ' lower-level fields stay Nothing.
            Dim APIQDVEstimate As QDVUserAPI.QDVEstimate = TryCast(UserApiEstimate, QDVUserAPI.QDVEstimate)
            If APIQDVEstimate IsNot Nothing Then
                ' Reads the non-public instance property CurrentEstimate through reflection,
                ' because the lower-level estimate has no public accessor on this type.
                Dim APIEstimateQDAPI As Object = GetType(QDVUserAPI.QDVEstimate).GetProperty("CurrentEstimate",
                                                  Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(APIQDVEstimate, Nothing)

                APIEstimate = TryCast(APIEstimateQDAPI, QDAPI.Estimate)
                If APIEstimate IsNot Nothing Then
                    ' The form object is taken from the lower-level estimate's interface-form
                    ' member and cast to the form type, and it stays Nothing if the cast fails.
                    APIFrmEstimate = TryCast(APIEstimate._InterfaceFrmEstimate, Quick_Devis.NET.frmEstimate)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns an empty string on success or an error text. The estimate is first saved to the
        ''' path it was opened from. When that was a temporary copy, the copy is then written over
        ''' the original path, or over FullPath when one is given. When working on the original
        ''' file, FullPath is not used.
        ''' </summary>
        Public Function SaveEstimate(ByVal RemoveInformationToManagementDatabase As Boolean, Optional FullPath As String = "") As String

            ' Captured before saving, because this open path decides below whether a copy back is
            ' needed.
            Dim tmpFile = UserApiEstimate.FullPath

            Try
                UserApiEstimate.SaveEstimateToDisk("", True)
            Catch ex As Exception
                ' Nothing is copied when the save itself fails, so the original file keeps its
                ' last saved content.
                Return ex.Message
            End Try

            'made below code according new API
            If tmpFile <> OriginalFullPathToEstimate Then
                Try
                    ' A blank or whitespace FullPath means the original location. Example:
                    ' FullPath "  " trims to "", so the temporary file is copied over
                    ' OriginalFullPathToEstimate.
                    If FullPath.Trim = "" Then
                        File.Copy(tmpFile, OriginalFullPathToEstimate, True)
                    Else
                        File.Copy(tmpFile, FullPath, True)
                    End If
                Catch ex As Exception
                    ' The same trim test picks which destination to name in the message, so the
                    ' text matches the copy that was tried.
                    If FullPath.Trim = "" Then
                        Return "Cannot copy temp file: " & tmpFile & " to " & OriginalFullPathToEstimate & vbCrLf & ex.Message
                    Else
                        Return "Cannot copy temp file: " & tmpFile & " to " & FullPath & vbCrLf & ex.Message
                    End If
                End Try
            End If

            Return ""

        End Function


        ''' <summary>
        ''' Closes the estimate, then removes its temporary copy if one was used. Returns an error
        ''' text only when reading the path or closing fails. Failure to delete the temporary file
        ''' is silent.
        ''' </summary>
        Public Function CloseEstimate() As String

            Dim tmpFile As String = ""

            Try
                ' The path is read before Close, since the estimate may not expose it afterwards.
                tmpFile = UserApiEstimate.FullPath
                UserApiEstimate.Close()
            Catch ex As Exception
                Return ex.Message
            End Try

            'made below code according new API
            If tmpFile <> OriginalFullPathToEstimate Then
                Try
                    ' This runs only when the open file differs from the original, so the caller's
                    ' real file is never deleted here.
                    File.Delete(tmpFile)
                Catch
                End Try
            End If

            Return ""

        End Function

        ''' <summary>
        ''' The file actually open, which is the temporary copy unless the estimate was loaded with
        ''' WorkOnOriginalEstimate True.
        ''' </summary>
        Public ReadOnly Property EstimateTemporaryFullPath As String
            Get
                Return UserApiEstimate.FullPath
            End Get
        End Property

        ''' <summary>
        ''' The path given to Load, whatever file is actually open.
        ''' </summary>
        Public ReadOnly Property EstimateFullPath As String
            Get
                Return OriginalFullPathToEstimate
            End Get
        End Property

        ''' <summary>
        ''' Looks up the WBS task at a worksheet row in the current version, on the expanded or
        ''' condensed sheet, and returns its HexID. Exceptions are not caught here.
        ''' </summary>
        Public Function GetHexIDInWBSFromRowNumber(ByVal RowNumber As Integer,
                                                   ByVal ForExpandedSheet As Boolean) As String
            'made according new API
            Return UserApiEstimate.CurrentVersion.Wbs.GetTaskFromWorksheetRow(RowNumber, ForExpandedSheet).HexID
        End Function

        ''' <summary>
        ''' Return codes: 0 on success, 3 when the full computation throws, 4 when the costs-only
        ''' computation throws. ForceItWhenNotNeeded and SynchronizeWithManagement are used only
        ''' when ComputeAll is True.
        ''' </summary>
        Public Function ComputeEstimate(ByVal ComputeAll As Boolean,
                                        ByVal ForceItWhenNotNeeded As Boolean, ByVal SynchronizeWithManagement As Boolean) As Integer
            'made according new API
            If ComputeAll Then

                Try
                    UserApiEstimate.CurrentVersion.ComputeAll(ForceItWhenNotNeeded, SynchronizeWithManagement)
                Catch ex As Exception
                    Return 3
                End Try

            Else

                Try
                    UserApiEstimate.CurrentVersion.ComputeCostsOnly()
                Catch ex As Exception
                    Return 4
                End Try
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Copies the estimate's version map into an array of EstimateVersion. Each entry's key
        ''' becomes VersionID and its value VersionNumber, in the map's enumeration order.
        ''' </summary>
        Public Function GetCollectionOfVersions() As EstimateVersionsCollection

            'made according new API
            Dim Versions = UserApiEstimate.EstimateVersions
            Dim VersionTable As New EstimateVersionsCollection()

            ' ReDim to Count minus 1 gives exactly Count slots. For an empty map this is ReDim
            ' (-1), an empty array rather than Nothing.
            ReDim VersionTable.VersionTable(Versions.Count - 1)
            For i As Integer = 0 To VersionTable.VersionTable.Length - 1
                ' Each slot needs its own object, because ReDim leaves class-typed elements as
                ' Nothing.
                VersionTable.VersionTable(i) = New EstimateVersion()
            Next

            Dim Indice As Integer = 0
            For Each Elt In Versions
                VersionTable.VersionTable(Indice).VersionID = Elt.Key
                VersionTable.VersionTable(Indice).VersionNumber = Elt.Value
                Indice += 1
            Next

            Return VersionTable
        End Function

        ''' <summary>
        ''' Saves a read-only copy of a version's WBS workbook to a file and returns an empty string
        ''' on success or the exception message. The copy drops protection and formulas and shows
        ''' headings and gridlines. KeepWhat decides which sheets remain and whether information is
        ''' kept.
        ''' </summary>
        Public Function ExtractWBS(ByVal FullPathToTargetFile As String,
                                   ByVal Format As XLFormat,
                                   Optional ByVal Version As Integer = 0,
                                   Optional ByVal KeepWhat As KeepWhatInWBS = KeepWhatInWBS.BothSheetsWithInformation) As String

            ' The license check runs outside the Try, so anything it throws reaches the caller
            ' instead of being returned as a string.
            QDVInterface.DisplayMissingLicenseMessage()

            Try

                ' The current version is used when its number equals the requested one; otherwise
                ' GetVersion fetches it. Example: if the current version is 2 and Version is left
                ' at 0, GetVersion(0) is used.
                Dim TheVersion = UserApiEstimate.CurrentVersion
                If TheVersion.Version <> Version Then
                    TheVersion = UserApiEstimate.GetVersion(Version)
                End If

                Dim Wbs As Qdv.UserApi.IWbs = TheVersion.Wbs

                Dim WkbParams As New Qdv.UserApi.WorkbookParameters

                ' Only Biff8 selects the older binary format, and every other XLFormat value
                ' produces OpenXML.
                Select Case Format
                    Case XLFormat.Biff8
                        WkbParams.FileFormat = Global.Ixdaza.UserApi.WorkbookFileFormat.Biff8
                    Case Else
                        WkbParams.FileFormat = Global.Ixdaza.UserApi.WorkbookFileFormat.OpenXML
                End Select

                ' Protection and formulas are dropped so the exported file holds plain values.
                WkbParams.KeepProtected = False
                WkbParams.KeepFormulas = False
                WkbParams.ShowHeadingsAndGridlines = True

                ' If KeepWhat matches none of the cases below, WbsToKeep stays at the enum's
                ' default value and KeepInformation stays False.
                Dim WbsToKeep As Qdv.UserApi.WbsSheets = Nothing
                Dim KeepInformation As Boolean = False

                ' Both-sheets is the only option that keeps All sheets. Each remaining option
                ' keeps one sheet, with or without information.
                Select Case KeepWhat
                    Case KeepWhatInWBS.BothSheetsWithInformation
                        WbsToKeep = Global.Ixdaza.UserApi.WbsSheets.All
                        KeepInformation = True
                    Case KeepWhatInWBS.CondensedOnlyWithInformation
                        WbsToKeep = Global.Ixdaza.UserApi.WbsSheets.Condensed
                        KeepInformation = True
                    Case KeepWhatInWBS.CondensedOnlyWithoutInformation
                        WbsToKeep = Global.Ixdaza.UserApi.WbsSheets.Condensed
                        KeepInformation = False
                    Case KeepWhatInWBS.ExpandedOnlyWithInformation
                        WbsToKeep = Global.Ixdaza.UserApi.WbsSheets.Expanded
                        KeepInformation = True
                    Case KeepWhatInWBS.ExpandedOnlyWithoutInformation
                        WbsToKeep = Global.Ixdaza.UserApi.WbsSheets.Expanded
                        KeepInformation = False
                End Select

                ' The workbook parameters, the sheet choice and the information flag are all
                ' passed in one call that builds the copy.
                Dim ReadOnlyWkb As SpreadsheetGear.IWorkbook = Wbs.GetReadOnlyCopyOfWorkbook(
                    WkbParams, WbsToKeep, KeepInformation)

                ' The save format follows the same Biff8-or-else rule as WkbParams.FileFormat
                ' above, so the content and the file extension format agree.
                Select Case Format
                    Case XLFormat.Biff8
                        ReadOnlyWkb.SaveAs(FullPathToTargetFile, SpreadsheetGear.FileFormat.Excel8)
                    Case Else
                        ReadOnlyWkb.SaveAs(FullPathToTargetFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                End Select

            Catch ex As Exception
                Return ex.Message
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Describes each sheet of a version's overhead workbook, in workbook order. Every entry
        ''' starts with MustKeepSheet True, so a caller can clear the flag on sheets to drop and
        ''' pass the result to ExtractOverhead. Returns Nothing and sets ErrorMessage on failure.
        ''' </summary>
        Public Function GetOverheadSheetInformation(ByRef ErrorMessage As String, Optional ByVal Version As Integer = 0) As OverheadSheetInformation

            QDVInterface.DisplayMissingLicenseMessage()

            ErrorMessage = ""

            ' Always fetched as OpenXML with protection kept, whatever format the later export
            ' uses. Only the sheet list is read here.
            Dim ReadOnlyWkb As SpreadsheetGear.IWorkbook = GetOverheadasSpreadsheetGearWorkbook(
                ErrorMessage, XLFormat.OpenXML, Version, True)

            ' The helper sets ErrorMessage when it fails, so a non-empty message means there is no
            ' workbook to read.
            If ErrorMessage <> "" Then Return Nothing

            Dim SheetResult() As SheetInOverhead = Nothing
            Dim CurrentIndex As Integer = 0

            Try

                ' If the workbook has no sheets, the loop never runs and SheetInfo ends up Nothing
                ' rather than an empty array.
                For Index As Integer = 0 To ReadOnlyWkb.Sheets.Count - 1
                    ' Grows the array by one slot per sheet and keeps earlier entries.
                    ' CurrentIndex always equals Index, so entry i describes worksheet i.
                    ReDim Preserve SheetResult(CurrentIndex)
                    Dim SheetInfo As Qdv.UserApi.OverheadSheetInfo = QdvUserApiManager.WorksheetManager.GetOverheadSheetInformation(
                        ReadOnlyWkb.Worksheets(Index))

                    ' The new slot must be created before its fields are set, because ReDim
                    ' Preserve adds Nothing.
                    SheetResult(CurrentIndex) = New SheetInOverhead

                    SheetResult(CurrentIndex).PrivateSheetName = SheetInfo.Name
                    SheetResult(CurrentIndex).PrivateSheetLocalizedName = SheetInfo.LocalizedName
                    ' Defaulting to keep means an unedited result passed back to ExtractOverhead
                    ' removes no sheets.
                    SheetResult(CurrentIndex).MustKeepSheet = True

                    ' A kind not matched below leaves PrivateSheetType at its default, TypeNative,
                    ' which is 0.
                    Select Case SheetInfo.Kind

                        Case Global.Ixdaza.UserApi.SheetKind.Free
                            SheetResult(CurrentIndex).PrivateSheetType = TypeOfSheet.TypeFree
                        Case Global.Ixdaza.UserApi.SheetKind.Native
                            SheetResult(CurrentIndex).PrivateSheetType = TypeOfSheet.TypeNative
                        Case Global.Ixdaza.UserApi.SheetKind.UserDefined
                            SheetResult(CurrentIndex).PrivateSheetType = TypeOfSheet.TypeUserDefined
                    End Select

                    CurrentIndex += 1
                Next

            Catch ex As Exception
                ErrorMessage = ex.Message
                Return Nothing
            End Try

            ' The array is wrapped in the older collection type that ExtractOverhead accepts.
            Return New OverheadSheetInformation With {
                .SheetInfo = SheetResult
            }
        End Function

        ''' <summary>
        ''' Exports a version's overhead workbook to a file, unprotected and with formulas. When
        ''' AllSheetsToKeep is given, it first removes each sheet whose entry has MustKeepSheet
        ''' False. Returns an empty string on success or an error text.
        ''' </summary>
        Public Function ExtractOverhead(ByVal FullPathToTargetFile As String, ByVal Format As XLFormat,
                                        Optional ByVal Version As Integer = 0,
                                        Optional ByVal AllSheetsToKeep As OverheadSheetInformation = Nothing) As String

            QDVInterface.DisplayMissingLicenseMessage()

            Dim ErrorMessage As String = ""

            ' KeepProtected False here, unlike GetOverheadSheetInformation, so the exported file
            ' is unprotected.
            Dim ReadOnlyWkb As SpreadsheetGear.IWorkbook = GetOverheadasSpreadsheetGearWorkbook(
                ErrorMessage, Format, Version, False)

            ' The license check inside the helper also runs, so it is called twice on this path.
            If ErrorMessage <> "" Then
                Return ErrorMessage
            End If

            Try

                ' Nothing for AllSheetsToKeep means the whole workbook is exported.
                If Not IsNothing(AllSheetsToKeep) Then

                    Dim AllSheets As SheetInOverhead() = AllSheetsToKeep.SheetInfo
                    Dim SheetToRemove As New List(Of SpreadsheetGear.IWorksheet)
                    ' Matching is by position only, so AllSheetsToKeep must come from
                    ' GetOverheadSheetInformation for the same version. Example: entries {True,
                    ' False, True} remove worksheet 1 only. An index past the last sheet throws
                    ' and is returned as the error text.
                    For i As Integer = 0 To AllSheets.Length - 1
                        If Not AllSheets(i).MustKeepSheet Then
                            SheetToRemove.Add(ReadOnlyWkb.Worksheets(i))
                        End If
                    Next

                    ' Sheets are first collected and then removed in one call, so the loop's
                    ' indexes do not shift while it runs.
                    QdvUserApiManager.WorksheetManager.RemoveSheetsFromWorkbook(ReadOnlyWkb, SheetToRemove)
                End If

            Catch ex As Exception
                Return ex.Message
            End Try

            Try

                ' Biff8 saves in the older binary format, and any other value saves as OpenXML.
                Select Case Format
                    Case XLFormat.Biff8
                        ReadOnlyWkb.SaveAs(FullPathToTargetFile, SpreadsheetGear.FileFormat.Excel8)
                    Case Else
                        ReadOnlyWkb.SaveAs(FullPathToTargetFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                End Select

            Catch ex As Exception
                Return ex.Message
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Builds a report workbook for the given profile through the estimate. Returns Nothing and
        ''' sets ErrorMessage on failure. ErrorMessage is left untouched on success, so callers
        ''' should clear it first, as ExtractReport does.
        ''' </summary>
        Public Function GetReportAsSpreadsheetGearWorkbook(ByRef ErrorMessage As String,
                                                           ByVal WithFormulas As Boolean,
                                                           ByVal Profile As String,
                                                           Optional ByVal ProfileInfo As Dictionary(Of String, Object) = Nothing) As SpreadsheetGear.IWorkbook
            QDVInterface.DisplayMissingLicenseMessage()
            Try

                ' With no ProfileInfo, Nothing is passed on and the report uses the profile alone.
                ' Otherwise the dictionary is loaded into a report-properties object.
                Dim ReportProfileInfo As Qdv.UserApi.ReportProperties = Nothing
                'made according new API
                If Not ProfileInfo Is Nothing Then

                    ReportProfileInfo = New Qdv.UserApi.ReportProperties()
                    ReportProfileInfo.LoadFromDictionary(ProfileInfo)

                End If


                ' Maps the Boolean to the lower-level export type, which decides whether formulas
                ' stay in the report.
                Dim ExportType As QDAPI.IExportType = If(WithFormulas, QDAPI.IExportType.WithFormulas, QDAPI.IExportType.WithoutFormulas)

                Return UserApiEstimate.GetReportWorkbook(ExportType, Profile, ReportProfileInfo)

            Catch ex As Exception
                ErrorMessage = ex.Message
                Return Nothing
            End Try

        End Function


        ''' <summary>
        ''' Builds a nomenclature workbook for the current version from the grouping, sorting,
        ''' filter, colour, mode, scope and column choices. Returns Nothing and sets ErrorMessage on
        ''' failure. Values for GroupBy and SortBy can come from the mnemonics in
        ''' GetOptionsForNomenclatures.
        ''' </summary>
        Public Function GetNomenclaturesasSpreadsheetGearWorkbook(ByRef ErrorMessage As String,
                        ByVal Format As XLFormat,
                        ByVal GroupBy As String,
                        ByVal SortBy As String,
                        ByVal Filter As NomenclaturesFilters,
                        ByVal Color As NomenclaturesColorSelection,
                        ByVal Mode As NomenclaturesModes,
                        ByVal Scope As String,
                        ByVal IncludeOverheadMinute As Boolean,
                        ByVal WithFormulas As Boolean, ByVal Columns As List(Of String)) As SpreadsheetGear.IWorkbook

            QDVInterface.DisplayMissingLicenseMessage()

            Dim wkb As SpreadsheetGear.IWorkbook = Nothing

            'made according new API
            Try

                ' The enum values are assigned straight to the properties, so the numeric values
                ' of the older enums are what the user API receives.
                Dim NomenclaturesProps = New Qdv.UserApi.NomenclaturesProperties()

                NomenclaturesProps.Color = Color
                NomenclaturesProps.Filter = Filter
                NomenclaturesProps.GroupBy = GroupBy
                NomenclaturesProps.IncludedColumns = Columns
                NomenclaturesProps.IncludeOverheadMinute = IncludeOverheadMinute
                NomenclaturesProps.Mode = Mode
                NomenclaturesProps.SortBy = SortBy

                ' The font name, size, flag and numeric argument are fixed here, and callers
                ' cannot change them.
                wkb = UserApiEstimate.CurrentVersion.Nomenclatures.GetWorkbook(NomenclaturesProps, Scope, WithFormulas, "Calibri", 11, True, 13619151)

            Catch ex As Exception
                ErrorMessage = ex.Message
                Return Nothing
            End Try

            Return wkb
        End Function

        ''' <summary>
        ''' Writes a report workbook to a file with headings and gridlines shown, in OpenXML or
        ''' Biff8. Returns an empty string on success or an error text, including when the file is
        ''' missing after saving.
        ''' </summary>
        Public Function ExtractReport(ByVal FullPathToTargetFile As String, ByVal Format As XLFormat,
                        ByVal WithFormulas As Boolean,
                        ByVal Profile As String,
                        Optional ByVal ProfileInfo As Dictionary(Of String, Object) = Nothing) As String

            QDVInterface.DisplayMissingLicenseMessage()

            ' A blank or whitespace-only path is refused before any work is done.
            If FullPathToTargetFile.Trim = "" Then Return "Must provide a filename!"

            ' This is what QDVAPI.OpenReportForEstimateInHiddenApp does
            If Not File.Exists(FullPathToTargetFile) Then
                Try
                    File.Delete(FullPathToTargetFile)
                Catch
                    Return "Unable to delete existing file!"
                End Try
            End If

            Try

                ' Starts empty so the test below only sees a message set by
                ' GetReportAsSpreadsheetGearWorkbook.
                Dim ErrorMessage As String = ""

                Dim Workbook As SpreadsheetGear.IWorkbook = GetReportAsSpreadsheetGearWorkbook(ErrorMessage,
                    WithFormulas, Profile, ProfileInfo)
                If ErrorMessage <> "" Then
                    Return ErrorMessage
                End If

                ' Headings and gridlines are switched on before saving so they appear in the
                ' exported file.
                QdvUserApiManager.WorksheetManager.ShowHeadingsAndGridlines(Workbook)

                Select Case Format
                    Case XLFormat.Biff8
                        Workbook.SaveAs(FullPathToTargetFile, SpreadsheetGear.FileFormat.Excel8)
                    Case Else
                        Workbook.SaveAs(FullPathToTargetFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                End Select

                ' This is what QDVAPI.OpenBoqForEstimateInHiddenApp does
                If Not File.Exists(FullPathToTargetFile) Then Return "Unable to create file!"

            Catch ex As Exception
                ' Save failures and any other exception get a fixed prefix and the exception
                ' message, separated by two line breaks.
                Return "Cannot create report!" & vbCrLf & vbCrLf & ex.Message
            End Try

            Return ""
        End Function


        ''' <summary>
        ''' Same flow as ExtractReport, with the nomenclature workbook as the source. It takes the
        ''' path check, builds the workbook, shows headings, saves in the chosen format and confirms
        ''' the file exists.
        ''' </summary>
        Public Function ExtractNomenclatures(ByVal FullPathToTargetFile As String, ByVal Format As XLFormat,
                        ByVal GroupBy As String, ByVal SortBy As String, ByVal Filter As NomenclaturesFilters,
                        ByVal Color As NomenclaturesColorSelection, ByVal Mode As NomenclaturesModes,
                        ByVal Scope As String,
                        ByVal IncludeOverheadMinute As Boolean,
                        ByVal WithFormulas As Boolean, ByVal Columns As List(Of String)) As String

            QDVInterface.DisplayMissingLicenseMessage()

            ' A blank or whitespace-only path returns an error before the workbook is built.
            If FullPathToTargetFile.Trim = "" Then Return "Must provide a filename!"

            ' This is what QDVAPI.OpenReportForEstimateInHiddenApp does
            If Not File.Exists(FullPathToTargetFile) Then
                Try
                    File.Delete(FullPathToTargetFile)
                Catch
                    Return "Unable to delete existing file!"
                End Try
            End If

            Try

                ' Starts empty so a non-empty value after the call means the workbook could not be
                ' built.
                Dim ErrorMessage As String = ""

                Dim Workbook As SpreadsheetGear.IWorkbook = GetNomenclaturesasSpreadsheetGearWorkbook(ErrorMessage,
                Format, GroupBy, SortBy, Filter, Color, Mode, Scope, IncludeOverheadMinute, WithFormulas, Columns)


                If ErrorMessage <> "" Then
                    Return ErrorMessage
                End If

                ' Applied to the built workbook so the saved file shows headings and gridlines.
                QdvUserApiManager.WorksheetManager.ShowHeadingsAndGridlines(Workbook)

                Select Case Format
                    Case XLFormat.Biff8
                        Workbook.SaveAs(FullPathToTargetFile, SpreadsheetGear.FileFormat.Excel8)
                    Case Else
                        Workbook.SaveAs(FullPathToTargetFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                End Select

                ' This is what QDVAPI.OpenBoqForEstimateInHiddenApp does
                If Not File.Exists(FullPathToTargetFile) Then Return "Unable to create file!"

            Catch ex As Exception
                ' This catch also covers exceptions thrown by SaveAs, which come back with this
                ' prefix.
                Return "Cannot create nomenclature view!" & vbCrLf & vbCrLf & ex.Message
            End Try

            Return ""
        End Function


        ''' <summary>
        ''' Not to use yet: may only be used by the immo module.
        ''' </summary>
        Public Function ExtractBOQ(ByVal FullPathToTargetFile As String, ByVal Format As XLFormat,
                        ByVal GetOriginal As Boolean, Optional ByVal Version As Integer = 0) As String

            QDVInterface.DisplayMissingLicenseMessage()

            Return ""

        End Function

        ''' <summary>
        ''' Reports the estimate's cost-recalculation flag as 1 or 0. The value is set by assigning
        ''' to the property name.
        ''' </summary>
        Public ReadOnly Property CostNeedsRecalc As Integer
            Get
                'made according new API

                If UserApiEstimate.NeedsRecalculateCosts Then
                    CostNeedsRecalc = 1
                Else
                    CostNeedsRecalc = 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same 1 or 0 mapping as CostNeedsRecalc, for the selling-price flag.
        ''' </summary>
        Public ReadOnly Property SellingPriceNeedsRecalc As Integer
            Get
                'made according new API
                If UserApiEstimate.NeedsRecalculateSellingPrices Then
                    SellingPriceNeedsRecalc = 1
                Else
                    SellingPriceNeedsRecalc = 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reads every global variable of a version into the older format, recording name, access,
        ''' typed value and whether the caller may edit it. HasBeenChanged is cleared on every entry
        ''' so only later setter calls mark changes. With no variables, GlobalVariableArray is
        ''' Nothing rather than empty.
        ''' </summary>
        Public Function GetGlobalVariables(Optional ByVal Version As Integer = 0) As GlobalVariableCollection
            'made according new API
            Dim ReturnColl As New GlobalVariableCollection

            ' Version selection follows the same rule as ExtractWBS. The editing rules below still
            ' key off the requested Version being 0.
            Dim TheVersion = UserApiEstimate.CurrentVersion
            If TheVersion.Version <> Version Then
                TheVersion = UserApiEstimate.GetVersion(Version)
            End If


            Dim VarNames As IList(Of String) = TheVersion.GlobalVariables.GetGlobalVariableNames()
            ReDim ReturnColl.GlobalVariableArray(VarNames.Count - 1)

            For i As Integer = 0 To VarNames.Count - 1
                ' Slots are created up front because ReDim leaves them as Nothing.
                ReturnColl.GlobalVariableArray(i) = New GlobalVariable()
            Next

            Dim varIndex As Integer = 0
            For Each VarName As String In VarNames
                'this variable may not exist
                Dim varInfo As Qdv.UserApi.GlobalVariableInfo = TheVersion.GlobalVariables.GetVariableInfo(VarName)

                ' The Friend field is set directly, so HasBeenChanged is not raised while the
                ' entry is being filled.
                ReturnColl.GlobalVariableArray(varIndex).TheVariableName = VarName

                ' Access other than ReadOnly or WriteOnly is reported as read-write.
                If varInfo.Access = Global.Ixdaza.UserApi.GlobalVariableAccess.ReadOnly Then
                    ReturnColl.GlobalVariableArray(varIndex).TheVariablePermissions = GlobalVariable.Permissions.IsReadOnly
                ElseIf varInfo.Access = Global.Ixdaza.UserApi.GlobalVariableAccess.WriteOnly Then
                    ReturnColl.GlobalVariableArray(varIndex).TheVariablePermissions = GlobalVariable.Permissions.IsWriteOnly
                Else
                    ReturnColl.GlobalVariableArray(varIndex).TheVariablePermissions = GlobalVariable.Permissions.IsReadWrite
                End If

                ' Only the field that matches the type carries the value. The others get "", 0 or
                ' DateTime.MinValue so stale data never appears.
                If varInfo.Type = Global.Ixdaza.UserApi.GlobalVariableType.Text Then

                    ReturnColl.GlobalVariableArray(varIndex).TheVariableType = GlobalVariable.TypeOfVar.IsText
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableNumber = 0
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableText = CStr(varInfo.Value)
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableDate = DateTime.MinValue

                ElseIf varInfo.Type = Global.Ixdaza.UserApi.GlobalVariableType.[Date] Then

                    ReturnColl.GlobalVariableArray(varIndex).TheVariableType = GlobalVariable.TypeOfVar.IsDate
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableText = ""
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableNumber = 0
                    ' CDate and CDbl below throw if the stored value cannot convert, and that
                    ' exception reaches the caller.
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableDate = CDate(varInfo.Value)

                Else

                    ReturnColl.GlobalVariableArray(varIndex).TheVariableType = GlobalVariable.TypeOfVar.IsNumeric
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableText = ""
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableNumber = CDbl(varInfo.Value)
                    ReturnColl.GlobalVariableArray(varIndex).TheVariableDate = DateTime.MinValue

                End If

                'handling of protected variables: they cannot be deleted (but they can be changed) or added.
                If Version = 0 Then
                    ' The prefix test is case-insensitive. Example: "sys_count" with ReadOnly
                    ' access gives "SYS_" and Cannot_Edit, while "glv_rate" gives Can_Edit
                    ' whatever its access.
                    Select Case UCase(Left(VarName, 4))
                        Case "GLV_"
                            ReturnColl.GlobalVariableArray(varIndex).TheEditAllowed = GlobalVariable.CanEdit.Can_Edit
                        Case "SYS_"
                            'back to old situation 2012-11-19 to avoir counters errors: When variable doesn't exist, return cannot write so that no further action is atempted. If  write to variable fails, exception is thrown.
                            'A variable that doesn't exist is cannot write
                            Select Case varInfo.Access
                                ' A SYS_ variable is editable only when its access allows writing.
                                Case Global.Ixdaza.UserApi.GlobalVariableAccess.WriteOnly, Global.Ixdaza.UserApi.GlobalVariableAccess.ReadWrite
                                    ReturnColl.GlobalVariableArray(varIndex).TheEditAllowed = GlobalVariable.CanEdit.Can_Edit

                                Case Else
                                    ReturnColl.GlobalVariableArray(varIndex).TheEditAllowed = GlobalVariable.CanEdit.Cannot_Edit
                            End Select
                        Case Else
                            ' Names with any other prefix, or shorter than four characters, are
                            ' never editable.
                            ReturnColl.GlobalVariableArray(varIndex).TheEditAllowed = GlobalVariable.CanEdit.Cannot_Edit
                    End Select

                Else
                    ' Variables read for any version other than 0 are all reported as not
                    ' editable.
                    ReturnColl.GlobalVariableArray(varIndex).TheEditAllowed = GlobalVariable.CanEdit.Cannot_Edit
                End If

                ' Ensures the returned collection starts unchanged, so WriteGlobalVariables only
                ' writes what the caller edits afterwards.
                ReturnColl.GlobalVariableArray(varIndex).HasBeenChanged = False
                varIndex += 1
            Next VarName

            ' varIndex is 0 only when there were no names, so callers get Nothing instead of an
            ' empty array.
            If varIndex = 0 Then ReturnColl.GlobalVariableArray = Nothing

            Return ReturnColl
        End Function

        ''' <summary>
        ''' Writes back entries whose HasBeenChanged flag is set, always into the current version.
        ''' When JustAddOrUpdate is False, it also deletes existing GLV_, MGT_ and PMP_ variables
        ''' absent from the given set. Returns an empty string or "ERROR: " plus a message. The
        ''' ByRef counts are assigned only on the success path.
        ''' </summary>
        Public Function WriteGlobalVariables(ByVal SetOfGlobalVar As GlobalVariableCollection,
                                             Optional ByVal JustAddOrUpdate As Boolean = True, _
                                             Optional ByRef NumberUpdatedOrAdded As Integer = 0,
                                             Optional ByRef NumberDeleted As Integer = 0) As String
            'made according new API

            Dim UpdatedOrAdded As Integer = 0
            ' Local counters are used so the ByRef outputs keep their input values if an error
            ' return happens midway.
            Dim Deleted As Integer = 0

            ' A Nothing collection writes and deletes nothing and reports both counts as 0.
            If Not IsNothing(SetOfGlobalVar) Then
                Dim CurrGlobalVariables As Qdv.UserApi.IGlobalVariables = UserApiEstimate.CurrentVersion.GlobalVariables

                Dim GVTable() As GlobalVariable = SetOfGlobalVar.GlobalVariableArray
                ' The existing names are captured before any write, so variables added in this
                ' call cannot be picked up for deletion.
                Dim OldGlobalVariableNames As IList(Of String) = CurrGlobalVariables.GetGlobalVariableNames()

                Dim NewGlobalVariableNames As New List(Of String)

                For i As Integer = 0 To GVTable.Length - 1
                    ' Unchanged entries are skipped for writing but still count as present for the
                    ' deletion pass below.
                    If GVTable(i).HasBeenChanged Then
                        Try
                            Dim newVarInfo As Qdv.UserApi.GlobalVariableInfo = ConvertFromObsoleteFormat(GVTable(i))

                            ' Only writes that the user API reports as successful increase the
                            ' count.
                            If CurrGlobalVariables.SetVariable(newVarInfo) Then
                                UpdatedOrAdded += 1
                            End If

                        Catch ex As Exception
                            Return "ERROR: " & ex.Message
                        End Try
                    End If

                    ' Stored trimmed and upper-cased so the deletion pass compares names without
                    ' regard to case or surrounding spaces.
                    NewGlobalVariableNames.Add(Trim(UCase(GVTable(i).VariableName)))
                Next

                If Not JustAddOrUpdate Then

                    ' Delete existing variables which are not in the selection
                    Deleted = 0
                    Try
                        For Each Elt As String In OldGlobalVariableNames
                            ' Example: existing {"glv_a", "GLV_B", "SYS_X"} with new {"GLV_A"}
                            ' deletes GLV_B only. glv_a matches case-insensitively, and SYS_X is
                            ' outside the prefixes handled here.
                            Dim UpCase_Elt As String = UCase(Trim(Elt))
                            If UpCase_Elt <> "" Then

                                Select Case Left(UpCase_Elt, 4)
                                    ' Only these three prefixes are ever deleted. Any other
                                    ' variable survives even when it is missing from the set.
                                    Case "GLV_", "MGT_", "PMP_"
                                        If Not NewGlobalVariableNames.Contains(UpCase_Elt) Then
                                            ' Deletes by the original trimmed name rather than the
                                            ' upper-cased copy used for comparison.
                                            CurrGlobalVariables.DeleteVariable(Trim(Elt))
                                            Deleted += 1
                                        End If
                                End Select

                            End If
                        Next Elt
                    Catch ex As Exception
                        Return "ERROR: " & ex.Message
                    End Try

                End If

            End If

            ' Reached only when every step succeeded, so the counts reflect completed work.
            NumberUpdatedOrAdded = UpdatedOrAdded
            NumberDeleted = Deleted
            Return ""

        End Function

        ''' <summary>
        ''' Maps an older-format variable to a user-API GlobalVariableInfo. Unknown permissions
        ''' become ReadWrite and unknown types become Text, and only the value field matching the
        ''' type is copied.
        ''' </summary>
        Private Function ConvertFromObsoleteFormat(varInfo As GlobalVariable) As Qdv.UserApi.GlobalVariableInfo
            Dim newVarInfo As New Qdv.UserApi.GlobalVariableInfo

            newVarInfo.Name = varInfo.VariableName

            'made according new API

            Select Case varInfo.VariablePermissions
                Case GlobalVariable.Permissions.IsReadOnly
                    newVarInfo.Access = Global.Ixdaza.UserApi.GlobalVariableAccess.ReadOnly
                Case GlobalVariable.Permissions.IsWriteOnly
                    newVarInfo.Access = Global.Ixdaza.UserApi.GlobalVariableAccess.WriteOnly
                Case Else
                    newVarInfo.Access = Global.Ixdaza.UserApi.GlobalVariableAccess.ReadWrite
            End Select

            ' Example: VariableType IsDate copies VariableDate and ignores the text and number
            ' fields.
            Select Case varInfo.VariableType
                Case GlobalVariable.TypeOfVar.IsNumeric
                    newVarInfo.Type = Global.Ixdaza.UserApi.GlobalVariableType.[Numeric]
                    newVarInfo.Value = varInfo.VariableNumber
                Case GlobalVariable.TypeOfVar.IsDate
                    newVarInfo.Type = Global.Ixdaza.UserApi.GlobalVariableType.[Date]
                    newVarInfo.Value = varInfo.VariableDate
                Case Else
                    newVarInfo.Type = Global.Ixdaza.UserApi.GlobalVariableType.Text
                    newVarInfo.Value = varInfo.VariableText
            End Select

            Return newVarInfo
        End Function

        ''' <summary>
        ''' Lists a version's WBS column mappings in the older format: mnemonic, display name, field
        ''' type and whether each is read. Returns Nothing and sets ErrorMessage on failure. The
        ''' result can be edited and passed to GetDataForWBS.
        ''' </summary>
        Public Function GetMappingForWBS(ByRef ErrorMessage As String, Optional ByVal Version As Integer = 0) As MappingCollection
            'made according new API
            ErrorMessage = ""

            Dim TheMappingArray() As Mapping

            Try

                Dim TheVersion = UserApiEstimate.CurrentVersion
                If TheVersion.Version <> Version Then
                    TheVersion = UserApiEstimate.GetVersion(Version)
                End If


                ' Version selection follows the same rule as ExtractWBS.
                Dim ColumnMapping As List(Of Qdv.UserApi.IColumnMapping) = TheVersion.Wbs.ColumnMappings

                ' Sized exactly to the mapping count. An empty list yields an empty array.
                ReDim TheMappingArray(ColumnMapping.Count - 1)
                For index As Integer = 0 To ColumnMapping.Count - 1
                    TheMappingArray(index) = New Mapping

                    TheMappingArray(index).PrivateFieldMnemonic = ColumnMapping(index).Mnemonic
                    TheMappingArray(index).PrivateFieldDisplayedName = ColumnMapping(index).DisplayName
                    TheMappingArray(index).PrivateFieldType = ConvertToObsoleteFormat(ColumnMapping(index).FieldType)
                    TheMappingArray(index).MustReadField = ColumnMapping(index).IncludedForReading
                Next

            Catch ex As Exception
                ErrorMessage = ex.Message
                Return Nothing
            End Try

            Return New MappingCollection With {.MappingTable = TheMappingArray}

        End Function

        ''' <summary>
        ''' Numeric and date-time types map directly, and every other field type is reported as
        ''' text.
        ''' </summary>
        Private Function ConvertToObsoleteFormat(ByVal fieldType As Qdv.UserApi.TypeOfField) As TypeOfField

            Select Case fieldType
                Case Global.Ixdaza.UserApi.TypeOfField.NumericType
                    Return TypeOfField.TypeNumeric
                Case Global.Ixdaza.UserApi.TypeOfField.DateTimeType
                    Return TypeOfField.TypeDateTime
                Case Else
                    Return TypeOfField.TypeText
            End Select

        End Function

        ''' <summary>
        ''' Same conversion as GetMappingForWBS, for the estimate-wide minute column mappings, which
        ''' take no version.
        ''' </summary>
        Public Function GetMappingForMinutes(ByRef ErrorMessage As String) As MappingCollection
            'made according new API
            ErrorMessage = ""

            Dim TheMappingArray() As Mapping

            Try


                ' Read from the estimate rather than a version, so GetDataForMinutes uses this
                ' same list for every task.
                Dim ColumnMapping As List(Of Qdv.UserApi.IColumnMapping) = UserApiEstimate.MinutesColumnMappings

                ReDim TheMappingArray(ColumnMapping.Count - 1)
                For index As Integer = 0 To ColumnMapping.Count - 1
                    TheMappingArray(index) = New Mapping

                    TheMappingArray(index).PrivateFieldMnemonic = ColumnMapping(index).Mnemonic
                    TheMappingArray(index).PrivateFieldDisplayedName = ColumnMapping(index).DisplayName
                    TheMappingArray(index).PrivateFieldType = ConvertToObsoleteFormat(ColumnMapping(index).FieldType)
                    TheMappingArray(index).MustReadField = ColumnMapping(index).IncludedForReading
                Next

            Catch ex As Exception
                ErrorMessage = ex.Message
                Return Nothing
            End Try

            Return New MappingCollection With {.MappingTable = TheMappingArray}

        End Function

        ''' <summary>
        ''' Returns a version's WBS data as a table after aligning which columns are read with the
        ''' caller's mapping collection. Columns missing from the collection are switched off.
        ''' Returns Nothing and sets ErrorMessage on failure, and ErrorMessage is not cleared on
        ''' success.
        ''' </summary>
        Public Function GetDataForWBS(ByVal ColumnMappings As MappingCollection, ByRef ErrorMessage As String, _
                        ByVal PlaceTotals As LocationOfTotals, _
                        Optional ByVal Version As Integer = 0) As QDVDataTable

            'made according new API

            Try

                ' Version selection follows the same rule as ExtractWBS.
                Dim TheVersion = UserApiEstimate.CurrentVersion
                If TheVersion.Version <> Version Then
                    TheVersion = UserApiEstimate.GetVersion(Version)
                End If

                'We need to update the current data according to what the method is requiring
                'First retrieves the current mapping and update it to target the API method behavior
                Dim MustUpdateMapping As Boolean = False
                For Each Field In TheVersion.Wbs.ColumnMappings

                    ' A Nothing ColumnMappings makes the lookup throw, and that surfaces through
                    ' ErrorMessage.
                    Dim TheMapping = FindMappingInCollection(ColumnMappings, Field.Mnemonic)
                    Dim MustReadField As Boolean = False
                    If TheMapping Is Nothing Then
                        MustReadField = False
                    Else
                        MustReadField = TheMapping.MustReadField
                    End If
                    ' If the status is different, we update the status and we set a flag to inform that mapping has changed
                    If Not MustReadField = Field.IncludedForReading Then
                        ' This changes the version's own mapping state, so later reads of
                        ' ColumnMappings see the caller's choice. The flag tells GetFullData that
                        ' the mapping changed.
                        Field.IncludedForReading = MustReadField
                        MustUpdateMapping = True
                    End If

                Next

                'Then returns the data as expected
                Return ConvertToOsoleteFormat(TheVersion.Wbs.GetFullData(MustUpdateMapping, Global.Ixdaza.UserApi.LocationOfTotals.TotalsBelowChapters))

            Catch ex As Exception
                ' On any failure the method falls through to return Nothing.
                ErrorMessage = ex.Message
            End Try

            Return Nothing


        End Function

        ''' <summary>
        ''' Copies the schema (name, caption and data type of each column), then the rows, into a
        ''' new table of the older derived type. The result is a separate table from the source.
        ''' </summary>
        Private Shared Function ConvertToOsoleteFormat(table As DataTable) As QDVDataTable

            Dim returnTable As New QDVDataTable

            For Each sourceColumn As DataColumn In table.Columns
                ' Columns are rebuilt instead of cloned so the copy carries only name, caption and
                ' type.
                Dim columnCopy As New DataColumn(sourceColumn.ColumnName)
                columnCopy.Caption = sourceColumn.Caption
                columnCopy.DataType = sourceColumn.DataType
                returnTable.Columns.Add(columnCopy)

            Next

            For Each sourceRow As DataRow In table.Rows
                ' ImportRow copies each row's values and state into the new table, matching
                ' columns by the schema built above.
                returnTable.ImportRow(sourceRow)
            Next

            Return returnTable

        End Function

        ''' <summary>
        ''' Linear search that returns the first mapping whose mnemonic equals the given one, or
        ''' Nothing when none does.
        ''' </summary>
        Private Function FindMappingInCollection(ByVal ColumnMappings As MappingCollection, ByVal columnMnemonic As String) As Mapping

            For Each cm As Mapping In ColumnMappings.MappingTable
                If cm.FieldMnemonic = columnMnemonic Then
                    Return cm
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Empties the current version's estimate, optionally including its database and
        ''' overhead-cost task, then repaints and refreshes it. Returns 0 on success or 10406 with
        ''' ErrorMessage set on failure.
        ''' </summary>
        Public Function EmptyCompleteEstimate(Optional ByVal EmptyDatabaseOfTheEstimate As Boolean = False, _
                                        Optional ByVal EmptyOverheadCostsTask As Boolean = False,
                                        Optional ByRef ErrorMessage As String = "") As Integer
            'made according new API
            Try
                ' The repaint and refresh below must follow this call; the comments after it give
                ' the reasons.
                UserApiEstimate.CurrentVersion.EmptyCompleteEstimate(EmptyDatabaseOfTheEstimate, EmptyOverheadCostsTask)

                ' This has to be  called because this API REQUIRES r & M button click
                ' the API IEstimate.CurrentVersion setter calls the function in question
                UserApiEstimate.CheckAndRepaint()

                ' This will ensures that the WBS warning is properly updated
                UserApiEstimate.CurrentVersion.RefreshAll(False)

            Catch ex As Exception
                ErrorMessage = "Failed to empty estimate: " & ex.Message
                Return 10406
            End Try

            Return 0

        End Function

        ''' <summary>
        ''' Creates a task next to the one identified by FromTaskIndex in the current version's WBS
        ''' and returns its HexID. On failure it returns "" and sets both ErrorNumber and
        ''' ErrorMessage.
        ''' </summary>
        Public Function CreateNewTask(ByVal FromTaskIndex As String, _
                                      Optional ByRef ErrorNumber As Integer = 0,
                                      Optional ByRef ErrorMessage As String = "") As String
            'made according new API
            CreateNewTask = ""
            Try
                Dim Wbs As Qdv.UserApi.IWbs = UserApiEstimate.CurrentVersion.Wbs
                ' The same Wbs object resolves the source task and creates the new one, so both
                ' refer to the current version.
                CreateNewTask = Wbs.CreateNewTask(Wbs.GetTask(FromTaskIndex)).HexID
            Catch ex As Exception
                ErrorMessage = "Failed to create new task: " & ex.Message
                ErrorNumber = Global.Ixdaza.UserApi.ErrorIDs.FailedToCreateNewTask
                Return ""
            End Try

        End Function

        ''' <summary>
        ''' Same contract as CreateNewTask, but the work is done by the form object, which Load sets
        ''' only when the lower-level estimate was found.
        ''' </summary>
        Public Function CreateNewTaskFull(ByVal FromTaskIndex As String, _
                                      Optional ByRef ErrorNumber As Integer = 0,
                                      Optional ByRef ErrorMessage As String = "") As String
            'made according new API

            CreateNewTaskFull = ""
            Try

                ' The form method takes the index string directly and returns the new task's
                ' identifier.
                CreateNewTaskFull = APIFrmEstimate.CreateNewTask(FromTaskIndex)

            Catch ex As Exception
                ErrorMessage = "Failed to create new task: " & ex.Message
                ErrorNumber = Global.Ixdaza.UserApi.ErrorIDs.FailedToCreateNewTask
                Return ""
            End Try

        End Function


        ''' <summary>
        ''' Creates a sub-task under the task identified by FromTaskIndex and returns the new HexID,
        ''' or "" with both error outputs set.
        ''' </summary>
        Public Function CreateNewSubTask(ByVal FromTaskIndex As String, _
                                         Optional ByRef ErrorNumber As Integer = 0,
                                         Optional ByRef ErrorMessage As String = "") As String
            'made according new API

            CreateNewSubTask = ""
            Try
                Dim Wbs As Qdv.UserApi.IWbs = UserApiEstimate.CurrentVersion.Wbs
                ' The source task is looked up through the same Wbs object that creates the
                ' sub-task.
                CreateNewSubTask = Wbs.CreateNewSubTask(Wbs.GetTask(FromTaskIndex)).HexID
            Catch ex As Exception
                ErrorMessage = "Failed to create new sub-task: " & ex.Message
                ErrorNumber = Global.Ixdaza.UserApi.ErrorIDs.FailedToCreateNewSubTask
                Return ""
            End Try

        End Function


        ''' <summary>
        ''' Same contract as CreateNewSubTask, done through the form object set by Load.
        ''' </summary>
        Public Function CreateNewSubTaskFull(ByVal FromTaskIndex As String, _
                                             Optional ByRef ErrorNumber As Integer = 0,
                                             Optional ByRef ErrorMessage As String = "") As String
            'made according new API
            CreateNewSubTaskFull = ""
            Try
                CreateNewSubTaskFull = APIFrmEstimate.CreateNewSubTask(FromTaskIndex)

            Catch ex As Exception
                ErrorMessage = "Failed to create new sub-task: " & ex.Message
                ErrorNumber = Global.Ixdaza.UserApi.ErrorIDs.FailedToCreateNewSubTask
                Return ""

            End Try

        End Function


        ''' <summary>
        ''' Deletes a task from the current version's WBS. AllowMoveDataUp and AutoRenumbering are
        ''' passed through. Returns 0 on success or 10409 with ErrorMessage set.
        ''' </summary>
        Public Function DeleteTask(ByVal TaskIndex As String,
                                   Optional ByVal AllowMoveDataUp As Boolean = False, _
                                   Optional ByVal AutoRenumbering As Boolean = True,
                                   Optional ByRef ErrorMessage As String = "") As Integer
            'made according new API
            Try
                Dim Wbs As Qdv.UserApi.IWbs = UserApiEstimate.CurrentVersion.Wbs
                ' The task is resolved by index first, so an unknown index fails here and returns
                ' 10409.
                Wbs.DeleteTask(Wbs.GetTask(TaskIndex), AllowMoveDataUp, AutoRenumbering)
            Catch ex As Exception
                ErrorMessage = "Failed to delete task: " & ex.Message
                Return 10409
            End Try

            Return 0

        End Function

        ''' <summary>
        ''' Deletes through the form object's task-or-branch deletion, with the same 0 or 10409
        ''' return as DeleteTask.
        ''' </summary>
        Public Function DeleteTaskFull(ByVal TaskIndex As String,
                                       Optional ByRef ErrorMessage As String = "") As Integer
            'made according new API
            Try
                APIFrmEstimate.DeleteTheTaskOrBranch(TaskIndex)
            Catch ex As Exception
                ErrorMessage = "Failed to delete task: " & ex.Message
                Return 10409
            End Try

            Return 0

        End Function

        ''' <summary>
        ''' Inserts NumberOfRows rows after a row in the minute of the task with this HexID. Errors
        ''' are reported only through ErrorNumber and ErrorMessage, which are not reset on success,
        ''' so callers should start them at 0 and "".
        ''' </summary>
        Public Sub InsertRowsIntoMinute(ByVal HexID As String, _
                                        ByVal RowToInsertAfter As Integer, _
                                        Optional ByVal NumberOfRows As Integer = 1, _
                                        Optional ByRef ErrorNumber As Integer = 0,
                                        Optional ByRef ErrorMessage As String = "")
            'made according new API
            Try
                ' Task lookup and insertion are chained, so an unknown HexID and an insertion
                ' failure give the same error.
                UserApiEstimate.CurrentVersion.Wbs.GetTask(HexID).Minute.InsertRows(RowToInsertAfter, NumberOfRows)
            Catch ex As Exception
                ErrorMessage = "Cannot insert rows into minute!" & vbCrLf & ex.Message
                ErrorNumber = Global.Ixdaza.UserApi.ErrorIDs.CannotInsertRowsIntoMinute
            End Try

        End Sub

        ''' <summary>
        ''' Deletes NumberOfRows rows starting at a row of a task's minute and optionally
        ''' recalculates the task. The error outputs behave as in InsertRowsIntoMinute.
        ''' </summary>
        Public Sub DeleteRowFromMinute(ByVal HexID As String, _
                                       ByVal RowToDeleteFrom As Integer, _
                                       Optional ByVal NumberOfRows As Integer = 1, _
                                       Optional ByVal RecalcTask As Boolean = True, _
                                       Optional ByRef ErrorNumber As Integer = 0,
                                       Optional ByRef ErrorMessage As String = "")
            'made according new API
            Try
                UserApiEstimate.CurrentVersion.Wbs.GetTask(HexID).Minute.DeleteRow(RowToDeleteFrom, NumberOfRows, RecalcTask)
            Catch ex As Exception
                ErrorMessage = "Cannot delete rows from minute!" & vbCrLf & ex.Message
                ErrorNumber = Global.Ixdaza.UserApi.ErrorIDs.CannotDeleteRowFromMinute
            End Try

        End Sub

        ''' <summary>
        ''' Writes column values, keyed by column name, into one line of a task's minute. On failure
        ''' ErrorNumber is set to 38, and the outputs are untouched on success.
        ''' </summary>
        Public Sub SetMinutesFieldsValues(ByVal HexID As String, _
                                          ByVal LineNr As Integer, _
                                          ByVal ColumnNamesWithValues As Dictionary(Of String, Object), _
                                          Optional ByRef ErrorNumber As Integer = 0,
                                          Optional ByRef ErrorMessage As String = "")
            'made according new API

            Try
                UserApiEstimate.CurrentVersion.Wbs.GetTask(HexID).Minute.SetFieldValue(LineNr, ColumnNamesWithValues)
            Catch ex As Exception
                ErrorMessage = "Cannot set fields in the minute!" & vbCrLf & ex.Message
                ErrorNumber = 38
            End Try

        End Sub

        ''' <summary>
        ''' Writes column values, keyed by column name, to a WBS task's database row. On failure
        ''' ErrorNumber is 39 and the message names the HexID.
        ''' </summary>
        Public Sub SetWBSFieldsValues(ByVal HexID As String, _
                                      ByVal ColumnNamesWithValues As Dictionary(Of String, Object), _
                                      Optional ByRef ErrorNumber As Integer = 0,
                                      Optional ByRef ErrorMessage As String = "")
            'made according new API
            Try
                UserApiEstimate.CurrentVersion.Wbs.GetTask(HexID).SetFieldsValuesToDb(ColumnNamesWithValues)
            Catch ex As Exception
                ErrorMessage = "Cannot write to WBS row " & HexID & "!" & vbCrLf & ex.Message
                ErrorNumber = 39
            End Try

        End Sub

        ''' <summary>
        ''' Returns the task's depth level in the current version, and lets lookup exceptions reach
        ''' the caller.
        ''' </summary>
        Public Function GetLevel(ByVal TaskGiven As String) As Integer
            'made according new API
            GetLevel = UserApiEstimate.CurrentVersion.Wbs.GetTask(TaskGiven).DepthLevel
        End Function


        ''' <summary>
        ''' Returns a read-only copy of all WBS sheets of a version, with information and formulas
        ''' kept and headings hidden. Protection is kept unless KeepProtected is False. There is no
        ''' license check here; GetWBSasSpreadsheetGearWorkbook adds one.
        ''' </summary>
        Public Function GetWBSWBK(ByRef ErrorMessage As String,
                                  ByVal Format As XLFormat,
                                  Optional ByVal Version As Integer = 0,
                                  Optional ByVal KeepProtected As Boolean = True) As SpreadsheetGear.IWorkbook

            ' Cleared first so a non-empty value after the call always means this call failed.
            ErrorMessage = ""

            Try

                Dim TheVersion = UserApiEstimate.CurrentVersion
                If TheVersion.Version <> Version Then
                    TheVersion = UserApiEstimate.GetVersion(Version)
                End If

                Dim Wbs As Qdv.UserApi.IWbs = TheVersion.Wbs
                Dim WkbParams As New Qdv.UserApi.WorkbookParameters

                Select Case Format
                    Case XLFormat.Biff8
                        WkbParams.FileFormat = Global.Ixdaza.UserApi.WorkbookFileFormat.Biff8
                    Case Else
                        WkbParams.FileFormat = Global.Ixdaza.UserApi.WorkbookFileFormat.OpenXML
                End Select

                ' Unlike ExtractWBS, protection and formulas can be kept, because the workbook is
                ' returned for further use instead of saved as plain values.
                WkbParams.KeepProtected = KeepProtected
                WkbParams.KeepFormulas = True
                WkbParams.ShowHeadingsAndGridlines = False

                ' Always keeps both sheets with information, so KeepWhatInWBS does not apply here.
                Dim ReadOnlyWkb As SpreadsheetGear.IWorkbook = Wbs.GetReadOnlyCopyOfWorkbook(
                    WkbParams, Global.Ixdaza.UserApi.WbsSheets.All, True)

                Return ReadOnlyWkb

            Catch ex As Exception
                ErrorMessage = ex.Message
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Returns a read-only copy of a version's overhead workbook with formulas, headings and
        ''' gridlines. Both overhead export and overhead sheet information use it. ErrorMessage is
        ''' set on failure but not cleared on success.
        ''' </summary>
        Public Function GetOverheadasSpreadsheetGearWorkbook(ByRef ErrorMessage As String,
                                                             ByVal Format As XLFormat,
                                                             Optional ByVal Version As Integer = 0,
                                                             Optional ByVal KeepProtected As Boolean = True) As SpreadsheetGear.IWorkbook
            ' Runs before the Try, so a license-check exception reaches the caller instead of
            ' ErrorMessage.
            QDVInterface.DisplayMissingLicenseMessage()
            Try

                Dim TheVersion = UserApiEstimate.CurrentVersion
                If TheVersion.Version <> Version Then
                    TheVersion = UserApiEstimate.GetVersion(Version)
                End If
                Dim Overhead As Qdv.UserApi.IOverhead = TheVersion.Overhead
                Dim WkbParams As New Qdv.UserApi.WorkbookParameters

                Select Case Format
                    Case XLFormat.Biff8
                        WkbParams.FileFormat = Global.Ixdaza.UserApi.WorkbookFileFormat.Biff8
                    Case Else
                        WkbParams.FileFormat = Global.Ixdaza.UserApi.WorkbookFileFormat.OpenXML
                End Select

                ' Protection follows the caller: GetOverheadSheetInformation keeps it, while
                ' ExtractOverhead passes False.
                WkbParams.KeepProtected = KeepProtected
                WkbParams.KeepFormulas = True
                WkbParams.ShowHeadingsAndGridlines = True

                ' The overhead copy takes only the parameters, with no sheet or information choice
                ' as the WBS copy has.
                Dim ReadOnlyWkb As SpreadsheetGear.IWorkbook = Overhead.GetReadOnlyCopyOfWorkbook(
                    WkbParams)

                Return ReadOnlyWkb

            Catch ex As Exception
                ErrorMessage = ex.Message
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Public entry that adds the license check and then returns GetWBSWBK's result unchanged.
        ''' </summary>
        Public Function GetWBSasSpreadsheetGearWorkbook(ByRef ErrorMessage As String,
                                                        ByVal Format As XLFormat,
                                                        Optional ByVal Version As Integer = 0,
                                                        Optional ByVal KeepProtected As Boolean = True) _
                                           As SpreadsheetGear.IWorkbook
            QDVInterface.DisplayMissingLicenseMessage()
            Return GetWBSWBK(ErrorMessage, Format, Version, KeepProtected)

        End Function


        ''' <summary>
        ''' Returns the minute data of one task as a table after aligning the estimate-wide minute
        ''' column mappings with the caller's collection. Because those mappings are shared, the
        ''' change affects later reads for every task. Returns Nothing and sets ErrorMessage on
        ''' failure.
        ''' </summary>
        Public Function GetDataForMinutes(ByVal IndexOfTheTask As String, ByVal ColumnMappings As MappingCollection, _
                                          ByRef ErrorMessage As String, _
                                          Optional ByVal Version As Integer = 0) As QDVDataTable

            'made according new API

            Try

                Dim TheVersion = UserApiEstimate.CurrentVersion
                If TheVersion.Version <> Version Then
                    TheVersion = UserApiEstimate.GetVersion(Version)
                End If

                ' The task is resolved in the selected version, while the column mappings below
                ' belong to the whole estimate.
                Dim Mins As Qdv.UserApi.IMinute = TheVersion.Wbs.GetTask(IndexOfTheTask).Minute


                'We need to update the current data according to what the method is requiring
                'First retrieves the current mapping and update it to target the API method behavior
                'Any update, even if the minute columns mapping remains unchanged, will trigger the minute change EVEN IF there is nothing else.
                For Each Field In UserApiEstimate.MinutesColumnMappings

                    ' Columns absent from the caller's collection are switched off. A Nothing
                    ' collection throws and is reported through ErrorMessage.
                    Dim TheMapping = FindMappingInCollection(ColumnMappings, Field.Mnemonic)
                    Dim MustReadField As Boolean = False
                    If TheMapping Is Nothing Then
                        MustReadField = False
                    Else
                        MustReadField = TheMapping.MustReadField
                    End If
                    ' If the status is different, we update the status and we set a flag to inform that mapping has changed
                    If Not MustReadField = Field.IncludedForReading Then
                        ' Unlike GetDataForWBS, no changed flag is kept or passed to GetFullData.
                        Field.IncludedForReading = MustReadField
                    End If

                Next

                'Then returns the data as expected
                Return ConvertToOsoleteFormat(Mins.GetFullData())

            Catch ex As Exception
                ErrorMessage = ex.Message
            End Try

            Return Nothing

        End Function

        ''' <summary>
        ''' Builds the choices for nomenclature export. Grouping and sorting columns come from the
        ''' current version, keyed by display name with the mnemonic as value. The filter, colour
        ''' and mode lists are fixed and map labels to enum values. Returns Nothing and sets
        ''' ErrorMessage on failure.
        ''' </summary>
        Public Function GetOptionsForNomenclatures(ByRef ErrorMessage As String) As OptionsForNomenclatures
            'made according new API
            ErrorMessage = ""

            Dim Options As New OptionsForNomenclatures()

            Try

                ' Dictionary.Add throws on a repeated display name, and that makes the whole
                ' method return Nothing.
                For Each Opt In UserApiEstimate.CurrentVersion.Nomenclatures.GetAvailableColumnsForGrouping()
                    Options.GroupBy.Add(Opt.DisplayName, Opt.Mnemonic)
                Next

                For Each Opt In UserApiEstimate.CurrentVersion.Nomenclatures.GetAvailableColumnsForSorting()
                    Options.SortBy.Add(Opt.DisplayName, Opt.Mnemonic)
                Next

                ' Labels map to NomenclaturesFilters values, so a selected entry's value can be
                ' cast straight back to the enum.
                Options.Filter.Add("All rows", NomenclaturesFilters.AllRows)
                Options.Filter.Add("All rows with quantities", NomenclaturesFilters.AllRowsWithQuantity)
                Options.Filter.Add("All rows with values", NomenclaturesFilters.AllRowsWithValues)
                Options.Filter.Add("All rows with values and quantities", NomenclaturesFilters.AllRowsWithValuesAndQuantities)
                Options.Filter.Add("Articles from databases", NomenclaturesFilters.ArticlesFromDatabases)
                Options.Filter.Add("Articles from databases with quantities", NomenclaturesFilters.ArticlesFromDatabasesWithQuantity)
                Options.Filter.Add("Articles with costs", NomenclaturesFilters.ArticlesWithCost)
                Options.Filter.Add("Articles with costs and quantities", NomenclaturesFilters.ArticlesWithCostAndQuantity)


                'Return the number of the color to add in the listbox the color respectively
                Options.Color.Add("All", NomenclaturesColorSelection.NoColor)
                ' Labels map to NomenclaturesColorSelection values; "All" uses NoColor, which is
                ' 0.
                Options.Color.Add("Blue rows", NomenclaturesColorSelection.Blue)
                Options.Color.Add("Green rows", NomenclaturesColorSelection.Green)
                Options.Color.Add("Orange rows", NomenclaturesColorSelection.Orange)
                Options.Color.Add("Pink rows", NomenclaturesColorSelection.Pink)
                Options.Color.Add("Purple rows", NomenclaturesColorSelection.Purple)
                Options.Color.Add("Red rows", NomenclaturesColorSelection.Red)
                Options.Color.Add("Yellow rows", NomenclaturesColorSelection.Yellow)


                Options.Mode.Add("Group identical articles", NomenclaturesModes.GroupedRows)
                ' Outline variants are stored as the base mode plus 3: TotalsOnly 1 becomes 4,
                ' UngroupedRows 2 becomes 5 and GroupedRows 3 becomes 6, so all six values stay
                ' distinct.
                Options.Mode.Add("Group identical articles (Outline)", NomenclaturesModes.GroupedRows + 3)
                Options.Mode.Add("Totals only", NomenclaturesModes.TotalsOnly)
                Options.Mode.Add("Totals only (Outline)", NomenclaturesModes.TotalsOnly + 3)
                Options.Mode.Add("Ungrouped rows", NomenclaturesModes.UngroupedRows)
                Options.Mode.Add("Ungrouped rows (Outline)", NomenclaturesModes.UngroupedRows + 3)

                Options.IncludeOverheadMinute = False
                ' These defaults fill the same-named parameters of
                ' GetNomenclaturesasSpreadsheetGearWorkbook.
                Options.Scope = "001000000000000000000000"

            Catch ex As Exception
                ErrorMessage = ex.Message
                Return Nothing
            End Try

            Return Options

        End Function


        ''' <summary>
        ''' After the license check it shows a message box and returns Nothing without setting
        ''' ErrorMessage, so callers must test the return value.
        ''' </summary>
        Public Function GetMappingForNomenclatures(ByRef ErrorMessage As String) As MappingCollection
            'Nomenclatures (IE is not supported and will never be!).
            'The only attribute in IN is the ErrorMessage
            QDVInterface.DisplayMissingLicenseMessage()
            QDAPI.Common.MsgBox("This function is not supported yet!", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Return Nothing

        End Function

        ''' <summary>
        ''' Behaves like GetMappingForNomenclatures: message box, Nothing returned and ErrorMessage
        ''' left unchanged.
        ''' </summary>
        Public Function GetDataForNomenclatures(ByVal MnemonicOfSortKeyField As String, ByVal ColumnMappings As MappingCollection, _
                                            ByRef ErrorMessage As String, _
                                            Optional ByVal Version As Integer = 0) As QDVDataTable
            'Nomenclatures (IE is not supported and will never be!).
            'IN attributes MnemonicOfSortKeyField, ColumnMapping, Version
            'OUT attribute ErrorMessage
            QDVInterface.DisplayMissingLicenseMessage()
            QDAPI.Common.MsgBox("This function is not supported yet!", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Return Nothing

        End Function


        ''' <summary>
        ''' Pushes a new version with the closing and opening comments and the two save options.
        ''' Returns True, or False with ErrorMessage set, and ErrorMessage is not cleared on
        ''' success.
        ''' </summary>
        Public Function CreateNewVersion(ByRef ErrorMessage As String, ByVal ClosingComment As String, _
                                         ByVal OpeningComment As String, ByVal SaveBoQ As Boolean,
                                         ByVal SaveWordTemplates As Boolean) As Boolean

            QDVInterface.DisplayMissingLicenseMessage()

            Try
                UserApiEstimate.PushNewVersion(ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates)
            Catch ex As Exception
                ErrorMessage = ex.Message
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Same contract as CreateNewVersion, but it pushes a new progress instead of a version.
        ''' </summary>
        Public Function CreateNewProgress(ByRef ErrorMessage As String, ByVal ClosingComment As String, _
                                         ByVal OpeningComment As String, ByVal SaveBoQ As Boolean,
                                         ByVal SaveWordTemplates As Boolean) As Boolean

            QDVInterface.DisplayMissingLicenseMessage()

            Try
                UserApiEstimate.PushNewProgress(ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates)
            Catch ex As Exception
                ErrorMessage = ex.Message
                Return False
            End Try

            Return True

        End Function


        ''' <summary>
        ''' Freezes the current version with a closing comment, returning True or False with
        ''' ErrorMessage.
        ''' </summary>
        Public Function FreezeVersion(ByRef ErrorMessage As String, ByVal ClosingComment As String) As Boolean

            QDVInterface.DisplayMissingLicenseMessage()

            Try
                UserApiEstimate.FreezeCurrentVersion(ClosingComment)
            Catch ex As Exception
                ErrorMessage = ex.Message
                Return False
            End Try

            Return True

        End Function


        ''' <summary>
        ''' Goes through the form object's undo handler. There is no error handling, and it needs
        ''' the form object that Load set.
        ''' </summary>
        Public Sub Undo()
            APIFrmEstimate.clUndo.Undo()
        End Sub


        ''' <summary>
        ''' Counterpart of Undo through the same handler, with the same need for the form object.
        ''' </summary>
        Public Sub Redo()
            APIFrmEstimate.clUndo.Redo()
        End Sub

        ''' <summary>
        ''' Reads the WBS workbook through the form object's matching estimate for the given
        ''' progress statement, with 0 as the default.
        ''' </summary>
        Public Function GetWBSWorkbook(Optional ProgressStatement As Integer = 0) As SpreadsheetGear.IWorkbook
            Return APIFrmEstimate.MatchingEstimate.GetWBSWorkbook(ProgressStatement)
        End Function

        ''' <summary>
        ''' Runs the same check-and-repaint step that EmptyCompleteEstimate performs after emptying.
        ''' </summary>
        Public Sub ReindexEstimate()
            UserApiEstimate.CheckAndRepaint()
        End Sub

    End Class

    ''' <summary>
    ''' One entry of GetCollectionOfVersions: VersionID comes from the version map's key and
    ''' VersionNumber from its value.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class EstimateVersion

        Public VersionNumber As Integer
        Public VersionID As String

    End Class

    ''' <summary>
    ''' Wraps the version array; for an estimate with no versions the array is empty rather than
    ''' Nothing.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class EstimateVersionsCollection

        Public VersionTable() As EstimateVersion

    End Class

    ''' <summary>
    ''' Container passed between the mapping getters and the data getters, where MustReadField on
    ''' each entry chooses the columns read.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class MappingCollection

        Public MappingTable() As Mapping

    End Class

    ''' <summary>
    ''' One column mapping. Only MustReadField is writable by callers, and the other fields are
    ''' Friend and filled by the estimate from the user API.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class Mapping
        ''' <summary>
        ''' The only setting that GetDataForWBS and GetDataForMinutes take from the caller; they
        ''' copy it into the live mapping.
        ''' </summary>
        Public MustReadField As Boolean
        ''' <summary>
        ''' Friend fields are set inside this assembly, and the read-only properties below expose
        ''' them.
        ''' </summary>
        Friend PrivateFieldDisplayedName As String
        Friend PrivateFieldMnemonic As String
        Friend PrivateFieldType As TypeOfField

        ''' <summary>
        ''' The displayed column name as reported by the user API.
        ''' </summary>
        Public ReadOnly Property FieldDisplayedName As String
            Get
                Return PrivateFieldDisplayedName
            End Get
        End Property

        Public ReadOnly Property FieldMnemonic As String
            Get
                Return PrivateFieldMnemonic
            End Get
        End Property

        Public ReadOnly Property FieldType As TypeOfField
            Get
                Return PrivateFieldType
            End Get
        End Property

    End Class

    ''' <summary>
    ''' When read through GetGlobalVariables, the array is Nothing if the version has no variables.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class GlobalVariableCollection
        Public GlobalVariableArray() As GlobalVariable
    End Class

    ''' <summary>
    ''' One global variable in the older format. Each public setter raises HasBeenChanged when the
    ''' new value differs, and WriteGlobalVariables writes back only flagged entries. The Friend
    ''' fields let the reader fill an entry without raising the flag.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class GlobalVariable
        ''' <summary>
        ''' Set by any setter that changes a value and cleared by GetGlobalVariables; it is not
        ''' reset after WriteGlobalVariables writes.
        ''' </summary>
        Friend HasBeenChanged As Boolean

        ''' <summary>
        ''' Filled directly by GetGlobalVariables. Writes here bypass change tracking.
        ''' </summary>
        Friend TheVariableName As String
        Friend TheVariableText As String
        Friend TheVariableNumber As Double
        Friend TheVariableDate As DateTime
        Friend TheVariableType As TypeOfVar
        Friend TheVariablePermissions As Permissions
        Friend TheEditAllowed As CanEdit

        Public Property VariableName() As String
            Get
                Return TheVariableName
            End Get
            Set(value As String)
                ' The VB string comparison treats Nothing and "" as equal, so setting "" on an
                ' unset name does not raise the flag.
                If value <> TheVariableName Then
                    HasBeenChanged = True
                End If
                TheVariableName = value
            End Set
        End Property

        Public Property VariableText() As String
            Get
                Return TheVariableText
            End Get
            Set(value As String)
                ' Same rule as VariableName: only a different text marks the entry changed.
                If value <> TheVariableText Then
                    HasBeenChanged = True
                End If
                TheVariableText = value
            End Set
        End Property

        Public Property VariableNumber() As Double
            Get
                Return TheVariableNumber
            End Get
            Set(value As Double)
                ' Setting the same number leaves HasBeenChanged as it was, for example 5.0 over
                ' 5.0.
                If value <> TheVariableNumber Then
                    HasBeenChanged = True
                End If
                TheVariableNumber = value
            End Set
        End Property

        Public Property VariableDate() As DateTime
            Get
                Return TheVariableDate
            End Get
            Set(value As DateTime)
                ' Changes only when the date value differs from the stored one.
                If value <> TheVariableDate Then
                    HasBeenChanged = True
                End If
                TheVariableDate = value
            End Set
        End Property

        Public Property VariableType() As TypeOfVar
            Get
                Return TheVariableType
            End Get
            Set(value As TypeOfVar)
                ' Changing the type marks the entry, and ConvertFromObsoleteFormat then writes the
                ' value field that matches the new type.
                If value <> TheVariableType Then
                    HasBeenChanged = True
                End If
                TheVariableType = value
            End Set
        End Property

        Public Property VariablePermissions() As Permissions
            Get
                Return TheVariablePermissions
            End Get
            Set(value As Permissions)
                ' Permissions changes are tracked like the other fields and become the variable's
                ' access when written.
                If value <> TheVariablePermissions Then
                    HasBeenChanged = True
                End If
                TheVariablePermissions = value
            End Set
        End Property


        ''' <summary>
        ''' Read-only, because the edit right is set only by GetGlobalVariables from the name
        ''' prefix, the access and the requested version.
        ''' </summary>
        Public ReadOnly Property EditAllowed() As CanEdit
            Get
                Return TheEditAllowed
            End Get

        End Property

        ''' <summary>
        ''' Values 0 to 2. Anything unmatched when converting to the user API becomes read-write.
        ''' </summary>
        Public Enum Permissions
            IsReadOnly
            IsWriteOnly
            IsReadWrite
        End Enum

        ''' <summary>
        ''' Values 0 to 2; a type not matched on conversion is written as text.
        ''' </summary>
        Public Enum TypeOfVar
            IsNumeric
            IsText
            IsDate
        End Enum

        ''' <summary>
        ''' Can_Edit is 0 and Cannot_Edit is 1, so a new instance's default is Can_Edit until
        ''' GetGlobalVariables sets it.
        ''' </summary>
        Public Enum CanEdit
            Can_Edit
            Cannot_Edit
        End Enum

    End Class

    ''' <summary>
    ''' The per-sheet list that GetOverheadSheetInformation returns and ExtractOverhead reads back,
    ''' entry i matching worksheet i.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class OverheadSheetInformation

        Public SheetInfo() As SheetInOverhead

    End Class

    ''' <summary>
    ''' One overhead sheet. Callers change only MustKeepSheet; name, localized name and type are
    ''' Friend fields filled from the user API.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class SheetInOverhead

        Friend PrivateSheetName As String
        Friend PrivateSheetLocalizedName As String
        Friend PrivateSheetType As TypeOfSheet
        ''' <summary>
        ''' False marks the sheet for removal when this entry is passed to ExtractOverhead.
        ''' </summary>
        Public MustKeepSheet As Boolean

        Public ReadOnly Property SheetName As String
            Get
                Return PrivateSheetName
            End Get
        End Property

        Public ReadOnly Property SheetLocalizedName As String
            Get
                Return PrivateSheetLocalizedName
            End Get
        End Property

        Public ReadOnly Property SheetType() As TypeOfSheet
            Get
                Return PrivateSheetType
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The choices returned by GetOptionsForNomenclatures, each dictionary keyed by display label.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class OptionsForNomenclatures

        ''' <summary>
        ''' GroupBy and SortBy map display names to column mnemonics, which is the form
        ''' GetNomenclaturesasSpreadsheetGearWorkbook takes.
        ''' </summary>
        Public GroupBy As New Dictionary(Of String, String)
        Public SortBy As New Dictionary(Of String, String)
        ''' <summary>
        ''' Filter, Color and Mode values are the integer values of the nomenclature enums, with
        ''' outline modes offset by 3.
        ''' </summary>
        Public Filter As New Dictionary(Of String, Integer)
        Public Color As New Dictionary(Of String, Integer)
        Public Mode As New Dictionary(Of String, Integer)
        Public Scope As String = ""
        Public IncludeOverheadMinute As Boolean = False

    End Class

    ''' <summary>
    ''' Derived type returned by the data getters, which ConvertToOsoleteFormat fills with a copied
    ''' schema and rows.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Class QDVDataTable
        Inherits DataTable
    End Class

    ''' <summary>
    ''' Numeric values 0 to 4. ExtractWBS maps each to a sheet set and an information flag.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Enum KeepWhatInWBS As Integer
        BothSheetsWithInformation = 0
        ExpandedOnlyWithInformation = 1
        ExpandedOnlyWithoutInformation = 2
        CondensedOnlyWithInformation = 3
        CondensedOnlyWithoutInformation = 4
    End Enum

    ''' <summary>
    ''' Values 0 and 1 for the placement of totals in WBS data.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Enum LocationOfTotals As Integer
        TotalsOnTop = 0
        TotalsBelowChapters = 1
    End Enum

    ''' <summary>
    ''' NoColor is 0 and the colours follow in order, Yellow 1 through Red 7; these numbers are
    ''' assigned to the nomenclature properties as is.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Enum NomenclaturesColorSelection As Integer
        NoColor = 0
        Yellow
        Green
        Blue
        Pink
        Orange
        Purple
        Red
    End Enum

    ''' <summary>
    ''' Starts at 1, so the members run from ArticlesWithCostAndQuantity 1 to AllRows 8.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Enum NomenclaturesFilters As Integer
        ArticlesWithCostAndQuantity = 1
        ArticlesFromDatabasesWithQuantity
        AllRowsWithValuesAndQuantities
        AllRowsWithQuantity
        ArticlesWithCost
        ArticlesFromDatabases
        AllRowsWithValues
        AllRows
    End Enum

    ''' <summary>
    ''' Values 1 to 3. GetOptionsForNomenclatures adds 3 to each for the outline variants, giving 4
    ''' to 6.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Enum NomenclaturesModes As Integer
        TotalsOnly = 1
        UngroupedRows = 2
        GroupedRows = 3
    End Enum

    ''' <summary>
    ''' ConvertToObsoleteFormat produces these: numeric 1, date-time 2, and text 0 for any other
    ''' field type.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Enum TypeOfField As Integer
        TypeText = 0
        TypeNumeric = 1
        TypeDateTime = 2
    End Enum

    ''' <summary>
    ''' TypeNative is 0, so an overhead sheet whose kind is not recognised is reported as native.
    ''' </summary>
    <Obsolete("Use API from the Qdv.UserApi namespace instead.")>
    Public Enum TypeOfSheet As Integer
        TypeNative = 0
        TypeUserDefined = 1
        TypeFree = 2
    End Enum

    ''' <summary>
    ''' Only Biff8 (1) selects the older binary format in this class; OpenXML (0) and any other
    ''' value save as OpenXML.
    ''' </summary>
    Public Enum XLFormat As Integer
        OpenXML = 0
        Biff8 = 1
    End Enum

End Class
