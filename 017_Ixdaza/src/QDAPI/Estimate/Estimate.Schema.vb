Namespace QDAPI

    Partial Public Class Estimate

        ''' <summary>The file version written into a new estimate (PRAGMA user_version = version * 100).</summary>
        Public Const EstimateFileVersion As Decimal = 288.06D

        ''' <summary>The hex index of the root task of the WBS.</summary>
        Public Const RootTaskIndex As String = "001000000000000000000000"
        ''' <summary>The task holding the database of the estimate (internal articles and sets).</summary>
        Public Const DatabaseOfEstimateIndex As String = "YYYYYYYYYYYYYYYYYYYYYYYY"
        ''' <summary>The task holding the overhead minute (the "hat").</summary>
        Public Const HatIndex As String = "ZZZZZZZZZZZZZZZZZZZZZZZZ"

        ''' <summary>
        ''' Every table, index and view of an estimate file. The code of the program reads and writes
        ''' these tables by name; the unqualified names used in its joins decide in which table each
        ''' column may stand (a name is never in two tables that the code joins).
        ''' </summary>
        Friend Shared ReadOnly EstimateSchema As String() = {
            "CREATE TABLE IF NOT EXISTS BoQ (RowID INTEGER PRIMARY KEY, ProgressStatementItBelongs INTEGER NOT NULL DEFAULT 0, BoQGuid TEXT NOT NULL DEFAULT '', " &
                "BoQHexIndex TEXT NOT NULL DEFAULT '', BoQLinkedToParent TEXT NOT NULL DEFAULT '', BoQLinkedGuid TEXT NOT NULL DEFAULT '', BoQLabel TEXT NOT NULL DEFAULT '', " &
                "BoQDescription TEXT NOT NULL DEFAULT '', BoQDataMemo BLOB, BoQIsAMinute INTEGER NOT NULL DEFAULT 0, BoQPosOnScreen INTEGER NOT NULL DEFAULT 0, BoQProgressPosOnScreen INTEGER NOT NULL DEFAULT 0, " &
                "BoQQuantity REAL NOT NULL DEFAULT 1, BoQInternalQuantity REAL NOT NULL DEFAULT 1, BoQInternalQuantityWithOptions REAL NOT NULL DEFAULT 1, BoQUnit TEXT NOT NULL DEFAULT '', " &
                "BoQByTotal INTEGER NOT NULL DEFAULT 0, BoQIsAnOption INTEGER NOT NULL DEFAULT 0, BoQIsShared INTEGER NOT NULL DEFAULT 0, BoQTheTaskOwner TEXT NOT NULL DEFAULT '', " &
                "BoQLinkID INTEGER NOT NULL DEFAULT 0, BoQTypeOfLink INTEGER NOT NULL DEFAULT 0, BoQKeyInGantt TEXT NOT NULL DEFAULT '', BoQGanttMode INTEGER NOT NULL DEFAULT 0, " &
                "BOQPricePerUnit REAL NOT NULL DEFAULT 0, BOQTotalPrice REAL NOT NULL DEFAULT 0, BOQSellingPricePerUnit REAL NOT NULL DEFAULT 0, BOQSellingTotalPrice REAL NOT NULL DEFAULT 0, " &
                "BOQForcedSellingPricePerUnit REAL NOT NULL DEFAULT 0, BOQForcedSellingTotalPrice REAL NOT NULL DEFAULT 0, BOQCoeff REAL NOT NULL DEFAULT 1, BOQForcedCoeff REAL NOT NULL DEFAULT 1, " &
                "BOQForcedPrice REAL NOT NULL DEFAULT 0, BOQForcedMode INTEGER NOT NULL DEFAULT 0, BOQSPPerUnitAfterCoeffs REAL NOT NULL DEFAULT 0, BOQSPTotalAfterCoeffs REAL NOT NULL DEFAULT 0, " &
                "BOQCoCValue00 REAL NOT NULL DEFAULT 0, BOQCoCValue01 REAL NOT NULL DEFAULT 0, BOQCoCValue02 REAL NOT NULL DEFAULT 0, BOQCoCValue03 REAL NOT NULL DEFAULT 0, BOQCoCValue04 REAL NOT NULL DEFAULT 0, " &
                "BOQSellingDataFromMinute REAL NOT NULL DEFAULT 0, BOQCostDataFromMinute REAL NOT NULL DEFAULT 0, BOQDataIsWrong INTEGER NOT NULL DEFAULT 0, BOQSellingDataIsWrong INTEGER NOT NULL DEFAULT 0)",
            "CREATE UNIQUE INDEX IF NOT EXISTS BoQ_Key ON BoQ (ProgressStatementItBelongs, BoQHexIndex)",
            "CREATE TABLE IF NOT EXISTS WBS (RowID INTEGER PRIMARY KEY, ProgressStatementItBelongs INTEGER NOT NULL DEFAULT 0, WBSHexIndex TEXT NOT NULL DEFAULT '', " &
                "WBSColumnID TEXT NOT NULL DEFAULT '', WBSTextValue TEXT NOT NULL DEFAULT '', WBSNumericValue REAL NOT NULL DEFAULT 0)",
            "CREATE TABLE IF NOT EXISTS Minutes (RowID INTEGER PRIMARY KEY, ProgressStatementItBelongs INTEGER NOT NULL DEFAULT 0, TaskIndex TEXT NOT NULL DEFAULT '', " &
                "LineNumber INTEGER NOT NULL DEFAULT 0, Guid TEXT NOT NULL DEFAULT '', Description TEXT NOT NULL DEFAULT '', Reference TEXT NOT NULL DEFAULT '', Manufacturer TEXT NOT NULL DEFAULT '', " &
                "Family TEXT NOT NULL DEFAULT '', UserDefinedField TEXT NOT NULL DEFAULT '', Supplier TEXT NOT NULL DEFAULT '', Unit TEXT NOT NULL DEFAULT '', " &
                "ArticleDate REAL NOT NULL DEFAULT 2415020.5, AlterDate REAL NOT NULL DEFAULT 2415020.5, DatabasePath INTEGER NOT NULL DEFAULT 0, DatabaseSource TEXT NOT NULL DEFAULT '', " &
                "Quantity REAL NOT NULL DEFAULT 0, QuantityPerUnit REAL NOT NULL DEFAULT 1, SetDepth INTEGER NOT NULL DEFAULT 0, SetVisibility INTEGER NOT NULL DEFAULT 0, IsGroupHeader INTEGER NOT NULL DEFAULT 0, " &
                "InternalArticleName TEXT NOT NULL DEFAULT '', ReferenceToInternalArticle TEXT NOT NULL DEFAULT '', FreeField TEXT NOT NULL DEFAULT '', NewFreeTextField TEXT NOT NULL DEFAULT '', " &
                "EmbeddedExcel BLOB, EmbeddedWord BLOB, SetImage BLOB, EmbeddedExcelNeedsCalc INTEGER NOT NULL DEFAULT 0, WorkbookID TEXT NOT NULL DEFAULT '', " &
                "DataIsWrong INTEGER NOT NULL DEFAULT 1, SellingDataIsWrong INTEGER NOT NULL DEFAULT 1, SumForced INTEGER NOT NULL DEFAULT 0, SumGroupQuantities INTEGER NOT NULL DEFAULT 0, TakeForcedSellingPrice INTEGER NOT NULL DEFAULT 0, " &
                "CalculatedSellingPricePerUnit REAL NOT NULL DEFAULT 0, LineSellingPricePerUnit REAL NOT NULL DEFAULT 0, LineSellingTotalPrice REAL NOT NULL DEFAULT 0, " &
                "ForcedSellingPricePerUnit REAL NOT NULL DEFAULT 0, CostPerUnit REAL NOT NULL DEFAULT 0, TotalCost REAL NOT NULL DEFAULT 0, CurrencyOfForcedPrice TEXT NOT NULL DEFAULT '', " &
                "TaskInGantt TEXT NOT NULL DEFAULT '', QuantityInBase REAL NOT NULL DEFAULT 0, QuantityInBaseFromHat REAL NOT NULL DEFAULT 0, " &
                "FORMULA_FOR_QUANTITY TEXT NOT NULL DEFAULT '', EVALUATED_QUANTITY REAL NOT NULL DEFAULT 0, VARIABLES_FOR_SETS TEXT NOT NULL DEFAULT '', THROUGHPUT_PACE REAL NOT NULL DEFAULT 0, " &
                "UNITSOFTHROUGHPUT TEXT NOT NULL DEFAULT '', SYNCHRONIZEWHENUNIQUE INTEGER NOT NULL DEFAULT 0, HAS_REFERENCE_IN_BOQ INTEGER NOT NULL DEFAULT 0, DEPTHLEVEL INTEGER NOT NULL DEFAULT 0)",
            "CREATE INDEX IF NOT EXISTS Minutes_Task ON Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber)",
            "CREATE TABLE IF NOT EXISTS DataMinutesMT (RowID INTEGER PRIMARY KEY, IDInMinutes INTEGER NOT NULL DEFAULT 0, SetOfFields TEXT NOT NULL DEFAULT '', " &
                "MaterialKindID TEXT NOT NULL DEFAULT '', CurrencyMT TEXT NOT NULL DEFAULT '', CostPerUnitMT REAL NOT NULL DEFAULT 0, CoefficientMT REAL NOT NULL DEFAULT 1, TotalMaterial REAL NOT NULL DEFAULT 0, " &
                "RealCostPerUnitMT REAL NOT NULL DEFAULT 0, RealSellingPricePerUnitMT REAL NOT NULL DEFAULT 0, ForcedSellingPricePerUnitMT REAL NOT NULL DEFAULT 0, CurrencyOfForcedPriceMT TEXT NOT NULL DEFAULT '')",
            "CREATE INDEX IF NOT EXISTS DataMinutesMT_Key ON DataMinutesMT (IDInMinutes, SetOfFields)",
            "CREATE TABLE IF NOT EXISTS DataMinutesWF (RowID INTEGER PRIMARY KEY, IDInMinutes INTEGER NOT NULL DEFAULT 0, SetOfFields TEXT NOT NULL DEFAULT '', " &
                "TimeKindID TEXT NOT NULL DEFAULT '', TimePerUnit REAL NOT NULL DEFAULT 0, CoefficientWF REAL NOT NULL DEFAULT 1, TotalTime REAL NOT NULL DEFAULT 0, TotalCostForTime REAL NOT NULL DEFAULT 0, " &
                "CostForTimePerUnit REAL NOT NULL DEFAULT 0, RealSellingPricePerUnitWF REAL NOT NULL DEFAULT 0, ForcedSellingPricePerUnitWF REAL NOT NULL DEFAULT 0, CurrencyOfForcedPriceWF TEXT NOT NULL DEFAULT '')",
            "CREATE INDEX IF NOT EXISTS DataMinutesWF_Key ON DataMinutesWF (IDInMinutes, SetOfFields)",
            "CREATE TABLE IF NOT EXISTS DataMinutesPL (RowID INTEGER PRIMARY KEY, IDInMinutes INTEGER NOT NULL DEFAULT 0, SetOfFields TEXT NOT NULL DEFAULT '', " &
                "PlannerKindID TEXT NOT NULL DEFAULT '', CurrencyPL TEXT NOT NULL DEFAULT '', Curve TEXT NOT NULL DEFAULT '', CostPerUnitPL REAL NOT NULL DEFAULT 0, Instruction TEXT NOT NULL DEFAULT '', " &
                "StartPeriod REAL NOT NULL DEFAULT 0, Duration REAL NOT NULL DEFAULT 0, NoEscalation REAL NOT NULL DEFAULT 0, PlannerDataIsWrong INTEGER NOT NULL DEFAULT 1, " &
                "TotalCostPL REAL NOT NULL DEFAULT 0, TotalTimePL REAL NOT NULL DEFAULT 0, TotalTimePerUnit REAL NOT NULL DEFAULT 0)",
            "CREATE INDEX IF NOT EXISTS DataMinutesPL_Key ON DataMinutesPL (IDInMinutes, SetOfFields)",
            "CREATE TABLE IF NOT EXISTS DataMinutesPLDetail (RowID INTEGER PRIMARY KEY, IDInMinutes INTEGER NOT NULL DEFAULT 0, SetOfFields TEXT NOT NULL DEFAULT '', " &
                "ColumnID TEXT NOT NULL DEFAULT '', Position INTEGER NOT NULL DEFAULT 0, Value REAL NOT NULL DEFAULT 0)",
            "CREATE INDEX IF NOT EXISTS DataMinutesPLDetail_Key ON DataMinutesPLDetail (IDInMinutes, SetOfFields, ColumnID, Position)",
            "CREATE TABLE IF NOT EXISTS DataMinutesExtended (RowID INTEGER PRIMARY KEY, IDInMinutes INTEGER NOT NULL DEFAULT 0, ColumnID TEXT NOT NULL DEFAULT '', " &
                "TextValue TEXT NOT NULL DEFAULT '', NumericValues REAL NOT NULL DEFAULT 0)",
            "CREATE UNIQUE INDEX IF NOT EXISTS DataMinutesExtended_Key ON DataMinutesExtended (IDInMinutes, ColumnID)",
            "CREATE TABLE IF NOT EXISTS DataMinutesGantt (RowID INTEGER PRIMARY KEY, IDInMinutes INTEGER NOT NULL DEFAULT 0, KeyInGantt TEXT NOT NULL DEFAULT '', Percent REAL NOT NULL DEFAULT 100)",
            "CREATE INDEX IF NOT EXISTS DataMinutesGantt_Key ON DataMinutesGantt (IDInMinutes)",
            "CREATE TABLE IF NOT EXISTS DataBoQFreeCols (RowID INTEGER PRIMARY KEY, IDInBoQ INTEGER NOT NULL DEFAULT 0, ColumnID TEXT NOT NULL DEFAULT '', " &
                "TextValue TEXT NOT NULL DEFAULT '', NumericValues REAL NOT NULL DEFAULT 0, UseWhat REAL NOT NULL DEFAULT 0, Anydocument BLOB)",
            "CREATE UNIQUE INDEX IF NOT EXISTS DataBoQFreeCols_Key ON DataBoQFreeCols (IDInBoQ, ColumnID)",
            "CREATE TABLE IF NOT EXISTS LocalVars (RowID INTEGER PRIMARY KEY, IDInWBS INTEGER NOT NULL DEFAULT 0, VarName TEXT NOT NULL DEFAULT '', VarType INTEGER NOT NULL DEFAULT 0, " &
                "VarText TEXT NOT NULL DEFAULT '', VarNumber REAL NOT NULL DEFAULT 0, AddressWrittingIt TEXT NOT NULL DEFAULT '', WorkbookWrittingIt TEXT NOT NULL DEFAULT '')",
            "CREATE UNIQUE INDEX IF NOT EXISTS LocalVars_Key ON LocalVars (IDInWBS, VarName)",
            "CREATE TABLE IF NOT EXISTS GlobalVars (RowID INTEGER PRIMARY KEY, ProgressStatementItBelongs INTEGER NOT NULL DEFAULT 0, VarName TEXT NOT NULL DEFAULT '', " &
                "Type INTEGER NOT NULL DEFAULT 0, Access INTEGER NOT NULL DEFAULT 0, StringValue TEXT NOT NULL DEFAULT '', DoubleValue REAL NOT NULL DEFAULT 0, Comment TEXT NOT NULL DEFAULT '')",
            "CREATE UNIQUE INDEX IF NOT EXISTS GlobalVars_Key ON GlobalVars (ProgressStatementItBelongs, VarName)",
            "CREATE TABLE IF NOT EXISTS VarsUsage (RowID INTEGER PRIMARY KEY, IDInMinutes INTEGER NOT NULL DEFAULT 0, VarName TEXT NOT NULL DEFAULT '', ColumnID TEXT NOT NULL DEFAULT '', " &
                "Type INTEGER NOT NULL DEFAULT 0, WBookID TEXT NOT NULL DEFAULT '')",
            "CREATE INDEX IF NOT EXISTS VarsUsage_Key ON VarsUsage (IDInMinutes)",
            "CREATE TABLE IF NOT EXISTS Environ (RowID INTEGER PRIMARY KEY, ID nchar(60) DEFAULT '' NOT NULL, ProgressStatementItBelongs tinyint DEFAULT 0 NOT NULL, " &
                "FileName nvarchar(260) DEFAULT '' NOT NULL, BinaryData blob)",
            "CREATE UNIQUE INDEX IF NOT EXISTS Environ_Key ON Environ (ProgressStatementItBelongs, ID)",
            "CREATE TABLE IF NOT EXISTS Versions (RowID INTEGER PRIMARY KEY, ProgressStatement INTEGER NOT NULL DEFAULT 0, VersionID TEXT NOT NULL DEFAULT '', Type INTEGER NOT NULL DEFAULT 1, " &
                "CreationDate REAL NOT NULL DEFAULT 2415020.5, ValidationDate REAL NOT NULL DEFAULT 2415020.5, Comment TEXT NOT NULL DEFAULT '', Comment2 TEXT NOT NULL DEFAULT '', ValidationName TEXT NOT NULL DEFAULT '')",
            "CREATE UNIQUE INDEX IF NOT EXISTS Versions_Key ON Versions (ProgressStatement)",
            "CREATE TABLE IF NOT EXISTS VersionWBSInfo (RowID INTEGER PRIMARY KEY, ProgressStatement INTEGER NOT NULL DEFAULT 0, Guid TEXT NOT NULL DEFAULT '', ColumnDefiner TEXT NOT NULL DEFAULT '', WBSValue)",
            "CREATE TABLE IF NOT EXISTS MinColsDefinition (RowID INTEGER PRIMARY KEY, ColumnID TEXT NOT NULL DEFAULT '', HardColumnName TEXT NOT NULL DEFAULT '', SetOfFields TEXT NOT NULL DEFAULT '', " &
                "SetOfFieldName TEXT NOT NULL DEFAULT '', FromWhichTable INTEGER NOT NULL DEFAULT 0, SharedField INTEGER NOT NULL DEFAULT 0, ShownFieldName TEXT NOT NULL DEFAULT '', " &
                "Mnemonic TEXT NOT NULL DEFAULT '', TreeStructure INTEGER NOT NULL DEFAULT 0, IsPartOfCostPerUnit INTEGER NOT NULL DEFAULT 0, IsPartOfSellingPricePerUnit INTEGER NOT NULL DEFAULT 0, " &
                "SumGroupsKind INTEGER NOT NULL DEFAULT 0, ColumnXLFormula TEXT NOT NULL DEFAULT '', MinMaxID TEXT NOT NULL DEFAULT '', ReplacementColumnId TEXT NOT NULL DEFAULT '', " &
                "FormulaOnGroups TEXT NOT NULL DEFAULT '', Formula TEXT NOT NULL DEFAULT '', DefaultValueTextField TEXT NOT NULL DEFAULT '', DefaultValueNumericField REAL NOT NULL DEFAULT 0, " &
                "FieldFormat INTEGER NOT NULL DEFAULT 0, FieldSize INTEGER NOT NULL DEFAULT 0, NumberFormat TEXT NOT NULL DEFAULT '', ListBox INTEGER NOT NULL DEFAULT 0, ListBoxData TEXT NOT NULL DEFAULT '', " &
                "IsFreeField INTEGER NOT NULL DEFAULT 0, IsIdentifier INTEGER NOT NULL DEFAULT 0, IDToShow TEXT NOT NULL DEFAULT '', WhichTotal INTEGER NOT NULL DEFAULT 0, ParentColumn TEXT NOT NULL DEFAULT '', " &
                "ForArticles INTEGER NOT NULL DEFAULT 0, ReplaceWhenUpdating INTEGER NOT NULL DEFAULT 0, ReservedForSystem INTEGER NOT NULL DEFAULT 0, NrOfPositions INTEGER NOT NULL DEFAULT 0, " &
                "IsConfidential INTEGER NOT NULL DEFAULT 0, UseWhat INTEGER NOT NULL DEFAULT 0, Properties TEXT NOT NULL DEFAULT '')",
            "CREATE UNIQUE INDEX IF NOT EXISTS MinColsDefinition_Key ON MinColsDefinition (ColumnID)",
            "CREATE TABLE IF NOT EXISTS MinColsFormatting (RowID INTEGER PRIMARY KEY, ColumnID TEXT NOT NULL DEFAULT '', User TEXT NOT NULL DEFAULT '', ViewedWhere INTEGER NOT NULL DEFAULT 0, " &
                "PositionOfField INTEGER NOT NULL DEFAULT 0, AllowEntry INTEGER NOT NULL DEFAULT 0, Allowed INTEGER NOT NULL DEFAULT 0, AllowFormat INTEGER NOT NULL DEFAULT 0, " &
                "Width REAL NOT NULL DEFAULT 0, Collapsed INTEGER NOT NULL DEFAULT 0, HideInView INTEGER NOT NULL DEFAULT 0, Formatting TEXT NOT NULL DEFAULT '')",
            "CREATE UNIQUE INDEX IF NOT EXISTS MinColsFormatting_Key ON MinColsFormatting (ColumnID, User, ViewedWhere)",
            "CREATE TABLE IF NOT EXISTS SetOfFieldInfo (RowID INTEGER PRIMARY KEY, SetOfFieldsID TEXT NOT NULL DEFAULT '', DataType INTEGER NOT NULL DEFAULT 0, SetUseWhat INTEGER NOT NULL DEFAULT 0, " &
                "IsPartOfCost INTEGER NOT NULL DEFAULT 1, Periods REAL NOT NULL DEFAULT 0, MainPeriod INTEGER NOT NULL DEFAULT 0, SubPeriod INTEGER NOT NULL DEFAULT 0, StartDate REAL NOT NULL DEFAULT 2415020.5, " &
                "StartDateFollowsPlanner INTEGER NOT NULL DEFAULT 0, TimeFrameFollowsPlanner INTEGER NOT NULL DEFAULT 0, DefaultCurve TEXT NOT NULL DEFAULT '', Curves INTEGER NOT NULL DEFAULT 0, " &
                "NameOfTimeFrameFields TEXT NOT NULL DEFAULT '')",
            "CREATE UNIQUE INDEX IF NOT EXISTS SetOfFieldInfo_Key ON SetOfFieldInfo (SetOfFieldsID)",
            "CREATE TABLE IF NOT EXISTS UserProfileNames (RowID INTEGER PRIMARY KEY, ProfileID TEXT NOT NULL DEFAULT '', FullName TEXT NOT NULL DEFAULT '', Password TEXT NOT NULL DEFAULT '', " &
                "NTGroup TEXT NOT NULL DEFAULT '', StorePassword INTEGER NOT NULL DEFAULT 0)",
            "CREATE UNIQUE INDEX IF NOT EXISTS UserProfileNames_Key ON UserProfileNames (ProfileID)",
            "CREATE TABLE IF NOT EXISTS UserProfileCols (RowID INTEGER PRIMARY KEY, ProfileID TEXT NOT NULL DEFAULT '', TabID TEXT NOT NULL DEFAULT '', SheetID1 TEXT NOT NULL DEFAULT '', " &
                "SheetID2 TEXT NOT NULL DEFAULT '', SheetID3 TEXT NOT NULL DEFAULT '', Rights INTEGER NOT NULL DEFAULT 0, RightsText TEXT NOT NULL DEFAULT '')",
            "CREATE UNIQUE INDEX IF NOT EXISTS UserProfileCols_Key ON UserProfileCols (ProfileID, TabID, SheetID1, SheetID2, SheetID3)",
            "CREATE TABLE IF NOT EXISTS WbsFieldsFormatting (RowID INTEGER PRIMARY KEY, User TEXT NOT NULL DEFAULT '', FieldID TEXT NOT NULL DEFAULT '', Formatting TEXT NOT NULL DEFAULT '')",
            "CREATE TABLE IF NOT EXISTS GlobalOptions (RowID INTEGER PRIMARY KEY, Profile TEXT NOT NULL DEFAULT '', OptionLabel TEXT NOT NULL DEFAULT '', OptionText TEXT NOT NULL DEFAULT '', " &
                "OptionValue REAL NOT NULL DEFAULT 0)",
            "CREATE UNIQUE INDEX IF NOT EXISTS GlobalOptions_Key ON GlobalOptions (Profile, OptionLabel)",
            "CREATE TABLE IF NOT EXISTS HiddenColumns (RowID INTEGER PRIMARY KEY, User TEXT NOT NULL DEFAULT '', ColumnID INTEGER NOT NULL DEFAULT 0, Expanded INTEGER NOT NULL DEFAULT 0)",
            "CREATE TABLE IF NOT EXISTS UserNames (RowID INTEGER PRIMARY KEY, UserName TEXT NOT NULL DEFAULT '', UpperUserName TEXT NOT NULL DEFAULT '', UserPath TEXT NOT NULL DEFAULT '', " &
                "Protected INTEGER NOT NULL DEFAULT 0, LastMerged REAL NOT NULL DEFAULT 2415020.5, LastShared REAL NOT NULL DEFAULT 2415020.5, MergingVersion TEXT NOT NULL DEFAULT '')",
            "CREATE UNIQUE INDEX IF NOT EXISTS UserNames_Key ON UserNames (UpperUserName)",
            "CREATE TABLE IF NOT EXISTS SharedGUIDs (RowID INTEGER PRIMARY KEY, SharedGuid TEXT NOT NULL DEFAULT '', SharedOwner TEXT NOT NULL DEFAULT '')",
            "CREATE TABLE IF NOT EXISTS Material (RowID INTEGER PRIMARY KEY, SetOfFields TEXT NOT NULL DEFAULT '', MaterialKindID TEXT NOT NULL DEFAULT '', FullNameMT TEXT NOT NULL DEFAULT '', " &
                "CurrencyOfMaterial TEXT NOT NULL DEFAULT '', FactorMT REAL NOT NULL DEFAULT 1)",
            "CREATE TABLE IF NOT EXISTS Workforce (RowID INTEGER PRIMARY KEY, SetOfFields TEXT NOT NULL DEFAULT '', TimeKindID TEXT NOT NULL DEFAULT '', FullNameWF TEXT NOT NULL DEFAULT '', " &
                "TimeUnit TEXT NOT NULL DEFAULT '', TimePerBasicUnit REAL NOT NULL DEFAULT 1, CostOnly INTEGER NOT NULL DEFAULT 0, FixedRateOrFactor REAL NOT NULL DEFAULT 0, " &
                "CurrencyFactor REAL NOT NULL DEFAULT 1, CurrencyWF TEXT NOT NULL DEFAULT '')",
            "CREATE TABLE IF NOT EXISTS TimeFrameRates (RowID INTEGER PRIMARY KEY, SetOfFields TEXT NOT NULL DEFAULT '', TimeKindID TEXT NOT NULL DEFAULT '', Position INTEGER NOT NULL DEFAULT 0, TimeRate REAL NOT NULL DEFAULT 0)",
            "CREATE TABLE IF NOT EXISTS Currency (RowID INTEGER PRIMARY KEY, CurrencyID TEXT NOT NULL DEFAULT '', CurrencyRate REAL NOT NULL DEFAULT 1)",
            "CREATE UNIQUE INDEX IF NOT EXISTS Currency_Key ON Currency (CurrencyID)",
            "CREATE TABLE IF NOT EXISTS Gantt (RowID INTEGER PRIMARY KEY, ProgressStatementItBelongs INTEGER NOT NULL DEFAULT 0, KeyInGantt TEXT NOT NULL DEFAULT '', TextInGantt TEXT NOT NULL DEFAULT '', " &
                "Duration REAL NOT NULL DEFAULT 0, StartDate REAL NOT NULL DEFAULT 2415020.5, EndDate REAL NOT NULL DEFAULT 2415020.5, ParentKeyInGantt TEXT NOT NULL DEFAULT '', " &
                "IsGroup INTEGER NOT NULL DEFAULT 0, RowIndexInGantt INTEGER NOT NULL DEFAULT 0)",
            "CREATE INDEX IF NOT EXISTS Gantt_Key ON Gantt (ProgressStatementItBelongs, KeyInGantt)"
        }

    End Class

End Namespace
