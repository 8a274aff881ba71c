' Numeric error codes reported by the API, laid out in ranges by area: the management database in
' the 400s, Gantt in the 20000s, sharing in the 26000s and zip handling in the 30100s. OK is zero
' and Unknown is -1. The tail holds alias names that equal earlier members, plus a few new codes.
' Because VB enums allow duplicate values, two names can compare equal, a Select Case stops at the
' first Case that matches, and ToString on a shared value may return either name. Members marked
' EditorBrowsable Never stay usable but are hidden from editor completion lists.
Imports System.ComponentModel

Public Enum ErrorIDs
    ''' <summary>
    ''' This is the success value. _NONE, NoError and Success all equal it, so a check against any
    ''' of these four names matches a successful result.
    ''' </summary>
    OK = 0
    ''' <summary>
    ''' This is the only negative code, and GeneralError equals it.
    ''' </summary>
    Unknown = -1

    'Access to estimate in read mode
    CannotReadFromWbs = 1
    CannotReadFromWbsInThisContext = 2
    ''' <summary>
    ''' InvalidMnemonicInWbs and MnemonicNotFound both resolve to this value 3, so neither can be
    ''' told apart from it at run time.
    ''' </summary>
    ColumnIdentifierDoesntExist = 3
    ''' <summary>
    ''' InvalidTaskHexCode equals this code.
    ''' </summary>
    WrongHexIdLength = 4
    CannotGetMinuteFieldsValues = 10
    AtLeastOneColumnMnemonicRequired = 11

    'Access to estimate in write mode
    CannotWriteToWbsInThisContext = 12
    ''' <summary>
    ''' Codes 13, 15, 16 and 17 each have a short alias in the last block: ReservedWbsColumns,
    ''' ProtectedWbsFields, InconsistentWbs and WbsCellProtection.
    ''' </summary>
    CannotWriteToReservedWbsColumns = 13
    CannotWriteToProtectedFields = 15
    ConsistencyOfWbsLooksAltered = 16
    CannotWriteToField = 17
    CannotWriteColumnTitle = 18
    CannotSetValueGloballyToWbsColumn = 23
    CannotWriteSumToWbsColumn = 24
    CannotSetMinuteFieldValueUponCriteria = 34
    CannotInsertRowsIntoMinute = 36
    CannotDeleteRowFromMinute = 37
    ''' <summary>
    ''' Codes 39 and 40 are also reachable as TaskReadError and TaskWriteError.
    ''' </summary>
    CannotReadFromWbsRow = 39
    CannotWriteToWbsRow = 40
    MnemonicDoesntMatchValidColumnForWrite = 41
    ''' <summary>
    ''' UnsupportedMnemonicId equals this read-side code 46, not the write-side 41 above.
    ''' </summary>
    MnemonicDoesntMatchValidColumnForRead = 46
    CannotUpdateWholeEstimateFromDatabases = 166
    CannotUpdateRowsFromDatabases = 167
    CannotUpdateSetsFromDatabases = 170
    CannotSetVatRate = 187
    CannotExtractFileFromEstimateFileExists = 211
    CannotExtractFileFromEstimate = 212
    CannotStoreFileToEstimateFileDoesntExist = 213
    CannotStoreFileToEstimate = 214
    CannotRemoveFileFromEstimate = 215
    CannotGetListOfEmbeddedFiles = 217
    CannotStoreFileToEstimateWrongFileId = 223
    CannotReadGloballyFromWbsColumn = 231
    CannotWriteGloballyToWbsColumn = 232

    'Access to management database (400s)
    CannotReadFromManagementDatabase = 400
    ''' <summary>
    ''' This shares the value 401 with the next member. It is hidden from completion lists so new
    ''' code picks CannotWriteToManagementDatabase, while either name still compiles and compares
    ''' equal.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    CannotWriteFromManagementDatabase = 401
    CannotWriteToManagementDatabase = 401
    CannotSaveEstimateToDisk = 402
    ColumnNamesAreNotAllowed = 403

    CannotCloseEstimate = 405
    CannotOpenEstimateReadOnly = 410
    CannotOpenEstimateReadWrite = 411

    'Managing estimate structure and properties (500s)
    CannotSetFieldVisibility = 500
    CannotModifyFieldProperty = 510

    'Versioning and Progress estimate management (10000s)
    FailedToCreateVersion1 = 10104
    FailedToCreateVersion2 = 10105
    FailedToCreateProgress1 = 10106
    FailedToCreateProgress2 = 10107
    FailedToFreezeCurrentVersion1 = 10109
    FailedToFreezeCurrentVersion2 = 10111
    EstimateVersionIsNotEditable = 10114

    'Estimate content manipulation
    FailedToEmptyEstimate = 10406
    FailedToCreateNewTask = 10407
    FailedToCreateNewSubTask = 10408
    FailedToDeleteTask = 10409
    FailedToCopyTask = 10411
    FailedToPasteTask = 10412
    FailedToRemoveTotalModeEverywhere = 10500
    FailedToInsertColumnInWbs = 10551
    FailedToSetPermissionsOfWBSColumn = 10552
    FailedToSetWBSColumnDescription = 10553
    FailedToSetWBSColumnVisibility = 10554
    FailedToSetWbsColumnCopyToQuantityFlag = 10558
    FailedToSetMinuteColumnVisibleMode = 10559
    FailedToRemoveAllLinksToDatabaseOfTheEstimate1 = 10560
    FailedToRemoveAllLinksToDatabaseOfTheEstimate2 = 10561

    'Estimate Options
    FailedToSetWbsColumnVisibleMode = 10600
    FailedToSetMinuteColumnFormula = 10601

    'Printing
    CannotCreateWordDocument1 = 10604
    CannotCreateWordDocument2 = 10605
    CannotExtractWordTemplate1 = 10606
    CannotExtractWordTemplate2 = 10607

    'Estimate functions
    FailedToMakeGroupsSets = 10650
    FailedToRemoveAllRowsHavingNoSellingPrice = 10651

    'Calculation Engine
    CannotUpdateMinuteValues = 10700
    'API Functions
    ComputeAllMustBeCalledFromMacros = 10800
    CannotComputeAllFromMacro = 10801
    ComputeCostsMustBeCalledFromMacros = 10805
    CannotComputeCostsFromMacro = 10806
    ForceSellingPricesMustBeCalledFromMacros = 10809
    CannotForceSellingPrices = 10810
    SetCalculationModeMustBeCalledFromMacros = 10815
    CannotSetCalculationMode = 10816
    CannotCreateNomenclatures = 10820
    CannotGetAnalyticReportingTools = 10830
    ''' <summary>
    ''' COPY_WORKBOOK_FAILED_NOWKSHEET equals 10835, MUST_LOCK_WORKBOOK equals 10836 and
    ''' GET_LOCK_ON_WORKBOOK_FAILED equals 10840.
    ''' </summary>
    CannotGetReadOnlyCopyOfWorkbook = 10835
    CannotGetWorkbook = 10836
    ''' <summary>
    ''' OdhHasErrors equals this code.
    ''' </summary>
    ProblemInOverheadWorkbook = 10837
    CannotGetReportWorkbook = 10839
    CannotGetWorkbookLock = 10840
    CannotReadGlobalVariable = 10841
    CannotSetGlobalVariable = 10842
    CannotDeleteGlobalVariable = 10843
    CannotCreateGlobalVariable = 10844
    CannotGetColumnMappingsForNomenclatures = 10847
    CannotSetTargetValueFlag = 10848
    CannotSplitValueAccordingToDistributionCurve = 10850
    CannotGetIDsOfAllDistrbutionCurves = 10852
    CannotCreateNewTimeSheetAccordingToPlanner = 10855
    CannotRefreshWbsValidationLists = 10858
    RefreshWbsValidationListsMustBeCalledFromMacros = 10859
    CannotGetIxdazaTempFileName = 10860
    DatabasePathIsInvalid = 10861
    CannotGetLatestDatabaseInFolder = 10862
    CannotOpenArticleDB = 10865
    CannotFindArticle = 10867
    OneFieldRequiredAtLeast = 10868
    ReferenceRequired = 10869
    CannotAcquireDatabase = 10870
    CannotRefreshOverheadSheets = 10875
    ''' <summary>
    ''' This is a hidden duplicate of 10875. REFRESH_PLANNER_AND_CASH_SHEETS below also resolves to
    ''' 10875 through CannotRefreshOverheadSheets, so all three names compare equal.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    CannotRefreshPlannerAndCashDataSheets = 10875
    CannotWriteTreeItemToDb = 10880
    ''' <summary>
    ''' CannotDeactivateOption equals 10890, while ValueOutOfRange takes the next value, 10891, as a
    ''' code of its own.
    ''' </summary>
    CannotSetEstimateOption = 10890

    CannotReadReportFields = 10900
    CannotDisplayReport = 10910
    CannotSetStimulsoftUiLanguage = 10920
    CannotReadReportOptions = 10930

    'Analytic Reportings
    CannotMergeDataSources = 10940

    CannotInsertSetIntoMinute = 10950

    CannotInsertArticleIntoMinute = 10960

    CannotParseDataFromSetImage = 10970

    ''' <summary>
    ''' WBSVariable_SetFailed equals this code.
    ''' </summary>
    CannotSetWbsVariable = 10980
    CannotReadWbsVariable = 10982

    CannotCreateNomenclaturesBecauseTheyAreNotDisplayed = 10983

    CannotCreateTaskLink = 11000
    CannotGroupOrUngroupRows = 11002
    CannotReadDBField = 15000
    CannotWriteDBField = 15000

    'Gantt errors (20000s)
    CannotDeleteGanttItemInThisContext = 20002
    CannotEmptyGantt = 20003
    MustBeCalledFromOpenedEstimate = 20004
    GanttIsReadOnly = 20005
    NoGanttGroupWithIdentifier = 20009
    NoGanttItemWithIdentifier = 20013
    CannotAddGanttItem = 20014
    NoGanttItemAtPosition = 20022
    CannotGetAllGanttItems = 20023
    CannotGetGanttItemIdentifierAtPosition = 20024
    CannotDeleteGanttItem = 20025
    CannotGetGanttItemFromIdentifier = 20026
    CannotWriteItemToGanttDiagram = 20027
    CannotGetSelectedGanttItems = 20028

    CannotAssignGanttTaskToWbs = 20094


    'Estimate trees (25000s)
    CannotDeleteRowInManagementDb = 25000
    NoParentRowSpecified = 25002
    CannotInsertRowInManagementDb = 25004
    CannotSaveRowInManagementDb = 25006
    AllIdentifierFieldsMustBeSet = 25008
    CannotReadManagementDbField = 25010
    CannotWriteManagementDbField = 25012
    ColumnDoesntExistInManagementDb = 25014
    CannotSaveEstimateInManagementDb = 25016
    InvalidEstimateNumberInManagementDb = 25018
    CannotSetEstimateNumberInManagementDb = 25020
    CannotDeleteEstimateInManagementDb = 25022
    CannotInsertEstimateInManagementDb = 25024
    EstimateVersioningNotEnabledInManagementDb = 25026

    'Sharing (26000s)
    SharingCannotCreateNonTrasnparentChildFromNonTransparent = 26000
    SharingIncompatibleWithDatabaseOfEstimate = 26002
    SharingNoFieldsAvailable = 26004
    SharingFieldsNeedFormula = 26006
    SharingCannotConnectToProMo = 26008
    SharingOldProMoDatabase = 26010
    SharingCannotRegisterWithProMo = 26012
    SharingContainsTasksByTotal = 26014
    SharingInvalidLinks = 26016
    SharingCannotCreateChildWhenNoTasks = 26018
    SharingChildMustBeCalculatedBeforeImport = 26020
    SharingEstimateMustBeCalculatedBeforeCreatingParentFile = 26022
    SharingTooManySharedFields = 26023
    SharingImportCurrencyMismatch = 26024
    SharingImportChildEstimateIsLocked = 26026
    SharingImportNotSharedEstimate = 26028
    SharingImportChildEstimateInvalidUser = 26030
    SharingImportChildEstimateWrongUser = 26032
    SharingImportOnlyFromDirectChildrenAllowed = 26034
    SharingImportEstimateNeverIssuedToUser = 26036
    SharingImportNotAllowedFromGrandchild = 26038
    SharingImportChildIsOutdated = 26040
    SharingImportInvalidLinks = 26042
    SharingImportChildNotRegisteredInProMo = 26044
    SharingImportSharedGuidNoLongerExists = 26046
    SharingImportSharedGuidOwnerChanged = 26048
    SharingImportNoTaskWithGuidInChild = 26050
    SharingImportSubtasksCreatedWhileNotAllowed = 26052
    SharingImportParentChangedTaskToBranch = 26054

    'User and Group management (30000s)
    DomainNotAccessible = 30000

    'Basic errors (zip, etc)
    CouldntCompressFiles = 30100
    ZipExtractGeneralError = 30110
    ZipExtractInvalidPassword = 30120
    ZipExtractInvalidPromptPassword = 30130
    ZipExtractPasswordPromptCanceled = 30140
    ' Names the user API implementation (014) uses for these values.
    _NONE = OK
    GeneralError = Unknown
    _ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN = DomainNotAccessible
    CouldntCompressFilesToZip = CouldntCompressFiles
    ''' <summary>
    ''' A decompression failure maps to the general extract code 30110, not to the password codes
    ''' 30120 to 30140.
    ''' </summary>
    CouldntUncompressZipToLocation = ZipExtractGeneralError
    ZipIsCorrupted = 30150
    WrongZipPwd = ZipExtractInvalidPassword
    FilePatternNotFound = 30160
    CouldntSaveManagementDatabaseTableRow = CannotSaveRowInManagementDb
    ''' <summary>
    ''' This is not an alias: 25030 is a new code following the estimate-tree range's last entry,
    ''' 25026.
    ''' </summary>
    GenericManagementDatabaseTableError = 25030
    CouldntSetManagementDatabaseTableRowFieldValue = CannotWriteManagementDbField
    CouldntGetManagementDatabaseTableRowFieldValue = CannotReadManagementDbField
    MngDatabase_DeleteRowFailed = CannotDeleteRowInManagementDb
    MngDatabase_ParentRowGuidMustBeSpecified = NoParentRowSpecified
    MngDatabase_InsertRowFailed = CannotInsertRowInManagementDb
    CannotDeactivateOption = CannotSetEstimateOption
    InvalidTaskHexCode = WrongHexIdLength
    ''' <summary>
    ''' BoQError (10990) and SpreadsheetGear (10995) are new codes rather than aliases, placed after
    ''' 10983.
    ''' </summary>
    BoQError = 10990
    WBSVariable_SetFailed = CannotSetWbsVariable
    InvalidMnemonicInWbs = ColumnIdentifierDoesntExist
    TaskWriteError = CannotWriteToWbsRow
    TaskReadError = CannotReadFromWbsRow
    ValueOutOfRange = 10891
    SpreadsheetGear = 10995
    ReservedWbsColumns = CannotWriteToReservedWbsColumns
    MnemonicNotFound = ColumnIdentifierDoesntExist
    ProtectedWbsFields = CannotWriteToProtectedFields
    InconsistentWbs = ConsistencyOfWbsLooksAltered
    WbsCellProtection = CannotWriteToField
    UnsupportedMnemonicId = MnemonicDoesntMatchValidColumnForRead
    COPY_WORKBOOK_FAILED_NOWKSHEET = CannotGetReadOnlyCopyOfWorkbook
    GET_LOCK_ON_WORKBOOK_FAILED = CannotGetWorkbookLock
    MUST_LOCK_WORKBOOK = CannotGetWorkbook
    REFRESH_PLANNER_AND_CASH_SHEETS = CannotRefreshOverheadSheets
    ' Names the estimate sharing of the program (037) uses for these values.
    NoError = OK
    Success = OK
    OdhHasErrors = ProblemInOverheadWorkbook
    UserCanceledOperation = 30170
    PastingAnOwnedTaskInNonTransparent = SharingCannotCreateNonTrasnparentChildFromNonTransparent
    NoSharingCols = SharingNoFieldsAvailable
    SharingAddFieldsFirst = SharingFieldsNeedFormula
    ErrorWithMgmtBridge = SharingCannotConnectToProMo
    ErrorOldPMProject = SharingOldProMoDatabase
    SharingMustShareTaskChildByTotal = SharingContainsTasksByTotal
    SharingMustShareLinkedTask = SharingInvalidLinks
    SharingHasReturned0Tasks = SharingCannotCreateChildWhenNoTasks
    ChildEstimateMustBeCalculated = SharingChildMustBeCalculatedBeforeImport
    EstimateMustBeCalculatedBeforeCreatingOfParentFile = SharingEstimateMustBeCalculatedBeforeCreatingParentFile
    MaxTooManySharedFieldsSelected = SharingTooManySharedFields
    ErrorCurrenciesAreDifferent = SharingImportCurrencyMismatch
    SharingImportingFromLockedFile = SharingImportChildEstimateIsLocked
    SharingMergingNotValidChildFile = SharingImportNotSharedEstimate
    ''' <summary>
    ''' This is the invalid-user import code 26030. The wrong-user code 26032 is
    ''' SharingUserNotAChild on the next line.
    ''' </summary>
    ErrorChildEstimateInvalid = SharingImportChildEstimateInvalidUser
    SharingUserNotAChild = SharingImportChildEstimateWrongUser
    SharingOnlyDirectChildrenAllowed = SharingImportOnlyFromDirectChildrenAllowed
    SharingImportingFromNonDirectChildrenUserNotAllowed = SharingImportNotAllowedFromGrandchild
    SharingSourceIssuedEarlierThanSynchronized = SharingImportChildIsOutdated
    SharingInvalidLinksInChild = SharingImportInvalidLinks
    SharingChildFileNotRegistered = SharingImportChildNotRegisteredInProMo
    ''' <summary>
    ''' This equals 26046 only. SharingImportSharedGuidOwnerChanged (26048) is a different value and
    ''' does not match this name.
    ''' </summary>
    SharingGuidNoLongerExistsOrOwnerHasChanged = SharingImportSharedGuidNoLongerExists
    SharingNoTaskForGuidInChild = SharingImportNoTaskWithGuidInChild
    SharingInvalidSubTasksCreated = SharingImportSubtasksCreatedWhileNotAllowed
    SharingSourceHasChangedATaskIntoABranch = SharingImportParentChangedTaskToBranch
End Enum
