Imports System.IO
Imports System.Xml.Serialization

Namespace QDAPI

    ''' <summary>
    ''' Settings stored as an XML file in the user's settings folder. A backup copy is written
    ''' before each save; when the file cannot be read the backup is used (IsBackup), and when
    ''' neither can be read the defaults are used (IsError).
    ''' </summary>
    Public MustInherit Class QDVSettingsBase

        <XmlIgnore> Public Property IsBackup As Boolean
        <XmlIgnore> Public Property IsError As Boolean
        <XmlIgnore> Public Property FileName As String = ""

        Friend Shared Function Load(Of T As {QDVSettingsBase, New})(fileName As String) As T
            Dim result As T = Nothing
            For Each candidate In {fileName, fileName & ".bak"}
                If File.Exists(candidate) Then
                    Try
                        Using fs As New FileStream(candidate, FileMode.Open, FileAccess.Read, FileShare.Read)
                            result = CType(New XmlSerializer(GetType(T)).Deserialize(fs), T)
                        End Using
                        result.IsBackup = candidate <> fileName
                        Exit For
                    Catch ex As Exception
                        result = Nothing
                    End Try
                End If
            Next
            If result Is Nothing Then
                result = New T()
                ' A file that exists but cannot be read is an error; a missing file only means defaults.
                result.IsError = File.Exists(fileName) OrElse File.Exists(fileName & ".bak")
            End If
            result.FileName = fileName
            Return result
        End Function

        ''' <summary>Writes the settings; the previous file becomes the backup.</summary>
        Public Sub Save()
            If FileName = "" Then Return
            Dim dir = Path.GetDirectoryName(FileName)
            If dir <> "" AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            If File.Exists(FileName) Then File.Copy(FileName, FileName & ".bak", True)
            Using fs As New FileStream(FileName, FileMode.Create, FileAccess.Write)
                Dim serializer As New XmlSerializer(Me.GetType())
                serializer.Serialize(fs, Me)
            End Using
            IsBackup = False
            IsError = False
        End Sub

    End Class

    ''' <summary>The settings shared by all modules.</summary>
    Public Class QDVSettingsCommon
        Inherits QDVSettingsBase

        Public Property UserInterfaceLanguageCode As String = "en"
        Public Property Theme As String = ""
        Public Property UserFavoriteDatabases As New List(Of String)
        Public Property FastAccessPosition As Integer
        Public Property DatabaseListWidth As Integer
        Public Property DatabaseListHeight As Integer
        Public Property DomainSettings As New LorsaTro.Common.DomainSettings
        Public Property ListOfMasterEstimates As New List(Of String)
        Public Property OpenManagementCommon As Boolean
        Public Property NameManagementCommon As String = ""
        Public Property DefaultQtyIs1 As Boolean
        ''' <summary>The folders of the article and set databases, by path number (1 based).</summary>
        Public Property DatabasePaths As New List(Of String)
        Public Property LastDatabasePathNo As Integer
        Public Property NewUserInterfaceLanguageCode As String = ""
        Public Property DirEstimatesCommon As String = ""
        Public Property DevenvPathForMacros As String = ""
        Public Property MiniEditorMainWindowWidth As Integer = -1
        Public Property MiniEditorMainWindowHeight As Integer = -1
        Public Property MiniEditorMainWindowLeft As Integer = Int32.MinValue
        Public Property MiniEditorMainWindowTop As Integer = Int32.MinValue
        Public Property MiniEditorLeftDockWidth As Integer = -1
        Public Property MiniEditorBottomDockHeight As Integer = -1
        Public Property RegisterChildrenToProMo As Boolean
        Public Property RegisterChildProtec As Boolean
        ''' <summary>Minutes between two automatic saves (0: none).</summary>
        Public Property SavingIntervalTime As Integer = 10
    End Class

    ''' <summary>The settings of the running module (main window, ribbon, quick access toolbar).</summary>
    Public Class QDVSettingsModule
        Inherits QDVSettingsBase

        Public Property MainLocation As Point
        Public Property MainSize As Size
        Public Property MainWindowState As FormWindowState = FormWindowState.Maximized
        Public Property QuickAccessControls As New List(Of String)
        Public Property QuickAccessAbove As Boolean
        Public Property RibbonMinimized As Boolean
        Public Property ApplicationButtonAnimationEnabled As Boolean = True
        Public Property RibbonControlsValid As Boolean
        Public Property ChildsMaximized As Boolean = True
        Public Property FormulaEditorWidth As Integer
        Public Property FormulaEditorHeight As Integer
        Public Property GoToFieldWidth As Integer
        Public Property GoToFieldHeight As Integer
        Public Property BoqFormulaEditorWidth As Integer
        Public Property BoqFormulaEditorHeight As Integer
        ''' <summary>The recent documents of the backstage ("path" or "path;type"), the pinned ones and the pinned places.</summary>
        Public Property RecentDocumentsList As New List(Of String)
        Public Property RecentDocumentsPinList As New List(Of String)
        Public Property RecentPlacesPinList As New List(Of String)
    End Class

    ''' <summary>The settings of the main module (folders, prompts, sizes of the dialogs, search).</summary>
    Public Class QDVSettingsMain
        Inherits QDVSettingsModule

        ''' <summary>The kind of the last report made (numbered in the order of the ribbon).</summary>
        Public Enum ELastReportType
            WBS = 2
            Nomen = 3
            Nomenclatures = 3
            WBS_MINUTES = 4
            Minutes = 4
            Overhead = 5
            Pivot = 6
            CallOff = 7
            CallOffContract = 7
        End Enum

        Public Property DirEstimates As String = ""
        Public Property DirColumnLayouts As String = ""
        Public Property DirSharingEstimates As String = ""
        Public Property DirPivotTemplates As String = ""
        Public Property DirProfiles As String = ""
        Public Property PromptForName As Boolean = True
        Public Property KeepStructure As Boolean
        Public Property RenderThruWord As Boolean
        Public Property CreatePDF As Boolean
        Public Property CreateWord As Boolean
        Public Property CreateXPS As Boolean
        Public Property GlossaryVersions As String = ""
        Public Property GlossaryVersionsFull As String = ""
        Public Property LatestGlossaryVacuum As Integer
        Public Property EstimatesInBI As New List(Of String)
        Public Property AdditionalFeatures As New List(Of String)
        Public Property DirSharingImportFrom As String = ""
        Public Property LastReportType As Integer
        Public Property LastReportTypeNum As Integer
        Public Property LastReportIsMultiReport As Boolean
        Public Property RecentReportProfiles As New List(Of String)
        Public Property PreferentialReportProfiles As New List(Of String)
        Public Property OverviewInMinutes As Boolean
        Public Property OverviewInNomen As Boolean
        Public Property OverviewInGantt As Boolean
        Public Property OverviewInWBSMinutes As Boolean
        Public Property GlossarySortColumn As Integer
        Public Property LatestUsedGlossary As String = ""
        Public Property GlossaryMinutesRow As Integer
        Public Property GlossaryBoQRow As Integer
        Public Property SearchNTGroupsPattern As String = ""
        Public Property ProMoDomain As String = ""

        ''' <summary>The view shown beside the WBS (the name of its control, "" for none) and whether it shows the overhead minute.</summary>
        Public Property Secondview As String = ""
        Public Property HatInSecondView As Boolean
        ''' <summary>The positions of the splitters of the estimate window (-1 = not set yet).</summary>
        Public Property ViewSplitterDistance As Integer
        Public Property TreeviewSplitterDistanceBoQ As Integer = -1
        Public Property TreeviewSplitterDistancePlanner As Integer = -1
        Public Property TreeviewSplitterDistanceElse As Integer = -1
        ''' <summary>The time the program was used, in seconds.</summary>
        Public Property TimeUsed As Integer
        Public Property DirConsolidatedEstimates As String = ""

        Public Property SearchLastText As String = ""
        Public Property SearchLastReplace As String = ""
        Public Property SearchColumnID As String = ""
        Public Property SearchByRows As Boolean
        Public Property SearchWholeWord As Boolean
        Public Property SearchMatchCase As Boolean
        Public Property SearchUserField As Boolean
        Public Property SearchTexts As Boolean
        Public Property SearchWholeEstimate As Boolean
        Public Property SearchLookInFormulas As Boolean
        Public Property SearchInSheet As Boolean

        Public Property GlobalVarsSortColView As Integer
        Public Property GlobalVarsSortColEdit As Integer

        ' Sizes of the dialogs (0: the designer size).
        Public Property CustomerListWidth As Integer
        Public Property CustomerListHeight As Integer
        Public Property SGEditorWidth As Integer
        Public Property SGEditorHeight As Integer
        Public Property FileToEstimateWidth As Integer
        Public Property FileToEstimateHeight As Integer
        Public Property ListExcelMacrosWidth As Integer
        Public Property ListExcelMacrosHeight As Integer
        Public Property MissingListWidth As Integer
        Public Property MissingListHeight As Integer
        Public Property RecoverEstimateWidth As Integer
        Public Property RecoverEstimateHeight As Integer
        Public Property ReportProfilesWidth As Integer
        Public Property ReportProfilesHeight As Integer
        Public Property VersionWidth As Integer
        Public Property VersionHeight As Integer
        Public Property GlobalVarsVOWidth As Integer
        Public Property GlobalVarsVOHeight As Integer
        Public Property GlobalVarsWidth As Integer
        Public Property GlobalVarsHeight As Integer
        Public Property InsertColumnsWidth As Integer
        Public Property InsertColumnsHeight As Integer
        Public Property NameManagerWidth As Integer
        Public Property NameManagerHeight As Integer
        Public Property PasteNameWidth As Integer
        Public Property PasteNameHeight As Integer
        Public Property UserNamesWidth As Integer
        Public Property UserNamesHeight As Integer
        Public Property LocalizeUserStringWidth As Integer
        Public Property LocalizeUserStringHeight As Integer
        Public Property CreateSetWidth As Integer
        Public Property CreateSetHeight As Integer
        Public Property OpenMacroWidth As Integer
        Public Property OpenMacroHeight As Integer
    End Class

    ''' <summary>The module settings of the management module.</summary>
    Public Class QDVSettingsManagement
        Inherits QDVSettingsModule
    End Class

    Partial Public Class Common

        Public Property CommonSettings As QDVSettingsCommon
        Public Property MainSettings As QDVSettingsMain
        ''' <summary>The settings of the running module: the main settings, or those of the management module.</summary>
        Public Property QDVModuleSettings As QDVSettingsModule
        Public Property IXDAZAModuleSettings As QDVSettingsModule

        Private Sub LoadQDVSettings()
            Dim dir As String = GetUserPath()
            CommonSettings = QDVSettingsBase.Load(Of QDVSettingsCommon)(Path.Combine(dir, "CommonSettings.xml"))
            MainSettings = QDVSettingsBase.Load(Of QDVSettingsMain)(Path.Combine(dir, "MainSettings.xml"))
            If UsageOfAPI = Usage.Management Then
                QDVModuleSettings = QDVSettingsBase.Load(Of QDVSettingsManagement)(Path.Combine(dir, "ManagementSettings.xml"))
            Else
                QDVModuleSettings = MainSettings
            End If
            IXDAZAModuleSettings = QDVModuleSettings
        End Sub

        ''' <summary>Writes the settings; with all False only the module settings are written.</summary>
        Public Sub SaveQDVSettings(ByVal all As Boolean)
            If all Then
                CommonSettings.Save()
                If MainSettings IsNot QDVModuleSettings Then MainSettings.Save()
            End If
            QDVModuleSettings.Save()
        End Sub

        Public Sub SaveIXDAZASettings(ByVal all As Boolean)
            SaveQDVSettings(all)
        End Sub

    End Class

    ''' <summary>The editing options of an estimate. The estimate stores them (ToStorageString) in its information.</summary>
    Public Class clEditingOptions
        Public Enum FL
            HammockTessksAllowed
            AllowEditingOfQuantityInDecompositionTree
            AllowEditingOfQuantityInDetailTree
            InsertRowWhenCreated
            UseTasksAsChildren
            UseClipboardAvecDB
            T1DescriptionAndByQuantities
            Arrows_Headers_and_totals
            LookForLocalArticlesInEstimate
            HammockModeWasAllowedWhenEstimateWasLoaded
            MoveDownAfterEnter
            MoveRightAfterEnter
            BranchesOnly
            Contexts
            Integration_Enabled_Formulas
            EditedQtyAsInternal
            EditedByPercent
            mwb
            Transfered
            accessToLockedMEtasks
            MinutesQuantityCalculus
            ExecutionMoment
            OneTaskAtAtTime
            ShowMessageHiddenReference
            enterdown
            enterright
            forceALL
            MergeQuantities
            MergeSets
            ChangeMinutesWorkbook
            ChangePriceSetWhenQuantitiesChanges
            Linearized
            DepthField
            MinutesGanttValidation
            FillInPriceAtInsertAndModifyRecord
            InsertReferenceForDescriptionAlways
            InsertReferenceForDescriptionNever
            Validation
            preventAutofillGrid
            DoNotShowRevertToDefaultFactorDeleteContent
            MustHandleXTWhenQtyIs0
            AtLeastOneRowInMinutes
            AllColumnsInMinutes
            AllowHammockTasksInGantt
            UniqueFieldsBasedOnReferenceToInternalArticle
            clBoqShowListOfReferences
            clBoqShowListOfReferencesWithCheck
            clBoqShowDescriptionsList
            clEditX1Branches
            clEditX1Tasks
            clBoqNoCheckFirstInEstimate
            clBoqNoMessageWhenEditingNegoAndLearning
            clUsePredefinedMt
            clBoqRepFieldsForcedNormal
            clBoqCentralizedMode
            clBoqAutomaticUpdateOfChapterSynthesis
            clBoqSynchronizeUniqueElements
            clBoqAdvancedSelectionDownKeyInMT
            clBoqAdvancedSelectionRightKeyInMT
            clBoqAdvancedSelectionDownKeyInWF
            clBoqAdvancedSelectionRightKeyInWF
            clBoqDeleteMTWhenMovingToWBS
            clBoqShowEditingWarningMessages
            clBoqDefaultInTotalMode
            WhatIfProductivity
            clFydHammockedTaskAllowed = 65
            AutoFill_Reference = 66
            AutoFill_Extended = 67
            AutoFill_Description = 68
            useTagsForRefInOutOnCurrent = AutoFill_Reference
            useTagsForRefInMacros = AutoFill_Extended
            useTagsForDescriInCols = AutoFill_Description
        End Enum

        Private ReadOnly _Flags As New HashSet(Of FL)
        ''' <summary>For a flag, the flags that are set with it.</summary>
        Public ReadOnly Property SetOthersWhenSet As New Dictionary(Of FL, List(Of FL))
        ''' <summary>For a flag, the flags that cannot be set with it (setting it clears them).</summary>
        Public ReadOnly Property Only1Allowed As New Dictionary(Of FL, List(Of FL))
        ''' <summary>Called after a flag changed (the estimate stores the options).</summary>
        Public Property OnChanged As Action

        Public Function GetFlag(ByVal Flag As FL) As Boolean
            Return _Flags.Contains(Flag)
        End Function

        ''' <summary>Sets or clears a flag; with ApplyOthers the flags of SetOthersWhenSet follow a set flag. True when something changed.</summary>
        Public Function SetFlag(ByVal Flag As FL, ByVal Value As Boolean, Optional ByVal ApplyOthers As Boolean = False) As Boolean
            Dim changed As Boolean = If(Value, _Flags.Add(Flag), _Flags.Remove(Flag))
            If Value AndAlso ApplyOthers AndAlso SetOthersWhenSet.ContainsKey(Flag) Then
                For Each other In SetOthersWhenSet(Flag)
                    If _Flags.Add(other) Then changed = True
                Next
            End If
            If changed AndAlso OnChanged IsNot Nothing Then OnChanged.Invoke()
            Return changed
        End Function

        ''' <summary>The names of the flags, in the order of their values.</summary>
        Public ReadOnly Property Items As List(Of String)
            Get
                Return [Enum].GetNames(GetType(FL)).ToList()
            End Get
        End Property

        ''' <summary>One character per flag value: "1" set, "0" clear.</summary>
        Public Function ToStorageString() As String
            Dim max As Integer = [Enum].GetValues(GetType(FL)).Cast(Of Integer)().Max()
            Dim chars(max) As Char
            For i As Integer = 0 To max
                chars(i) = If(_Flags.Contains(CType(i, FL)), "1"c, "0"c)
            Next
            Return New String(chars)
        End Function

        Public Sub FromStorageString(ByVal Text As String)
            _Flags.Clear()
            If Text Is Nothing Then Return
            For i As Integer = 0 To Text.Length - 1
                If Text(i) = "1"c Then _Flags.Add(CType(i, FL))
            Next
        End Sub
    End Class

    ''' <summary>The calculation options (flags) of an estimate. The estimate stores them (ToStorageString) in its information.</summary>
    Public Class clCalculationFlags
        Public Enum FL
            CompensateInWbs
            CompensateImmediatelyInWbs
            CompensateInMinutes
            CalculateAfterEditingInMinutes
            CalculateAllAfterInsertDeleteRows
            CalculateAllAfterEveryEdit
            AlwaysCalculateBoq
            AlwaysLoadWbsSheet
            CheckForSumInGroups
            AutomaticallyRefreshOverhead
            NoAutomaticRefreshOfNomenclatures
            AllowDeletionOfMissingKinds
            PropagateToGroupOnCostCalculation
            PropagateToGroupOnSellingPriceCalculation
            AlwaysCalculateEmbeddedWorkbooks
            CostAndProfileOnAllTimeFrames
            BOQ
            xlDateInFormula
            HandleConfidentialData
            bUpdateOVH
            FLL_TargetMode
            FLL_Forced1
            LastComputeAllForced
            ExtractMinutesIfNotComputedRequired
            ExtractBoQCreatedOrUpdated
            RunMode
            InHardUpdate
            AdaptParentProgress
            UpdateMultipleColumns
            ComputeWhenModifyingArticle
            batchimportmode
            Pause_Formula_Calculations
            HH_FORCED_RECALC
            ConsolidatedForfaitaryFees
            ForfaitaryFeesFirst
            fResourceMgr
            HistoricalFieldDepthValid
            clBoqCompensateImmediatelyInMT
            clBoqUpdateFamiliesInWBS
            clBoqBrngNoMessageWhenFormulasAndDbOfEstimateOrLinks
            clBoqLoadWBS
            clBoqUpdateFamiliesInMT
            clBoqUpdateFamiliesAfterAddDeleteIn_MT
            clBoqCalculateAllInBoq
            clBoqCalculateBoQ
            clBoqNoCheckOfSum
            clBoqRefreshNomenclatures
            clBoqNoAutoRefreshForNom
            clBoqNoDeleteOfKinds
            clBoqPropagateAllocatedValueMadeMT
            clBoqPropagateAllocatedBillingValue
            clBoqAutoReopenWorkbooks
            clBoqCalculateFTctCostInMTFromBoabf
            clBoqNoCalculationWhenEditingInMT
            EditionMadeInOverheadSinceLastCalculation
            EditionMadeInWBSSinceLastCalculation
            INITCALCULATIONFORMANAGEMENT
            LoadNOCCost
            LoadTotCost
            Load_NOC_ALL_BUDGET_AND_SELLING_AMOUNTS
            PM_AddCash
            QDV_AddCash
            clBoqCompensateImmediatelyInWBS = 62
            ''' <summary>The evaluated quantities are loaded in the detail.</summary>
            FL_CHARG_DET_QTE_EXEC = 63
            CompensateWbsFactor = CompensateInWbs
            CompensateQuantityFactor = CompensateInMinutes
        End Enum

        Private ReadOnly _Flags As New HashSet(Of FL)
        ''' <summary>For a flag, the flags that are set with it.</summary>
        Public ReadOnly Property SetOthersWhenSet As New Dictionary(Of FL, List(Of FL))
        ''' <summary>For a flag, the flags that cannot be set with it (setting it clears them).</summary>
        Public ReadOnly Property Only1Allowed As New Dictionary(Of FL, List(Of FL))
        ''' <summary>Called after a flag changed (the estimate stores the options).</summary>
        Public Property OnChanged As Action

        Public Function GetFlag(ByVal Flag As FL) As Boolean
            Return _Flags.Contains(Flag)
        End Function

        ''' <summary>Sets or clears a flag; with ApplyOthers the flags of SetOthersWhenSet follow a set flag. True when something changed.</summary>
        Public Function SetFlag(ByVal Flag As FL, ByVal Value As Boolean, Optional ByVal ApplyOthers As Boolean = False) As Boolean
            Dim changed As Boolean = If(Value, _Flags.Add(Flag), _Flags.Remove(Flag))
            If Value AndAlso ApplyOthers AndAlso SetOthersWhenSet.ContainsKey(Flag) Then
                For Each other In SetOthersWhenSet(Flag)
                    If _Flags.Add(other) Then changed = True
                Next
            End If
            If changed AndAlso OnChanged IsNot Nothing Then OnChanged.Invoke()
            Return changed
        End Function

        ''' <summary>The names of the flags, in the order of their values.</summary>
        Public ReadOnly Property Items As List(Of String)
            Get
                Return [Enum].GetNames(GetType(FL)).ToList()
            End Get
        End Property

        ''' <summary>One character per flag value: "1" set, "0" clear.</summary>
        Public Function ToStorageString() As String
            Dim max As Integer = [Enum].GetValues(GetType(FL)).Cast(Of Integer)().Max()
            Dim chars(max) As Char
            For i As Integer = 0 To max
                chars(i) = If(_Flags.Contains(CType(i, FL)), "1"c, "0"c)
            Next
            Return New String(chars)
        End Function

        Public Sub FromStorageString(ByVal Text As String)
            _Flags.Clear()
            If Text Is Nothing Then Return
            For i As Integer = 0 To Text.Length - 1
                If Text(i) = "1"c Then _Flags.Add(CType(i, FL))
            Next
        End Sub
    End Class

    ''' <summary>The display options of an estimate. The estimate stores them (ToStorageString) in its information.</summary>
    Public Class clDisplayOptions
        Public Enum FL
            BreakdownInPercent
            UseEfficiencyFactorInPercent
            MaterialIsInPercent
            ValueOfTimeIsPercent
            WBS
            WBS_is_displayed
            MargintRateInPercentage
            WorkforceRateInPercentage
            VisibilityVisible
            PercentInOutput
            EfficiencyInPercent
            DisplayResourceShape
            FL_BoqPrintWholeMinutes
            Week
            clNomFilenameSplit
            clNOMPlanAsWBS
            clNegoAsPercent
            clLearningAsPercent
            clExpandChapter
            clExpandWorkFromDB
            clExpandChapterFromBase
            clNomWorkTime
            WhatIfBuy
            ShowRebateColumn
            ShowEfficiencyColumn
            GanttShownAsWBS = 25
        End Enum

        Private ReadOnly _Flags As New HashSet(Of FL)
        ''' <summary>For a flag, the flags that are set with it.</summary>
        Public ReadOnly Property SetOthersWhenSet As New Dictionary(Of FL, List(Of FL))
        ''' <summary>For a flag, the flags that cannot be set with it (setting it clears them).</summary>
        Public ReadOnly Property Only1Allowed As New Dictionary(Of FL, List(Of FL))
        ''' <summary>Called after a flag changed (the estimate stores the options).</summary>
        Public Property OnChanged As Action

        Public Function GetFlag(ByVal Flag As FL) As Boolean
            Return _Flags.Contains(Flag)
        End Function

        ''' <summary>Sets or clears a flag; with ApplyOthers the flags of SetOthersWhenSet follow a set flag. True when something changed.</summary>
        Public Function SetFlag(ByVal Flag As FL, ByVal Value As Boolean, Optional ByVal ApplyOthers As Boolean = False) As Boolean
            Dim changed As Boolean = If(Value, _Flags.Add(Flag), _Flags.Remove(Flag))
            If Value AndAlso ApplyOthers AndAlso SetOthersWhenSet.ContainsKey(Flag) Then
                For Each other In SetOthersWhenSet(Flag)
                    If _Flags.Add(other) Then changed = True
                Next
            End If
            If changed AndAlso OnChanged IsNot Nothing Then OnChanged.Invoke()
            Return changed
        End Function

        ''' <summary>The names of the flags, in the order of their values.</summary>
        Public ReadOnly Property Items As List(Of String)
            Get
                Return [Enum].GetNames(GetType(FL)).ToList()
            End Get
        End Property

        ''' <summary>One character per flag value: "1" set, "0" clear.</summary>
        Public Function ToStorageString() As String
            Dim max As Integer = [Enum].GetValues(GetType(FL)).Cast(Of Integer)().Max()
            Dim chars(max) As Char
            For i As Integer = 0 To max
                chars(i) = If(_Flags.Contains(CType(i, FL)), "1"c, "0"c)
            Next
            Return New String(chars)
        End Function

        Public Sub FromStorageString(ByVal Text As String)
            _Flags.Clear()
            If Text Is Nothing Then Return
            For i As Integer = 0 To Text.Length - 1
                If Text(i) = "1"c Then _Flags.Add(CType(i, FL))
            Next
        End Sub
    End Class

    ''' <summary>The security options of an estimate. The estimate stores them (ToStorageString) in its information.</summary>
    Public Class clSecurityOptions
        Public Enum FL
            clSecurityRequireMan_pwdWhenImportingSettings
            clSecurityNoRefToHiddenInOverheadReports
            Transparency
            ImportantDataVisible = 3
        End Enum

        Private ReadOnly _Flags As New HashSet(Of FL)
        ''' <summary>For a flag, the flags that are set with it.</summary>
        Public ReadOnly Property SetOthersWhenSet As New Dictionary(Of FL, List(Of FL))
        ''' <summary>For a flag, the flags that cannot be set with it (setting it clears them).</summary>
        Public ReadOnly Property Only1Allowed As New Dictionary(Of FL, List(Of FL))
        ''' <summary>Called after a flag changed (the estimate stores the options).</summary>
        Public Property OnChanged As Action

        Public Function GetFlag(ByVal Flag As FL) As Boolean
            Return _Flags.Contains(Flag)
        End Function

        ''' <summary>Sets or clears a flag; with ApplyOthers the flags of SetOthersWhenSet follow a set flag. True when something changed.</summary>
        Public Function SetFlag(ByVal Flag As FL, ByVal Value As Boolean, Optional ByVal ApplyOthers As Boolean = False) As Boolean
            Dim changed As Boolean = If(Value, _Flags.Add(Flag), _Flags.Remove(Flag))
            If Value AndAlso ApplyOthers AndAlso SetOthersWhenSet.ContainsKey(Flag) Then
                For Each other In SetOthersWhenSet(Flag)
                    If _Flags.Add(other) Then changed = True
                Next
            End If
            If changed AndAlso OnChanged IsNot Nothing Then OnChanged.Invoke()
            Return changed
        End Function

        ''' <summary>The names of the flags, in the order of their values.</summary>
        Public ReadOnly Property Items As List(Of String)
            Get
                Return [Enum].GetNames(GetType(FL)).ToList()
            End Get
        End Property

        ''' <summary>One character per flag value: "1" set, "0" clear.</summary>
        Public Function ToStorageString() As String
            Dim max As Integer = [Enum].GetValues(GetType(FL)).Cast(Of Integer)().Max()
            Dim chars(max) As Char
            For i As Integer = 0 To max
                chars(i) = If(_Flags.Contains(CType(i, FL)), "1"c, "0"c)
            Next
            Return New String(chars)
        End Function

        Public Sub FromStorageString(ByVal Text As String)
            _Flags.Clear()
            If Text Is Nothing Then Return
            For i As Integer = 0 To Text.Length - 1
                If Text(i) = "1"c Then _Flags.Add(CType(i, FL))
            Next
        End Sub
    End Class

End Namespace
