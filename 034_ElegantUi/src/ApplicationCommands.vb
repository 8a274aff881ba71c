''' <summary>
''' Holds one shared Command per command name for the whole application domain, so every read of a
''' field such as ApplicationCommands.Bold reaches the same object. The shared initializer sets all
''' the fields in the order they are written, before any of them is first read. Touching one command
''' therefore builds every command in the class. The runtime runs that initializer once, even when
''' several threads reach the class together. If any Command constructor here throws, the class
''' stays unusable for the life of the application domain, and every later read of any field fails
''' with a TypeInitializationException. The namespace is declared without Global, so it sits under
''' the project's root namespace when one is set.
''' </summary>
Public Class ApplicationCommands

    ''' <summary>
    ''' Each field passes its own name as the command name. Keeping the string equal to the field
    ''' name lets a command be found from its field, and the field from its string. Visual Basic
    ''' requires field names to differ even when case is ignored. Every string here matches its
    ''' field, except OpenDatabasesPaths, whose string matches no other field. So no two commands in
    ''' this class share a name, even ignoring case. A new command keeps this only if its string is
    ''' unused both as a string and as a field name here.
    ''' </summary>
    Public Shared AddBookmark As New Command("AddBookmark")
    ''' <summary>
    ''' Each line is a field initializer, so its Command is built inside the class's shared
    ''' initializer together with every other one, not when this one field is first read. While that
    ''' initializer runs, any field declared further down still holds Nothing, so a Command
    ''' constructor that read a later field of this class would see Nothing there. Moving a line up
    ''' or down changes which constructor call runs first.
    ''' </summary>
    Public Shared AddColumns As New Command("AddColumns")
    ''' <summary>
    ''' AddReturnColumn does not start with AddColumn, so StartsWith("AddColumn") matches only
    ''' AddColumns. The shorter prefix "Add" matches six fields: AddBookmark, AddColumns,
    ''' AddReturnColumn, AddSetOfFields, and AddFilterMgt and AddFields further down.
    ''' </summary>
    Public Shared AddReturnColumn As New Command("AddReturnColumn")
    Public Shared AddSetOfFields As New Command("AddSetOfFields")
    Public Shared AdjustQuantities As New Command("AdjustQuantities")
    ''' <summary>
    ''' StartsWith("Align") matches five fields: AlignCenter, AlignJustify, AlignLeft, AlignRight
    ''' and AlignmentLauncher. Code that picks alignments by that prefix also gets the launcher
    ''' unless it excludes it by name.
    ''' </summary>
    Public Shared AlignCenter As New Command("AlignCenter")
    Public Shared AlignJustify As New Command("AlignJustify")
    Public Shared AlignLeft As New Command("AlignLeft")
    Public Shared AlignmentLauncher As New Command("AlignmentLauncher")
    Public Shared AlignRight As New Command("AlignRight")
    Public Shared AllBorders As New Command("AllBorders")
    ''' <summary>
    ''' AppendToDatabase and CheckAndAppend, declared further down, are separate objects. Neither
    ''' name is built from the other, and nothing here joins them.
    ''' </summary>
    Public Shared AppendToDatabase As New Command("AppendToDatabase")
    Public Shared ApplyFilter As New Command("ApplyFilter")
    Public Shared ApplyFonts As New Command("ApplyFonts")
    ''' <summary>
    ''' ApplyPolice and ApplyFonts are two instances with unrelated strings. Holding one gives no
    ''' path to the other through this class.
    ''' </summary>
    Public Shared ApplyPolice As New Command("ApplyPolice")
    Public Shared AutoCreateLinks As New Command("AutoCreateLinks")
    ''' <summary>
    ''' Both Autofit strings have a lowercase f, so a case-sensitive search for "AutoFit" matches
    ''' neither. StartsWith("Auto") matches six fields: these two, AutoCreateLinks, AutoMapping,
    ''' AutoLeveling and AutomaticWithCurve.
    ''' </summary>
    Public Shared AutofitColumnWidth As New Command("AutofitColumnWidth")
    Public Shared AutofitRowHeight As New Command("AutofitRowHeight")
    ''' <summary>
    ''' The two BackstageViewPanel commands are apart from HelpPageHelp, HelpPageContactUs and
    ''' HelpPageNothing. A name such as "HelpPageTools" matches no field in this class.
    ''' </summary>
    Public Shared BackstageViewPanelHelp As New Command("BackstageViewPanelHelp")
    Public Shared BackstageViewPanelTools As New Command("BackstageViewPanelTools")
    ''' <summary>
    ''' BackupSettings, MakeBackup, DropDownBackup and RibbonGroupBackup are four separate
    ''' instances. They share the word Backup but nothing in this class links them.
    ''' </summary>
    Public Shared BackupSettings As New Command("BackupSettings")
    ''' <summary>
    ''' EndsWith("Marker") matches nine fields: the seven colour markers, ColorMarker and
    ''' EraseMarker. ShowColorMarks and ReportColorMakers end differently, so that filter leaves
    ''' them out.
    ''' </summary>
    Public Shared BlueMarker As New Command("BlueMarker")
    ''' <summary>
    ''' Bold, Italic, Underline and StrikeThrough are single commands. ButtonGroupBoldItalic and
    ''' ButtonGroupFontFlags carry group names, and none of these strings is derived from another.
    ''' </summary>
    Public Shared Bold As New Command("Bold")
    ''' <summary>
    ''' The letters BoQ appear in three casings. BoQ is used by BoQDetails, the six BoQSpacing
    ''' fields and UpdateWithNewBoQ, eight in all. RemoveForcedInBoq uses Boq. SelectBOQSheets,
    ''' ReportIgnoreBOQStructure, MatchbothBOQs and ViewSelectionInSPIGAOBOQ use BOQ. An ordinal
    ''' Contains("BoQ") therefore finds eight fields, and only an ignore-case search finds all
    ''' thirteen.
    ''' </summary>
    Public Shared BoQDetails As New Command("BoQDetails")
    ''' <summary>
    ''' StartsWith("BoQSpacing") matches six fields: this one and the five numbered ones below. Only
    ''' an equality test selects this field alone.
    ''' </summary>
    Public Shared BoQSpacing As New Command("BoQSpacing")
    ''' <summary>
    ''' These five numbered commands are separate from BoQSpacing itself. The numbers run 0, 1, 2, 4
    ''' and 8, so a name built with 3, 5, 6 or 7 matches no command in this class.
    ''' </summary>
    Public Shared BoQSpacing0 As New Command("BoQSpacing0")
    ''' <summary>
    ''' The numbered strings hold bare digits. "BoQSpacing" &amp; 1 gives "BoQSpacing1" and matches,
    ''' but a padded form such as "BoQSpacing01" matches nothing.
    ''' </summary>
    Public Shared BoQSpacing1 As New Command("BoQSpacing1")
    Public Shared BoQSpacing2 As New Command("BoQSpacing2")
    Public Shared BoQSpacing4 As New Command("BoQSpacing4")
    Public Shared BoQSpacing8 As New Command("BoQSpacing8")
    ''' <summary>
    ''' Border is singular, while AllBorders, MoreBorders, OutsiteBorders and ButtonGroupBorders are
    ''' plural. The plain string "Borders" names no field here, so adding or dropping the s changes
    ''' the result of a lookup.
    ''' </summary>
    Public Shared Border As New Command("Border")
    Public Shared BottomBorder As New Command("BottomBorder")
    ''' <summary>
    ''' The two Breakdown commands are separate from DropDownBreakdown further down.
    ''' StartsWith("Breakdown") matches these two only.
    ''' </summary>
    Public Shared BreakdownEntireEstimate As New Command("BreakdownEntireEstimate")
    Public Shared BreakdownSelection As New Command("BreakdownSelection")
    Public Shared Browser As New Command("Browser")
    ''' <summary>
    ''' StartsWith("BuildEstimate") matches both BuildEstimate and BuildEstimateDatabase. Selecting
    ''' BuildEstimate alone takes an equality test.
    ''' </summary>
    Public Shared BuildContractDatabase As New Command("BuildContractDatabase")
    Public Shared BuildEstimate As New Command("BuildEstimate")
    Public Shared BuildEstimateDatabase As New Command("BuildEstimateDatabase")
    ''' <summary>
    ''' StartsWith("ButtonGroup") matches the five fields declared here. The shorter "Button" also
    ''' matches ButtonReportDesigner, ButtonViewReports, ButtonReportingEngine and
    ''' ButtonCreateDataSource, nine in all.
    ''' </summary>
    Public Shared ButtonGroupBoldItalic As New Command("ButtonGroupBoldItalic")
    Public Shared ButtonGroupBorders As New Command("ButtonGroupBorders")
    Public Shared ButtonGroupColors As New Command("ButtonGroupColors")
    Public Shared ButtonGroupFontFlags As New Command("ButtonGroupFontFlags")
    Public Shared ButtonGroupHalign As New Command("ButtonGroupHalign")

    ''' <summary>
    ''' Center appears at different places in five names: AlignCenter, CenterAcross,
    ''' DropDownCenterAndMerge, MergeAndCenter and CenterToday. A StartsWith("Center") filter
    ''' catches only CenterAcross and CenterToday.
    ''' </summary>
    Public Shared CenterAcross As New Command("CenterAcross")
    Public Shared CheckAndAppend As New Command("CheckAndAppend")
    Public Shared CheckArticles As New Command("CheckArticles")
    ''' <summary>
    ''' ClearAll, ClearCellsContent and ClearEstimate, declared further down, are three separate
    ''' instances. StartsWith("Clear") matches exactly these three.
    ''' </summary>
    Public Shared ClearAll As New Command("ClearAll")
    Public Shared ClearCellsContent As New Command("ClearCellsContent")
    Public Shared Close As New Command("Close")
    ''' <summary>
    ''' CollapseBranches and ExpandAllBranches are not mirror names. "CollapseAllBranches" and
    ''' "ExpandBranches" match no field.
    ''' </summary>
    Public Shared CollapseBranches As New Command("CollapseBranches")
    Public Shared ColorMarker As New Command("ColorMarker")
    ''' <summary>
    ''' ColumnWidth, DefaultWidth and AutofitColumnWidth are three separate commands.
    ''' EndsWith("Width") matches all three.
    ''' </summary>
    Public Shared ColumnWidth As New Command("ColumnWidth")
    ''' <summary>
    ''' CompactAnEstimate, CompactAnEstimateOrDatabase and CompactEstimate are three different
    ''' objects with three different names. Anything tied to one of them is not shared by the
    ''' others.
    ''' </summary>
    Public Shared CompactAnEstimate As New Command("CompactAnEstimate")
    Public Shared CompactAnEstimateOrDatabase As New Command("CompactAnEstimateOrDatabase")
    Public Shared CompactEstimate As New Command("CompactEstimate")
    ''' <summary>
    ''' ComputeAll and ComputeCosts are apart from DropDownCompute and RibbonGroupCompute.
    ''' StartsWith("Compute") matches only the first two.
    ''' </summary>
    Public Shared ComputeAll As New Command("ComputeAll")
    Public Shared ComputeCosts As New Command("ComputeCosts")
    ''' <summary>
    ''' ConditionalFormat, FormatCells, FormatPainter and DropDownFormat are four unrelated
    ''' instances. StartsWith("Format") matches only FormatCells and FormatPainter.
    ''' </summary>
    Public Shared ConditionalFormat As New Command("ConditionalFormat")
    ''' <summary>
    ''' Cells, Rows and TaskOrBranch each follow Cut, Copy and Paste, so "Copy" &amp; "Rows" or
    ''' "Paste" &amp; "Rows" names a field. Columns break that pattern: CutSelectedColumns and
    ''' PasteColumn exist, but no field named CopyColumn or CopySelectedColumns does. The same
    ''' string building for columns finds nothing.
    ''' </summary>
    Public Shared CopyCells As New Command("CopyCells")
    ''' <summary>
    ''' CopyQuantityToScenario and CopyScenarioToQuantity are mirror names for two separate objects.
    ''' Swapping the words in a string lookup reaches the other command.
    ''' </summary>
    Public Shared CopyQuantityToScenario As New Command("CopyQuantityToScenario")
    Public Shared CopyRows As New Command("CopyRows")
    Public Shared CopyScenarioToQuantity As New Command("CopyScenarioToQuantity")
    Public Shared CopyTaskOrBranch As New Command("CopyTaskOrBranch")
    ''' <summary>
    ''' The fields are mostly, but not strictly, in alphabetical order. DeleteWhereQuantityIsNull
    ''' sits among the Copy and Create names, ProfileMgt among the DataEdit names, and more fields
    ''' are appended further down, so position is not a guide to finding a name.
    ''' </summary>
    Public Shared DeleteWhereQuantityIsNull As New Command("DeleteWhereQuantityIsNull")
    ''' <summary>
    ''' StartsWith("CreateFileFor") matches both this field and CreateFileForParent further down.
    ''' Only equality separates them.
    ''' </summary>
    Public Shared CreateFileFor As New Command("CreateFileFor")
    ''' <summary>
    ''' The InRow names come as Create, Edit and Delete for both Workbook and Document. Import and
    ''' Export exist only for Document, so "ImportInRowWorkbook" and "ExportInRowWorkbook" name no
    ''' field.
    ''' </summary>
    Public Shared CreateInRowDocument As New Command("CreateInRowDocument")
    ''' <summary>
    ''' CreateWorkbook, DropDownCreateWorkbook and the CreateIn...Workbook fields are all distinct.
    ''' StartsWith("CreateIn") matches four here: CreateInRowDocument, CreateInWBSWorkbook,
    ''' CreateInMinutesWorkbook and CreateInRowWorkbook.
    ''' </summary>
    Public Shared CreateWorkbook As New Command("CreateWorkbook")
    Public Shared CreateInWBSWorkbook As New Command("CreateInWBSWorkbook")
    Public Shared CreateInMinutesWorkbook As New Command("CreateInMinutesWorkbook")
    Public Shared CreateInRowWorkbook As New Command("CreateInRowWorkbook")

    ''' <summary>
    ''' CreateNewProgressStatement is separate from DropDownProgress, RibbonGroupProgress,
    ''' SelectProgressVersion and SetProgressPercentOnSelection. Contains("Progress") matches all
    ''' five.
    ''' </summary>
    Public Shared CreateNewProgressStatement As New Command("CreateNewProgressStatement")
    ''' <summary>
    ''' A case-insensitive Contains("link") matches more than the link commands here.
    ''' DeleteHyperlink and InsertHyperlink contain the same letters in lowercase. An ordinal
    ''' Contains("Link") leaves those two out.
    ''' </summary>
    Public Shared CreateOptionalLink As New Command("CreateOptionalLink")
    Public Shared CreateStandardLink As New Command("CreateStandardLink")
    Public Shared DeleteLink As New Command("DeleteLink")
    ''' <summary>
    ''' CreateTestEstimate, Test, CreateTestSetDbase and RibbonGroupTest are four separate
    ''' instances. Contains("Test") matches all four.
    ''' </summary>
    Public Shared CreateTestEstimate As New Command("CreateTestEstimate")
    Public Shared CutCells As New Command("CutCells")
    Public Shared CutRows As New Command("CutRows")
    Public Shared CutSelectedColumns As New Command("CutSelectedColumns")
    Public Shared CutTaskOrBranch As New Command("CutTaskOrBranch")
    ''' <summary>
    ''' DatabaseConvertor is spelled with or, while FileConverters uses er. A search for "Converter"
    ''' finds only FileConverters, and RibbonGroupConvertingTools matches neither spelling.
    ''' </summary>
    Public Shared DatabaseConvertor As New Command("DatabaseConvertor")
    ''' <summary>
    ''' StartsWith("DataEdit") matches exactly the four fields DataEditDelete, DataEditEdit,
    ''' DataEditGroup and DataEditNew.
    ''' </summary>
    Public Shared DataEditDelete As New Command("DataEditDelete")
    Public Shared DataEditEdit As New Command("DataEditEdit")
    Public Shared DataEditGroup As New Command("DataEditGroup")
    Public Shared DataEditNew As New Command("DataEditNew")
    ''' <summary>
    ''' Six fields end with Mgt: ProfileMgt here, and OpenEstimateMgt, AddFilterMgt,
    ''' DeleteFilterMgt, CreateEstimateMgt and LinkEstimateMgt further down. EndsWith("Mgt") selects
    ''' exactly these six.
    ''' </summary>
    Public Shared ProfileMgt As New Command("ProfileMgt")
    ''' <summary>
    ''' StartsWith("Declare") matches DeclareEstimate and DeclareToManagementDatabase. The two
    ''' strings share no other part.
    ''' </summary>
    Public Shared DeclareEstimate As New Command("DeclareEstimate")
    Public Shared DeclareToManagementDatabase As New Command("DeclareToManagementDatabase")
    ''' <summary>
    ''' StartsWith("Default") matches three fields: DefaultColumnTitles, DefaultLayout and
    ''' DefaultWidth. ReportLoadDefault carries the word at its end and falls outside that filter.
    ''' </summary>
    Public Shared DefaultColumnTitles As New Command("DefaultColumnTitles")
    Public Shared DefaultLayout As New Command("DefaultLayout")
    Public Shared DefaultWidth As New Command("DefaultWidth")
    ''' <summary>
    ''' The field and the string share this exact spelling. Lookups by name must use it as written,
    ''' and changing only one side breaks the match between field and name.
    ''' </summary>
    Public Shared DelecteSelectedColumnsWithFields As New Command("DelecteSelectedColumnsWithFields")
    ''' <summary>
    ''' Contains("AnEstimate") matches six fields: CompactAnEstimate, CompactAnEstimateOrDatabase,
    ''' DeleteAnEstimate, ExpandAnEstimate, RecoverAnEstimate and RepairAnEstimate.
    ''' </summary>
    Public Shared DeleteAnEstimate As New Command("DeleteAnEstimate")
    ''' <summary>
    ''' DeleteCells and InsertCells are a pair by name only, just like DeleteColumns and
    ''' InsertColumns, DeleteGeneral and InsertGeneral, and DeleteHyperlink and InsertHyperlink.
    ''' </summary>
    Public Shared DeleteCells As New Command("DeleteCells")
    Public Shared DeleteHyperlink As New Command("DeleteHyperlink")
    Public Shared DeleteColumns As New Command("DeleteColumns")
    Public Shared DeleteGeneral As New Command("DeleteGeneral")
    ''' <summary>
    ''' DeleteInGantt has no Insert twin of the same form. The insert side is split into
    ''' InsertTaskInGantt and InsertGroupInGantt, so "InsertInGantt" names no field.
    ''' </summary>
    Public Shared DeleteInGantt As New Command("DeleteInGantt")
    Public Shared DeleteInRowDocument As New Command("DeleteInRowDocument")
    Public Shared ImportInRowDocument As New Command("ImportInRowDocument")
    Public Shared ExportInRowDocument As New Command("ExportInRowDocument")
    Public Shared DeleteInRowWorkbook As New Command("DeleteInRowWorkbook")

    ''' <summary>
    ''' DeleteRows is plural, but the insert side is InsertRowAfter and InsertRowBefore.
    ''' "InsertRows" names no field in this class.
    ''' </summary>
    Public Shared DeleteRows As New Command("DeleteRows")
    ''' <summary>
    ''' DeleteParent pairs by name with InsertParent, but they are unrelated objects. Nothing in
    ''' this class ties one to the other.
    ''' </summary>
    Public Shared DeleteParent As New Command("DeleteParent")
    ''' <summary>
    ''' DeleteScenarioColumn and NewScenarioColumn are singular, while ShowScenarioColumns is
    ''' plural. A string built with the other number finds nothing.
    ''' </summary>
    Public Shared DeleteScenarioColumn As New Command("DeleteScenarioColumn")
    ''' <summary>
    ''' DelecteSelectedColumnsWithFields begins with Delecte, so StartsWith("DeleteSelectedColumns")
    ''' matches only this field.
    ''' </summary>
    Public Shared DeleteSelectedColumns As New Command("DeleteSelectedColumns")
    ''' <summary>
    ''' EndsWith("Sheet") matches six fields: DeleteSheet, HideSheet, InsertSheet, MoveSheet,
    ''' RenameSheet and UnhideSheet. SelectBOQSheets ends with Sheets and falls outside.
    ''' </summary>
    Public Shared DeleteSheet As New Command("DeleteSheet")
    ''' <summary>
    ''' EndsWith("TaskOrBranch") matches four fields: Copy, Cut, Delete and Paste.
    ''' Contains("TaskOrBranch") adds PasteTaskOrBranchNextLevel and PasteTaskOrBranchSameLevel, six
    ''' in all.
    ''' </summary>
    Public Shared DeleteTaskOrBranch As New Command("DeleteTaskOrBranch")
    Public Shared DisplayAll As New Command("DisplayAll")
    ''' <summary>
    ''' The DropDown fields are not all in one block. ListBookmark and four Button names interrupt
    ''' this run, and more DropDown fields appear further down, among them DropDownViewGantt,
    ''' DropDownSets, DropDownPartnerApp and DropDownTruePlanning.
    ''' </summary>
    Public Shared DropDownArchive As New Command("DropDownArchive")
    Public Shared DropDownArrangeAll As New Command("DropDownArrangeAll")
    Public Shared DropDownBackup As New Command("DropDownBackup")
    ''' <summary>
    ''' Contains("Bookmark") matches four fields: AddBookmark, ListBookmark, GotoBookmark and
    ''' RemoveBookmark.
    ''' </summary>
    Public Shared ListBookmark As New Command("ListBookmark")
    Public Shared DropDownBreakdown As New Command("DropDownBreakdown")
    Public Shared ButtonReportDesigner As New Command("ButtonReportDesigner")
    Public Shared ButtonViewReports As New Command("ButtonViewReports")
    Public Shared ButtonReportingEngine As New Command("ButtonReportingEngine")
    Public Shared ButtonCreateDataSource As New Command("ButtonCreateDataSource")

    Public Shared DropDownCenterAndMerge As New Command("DropDownCenterAndMerge")
    Public Shared DropDownCompute As New Command("DropDownCompute")
    Public Shared DropDownCopy As New Command("DropDownCopy")
    Public Shared DropDownCreateDatabase As New Command("DropDownCreateDatabase")
    Public Shared DropDownCut As New Command("DropDownCut")
    ''' <summary>
    ''' StartsWith("DropDownExcel") matches both DropDownExcel and DropDownExcel2.
    ''' StartsWith("DropDownWord") matches both DropDownWord and DropDownWord2, so only equality
    ''' picks one of each pair.
    ''' </summary>
    Public Shared DropDownExcel As New Command("DropDownExcel")
    Public Shared DropDownCreateWorkbook As New Command("DropDownCreateWorkbook")
    Public Shared DropDownFind As New Command("DropDownFind")
    Public Shared DropDownFormat As New Command("DropDownFormat")
    Public Shared DropDownFreezePanes As New Command("DropDownFreezePanes")
    ''' <summary>
    ''' Contains("GlobalVariables") matches three fields: DropDownGlobalVariables,
    ''' EditGlobalVariables and ViewGlobalVariables. EditProjectVariables, WriteVariable and
    ''' RemovePMPVariables stay outside that match.
    ''' </summary>
    Public Shared DropDownGlobalVariables As New Command("DropDownGlobalVariables")
    Public Shared DropDownGoto As New Command("DropDownGoto")
    Public Shared DropDownHideRows As New Command("DropDownHideRows")
    Public Shared DropDownImplement As New Command("DropDownImplement")
    Public Shared DropDownImportSettings As New Command("DropDownImportSettings")
    Public Shared DropDownInsertReference As New Command("DropDownInsertReference")
    Public Shared DropDownLayout As New Command("DropDownLayout")
    Public Shared DropDownLinks As New Command("DropDownLinks")
    Public Shared DropDownMacros As New Command("DropDownMacros")
    Public Shared DropDownManagement As New Command("DropDownManagement")
    Public Shared DropDownNumbers As New Command("DropDownNumbers")
    ''' <summary>
    ''' DropDownOpenDatabases, OpenAllDatabases and OpenChoiceDatabases are three separate
    ''' instances. Each must be named by its own full string.
    ''' </summary>
    Public Shared DropDownOpenDatabases As New Command("DropDownOpenDatabases")
    Public Shared DropDownPaste As New Command("DropDownPaste")
    Public Shared DropDownProgress As New Command("DropDownProgress")
    Public Shared DropDownRemoveForcedValues As New Command("DropDownRemoveForcedValues")
    Public Shared DropDownRequests As New Command("DropDownRequests")
    ''' <summary>
    ''' DropDownEventsManagement and EventsManagement are separate. EndsWith("EventsManagement")
    ''' matches both.
    ''' </summary>
    Public Shared DropDownEventsManagement As New Command("DropDownEventsManagement")
    Public Shared DropDownScenarios As New Command("DropDownScenarios")
    Public Shared DropDownSelection As New Command("DropDownSelection")
    Public Shared DropDownSharing As New Command("DropDownSharing")
    Public Shared DropDownShowHideFlags As New Command("DropDownShowHideFlags")
    Public Shared DropDownSwitchWindows As New Command("DropDownSwitchWindows")
    ''' <summary>
    ''' DropDownTargetValue and SettingsTargetValue share a suffix. EndsWith("TargetValue") matches
    ''' both.
    ''' </summary>
    Public Shared DropDownTargetValue As New Command("DropDownTargetValue")
    Public Shared DropDownTasks As New Command("DropDownTasks")
    Public Shared DropDownTools As New Command("DropDownTools")
    ''' <summary>
    ''' Contains("UpdateEstimate") matches DropDownUpdateEstimate, UpdateEstimate and
    ''' FastUpdateEstimate. UpdateWholeEstimate puts Whole in between, so that search misses it.
    ''' </summary>
    Public Shared DropDownUpdateEstimate As New Command("DropDownUpdateEstimate")
    Public Shared DropDownWord As New Command("DropDownWord")
    Public Shared EditGlobalVariables As New Command("EditGlobalVariables")
    Public Shared EditProjectVariables As New Command("EditProjectVariables")
    Public Shared EditInRowDocument As New Command("EditInRowDocument")
    Public Shared EditInRowWorkbook As New Command("EditInRowWorkbook")
    ''' <summary>
    ''' EditMacro, OpenQDVMacro, RunMacro and the ten UserMacro fields are all separate.
    ''' EndsWith("Macro") matches EditMacro, OpenQDVMacro and RunMacro only, because the user macro
    ''' strings end in a digit.
    ''' </summary>
    Public Shared EditMacro As New Command("EditMacro")
    Public Shared OpenQDVMacro As New Command("OpenQDVMacro")
    ''' <summary>
    ''' StartsWith("Edit") matches many fields in this class. EditMode, EditSheetMode and
    ''' EditSelection are three of them, and EndsWith("Mode") matches EditMode, EditSheetMode and
    ''' NomenclaturesMode.
    ''' </summary>
    Public Shared EditMode As New Command("EditMode")
    Public Shared EditSelection As New Command("EditSelection")
    Public Shared EditSheetMode As New Command("EditSheetMode")
    Public Shared EraseMarker As New Command("EraseMarker")
    Public Shared ExecuteRequest As New Command("ExecuteRequest")
    ''' <summary>
    ''' EndsWith("Events") matches three fields: OpenQDVEvents, OpenSetDatabaseEvents and
    ''' OpenManagementDatabaseEvents. EventsManagement starts with the word instead and is not among
    ''' them.
    ''' </summary>
    Public Shared EventsManagement As New Command("EventsManagement")
    Public Shared OpenQDVEvents As New Command("OpenQDVEvents")
    Public Shared OpenSetDatabaseEvents As New Command("OpenSetDatabaseEvents")
    Public Shared OpenManagementDatabaseEvents As New Command("OpenManagementDatabaseEvents")
    ''' <summary>
    ''' Only ten user macro commands exist, numbered from 1 to 10. A macro slot numbered 0 or above
    ''' 10 has no command in this class, and supporting one means adding a field and a name here.
    ''' </summary>
    Public Shared UserMacro1 As New Command("UserMacro1")
    Public Shared UserMacro2 As New Command("UserMacro2")
    Public Shared UserMacro3 As New Command("UserMacro3")
    Public Shared UserMacro4 As New Command("UserMacro4")
    Public Shared UserMacro5 As New Command("UserMacro5")
    Public Shared UserMacro6 As New Command("UserMacro6")
    Public Shared UserMacro7 As New Command("UserMacro7")
    Public Shared UserMacro8 As New Command("UserMacro8")
    Public Shared UserMacro9 As New Command("UserMacro9")
    ''' <summary>
    ''' "UserMacro" &amp; 10 gives "UserMacro10" and matches this field. StartsWith("UserMacro1")
    ''' matches both UserMacro1 and UserMacro10, so finding a slot by its number needs an exact
    ''' comparison.
    ''' </summary>
    Public Shared UserMacro10 As New Command("UserMacro10")

    ''' <summary>
    ''' ExitApp and Close are separate instances with unrelated strings.
    ''' </summary>
    Public Shared ExitApp As New Command("ExitApp")
    Public Shared ExpandAllBranches As New Command("ExpandAllBranches")
    Public Shared ExpandAnEstimate As New Command("ExpandAnEstimate")
    ''' <summary>
    ''' Both ExportDb strings use Db and Ms in mixed case. A case-sensitive search for "MSExcel" or
    ''' "DB" matches neither of them.
    ''' </summary>
    Public Shared ExportDbToMsExcel As New Command("ExportDbToMsExcel")
    Public Shared ExportDbToOpenOffice As New Command("ExportDbToOpenOffice")
    Public Shared ExportImage As New Command("ExportImage")
    ''' <summary>
    ''' StartsWith("ExportToExcel") matches four fields: ExportToExcel, ExportToExcelComplete,
    ''' ExportToExcelWithFormulas and ExportToExcelFormulas.
    ''' </summary>
    Public Shared ExportToExcel As New Command("ExportToExcel")
    Public Shared ExportToExcelComplete As New Command("ExportToExcelComplete")
    ''' <summary>
    ''' ExportToExcelWithFormulas and ExportToExcelFormulas differ only by the word With, yet they
    ''' are two separate commands. A lookup by string must use the exact one intended.
    ''' </summary>
    Public Shared ExportToExcelWithFormulas As New Command("ExportToExcelWithFormulas")
    Public Shared ExportToExcelFormulas As New Command("ExportToExcelFormulas")
    ''' <summary>
    ''' EditUnderExcel has a capital U, but EditWBKunderExcel further down has a lowercase u. A
    ''' case-sensitive Contains("UnderExcel") finds only this field.
    ''' </summary>
    Public Shared EditUnderExcel As New Command("EditUnderExcel")
    ''' <summary>
    ''' ApplyScenario is singular, while EditScenarios and DropDownScenarios are plural.
    ''' "EditScenario" and "ApplyScenarios" name no field.
    ''' </summary>
    Public Shared ApplyScenario As New Command("ApplyScenario")
    Public Shared EditScenarios As New Command("EditScenarios")
    Public Shared FastUpdateEstimate As New Command("FastUpdateEstimate")
    Public Shared FieldsManager As New Command("FieldsManager")
    ''' <summary>
    ''' SetFieldsManager, WBSFieldsManager and MinutesFieldsManager are separate commands from
    ''' FieldsManager. Each has its own instance and name string.
    ''' </summary>
    Public Shared SetFieldsManager As New Command("SetFieldsManager")
    Public Shared WBSFieldsManager As New Command("WBSFieldsManager")
    Public Shared MinutesFieldsManager As New Command("MinutesFieldsManager")
    Public Shared FileConverters As New Command("FileConverters")
    Public Shared FillFromEstimate As New Command("FillFromEstimate")
    ''' <summary>
    ''' Filtering, ApplyFilter, NomenclaturesFilter, ManagementFilters, ExportAccordingToFilter,
    ''' AddFilterMgt and DeleteFilterMgt are all separate. Contains("Filter") matches all seven.
    ''' </summary>
    Public Shared Filtering As New Command("Filtering")
    Public Shared Find As New Command("Find")
    ''' <summary>
    ''' FontFamily and FontSize are separate from SizeLess and SizeMore. StartsWith("Size") matches
    ''' only those last two.
    ''' </summary>
    Public Shared FontFamily As New Command("FontFamily")
    Public Shared FontLauncher As New Command("FontLauncher")
    Public Shared FontSize As New Command("FontSize")
    Public Shared ForceAllSellingPrices As New Command("ForceAllSellingPrices")
    Public Shared FormatCells As New Command("FormatCells")
    Public Shared FormatPainter As New Command("FormatPainter")
    ''' <summary>
    ''' StartsWith("Freeze") matches three fields: FreezeLeftColumns, FreezePanes and FreezeTopRows.
    ''' DropDownFreezePanes is a fourth, separate instance.
    ''' </summary>
    Public Shared FreezeLeftColumns As New Command("FreezeLeftColumns")
    Public Shared FreezePanes As New Command("FreezePanes")
    Public Shared FreezeTopRows As New Command("FreezeTopRows")
    Public Shared GeneralSettings As New Command("GeneralSettings")
    Public Shared GetSettingsFromOtherEstimate As New Command("GetSettingsFromOtherEstimate")
    Public Shared Glossary As New Command("Glossary")
    ''' <summary>
    ''' StartsWith("Goto") matches four fields: GotoBookmark, GotoCellReference, GotoParentTask and
    ''' GotoTask. DropDownGoto is separate.
    ''' </summary>
    Public Shared GotoBookmark As New Command("GotoBookmark")
    Public Shared GotoCellReference As New Command("GotoCellReference")
    Public Shared GotoParentTask As New Command("GotoParentTask")
    Public Shared GotoTask As New Command("GotoTask")
    Public Shared GreenMarker As New Command("GreenMarker")
    ''' <summary>
    ''' Gridlines has a lowercase l, while ReportGridLines uses an uppercase L. A case-sensitive
    ''' comparison with "GridLines" does not match this field.
    ''' </summary>
    Public Shared Gridlines As New Command("Gridlines")
    Public Shared ShowDescription As New Command("ShowDescription")
    ''' <summary>
    ''' GroupDetails is singular, but ShowGroupsDetails uses Groups. A lookup that changes the
    ''' number of either word finds nothing.
    ''' </summary>
    Public Shared GroupDetails As New Command("GroupDetails")
    ''' <summary>
    ''' GUILoaded is written in capitals, so a case-sensitive comparison with "GuiLoaded" does not
    ''' match.
    ''' </summary>
    Public Shared GUILoaded As New Command("GUILoaded")
    Public Shared HelpPageContactUs As New Command("HelpPageContactUs")
    Public Shared HelpPageHelp As New Command("HelpPageHelp")

    ''' <summary>
    ''' A case-insensitive Contains("hide") also matches UnhideColumns, UnhideRows, UnhideSheet and
    ''' HideAndUnhide. An ordinal Contains("Hide") leaves out the three Unhide fields.
    ''' </summary>
    Public Shared HideAndUnhide As New Command("HideAndUnhide")
    Public Shared HideColumns As New Command("HideColumns")
    Public Shared HideRows As New Command("HideRows")
    Public Shared HideSheet As New Command("HideSheet")
    ''' <summary>
    ''' StartsWith("Implement") matches four fields: the three declared here and
    ''' ImplementTopDownColumn further down. DropDownImplement is separate.
    ''' </summary>
    Public Shared ImplementFieldWithFactors As New Command("ImplementFieldWithFactors")
    Public Shared ImplementSetOfFields As New Command("ImplementSetOfFields")
    Public Shared ImplementSingleField As New Command("ImplementSingleField")
    ''' <summary>
    ''' StartsWith("ImportFrom") matches eight fields: ImportFromExcel and the TruePlanning,
    ''' AutoCad, Rapsodie, Spigao, VecteurPlus, ElecCalc and XLPro3 imports. ImportDataFrom puts
    ''' From at the end and falls outside.
    ''' </summary>
    Public Shared ImportDataFrom As New Command("ImportDataFrom")
    ''' <summary>
    ''' ReImportFromExcel and ReImportFromWord use a capital I, but ReimportTruePlanning further
    ''' down uses a lowercase i. A case-sensitive StartsWith("ReImport") finds only the first two.
    ''' </summary>
    Public Shared ReImportFromExcel As New Command("ReImportFromExcel")
    Public Shared ReImportFromWord As New Command("ReImportFromWord")
    Public Shared EditExternalDocument As New Command("EditExternalDocument")
    Public Shared CreateExternalDocument As New Command("CreateExternalDocument")
    Public Shared ImportFromExcel As New Command("ImportFromExcel")
    Public Shared ImportSettings As New Command("ImportSettings")
    Public Shared InsertCells As New Command("InsertCells")
    Public Shared InsertHyperlink As New Command("InsertHyperlink")
    Public Shared InsertColumns As New Command("InsertColumns")
    Public Shared InsertGeneral As New Command("InsertGeneral")
    Public Shared InsertGroupInGantt As New Command("InsertGroupInGantt")
    ''' <summary>
    ''' StartsWith("InsertReference") matches InsertReference, InsertReferenceFromEstimate and
    ''' InsertReferenceUsingAPrefix. DropDownInsertReference contains the same words but does not
    ''' start with them.
    ''' </summary>
    Public Shared InsertReference As New Command("InsertReference")
    Public Shared InsertReferenceFromEstimate As New Command("InsertReferenceFromEstimate")
    Public Shared InsertReferenceUsingAPrefix As New Command("InsertReferenceUsingAPrefix")
    Public Shared InsertRowAfter As New Command("InsertRowAfter")
    Public Shared InsertRowBefore As New Command("InsertRowBefore")
    Public Shared InsertSheet As New Command("InsertSheet")
    Public Shared InsertParent As New Command("InsertParent")
    ''' <summary>
    ''' StartsWith("InsertTask") matches InsertTask and InsertTaskInGantt. InsertSubTask puts Sub
    ''' before Task and falls outside.
    ''' </summary>
    Public Shared InsertSubTask As New Command("InsertSubTask")
    Public Shared InsertTask As New Command("InsertTask")
    Public Shared InsertTaskInGantt As New Command("InsertTaskInGantt")
    Public Shared InverseSelection As New Command("InverseSelection")
    Public Shared Italic As New Command("Italic")
    ''' <summary>
    ''' LastBorder and LastFontColor start with Last. PaintBackgrounLastColor carries the word in
    ''' the middle, so StartsWith("Last") finds only the first two.
    ''' </summary>
    Public Shared LastBorder As New Command("LastBorder")
    Public Shared LastFontColor As New Command("LastFontColor")
    Public Shared LeftBorder As New Command("LeftBorder")
    ''' <summary>
    ''' EndsWith("Mapping") matches five fields: LoadMapping, SaveMapping, RemoveMapping,
    ''' CopyMapping and AutoMapping.
    ''' </summary>
    Public Shared LoadMapping As New Command("LoadMapping")
    Public Shared LoadOverheadWorkbook As New Command("LoadOverheadWorkbook")
    ''' <summary>
    ''' LockUnlockCells has a lowercase u-l, as do ReportUnlockReport and ReportLockReport.
    ''' UnLockInEstimates and UnLockFile use a capital L. A case-sensitive Contains("Unlock") and
    ''' Contains("UnLock") therefore find different fields.
    ''' </summary>
    Public Shared LockUnlockCells As New Command("LockUnlockCells")

    Public Shared MakeBackup As New Command("MakeBackup")
    Public Shared ManageNames As New Command("ManageNames")
    ''' <summary>
    ''' UnmergeCells uses a lowercase m. A case-sensitive Contains("Merge") matches MergeAndCenter,
    ''' MergeCells and MergeFields but not UnmergeCells.
    ''' </summary>
    Public Shared MergeAndCenter As New Command("MergeAndCenter")
    Public Shared MergeCells As New Command("MergeCells")
    Public Shared MoreBorders As New Command("MoreBorders")
    ''' <summary>
    ''' StartsWith("Move") matches four fields: MoveFiles, MoveSelectedColumnLeft,
    ''' MoveSelectedColumnRight and MoveSheet.
    ''' </summary>
    Public Shared MoveFiles As New Command("MoveFiles")
    Public Shared MoveSelectedColumnLeft As New Command("MoveSelectedColumnLeft")
    Public Shared MoveSelectedColumnRight As New Command("MoveSelectedColumnRight")
    Public Shared MoveSheet As New Command("MoveSheet")
    ''' <summary>
    ''' StartsWith("NewEstimate") matches NewEstimate and NewEstimateSettings. Only equality selects
    ''' NewEstimate alone.
    ''' </summary>
    Public Shared NewEstimate As New Command("NewEstimate")
    Public Shared NewEstimateSettings As New Command("NewEstimateSettings")
    Public Shared NewScenarioColumn As New Command("NewScenarioColumn")
    Public Shared NewTechnicalDocument As New Command("NewTechnicalDocument")
    Public Shared NoBorder As New Command("NoBorder")
    ''' <summary>
    ''' StartsWith("Nomenclatures") matches six fields: Filter, GroupBy and SortBy here, and Task,
    ''' Color and Mode further down. HatInNomenclatures and RibbonGroupNomenclatures are outside
    ''' that prefix.
    ''' </summary>
    Public Shared NomenclaturesFilter As New Command("NomenclaturesFilter")
    Public Shared NomenclaturesGroupBy As New Command("NomenclaturesGroupBy")
    Public Shared NomenclaturesSortBy As New Command("NomenclaturesSortBy")
    Public Shared NullQuantityRows As New Command("NullQuantityRows")
    ''' <summary>
    ''' StartsWith("Number") matches four fields: NumberCurrentBranch, NumberEntireEstimate,
    ''' NumberingRules and NumberingRulesMain. StartsWith("NumberingRules") matches the last two.
    ''' </summary>
    Public Shared NumberCurrentBranch As New Command("NumberCurrentBranch")
    Public Shared NumberEntireEstimate As New Command("NumberEntireEstimate")

    Public Shared NumberingRules As New Command("NumberingRules")
    Public Shared NumberingRulesMain As New Command("NumberingRulesMain")
    Public Shared Open As New Command("Open")
    Public Shared OpenAllDatabases As New Command("OpenAllDatabases")
    ''' <summary>
    ''' The field is OpenDatabasesPaths, but the command's name is OpenDatabasePaths, with no s
    ''' after Database. It is the only field in this class whose name string differs from the field
    ''' name. Code that finds this command by its string must use the shorter spelling, and renaming
    ''' the field never changes that string.
    ''' </summary>
    Public Shared OpenDatabasesPaths As New Command("OpenDatabasePaths")
    ''' <summary>
    ''' FavoriteDatabases and OpenFavoriteDatabase are distinct commands. The plural and singular
    ''' names both appear and must not be swapped in lookups by string.
    ''' </summary>
    Public Shared FavoriteDatabases As New Command("FavoriteDatabases")
    Public Shared OpenChoiceDatabases As New Command("OpenChoiceDatabases")
    Public Shared OpenDiscountsList As New Command("OpenDiscountsList")
    Public Shared OpenFavoriteDatabase As New Command("OpenFavoriteDatabase")
    ''' <summary>
    ''' OpenSourceOfRow and OpenArticleSource are separate commands. Neither string is built from
    ''' the other.
    ''' </summary>
    Public Shared OpenSourceOfRow As New Command("OpenSourceOfRow")
    Public Shared Options As New Command("Options")
    Public Shared OrangeMarker As New Command("OrangeMarker")
    ''' <summary>
    ''' As with DelecteSelectedColumnsWithFields, the field and the string share this exact spelling
    ''' and must change together.
    ''' </summary>
    Public Shared OutsiteBorders As New Command("OutsiteBorders")
    Public Shared OverheadRows As New Command("OverheadRows")
    ''' <summary>
    ''' The field and the string share this exact spelling, with no d after Backgroun. A caller
    ''' looking it up by the fully spelled word finds nothing.
    ''' </summary>
    Public Shared PaintBackgrounLastColor As New Command("PaintBackgrounLastColor")
    ''' <summary>
    ''' PasteName is separate from ManageNames, and PasteSpecial is separate from
    ''' InsertSpecialColumn. A shared word gives no link between them.
    ''' </summary>
    Public Shared PasteCells As New Command("PasteCells")
    Public Shared PasteColumn As New Command("PasteColumn")
    Public Shared PasteName As New Command("PasteName")
    Public Shared PasteRows As New Command("PasteRows")
    Public Shared PasteSpecial As New Command("PasteSpecial")
    ''' <summary>
    ''' StartsWith("PasteTaskOrBranch") matches three fields: this one, NextLevel and SameLevel.
    ''' </summary>
    Public Shared PasteTaskOrBranch As New Command("PasteTaskOrBranch")
    Public Shared PasteTaskOrBranchNextLevel As New Command("PasteTaskOrBranchNextLevel")
    Public Shared PasteTaskOrBranchSameLevel As New Command("PasteTaskOrBranchSameLevel")

    ''' <summary>
    ''' StartsWith("Performance") matches PerformanceAndSafety and PerformanceTuning, which are
    ''' declared far apart.
    ''' </summary>
    Public Shared PerformanceAndSafety As New Command("PerformanceAndSafety")
    Public Shared Permissions As New Command("Permissions")
    Public Shared PinkMarker As New Command("PinkMarker")
    ''' <summary>
    ''' StartsWith("Print") matches Print, PrintPage and PrintPreview. SelectWhatToPrint ends with
    ''' the word and falls outside.
    ''' </summary>
    Public Shared Print As New Command("Print")
    Public Shared PrintPage As New Command("PrintPage")

    Public Shared PurpleMarker As New Command("PurpleMarker")
    ''' <summary>
    ''' RecordArticles, RecordGroup and RecordSet follow the same words as UpdateArticles,
    ''' UpdateGroup and UpdateSet. They are six separate objects, and nothing in this class pairs
    ''' them.
    ''' </summary>
    Public Shared RecordArticles As New Command("RecordArticles")
    Public Shared RecordGroup As New Command("RecordGroup")
    Public Shared RecordSet As New Command("RecordSet")
    Public Shared RecoverAnEstimate As New Command("RecoverAnEstimate")
    Public Shared RedMarker As New Command("RedMarker")
    ''' <summary>
    ''' Redo and RedoMenu are distinct commands, as are Undo and UndoMenu further down. Each menu
    ''' command has its own instance, separate from the plain one.
    ''' </summary>
    Public Shared Redo As New Command("Redo")
    Public Shared RedoMenu As New Command("RedoMenu")
    ''' <summary>
    ''' Contains("TechnicalDocument") matches RefreshTechnicalDocument, NewTechnicalDocument and
    ''' ShowTechnicalDocument. Refresh and RefreshList are separate commands.
    ''' </summary>
    Public Shared RefreshTechnicalDocument As New Command("RefreshTechnicalDocument")
    Public Shared ReindexEstimate As New Command("ReindexEstimate")
    Public Shared RemoveAllLinks As New Command("RemoveAllLinks")
    Public Shared RemoveAllOptions As New Command("RemoveAllOptions")
    Public Shared RemoveBookmark As New Command("RemoveBookmark")
    ''' <summary>
    ''' Boq here is spelled with a lowercase q, unlike BoQDetails and BoQSpacing. A case-sensitive
    ''' lookup must use this exact spelling.
    ''' </summary>
    Public Shared RemoveForcedInBoq As New Command("RemoveForcedInBoq")
    Public Shared RemoveForcedInDetails As New Command("RemoveForcedInDetails")

    Public Shared RemoveMapping As New Command("RemoveMapping")
    Public Shared RemoveSelection As New Command("RemoveSelection")
    Public Shared RenameSheet As New Command("RenameSheet")
    ''' <summary>
    ''' RepairAnEstimate and RepairEstimate are two separate instances with two names. Anything tied
    ''' to one is not reached through the other.
    ''' </summary>
    Public Shared RepairAnEstimate As New Command("RepairAnEstimate")
    Public Shared RepairEstimate As New Command("RepairEstimate")
    ''' <summary>
    ''' Inside this class an unqualified Replace or Print binds to the shared field of that name,
    ''' because members of the class are found before imported modules. Code added here reaches the
    ''' library routines with those names only by qualifying them.
    ''' </summary>
    Public Shared Replace As New Command("Replace")
    Public Shared ReportGenerator As New Command("ReportGenerator")
    Public Shared RequestEditor As New Command("RequestEditor")
    ''' <summary>
    ''' Forty-one fields start with RibbonGroup. Thirty-four are in this block, five follow the S693
    ''' note, and RibbonGroupTest and RibbonGroupPlannerResources are declared apart.
    ''' </summary>
    Public Shared RibbonGroupAlignment As New Command("RibbonGroupAlignment")
    Public Shared RibbonGroupAutoDatabases As New Command("RibbonGroupAutoDatabases")
    Public Shared RibbonGroupBackup As New Command("RibbonGroupBackup")
    Public Shared RibbonGroupCells As New Command("RibbonGroupCells")
    Public Shared RibbonGroupCollaboration As New Command("RibbonGroupCollaboration")
    Public Shared RibbonGroupColumnsManagement As New Command("RibbonGroupColumnsManagement")
    Public Shared RibbonGroupCompute As New Command("RibbonGroupCompute")
    Public Shared RibbonGroupConfiguration As New Command("RibbonGroupConfiguration")
    Public Shared RibbonGroupConvertingTools As New Command("RibbonGroupConvertingTools")
    Public Shared RibbonGroupDatabases As New Command("RibbonGroupDatabases")
    Public Shared RibbonGroupEstimateTools As New Command("RibbonGroupEstimateTools")
    Public Shared RibbonGroupExportOrEdit As New Command("RibbonGroupExportOrEdit")
    Public Shared RibbonGroupFont As New Command("RibbonGroupFont")
    Public Shared RibbonGroupFormulas As New Command("RibbonGroupFormulas")
    Public Shared RibbonGroupGlossary As New Command("RibbonGroupGlossary")
    Public Shared RibbonGroupHidden As New Command("RibbonGroupHidden")
    Public Shared RibbonGroupLayout As New Command("RibbonGroupLayout")
    Public Shared RibbonGroupLinks As New Command("RibbonGroupLinks")
    Public Shared RibbonGroupMacros As New Command("RibbonGroupMacros")
    Public Shared RibbonGroupMicrosoftExcel As New Command("RibbonGroupMicrosoftExcel")
    Public Shared RibbonGroupMicrosoftWord As New Command("RibbonGroupMicrosoftWord")
    Public Shared RibbonGroupNavigate As New Command("RibbonGroupNavigate")
    Public Shared RibbonGroupNomenclatures As New Command("RibbonGroupNomenclatures")
    Public Shared RibbonGroupPlannerExport As New Command("RibbonGroupPlannerExport")
    Public Shared RibbonGroupPlannerOrganize As New Command("RibbonGroupPlannerOrganize")
    Public Shared RibbonGroupProgress As New Command("RibbonGroupProgress")
    Public Shared RibbonGroupReportEdit As New Command("RibbonGroupReportEdit")
    Public Shared RibbonGroupReportFiles As New Command("RibbonGroupReportFiles")
    Public Shared RibbonGroupReportLanguage As New Command("RibbonGroupReportLanguage")
    Public Shared RibbonGroupReportSettings As New Command("RibbonGroupReportSettings")
    Public Shared RibbonGroupReportStyle As New Command("RibbonGroupReportStyle")
    Public Shared RibbonGroupShow As New Command("RibbonGroupShow")
    Public Shared RibbonGroupSummarize As New Command("RibbonGroupSummarize")
    Public Shared RibbonGroupWindows As New Command("RibbonGroupWindows")
    Public Shared RightBorder As New Command("RightBorder")
    Public Shared RowHeight As New Command("RowHeight")
    Public Shared RunMacro As New Command("RunMacro")
    ''' <summary>
    ''' StartsWith("Save") matches five fields: Save, SaveAs, SaveMapping, SaveCnvSettings and
    ''' SaveColumnLayout. Equality is needed to reach Save alone.
    ''' </summary>
    Public Shared Save As New Command("Save")
    Public Shared SaveAs As New Command("SaveAs")
    Public Shared SaveMapping As New Command("SaveMapping")
    ''' <summary>
    ''' StartsWith("Seek") matches SeekAnomalies, SeekSet and SeekArticle, three separate instances.
    ''' </summary>
    Public Shared SeekAnomalies As New Command("SeekAnomalies")
    Public Shared SelectAll As New Command("SelectAll")
    Public Shared SelectFunction As New Command("SelectFunction")
    Public Shared SelectProgressVersion As New Command("SelectProgressVersion")
    ''' <summary>
    ''' SetCompensationRow and ReachCompensationRow share a suffix. EndsWith("CompensationRow")
    ''' matches both.
    ''' </summary>
    Public Shared SetCompensationRow As New Command("SetCompensationRow")
    Public Shared ReachCompensationRow As New Command("ReachCompensationRow")
    Public Shared SetDetails As New Command("SetDetails")
    Public Shared SetGridVisibility As New Command("SetGridVisibility")
    Public Shared SetManagementDatabase As New Command("SetManagementDatabase")
    Public Shared SetPrefixDefinitions As New Command("SetPrefixDefinitions")
    Public Shared SetProgressPercentOnSelection As New Command("SetProgressPercentOnSelection")
    Public Shared SetRebatesContext As New Command("SetRebatesContext")
    Public Shared SetRemoteSite As New Command("SetRemoteSite")

    Public Shared SetResetForced As New Command("SetResetForced")
    Public Shared SetResetOption As New Command("SetResetOption")
    ''' <summary>
    ''' StartsWith("Set") also matches the fields that begin with Settings. That is
    ''' SettingsTargetValue here, and SettingsAutoCad, SettingsRapsodie, SettingsElecCalc and
    ''' SettingsXLPro3 further down, so a Set prefix filter mixes these five in with the SetXxx
    ''' commands.
    ''' </summary>
    Public Shared SettingsTargetValue As New Command("SettingsTargetValue")
    Public Shared SetUnitTotal As New Command("SetUnitTotal")
    ''' <summary>
    ''' SetVisibleArea and EraseVisibleArea are separate. EndsWith("VisibleArea") matches both.
    ''' </summary>
    Public Shared SetVisibleArea As New Command("SetVisibleArea")
    Public Shared EraseVisibleArea As New Command("EraseVisibleArea")

    ''' <summary>
    ''' StartsWith("Show") matches many fields. ShowAllRows, ShowFirstRows and ShowTotalRows are
    ''' three here, and ShowDescription, ShowLanguage and ShowCurve are declared elsewhere.
    ''' </summary>
    Public Shared ShowAllRows As New Command("ShowAllRows")
    Public Shared ShowFirstRows As New Command("ShowFirstRows")
    Public Shared ShowTotalRows As New Command("ShowTotalRows")
    Public Shared ShowBottomView As New Command("ShowBottomView")
    Public Shared ShowColorMarks As New Command("ShowColorMarks")
    Public Shared ShowVAT As New Command("ShowVAT")
    Public Shared ShowGroupsDetails As New Command("ShowGroupsDetails")
    Public Shared ShowNullQuantityRows As New Command("ShowNullQuantityRows")
    Public Shared ShowOverheadRows As New Command("ShowOverheadRows")
    Public Shared ShowScenarioColumns As New Command("ShowScenarioColumns")
    Public Shared ShowSetsDetails As New Command("ShowSetsDetails")
    Public Shared ShowSharingColumns As New Command("ShowSharingColumns")
    Public Shared ShowTechnicalDocument As New Command("ShowTechnicalDocument")
    Public Shared SizeLess As New Command("SizeLess")
    Public Shared SizeMore As New Command("SizeMore")
    Public Shared StrikeThrough As New Command("StrikeThrough")
    Public Shared ThickBoxBorder As New Command("ThickBoxBorder")
    Public Shared TopBorder As New Command("TopBorder")
    Public Shared ToEstimate As New Command("ToEstimate")
    Public Shared Underline As New Command("Underline")
    Public Shared Undo As New Command("Undo")
    Public Shared UndoMenu As New Command("UndoMenu")
    ''' <summary>
    ''' Each Unhide field is a separate instance from its Hide name. HideColumns and UnhideColumns,
    ''' HideRows and UnhideRows, and HideSheet and UnhideSheet are three pairs by name only.
    ''' </summary>
    Public Shared UnhideColumns As New Command("UnhideColumns")
    Public Shared UnhideRows As New Command("UnhideRows")
    Public Shared UnhideSheet As New Command("UnhideSheet")
    Public Shared UnmergeCells As New Command("UnmergeCells")
    Public Shared UpdateArticles As New Command("UpdateArticles")

    ''' <summary>
    ''' UpdateRows and UpdateRowsWhole both pass StartsWith("UpdateRows"). UpdateEstimate and
    ''' UpdateWholeEstimate share no such prefix.
    ''' </summary>
    Public Shared UpdateEstimate As New Command("UpdateEstimate")
    Public Shared UpdateFromExcel As New Command("UpdateFromExcel")
    Public Shared UpdateGroup As New Command("UpdateGroup")
    Public Shared UpdateManagementDatabase As New Command("UpdateManagementDatabase")
    Public Shared UpdateOverTheWeb As New Command("UpdateOverTheWeb")
    Public Shared UpdateRows As New Command("UpdateRows")

    Public Shared UpdateWithNewBoQ As New Command("UpdateWithNewBoQ")
    Public Shared UpdateWholeEstimate As New Command("UpdateWholeEstimate")
    Public Shared UpdateSet As New Command("UpdateSet")
    Public Shared UpdateRowsWhole As New Command("UpdateRowsWhole")
    Public Shared ViewGlobalVariables As New Command("ViewGlobalVariables")


    ''' <summary>
    ''' StartsWith("Window") matches exactly five fields: ArrangeIcons, Cascade, Horizontal,
    ''' Selection and Vertical. RibbonGroupWindows and DropDownSwitchWindows fall outside it.
    ''' </summary>
    Public Shared WindowArrangeIcons As New Command("WindowArrangeIcons")
    Public Shared WindowCascade As New Command("WindowCascade")
    Public Shared WindowHorizontal As New Command("WindowHorizontal")
    Public Shared WindowSelection As New Command("WindowSelection")
    Public Shared WindowVertical As New Command("WindowVertical")
    Public Shared WriteVariable As New Command("WriteVariable")
    Public Shared YellowMarker As New Command("YellowMarker")
    Public Shared ZoomSlider As New Command("ZoomSlider")

    Public Shared SetHeaderRow As New Command("SetHeaderRow")
    ''' <summary>
    ''' ExcludeRows and IncludeRows, like SetHeaderRow and CancelHeaderRow, are four independent
    ''' instances. This class does not link any pair.
    ''' </summary>
    Public Shared ExcludeRows As New Command("ExcludeRows")
    Public Shared CancelHeaderRow As New Command("CancelHeaderRow")
    Public Shared IncludeRows As New Command("IncludeRows")

    ''' <summary>
    ''' Identification5fields has a digit and a lowercase f. A case-sensitive comparison with
    ''' "Identification5Fields" does not match this field.
    ''' </summary>
    Public Shared Identification5fields As New Command("Identification5fields")
    ''' <summary>
    ''' IdentificationReference, TreeFieldIdentificationReference and IdentifyReferenceOnly are
    ''' three separate instances. StartsWith("Identification") matches this field and
    ''' Identification5fields only.
    ''' </summary>
    Public Shared IdentificationReference As New Command("IdentificationReference")
    Public Shared TreeFieldIdentificationReference As New Command("TreeFieldIdentificationReference") 'for select TreeFields Identification Reference
    Public Shared TreeFieldIdentificationFamily As New Command("TreeFieldIdentificationFamily") 'for select TreeFields Identification Family
    Public Shared TreeFieldIdentificationUserDefinedField As New Command("TreeFieldIdentificationUserDefinedField") 'for select TreeFields Identification User Defined Field
    Public Shared TreeFieldIdentificationManufacturer As New Command("TreeFieldIdentificationManufacturer") 'for select TreeFields Identification Manufacturer
    Public Shared AutoMapping As New Command("AutoMapping")

    ' Gantt
    Public Shared ZoomIn As New Command("ZoomIn")
    Public Shared ZoomOut As New Command("ZoomOut")
    Public Shared ZoomToFit As New Command("ZoomToFit")
    Public Shared CenterToday As New Command("CenterToday")
    Public Shared DropDownViewGantt As New Command("DropDownViewGantt")
    Public Shared DropDownZoomSettings As New Command("DropDownZoomSettings")
    Public Shared SetZoomToGranularity As New Command("SetZoomToGranularity")
    Public Shared SetZoomToMinute As New Command("SetZoomToMinute")
    Public Shared SetGanttASAP As New Command("SetGanttASAP")
    Public Shared SetCalendar As New Command("SetCalendar")
    Public Shared GanttSettings As New Command("GanttSettings")
    ''' <summary>
    ''' MSProject is separate from ImportMSProject and ExportMSProject. Contains("MSProject")
    ''' matches all three.
    ''' </summary>
    Public Shared MSProject As New Command("MSProject")
    ''' <summary>
    ''' GanttImage and ExportImage are distinct, as are GanttXML and GanttSettings.
    ''' StartsWith("Gantt") matches four fields: GanttSettings, GanttXML, GanttImage and
    ''' GanttAdjustResources.
    ''' </summary>
    Public Shared GanttXML As New Command("GanttXML")
    Public Shared GanttImage As New Command("GanttImage")

    Public Shared PrintPreview As New Command("PrintPreview")
    Public Shared PDFReport As New Command("PDFReport")
    Public Shared ExportReportToExcel As New Command("ExportReportToExcel")
    Public Shared PageSetup As New Command("PageSetup")

    Public Shared AutoLeveling As New Command("AutoLeveling")


    Public Shared SelectBOQSheets As New Command("SelectBOQSheets")

    Public Shared SelectTemplate As New Command("SelectTemplate")

    ''' <summary>
    ''' StartsWith("Check") matches five fields: CheckAndAppend, CheckArticles, CheckEstimateData,
    ''' CheckCurrentSet and CheckAllSets.
    ''' </summary>
    Public Shared CheckEstimateData As New Command("CheckEstimateData")
    Public Shared CopyMapping As New Command("CopyMapping")
    Public Shared SaveCnvSettings As New Command("SaveCnvSettings")
    Public Shared LoadCnvSettings As New Command("LoadCnvSettings")

    ''' <summary>
    ''' The set and article names are not symmetrical. CloneSet and DeleteSelectedSet sit beside
    ''' CloneSelectedArticle and DeleteSelectedArticle, so "Clone" &amp; "Article" gives
    ''' "CloneArticle", which names no field.
    ''' </summary>
    Public Shared InsertNewSet As New Command("InsertNewSet")
    Public Shared DeleteSelectedSet As New Command("DeleteSelectedSet")
    Public Shared SeekSet As New Command("SeekSet")
    Public Shared CloneSet As New Command("CloneSet")
    Public Shared OpenArticleSource As New Command("OpenArticleSource")
    Public Shared InsertNewArticle As New Command("InsertNewArticle")
    Public Shared SeekArticle As New Command("SeekArticle")
    Public Shared CloneSelectedArticle As New Command("CloneSelectedArticle")
    Public Shared DeleteSelectedArticle As New Command("DeleteSelectedArticle")
    Public Shared InsertVirtualArticle As New Command("InsertVirtualArticle")
    Public Shared UseExternalRebates As New Command("UseExternalRebates")

    ''' <summary>
    ''' Workbook and Document names run in parallel for Insert, InsertBlank and Remove. The edit
    ''' pair differs, EditWBKunderExcel against EditDocumentUnderWord, so building
    ''' "EditWorkbookUnderExcel" finds nothing.
    ''' </summary>
    Public Shared InsertWorkbook As New Command("InsertWorkbook")
    Public Shared InsertBlankWorkbook As New Command("InsertBlankWorkbook")
    Public Shared RemoveWorkbook As New Command("RemoveWorkbook")
    Public Shared EditWBKunderExcel As New Command("EditWBKunderExcel")
    Public Shared InsertDocument As New Command("InsertDocument")
    Public Shared InsertBlankDocument As New Command("InsertBlankDocument")
    Public Shared RemoveDocument As New Command("RemoveDocument")
    Public Shared EditDocumentUnderWord As New Command("EditDocumentUnderWord")

    Public Shared UpdateAllMatchingArticles As New Command("UpdateAllMatchingArticles")
    Public Shared ReplaceAField As New Command("ReplaceAField")

    ''' <summary>
    ''' CheckCurrentSet is singular and CheckAllSets is plural. "CheckAllSet" names no field.
    ''' </summary>
    Public Shared CheckCurrentSet As New Command("CheckCurrentSet")
    Public Shared CheckAllSets As New Command("CheckAllSets")

    Public Shared ExportAccordingToFilter As New Command("ExportAccordingToFilter")

    ''' <summary>
    ''' ExportWorkbookToExcel and ExportDocumentToWord are separate from ExportToExcel and the InRow
    ''' export. Contains("ToExcel") matches ExportWorkbookToExcel, ExportToExcel, its three longer
    ''' variants and ExportReportToExcel.
    ''' </summary>
    Public Shared ExportWorkbookToExcel As New Command("ExportWorkbookToExcel")
    Public Shared ExportDocumentToWord As New Command("ExportDocumentToWord")
    Public Shared Samples As New Command("Samples")

    Public Shared HelpPageNothing As New Command("HelpPageNothing")

    Public Shared EditTree As New Command("EditTree")

    Public Shared Test As New Command("Test")

    ''' <summary>
    ''' AddFields and AddSetOfFields are distinct. EndsWith("Fields") matches both and also
    ''' ImplementSetOfFields, MergeFields and DelecteSelectedColumnsWithFields.
    ''' </summary>
    Public Shared AddFields As New Command("AddFields")

    'create test base
    Public Shared CreateTestSetDbase As New Command("CreateTestSetDbase")

    Public Shared UserManagement As New Command("UserManagement")

    ' S436 : For the Spigao interface, the user must choose between matching only the <Reference> column, or the whole row.
    Public Shared IdentifyReferenceOnly As New Command("IdentifyReferenceOnly")   ' identification with only reference
    Public Shared IdentifyAllFields As New Command("IdentifyAllFields")           ' identification with all fields

    ' S426 : All XXXX_File... buttons (from the FILE Tab Ribbon) should have two buttons, one in QDV, and the other one in the filename's default program.
    Public Shared QueryForeignProgram As New Command("QueryForeignProgram")

    ' S507 : In Backstage view, user should be able to the pin the recent places and the recent documents lists.
    Public Shared PinListRecentPlaces As New Command("PinListRecentPlaces")
    Public Shared PinListRecentDocuments As New Command("PinListRecentDocuments")

    Public Shared DisplayLinks As New Command("DisplayLinks")

    ' S693 : The master design in RHS should be easily accessible.
    Public Shared RibbonGroupManageSets As New Command("RibbonGroupManageSets")
    Public Shared RibbonGroupManageArticles As New Command("RibbonGroupManageArticles")
    Public Shared RibbonGroupDbaseAutomation As New Command("RibbonGroupDbaseAutomation")
    Public Shared RibbonGroupCheckAndOptimize As New Command("RibbonGroupCheckAndOptimize")
    Public Shared RibbonGroupDbaseExport As New Command("RibbonGroupDbaseExport")

    Public Shared RibbonGroupTest As New Command("RibbonGroupTest")

    ' S700 : Dropdown sets
    ' S701 : Dropdown articles
    Public Shared DropDownSets As New Command("DropDownSets")
    Public Shared DropDownArticles As New Command("DropDownArticles")

    ' S706 : Dropdown behavior: Update mode, rebates context, and release / locking
    Public Shared DropDownBehavior As New Command("DropDownBehavior")

    ''' <summary>
    ''' LockInEstimates and UnLockInEstimates are two instances. UnLock uses a capital L here, so
    ''' "UnlockInEstimates" fails a case-sensitive lookup.
    ''' </summary>
    Public Shared LockInEstimates As New Command("LockInEstimates")
    Public Shared UnLockInEstimates As New Command("UnLockInEstimates")

    ' S711 : Dropdown template workbook/document
    ' S712 : Dropdown replace
    ' S713 : Dropdown database integrity
    ' S714 : Dropdown optimize
    ' S715 : Single buttons ExcelTemplate and WordTemplate
    Public Shared DropDownWorkbook As New Command("DropDownWorkbook")
    Public Shared DropDownDocument As New Command("DropDownDocument")
    Public Shared DropDownReplace As New Command("DropDownReplace")
    Public Shared DropDownIntegrity As New Command("DropDownIntegrity")
    ''' <summary>
    ''' Optimize has no DropDown prefix, unlike the commands declared around it. Code that selects
    ''' commands by that prefix does not pick it up.
    ''' </summary>
    Public Shared Optimize As New Command("Optimize")
    ''' <summary>
    ''' DropDownExcel2 and DropDownWord2 are separate instances with their own names, apart from
    ''' DropDownExcel and DropDownWord declared earlier. Whatever is attached to one is not attached
    ''' to its pair.
    ''' </summary>
    Public Shared DropDownExcel2 As New Command("DropDownExcel2")
    Public Shared DropDownWord2 As New Command("DropDownWord2")

    ' S718 : Report page design - Report structure.
    Public Shared ReportHeader As New Command("ReportHeader")
    Public Shared ReportPageHeader As New Command("ReportPageHeader")
    Public Shared ReportFooter As New Command("ReportFooter")
    Public Shared ReportStructure As New Command("ReportStructure")
    ''' <summary>
    ''' Contains("PageBreak") matches five fields: ReportAddPageBreak, ReportRemovePageBreak,
    ''' ReportRemoveAllPageBreaks, ReportPageBreaks and ReportPageBreakBeforeOptions.
    ''' </summary>
    Public Shared ReportAddPageBreak As New Command("ReportAddPageBreak")
    Public Shared ReportRemovePageBreak As New Command("ReportRemovePageBreak")
    Public Shared ReportRemoveAllPageBreaks As New Command("ReportRemoveAllPageBreaks")
    Public Shared ReportPricesPerUnit As New Command("ReportPricesPerUnit")
    Public Shared ReportGridLines As New Command("ReportGridLines")
    Public Shared ReportSave As New Command("ReportSave")
    ''' <summary>
    ''' StartsWith("ReportLoad") matches four fields: ReportLoad, ReportLoadStandard,
    ''' ReportLoadRecent and ReportLoadDefault.
    ''' </summary>
    Public Shared ReportLoad As New Command("ReportLoad")
    Public Shared ReportLoadStandard As New Command("ReportLoadStandard")
    Public Shared ReportLoadRecent As New Command("ReportLoadRecent")
    Public Shared ReportLoadDefault As New Command("ReportLoadDefault")
    ''' <summary>
    ''' EndsWith("Snapshot") matches four fields: ReportSnapshot, ReportStoreSnapshot,
    ''' ReportReadSnapshot and ReportApplyCurrentDataToSnapshot.
    ''' </summary>
    Public Shared ReportSnapshot As New Command("ReportSnapshot")
    Public Shared ReportStoreSnapshot As New Command("ReportStoreSnapshot")
    Public Shared ReportReadSnapshot As New Command("ReportReadSnapshot")
    Public Shared ReportApplyCurrentDataToSnapshot As New Command("ReportApplyCurrentDataToSnapshot")
    Public Shared ReportPageBreaks As New Command("ReportPageBreaks")
    Public Shared ReportHideShow As New Command("ReportHideShow")

    Public Shared ReportDetailedRows As New Command("ReportDetailedRows")
    Public Shared ReportNoHeadersInExport As New Command("ReportNoHeadersInExport")
    Public Shared ReportDatabaseOfEstimate As New Command("ReportDatabaseOfEstimate")

    Public Shared ReportOverheadCostsMinute As New Command("ReportOverheadCostsMinute")
    Public Shared ReportPricesOnDetailedRows As New Command("ReportPricesOnDetailedRows")

    Public Shared ReportDetailsOfOptions As New Command("ReportDetailsOfOptions")


    Public Shared ReportGroupsContents As New Command("ReportGroupsContents")
    Public Shared ReportHideGroupDetailPrices As New Command("ReportHideGroupDetailPrices")

    Public Shared ReportContractingFactors As New Command("ReportContractingFactors")
    Public Shared ReportGrandTotalRow As New Command("ReportGrandTotalRow")


    Public Shared ReportValueAddedTaxRows As New Command("ReportValueAddedTaxRows")
    Public Shared ReportCurrenciesOnTotals As New Command("ReportCurrenciesOnTotals")


    Public Shared ReportReferencesInColumnItem As New Command("ReportReferencesInColumnItem")
    ''' <summary>
    ''' TakeAllRowsRegardlessTheirQuantities sits among the report commands but does not start with
    ''' Report. StartsWith("Report") misses it.
    ''' </summary>
    Public Shared TakeAllRowsRegardlessTheirQuantities As New Command("TakeAllRowsRegardlessTheirQuantities")
    Public Shared ReportNonSignificantZerosInReferences As New Command("ReportNonSignificantZerosInReferences")

    ''' <summary>
    ''' ReportColorMakers is spelled Makers, unlike ColorMarker. The field and the string agree, so
    ''' EndsWith("Marker") misses this one.
    ''' </summary>
    Public Shared ReportColorMakers As New Command("ReportColorMakers")
    Public Shared ReportColorGroups As New Command("ReportColorGroups")
    Public Shared ReportColorBase As New Command("ReportColorBase")

    Public Shared ReportCallOfContracts As New Command("ReportCallOfContracts")
    Public Shared ReportEditFamilyTable As New Command("ReportEditFamilyTable")

    Public Shared ReportMiscellaneous As New Command("ReportMiscellaneous")
    Public Shared ReportSubTotalsTitleColor As New Command("ReportSubTotalsTitleColor")
    Public Shared ReportIgnoreBOQStructure As New Command("ReportIgnoreBOQStructure")
    Public Shared ReportAccurateSellingPrices As New Command("ReportAccurateSellingPrices")
    Public Shared ReportAccurateCosts As New Command("ReportAccurateCosts")

    Public Shared ReportSecurity As New Command("ReportSecurity")
    ''' <summary>
    ''' ReportLockReport and ReportUnlockReport both end in Report. A search for "UnLock" with a
    ''' capital L misses ReportUnlockReport.
    ''' </summary>
    Public Shared ReportLockReport As New Command("ReportLockReport")
    Public Shared ReportUnlockReport As New Command("ReportUnlockReport")
    Public Shared ReportChangePassword As New Command("ReportChangePassword")

    Public Shared ReportType As New Command("ReportType")
    Public Shared ReportOptionPage As New Command("ReportOptionPage")
    Public Shared ReportSetLanguage As New Command("ReportSetLanguage")
    Public Shared ReportAmountsInWords As New Command("ReportAmountsInWords")
    Public Shared ReportDescriptionsOnSubTotals As New Command("ReportDescriptionsOnSubTotals")
    Public Shared ReportItemsOnSubTotals As New Command("ReportItemsOnSubTotals")

    ''' <summary>
    ''' StartsWith("MapColumn") matches MapColumn and MapColumnToWBS. StartsWith("Map") adds
    ''' MapNegotiationOnMaterial and MapEfficiencyOnWorkforce, four in all.
    ''' </summary>
    Public Shared MapColumn As New Command("MapColumn")
    Public Shared MapColumnToWBS As New Command("MapColumnToWBS")

    Public Shared ClearEstimate As New Command("ClearEstimate")
    Public Shared Refresh As New Command("Refresh")

    ' S828 : Transform background no fill in background full in Excel.
    Public Shared BackGroundNoFill As New Command("BackGroundNoFill")
    Public Shared CreateFileForParent As New Command("CreateFileForParent")
    Public Shared SelectWhatToPrint As New Command("SelectWhatToPrint")
    Public Shared RefreshList As New Command("RefreshList")

    ' S821 : Add context menu in the RHS for detaching a filter to a separate windows.

    Public Shared OpenEstimateMgt As New Command("OpenEstimateMgt")
    Public Shared AddFilterMgt As New Command("AddFilterMgt")
    Public Shared DeleteFilterMgt As New Command("DeleteFilterMgt")
    Public Shared ManagementFilters As New Command("ManagementFilters")

    ' S942 : Column headers customization settings in User Settings.
    Public Shared Headers As New Command("Headers")
    Public Shared FormulaBar As New Command("FormulaBar")

    ''' <summary>
    ''' StartsWith("InsertSpecialColumn") matches eight fields: this one, the five declared right
    ''' after it and the Document and Workbook ones.
    ''' </summary>
    Public Shared InsertSpecialColumn As New Command("InsertSpecialColumn")

    Public Shared InsertSpecialColumnOwner As New Command("InsertSpecialColumnOwner")
    Public Shared InsertSpecialColumnMergeID As New Command("InsertSpecialColumnMergeID")
    Public Shared InsertSpecialColumnMergingDate As New Command("InsertSpecialColumnMergingDate")
    Public Shared InsertSpecialColumnSourceFile As New Command("InsertSpecialColumnSourceFile")
    Public Shared InsertSpecialColumnLanguages As New Command("InsertSpecialColumnLanguages")

    Public Shared InsertSpecialColumnDocument As New Command("InsertSpecialColumnDocument")
    Public Shared InsertSpecialColumnWorkbook As New Command("InsertSpecialColumnWorkbook")

    Public Shared InsertFreeField As New Command("InsertFreeField")
    Public Shared InsertFirstRow As New Command("InsertFirstRow")
    Public Shared ImportMSProject As New Command("ImportMSProject")
    Public Shared ExportMSProject As New Command("ExportMSProject")

    ''' <summary>
    ''' ChangeUserProfile, ProfileMgt and ResetProfile are three separate commands.
    ''' Contains("Profile") matches all three.
    ''' </summary>
    Public Shared ChangeUserProfile As New Command("ChangeUserProfile")
    Public Shared ReportAllowance As New Command("ReportAllowance")

    ''' <summary>
    ''' ShowLanguage is separate from ReportSetLanguage, RibbonGroupReportLanguage and
    ''' InsertSpecialColumnLanguages. Each needs its own exact string.
    ''' </summary>
    Public Shared ShowLanguage As New Command("ShowLanguage")
    ''' <summary>
    ''' Contains("TruePlanning") matches five fields: EditUnderTruePlanning, ImportFromTruePlanning,
    ''' ExportToTruePlanning, DropDownTruePlanning and ReimportTruePlanning.
    ''' </summary>
    Public Shared EditUnderTruePlanning As New Command("EditUnderTruePlanning")
    Public Shared ImportFromTruePlanning As New Command("ImportFromTruePlanning")
    Public Shared ExportToTruePlanning As New Command("ExportToTruePlanning")
    Public Shared HatInNomenclatures As New Command("HatInNomenclatures")
    Public Shared NomenclaturesTask As New Command("NomenclaturesTask")

    ' S1200 : Combine TruePlanning Links with Partner Applications
    Public Shared ImportFromAutoCad As New Command("ImportFromAutoCad")
    Public Shared SettingsAutoCad As New Command("SettingsAutoCad")
    Public Shared ImportFromRapsodie As New Command("ImportFromRapsodie")
    Public Shared SettingsRapsodie As New Command("SettingsRapsodie")
    ''' <summary>
    ''' The partner name appears in two casings. ImportFromSpigao, ExportToSpigao,
    ''' DownloadAndInstallSpigao, UserSettingsSpigao and ImportLocalSpigaoProject use Spigao.
    ''' ViewSelectionInSPIGAOBOQ, View360SPIGAO, OpenFolderSPIGAO and AboutSPIGAO use capitals. An
    ''' ordinal Contains("Spigao") finds five fields, and only an ignore-case search finds all nine.
    ''' </summary>
    Public Shared ImportFromSpigao As New Command("ImportFromSpigao")
    Public Shared ExportToSpigao As New Command("ExportToSpigao")
    Public Shared DownloadAndInstallSpigao As New Command("DownloadAndInstallSpigao")
    Public Shared UserSettingsSpigao As New Command("UserSettingsSpigao")
    Public Shared ImportLocalSpigaoProject As New Command("ImportLocalSpigaoProject")
    Public Shared ViewSelectionInSPIGAOBOQ As New Command("ViewSelectionInSPIGAOBOQ")
    Public Shared View360SPIGAO As New Command("View360SPIGAO")
    Public Shared OpenFolderSPIGAO As New Command("OpenFolderSPIGAO")
    Public Shared AboutSPIGAO As New Command("AboutSPIGAO")
    ''' <summary>
    ''' Contains("VecteurPlus") matches three fields: ImportFromVecteurPlus, ExportToVecteurPlus and
    ''' VecteurPlusWebSite.
    ''' </summary>
    Public Shared ImportFromVecteurPlus As New Command("ImportFromVecteurPlus")
    Public Shared ExportToVecteurPlus As New Command("ExportToVecteurPlus")
    Public Shared VecteurPlusWebSite As New Command("VecteurPlusWebSite")
    Public Shared ImportFromElecCalc As New Command("ImportFromElecCalc")
    Public Shared SettingsElecCalc As New Command("SettingsElecCalc")
    Public Shared ImportFromXLPro3 As New Command("ImportFromXLPro3")
    Public Shared SettingsXLPro3 As New Command("SettingsXLPro3")
    Public Shared NomenclaturesColor As New Command("NomenclaturesColor")
    Public Shared NomenclaturesMode As New Command("NomenclaturesMode")
    Public Shared DropDownPartnerApp As New Command("DropDownPartnerApp")

    ' previous commands, partially renamed
    Public Shared DropDownAutoCad As New Command("DropDownAutoCad")
    Public Shared DropDownTruePlanning As New Command("DropDownTruePlanning")
    Public Shared ReimportTruePlanning As New Command("ReimportTruePlanning")
    Public Shared ImplementTopDownColumn As New Command("ImplementTopDownColumn") ' new command, to replace (in RHS only) trueplanning and partners
    Public Shared DeleteTPViewerInfo As New Command("DeleteTPViewerInfo")

    ''' <summary>
    ''' These three are separate from ForceAllSellingPrices, declared earlier, and from each other.
    ''' Each carries its own name, so the plain command does not stand for any of them.
    ''' </summary>
    Public Shared ForceAllSellingPricesWBS As New Command("ForceAllSellingPricesWBS")
    Public Shared ForceAllSellingPricesMinutes As New Command("ForceAllSellingPricesMinutes")
    Public Shared ForceAllSellingPricesIncidence As New Command("ForceAllSellingPricesIncidence")
    ''' <summary>
    ''' RowsNumber puts Number last, so StartsWith("Number") misses it.
    ''' </summary>
    Public Shared RowsNumber As New Command("RowsNumber")

    ' DISTRIBUTION commands
    Public Shared Manual As New Command("Manual")
    Public Shared ManualAided As New Command("ManualAided")
    Public Shared AutomaticWithCurve As New Command("AutomaticWithCurve")
    Public Shared PropagateFormula As New Command("PropagateFormula")
    ''' <summary>
    ''' Contains("Curve") matches eight fields: AutomaticWithCurve, SelectCurve, RemoveCurve,
    ''' SetCurve, SetDistributionCurve, LabelSelectCurve, CashFlowCurve and ShowCurve.
    ''' EndsWith("SelectCurve") matches two of them.
    ''' </summary>
    Public Shared SelectCurve As New Command("SelectCurve")
    Public Shared RemoveCurve As New Command("RemoveCurve")

    Public Shared SetCurve As New Command("SetCurve")
    Public Shared SetDistributionCurve As New Command("SetDistributionCurve")

    Public Shared SpreadingOfAmounts As New Command("SpreadingOfAmounts")
    Public Shared LabelSelectCurve As New Command("LabelSelectCurve")
    Public Shared CashFlowCurve As New Command("CashFlowCurve")
    Public Shared ShowCurve As New Command("ShowCurve")

    Public Shared AssignParent As New Command("AssignParent")

    Public Shared GetValue As New Command("GetValue")

    ''' <summary>
    ''' SummarizeEstimates is separate from RibbonGroupSummarize. StartsWith("Summarize") matches
    ''' only this field.
    ''' </summary>
    Public Shared SummarizeEstimates As New Command("SummarizeEstimates")

    Public Shared PerformanceTuning As New Command("PerformanceTuning")
    Public Shared DomainSettings As New Command("DomainSettings")
    Public Shared OpenLogFiles As New Command("OpenLogFiles")

    ''' <summary>
    ''' CreateEstimateMgt, LinkEstimateMgt and OpenEstimateMgt share EstimateMgt.
    ''' EndsWith("EstimateMgt") matches all three.
    ''' </summary>
    Public Shared CreateEstimateMgt As New Command("CreateEstimateMgt")
    Public Shared LinkEstimateMgt As New Command("LinkEstimateMgt")
    Public Shared CentralizedStorage As New Command("CentralizedStorage")

    ''' <summary>
    ''' EndsWith("ColumnLayout") matches three fields: SaveColumnLayout, LoadColumnLayout and
    ''' ResetColumnLayout. DefaultLayout and DropDownLayout are separate.
    ''' </summary>
    Public Shared SaveColumnLayout As New Command("SaveColumnLayout")
    Public Shared LoadColumnLayout As New Command("LoadColumnLayout")
    Public Shared ResetColumnLayout As New Command("ResetColumnLayout")
    Public Shared ResetProfile As New Command("ResetProfile")

    ''' <summary>
    ''' MultiReportSettings and RibbonGroupReportSettings are separate instances.
    ''' EndsWith("ReportSettings") matches both.
    ''' </summary>
    Public Shared MultiReportSettings As New Command("MultiReportSettings")

    Public Shared ReportPart As New Command("ReportPart")

    Public Shared UnLockFile As New Command("UnLockFile")

    Public Shared RemovePMPVariables As New Command("RemovePMPVariables")

    Public Shared ReportBottomAreaOfWBS As New Command("ReportBottomAreaOfWBS")
    ''' <summary>
    ''' ReportBottomAreaOfWBS and ReportWBSBottom are two separate commands with close names. Each
    ''' must be referred to by its own exact string.
    ''' </summary>
    Public Shared ReportWBSBottom As New Command("ReportWBSBottom")
    Public Shared ReportCoreEstimate As New Command("ReportCoreEstimate")
    Public Shared ReportOptionalArea As New Command("ReportOptionalArea")

    Public Shared Encrypt As New Command("Encrypt")
    ''' <summary>
    ''' HideLevels is separate from the Hide and Unhide commands declared earlier.
    ''' StartsWith("Hide") matches HideAndUnhide, HideColumns, HideRows, HideSheet and HideLevels.
    ''' </summary>
    Public Shared HideLevels As New Command("HideLevels")
    Public Shared ReportExpandAllSets As New Command("ReportExpandAllSets")
    Public Shared ReportGlobalTotalRows As New Command("ReportGlobalTotalRows")
    Public Shared ReportPageBreakBeforeOptions As New Command("ReportPageBreakBeforeOptions")
    Public Shared ReportSortAndGroupRows As New Command("ReportSortAndGroupRows")
    Public Shared ReportCoCWithDatabase As New Command("ReportCoCWithDatabase")
    Public Shared ReportCoCWithTable As New Command("ReportCoCWithTable")
    Public Shared ReportShowTotalsInBranch As New Command("ReportShowTotalsInBranch")
    Public Shared MergeFields As New Command("MergeFields")
    Public Shared GanttAdjustResources As New Command("GanttAdjustResources")
    Public Shared RibbonGroupPlannerResources As New Command("RibbonGroupPlannerResources")
    ''' <summary>
    ''' MatchbothBOQs has a lowercase b in both and capital BOQ. A case-sensitive comparison must
    ''' use this exact spelling.
    ''' </summary>
    Public Shared MatchbothBOQs As New Command("MatchbothBOQs")
    ''' <summary>
    ''' ArrangeItems is separate from WindowArrangeIcons and DropDownArrangeAll.
    ''' StartsWith("Arrange") matches only this field.
    ''' </summary>
    Public Shared ArrangeItems As New Command("ArrangeItems")
    ''' <summary>
    ''' ReportHideTotals, ReportHideShow and ReportHideGroupDetailPrices share the prefix
    ''' ReportHide. ReportShowTotalsInBranch is separate and matches none of them.
    ''' </summary>
    Public Shared ReportHideTotals As New Command("ReportHideTotals")

    ''' <summary>
    ''' ManageArticleDatabase is separate from RibbonGroupManageArticles and ManageNames.
    ''' StartsWith("Manage") matches ManageNames and this field.
    ''' </summary>
    Public Shared ManageArticleDatabase As New Command("ManageArticleDatabase")

    ''' <summary>
    ''' MapNegotiationOnMaterial and MapEfficiencyOnWorkforce are the last fields set by the shared
    ''' initializer. They are built only after every Command declared above has been built.
    ''' </summary>
    Public Shared MapNegotiationOnMaterial As New Command("MapNegotiationOnMaterial")
    Public Shared MapEfficiencyOnWorkforce As New Command("MapEfficiencyOnWorkforce")

End Class
