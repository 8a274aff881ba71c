''' <summary>
''' The creation of the main window's controls: the ribbon (tabs, contextual tabs, groups, drop-downs
''' and their menus), the backstage view, the status bar and the application menu. Each control is
''' named after its field and joined by name to its command of ApplicationCommands, so a click runs
''' the command's Executed handlers; captions say what the names say. Images are set by the code that
''' needs them (blank until then).
''' </summary>
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SuspendLayout()
        Me.MainRibbon = New Ribbon With {.Name = "MainRibbon", .ApplicationButtonText = "File"}
        Me.InitializeHomeTab()
        Me.InitializeDataTab()
        Me.InitializeViewTab()
        Me.InitializeAutomationTab()
        Me.InitializeBuildTab()
        Me.InitializeAdministrationTab()
        Me.InitializeContextualTabPlanner()
        Me.InitializeReportingContextualTab()
        Me.InitializeContextualTabDatabase()
        Me.InitializeContextualTabCashData()
        Me.MainRibbon.TabPages.AddRange(New RibbonTabPage() {Me.HomeTab, Me.DataTab, Me.ViewTab, Me.AutomationTab, Me.BuildTab, Me.AdministrationTab})
        Me.MainRibbon.ContextualTabGroups.AddRange(New RibbonContextualTabGroup() {
            Me.ContextualTabPlanner, Me.ReportingContextualTab, Me.ContextualTabDatabase,
            Me.ContextualTabCashData})
        Me.InitializeBackstageView()
        Me.MainRibbon.BackstageView = Me.SampleBackstageView
        Me.InitializeApplicationMenu()
        Me.MainRibbon.ApplicationMenu = Me.applicationMenu1
        Me.InitializeStatusBar()
        Me.InitializeOtherControls()
        Me.InitializeFormState()

        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1280, 800)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Controls.Add(Me.PictureBoxCurve)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.MainRibbon)
        Me.PictureBoxCurve.BringToFront()
        Me.Name = "MainForm"
        Me.Text = System.Windows.Forms.Application.ProductName
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>The Home tab: clipboard, font, alignment, navigation, cells and compute groups.</summary>
    Private Sub InitializeHomeTab()
        ' The Home tab is built in two passes, like every tab in this file: first each control is
        ' created with its name, caption, command name and any Tag, then a wiring pass hands
        ' popups to their drop-downs and fills menus and groups. InitializeComponent calls this
        ' method before it builds the ribbon's TabPages array, so HomeTab has to be assigned here
        ' or that array would hold Nothing.
        Me.HomeTab = New RibbonTabPage With {.Name = "HomeTab", .Text = "Home"}
        ' RibbonGroupGlossary's caption reads Clipboard, while its command name follows the field
        ' name and its dialog launcher uses Glossary. Searching for the command by the caption
        ' shown to the user will not find it; search by the field or command name instead.
        Me.RibbonGroupGlossary = New RibbonGroup With {.Name = "RibbonGroupGlossary", .Text = "Clipboard", .CommandName = "RibbonGroupGlossary"}
        Me.RibbonGroupFont = New RibbonGroup With {.Name = "RibbonGroupFont", .Text = "Font", .CommandName = "RibbonGroupFont"}
        Me.RibbonGroupAlignment = New RibbonGroup With {.Name = "RibbonGroupAlignment", .Text = "Alignment", .CommandName = "RibbonGroupAlignment"}
        Me.RibbonGroupNavigate = New RibbonGroup With {.Name = "RibbonGroupNavigate", .Text = "Navigate", .CommandName = "RibbonGroupNavigate"}
        Me.RibbonGroupCells = New RibbonGroup With {.Name = "RibbonGroupCells", .Text = "Cells", .CommandName = "RibbonGroupCells"}
        Me.RibbonGroupCompute = New RibbonGroup With {.Name = "RibbonGroupCompute", .Text = "Compute", .CommandName = "RibbonGroupCompute"}
        Me.RibbonGroupHidden = New RibbonGroup With {.Name = "RibbonGroupHidden", .Text = "Quick Access", .CommandName = "RibbonGroupHidden"}
        ' DropDownPaste, DropDownCut and DropDownCopy are plain DropDowns, so clicking them opens
        ' their popup rather than running a paste, cut or copy of their own. The real actions are
        ' the menu buttons below, with command names such as PasteCells, CutRows and
        ' CopyTaskOrBranch.
        Me.DropDownPaste = New DropDown With {.Name = "DropDownPaste", .Text = "Paste", .CommandName = "DropDownPaste"}
        ' Each PopupMenu takes Me.components in its constructor, so it is registered in the
        ' container that InitializeComponent creates before calling any tab method. That order
        ' matters: if a tab method ran first, it would pass Nothing as the container. A popup is a
        ' component rather than a child control, so it is owned by that container and not by the
        ' ribbon's control tree.
        Me.PopupMenuPaste = New PopupMenu(Me.components) With {.Name = "PopupMenuPaste"}
        Me.DropDownCut = New DropDown With {.Name = "DropDownCut", .Text = "Cut", .CommandName = "DropDownCut"}
        Me.popupMenuCut = New PopupMenu(Me.components) With {.Name = "popupMenuCut"}
        Me.DropDownCopy = New DropDown With {.Name = "DropDownCopy", .Text = "Copy", .CommandName = "DropDownCopy"}
        Me.PopupMenuCopy = New PopupMenu(Me.components) With {.Name = "PopupMenuCopy"}
        ' ToggleButtonFormatPainter keeps a pressed state between clicks instead of acting once.
        ' It sits directly in the Clipboard group, beside the three drop-downs, and not inside any
        ' of their popups.
        Me.ToggleButtonFormatPainter = New ToggleButton With {.Name = "ToggleButtonFormatPainter", .Text = "Format Painter", .CommandName = "FormatPainter"}
        Me.ButtonPasteCells = New Button With {.Name = "ButtonPasteCells", .Text = "Paste Cells", .CommandName = "PasteCells"}
        Me.ButtonPasteRows = New Button With {.Name = "ButtonPasteRows", .Text = "Paste Rows", .CommandName = "PasteRows"}
        Me.ButtonPasteTaskOrBranchSameLevel = New Button With {.Name = "ButtonPasteTaskOrBranchSameLevel", .Text = "Paste Task Or Branch Same Level", .CommandName = "PasteTaskOrBranchSameLevel"}
        Me.ButtonPasteTaskOrBranchNextLevel = New Button With {.Name = "ButtonPasteTaskOrBranchNextLevel", .Text = "Paste Task Or Branch Next Level", .CommandName = "PasteTaskOrBranchNextLevel"}
        ' The fully qualified Elegant.Ui.Button and the bare Button are the same type here. The
        ' bare name must resolve to Elegant.Ui through an imported namespace, because the
        ' CommandName initializer would not compile against System.Windows.Forms.Button. The same
        ' reasoning applies to the bare ComboBox, CheckBox, Label and Panel wherever one of them
        ' is given a CommandName.
        Me.ButtonPasteSpecial = New Elegant.Ui.Button With {.Name = "ButtonPasteSpecial", .Text = "Paste Special", .CommandName = "PasteSpecial"}
        Me.ButtonCutCells = New Button With {.Name = "ButtonCutCells", .Text = "Cut Cells", .CommandName = "CutCells"}
        Me.ButtonCutRows = New Button With {.Name = "ButtonCutRows", .Text = "Cut Rows", .CommandName = "CutRows"}
        Me.ButtonCutTaskOrBranch = New Button With {.Name = "ButtonCutTaskOrBranch", .Text = "Cut Task Or Branch", .CommandName = "CutTaskOrBranch"}
        Me.ButtonCopyCells = New Button With {.Name = "ButtonCopyCells", .Text = "Copy Cells", .CommandName = "CopyCells"}
        Me.ButtonCopyRows = New Button With {.Name = "ButtonCopyRows", .Text = "Copy Rows", .CommandName = "CopyRows"}
        Me.ButtonCopyTaskOrBranch = New Button With {.Name = "ButtonCopyTaskOrBranch", .Text = "Copy Task Or Branch", .CommandName = "CopyTaskOrBranch"}
        ' ComboBoxFont is a FontComboBox bound to FontFamily, and ComboBoxFontSize is a plain
        ' ComboBox bound to FontSize. No items are put into either list in this method, so both
        ' start out showing only their caption text.
        Me.ComboBoxFont = New FontComboBox With {.Name = "ComboBoxFont", .Text = "Font", .CommandName = "FontFamily"}
        Me.ComboBoxFontSize = New ComboBox With {.Name = "ComboBoxFontSize", .Text = "Font Size", .CommandName = "FontSize"}
        ' The four ButtonGroups hold their member buttons as one strip inside the Font group.
        ' Their command names simply repeat the field names; each member button still carries its
        ' own command.
        Me.ButtonGroupBoldItalic = New ButtonGroup With {.Name = "ButtonGroupBoldItalic", .CommandName = "ButtonGroupBoldItalic"}
        Me.ButtonGroupBorders = New ButtonGroup With {.Name = "ButtonGroupBorders", .CommandName = "ButtonGroupBorders"}
        Me.ButtonGroupFontFlags = New ButtonGroup With {.Name = "ButtonGroupFontFlags", .CommandName = "ButtonGroupFontFlags"}
        Me.ButtonGroupColors = New ButtonGroup With {.Name = "ButtonGroupColors", .CommandName = "ButtonGroupColors"}
        ' The four style toggles pair a command name with a Tag spelled like a
        ' System.Drawing.FontStyle member: Bold, Italic, Underline and Strikeout. The strike
        ' toggle is the one to watch: its caption says Strike Through and its command says
        ' StrikeThrough, while its Tag says Strikeout. Code that reads the Tag and code that reads
        ' the command name therefore see different words for the same button.
        Me.ToggleButtonBold = New ToggleButton With {.Name = "ToggleButtonBold", .Text = "Bold", .CommandName = "Bold", .Tag = "Bold"}
        Me.ToggleButtonItalic = New ToggleButton With {.Name = "ToggleButtonItalic", .Text = "Italic", .CommandName = "Italic", .Tag = "Italic"}
        ' The underline toggle's field and Name string are both spelled ToggleButtonInderline. Any
        ' lookup by control name has to use that spelling as written, even though the caption and
        ' command say Underline.
        Me.ToggleButtonInderline = New ToggleButton With {.Name = "ToggleButtonInderline", .Text = "Underline", .CommandName = "Underline", .Tag = "Underline"}
        Me.ToggleButtonStrikeThrough = New ToggleButton With {.Name = "ToggleButtonStrikeThrough", .Text = "Strike Through", .CommandName = "StrikeThrough", .Tag = "Strikeout"}
        ' DropDownBorders is a SplitButton whose own command and Tag, Border and Bottom, are the
        ' same pair ButtonBottomBorder carries. Clicking its main part therefore acts like
        ' choosing Bottom Border from the menu, and its arrow opens PopupMenuBorders.
        Me.DropDownBorders = New SplitButton With {.Name = "DropDownBorders", .Text = "Borders", .CommandName = "Border", .Tag = "Bottom"}
        Me.PopupMenuBorders = New PopupMenu(Me.components) With {.Name = "PopupMenuBorders"}
        ' Every border entry shares the single command name Border and differs from the others
        ' only by its Tag: Bottom, Top, Left, Right, No, All, Outside or Thick. One handler of
        ' Border can tell the entries apart only by the Tag of the control that raised it.
        ' ButtonMoreBorders is the exception, with its own MoreBorders command and no Tag.
        Me.ButtonBottomBorder = New Button With {.Name = "ButtonBottomBorder", .Text = "Bottom Border", .CommandName = "Border", .Tag = "Bottom"}
        Me.ButtonTopBorder = New Button With {.Name = "ButtonTopBorder", .Text = "Top Border", .CommandName = "Border", .Tag = "Top"}
        Me.ButtonLeftBorder = New Button With {.Name = "ButtonLeftBorder", .Text = "Left Border", .CommandName = "Border", .Tag = "Left"}
        Me.ButtonRightBorder = New Button With {.Name = "ButtonRightBorder", .Text = "Right Border", .CommandName = "Border", .Tag = "Right"}
        ' Separators are declared as fields like any other item and show only once they are placed
        ' in a popup's Items. Their numeric suffixes are not an order: Separator2 through
        ' Separator4 belong to the borders menu, while Separator1 and Separator5 sit in the delete
        ' menu.
        Me.Separator2 = New Separator With {.Name = "Separator2"}
        Me.ButtonNoBorder = New Button With {.Name = "ButtonNoBorder", .Text = "No Border", .CommandName = "Border", .Tag = "No"}
        Me.ButtonAllBorders = New Button With {.Name = "ButtonAllBorders", .Text = "All Borders", .CommandName = "Border", .Tag = "All"}
        Me.ButtonOutsideBorders = New Button With {.Name = "ButtonOutsideBorders", .Text = "Outside Borders", .CommandName = "Border", .Tag = "Outside"}
        Me.Separator3 = New Separator With {.Name = "Separator3"}
        Me.ButtonThickBox = New Button With {.Name = "ButtonThickBox", .Text = "Thick Box", .CommandName = "Border", .Tag = "Thick"}
        Me.Separator4 = New Separator With {.Name = "Separator4"}
        Me.ButtonMoreBorders = New Button With {.Name = "ButtonMoreBorders", .Text = "More Borders", .CommandName = "MoreBorders"}
        ' SizeMore, SizeLess, ApplyFonts and ApplyPolice all end up in ButtonGroupFontFlags, not
        ' in the bold and italic strip. ButtonApplyPolice is written with the shorter Ui.Button
        ' type name but is used exactly like its three neighbours.
        Me.ButtonSizeMore = New Button With {.Name = "ButtonSizeMore", .Text = "Size More", .CommandName = "SizeMore"}
        Me.ButtonSizeLess = New Button With {.Name = "ButtonSizeLess", .Text = "Size Less", .CommandName = "SizeLess"}
        Me.ButtonApplyFonts = New Button With {.Name = "ButtonApplyFonts", .Text = "Apply Fonts", .CommandName = "ApplyFonts"}
        Me.ButtonApplyPolice = New Ui.Button With {.Name = "ButtonApplyPolice", .Text = "Apply Police", .CommandName = "ApplyPolice"}
        ' Each colour picker carries a command named after the last colour chosen,
        ' PaintBackgrounLastColor or LastFontColor, and is paired with a toggle for the empty
        ' choice. The background toggle is bound to BackGroundNoFill. The font toggle, captioned
        ' Automatic, has no command name, so the name binding does not attach it to any command.
        Me.DropDownPaintBackGround = New DropDownColorPicker With {.Name = "DropDownPaintBackGround", .Text = "Background colour", .CommandName = "PaintBackgrounLastColor"}
        Me.ToggleButtonBackgroundNoFill = New ToggleButton With {.Name = "ToggleButtonBackgroundNoFill", .Text = "No fill", .CommandName = "BackGroundNoFill"}
        Me.DropDownFontColor = New DropDownColorPicker With {.Name = "DropDownFontColor", .Text = "Font colour", .CommandName = "LastFontColor"}
        Me.ToggleButtonForegroundNoFill = New ToggleButton With {.Name = "ToggleButtonForegroundNoFill", .Text = "Automatic"}
        ' DropDownMarkers is a SplitButton with command ColorMarker and Tag Yellow, the same Tag
        ' as ButtonYellowMarker. Each menu entry has its own command, such as BlueMarker or
        ' RedMarker, plus a Tag naming its colour. Erasing is represented by ButtonEraseMarker,
        ' with command EraseMarker and Tag White.
        Me.DropDownMarkers = New SplitButton With {.Name = "DropDownMarkers", .Text = "Markers", .CommandName = "ColorMarker", .Tag = "Yellow"}
        Me.popupMenuMarkers = New PopupMenu(Me.components) With {.Name = "popupMenuMarkers"}
        Me.ButtonEraseMarker = New Button With {.Name = "ButtonEraseMarker", .Text = "Erase Marker", .CommandName = "EraseMarker", .Tag = "White"}
        Me.ButtonBlueMarker = New Button With {.Name = "ButtonBlueMarker", .Text = "Blue Marker", .CommandName = "BlueMarker", .Tag = "Blue"}
        Me.ButtonRedMarker = New Button With {.Name = "ButtonRedMarker", .Text = "Red Marker", .CommandName = "RedMarker", .Tag = "Red"}
        Me.ButtonPurpleMarker = New Button With {.Name = "ButtonPurpleMarker", .Text = "Purple Marker", .CommandName = "PurpleMarker", .Tag = "Purple"}
        Me.ButtonPinkMarker = New Button With {.Name = "ButtonPinkMarker", .Text = "Pink Marker", .CommandName = "PinkMarker", .Tag = "Pink"}
        Me.ButtonOrangeMarker = New Button With {.Name = "ButtonOrangeMarker", .Text = "Orange Marker", .CommandName = "OrangeMarker", .Tag = "Orange"}
        Me.ButtonYellowMarker = New Button With {.Name = "ButtonYellowMarker", .Text = "Yellow Marker", .CommandName = "YellowMarker", .Tag = "Yellow"}
        Me.ButtonGreenMarker = New Button With {.Name = "ButtonGreenMarker", .Text = "Green Marker", .CommandName = "GreenMarker", .Tag = "Green"}
        ' DropDownCenterAndMerge is a SplitButton: its main part runs the command
        ' DropDownCenterAndMerge, and its arrow lists four merge choices, each bound to its own
        ' command.
        Me.DropDownCenterAndMerge = New SplitButton With {.Name = "DropDownCenterAndMerge", .Text = "Merge and Center", .CommandName = "DropDownCenterAndMerge"}
        Me.popupMenuMerge = New PopupMenu(Me.components) With {.Name = "popupMenuMerge"}
        ' ButtonGroupHalign holds the four alignment toggles. Their Tags (JustifyLeft,
        ' JustifyCenter, JustifyRight, JustifyFill) do not match their command names (AlignLeft
        ' and so on); for Align Justify the Tag is JustifyFill, not JustifyJustify.
        Me.ButtonGroupHalign = New ButtonGroup With {.Name = "ButtonGroupHalign", .CommandName = "ButtonGroupHalign"}
        Me.ButtonMergeAndCenter = New Button With {.Name = "ButtonMergeAndCenter", .Text = "Merge And Center", .CommandName = "MergeAndCenter"}
        Me.ButtonCenterAcross = New Button With {.Name = "ButtonCenterAcross", .Text = "Center Across", .CommandName = "CenterAcross"}
        Me.ButtonMergeCells = New Button With {.Name = "ButtonMergeCells", .Text = "Merge Cells", .CommandName = "MergeCells"}
        Me.ButtonUnmergeCells = New Button With {.Name = "ButtonUnmergeCells", .Text = "Unmerge Cells", .CommandName = "UnmergeCells"}
        Me.ToggleButtonAlignLeft = New ToggleButton With {.Name = "ToggleButtonAlignLeft", .Text = "Align Left", .CommandName = "AlignLeft", .Tag = "JustifyLeft"}
        Me.ToggleButtonAlignCenter = New ToggleButton With {.Name = "ToggleButtonAlignCenter", .Text = "Align Center", .CommandName = "AlignCenter", .Tag = "JustifyCenter"}
        Me.ToggleButtonAlignRight = New ToggleButton With {.Name = "ToggleButtonAlignRight", .Text = "Align Right", .CommandName = "AlignRight", .Tag = "JustifyRight"}
        Me.ToggleButtonAlignJustify = New ToggleButton With {.Name = "ToggleButtonAlignJustify", .Text = "Align Justify", .CommandName = "AlignJustify", .Tag = "JustifyFill"}
        ' The Navigate group mixes two kinds of control. DropDownGoto, DropDownTasks and
        ' DropDownNumbers only open their menus. DropDownFind and SplitButtonListBookmark are
        ' SplitButtons, so their main parts run DropDownFind and ListBookmark directly.
        Me.DropDownGoto = New DropDown With {.Name = "DropDownGoto", .Text = "Go To", .CommandName = "DropDownGoto"}
        Me.PopupMenuGoto = New PopupMenu(Me.components) With {.Name = "PopupMenuGoto"}
        Me.DropDownFind = New Elegant.Ui.SplitButton With {.Name = "DropDownFind", .Text = "Find", .CommandName = "DropDownFind"}
        Me.PopupMenuFind = New PopupMenu(Me.components) With {.Name = "PopupMenuFind"}
        Me.SplitButtonListBookmark = New Elegant.Ui.SplitButton With {.Name = "SplitButtonListBookmark", .Text = "Bookmarks", .CommandName = "ListBookmark"}
        Me.popupMenuBookmarks = New PopupMenu(Me.components) With {.Name = "popupMenuBookmarks"}
        Me.DropDownTasks = New DropDown With {.Name = "DropDownTasks", .Text = "Tasks", .CommandName = "DropDownTasks"}
        Me.popupMenuTasks = New PopupMenu(Me.components) With {.Name = "popupMenuTasks"}
        Me.DropDownNumbers = New DropDown With {.Name = "DropDownNumbers", .Text = "Numbering", .CommandName = "DropDownNumbers"}
        Me.PopupMenuNumbering = New PopupMenu(Me.components) With {.Name = "PopupMenuNumbering"}
        Me.ButtonGotoCellReference = New Button With {.Name = "ButtonGotoCellReference", .Text = "Goto Cell Reference", .CommandName = "GotoCellReference"}
        Me.ButtonGotoTask = New Button With {.Name = "ButtonGotoTask", .Text = "Goto Task", .CommandName = "GotoTask"}
        Me.ButtonGotoBookmark = New Button With {.Name = "ButtonGotoBookmark", .Text = "Goto Bookmark", .CommandName = "GotoBookmark"}
        Me.ButtonGotoParentTask = New Button With {.Name = "ButtonGotoParentTask", .Text = "Goto Parent Task", .CommandName = "GotoParentTask"}
        Me.ButtonFind = New Button With {.Name = "ButtonFind", .Text = "Find", .CommandName = "Find"}
        Me.ButtonReplace = New Button With {.Name = "ButtonReplace", .Text = "Replace", .CommandName = "Replace"}
        Me.ButtonAddBookmark = New Button With {.Name = "ButtonAddBookmark", .Text = "Add Bookmark", .CommandName = "AddBookmark"}
        ' ButtonListBookmark has no command name, unlike its neighbour ButtonAddBookmark, so the
        ' name binding does not cover it. The ListBookmark command is carried instead by the main
        ' part of SplitButtonListBookmark.
        Me.ButtonListBookmark = New Elegant.Ui.Button With {.Name = "ButtonListBookmark", .Text = "List Bookmarks"}
        Me.ButtonExpandAll = New Button With {.Name = "ButtonExpandAll", .Text = "Expand All", .CommandName = "ExpandAllBranches"}
        Me.ButtonCollapseBranches = New Button With {.Name = "ButtonCollapseBranches", .Text = "Collapse Branches", .CommandName = "CollapseBranches"}
        Me.ButtonNumberCurrentBranch = New Button With {.Name = "ButtonNumberCurrentBranch", .Text = "Number Current Branch", .CommandName = "NumberCurrentBranch"}
        Me.ButtonNumberEntireEstimate = New Button With {.Name = "ButtonNumberEntireEstimate", .Text = "Number Entire Estimate", .CommandName = "NumberEntireEstimate"}
        Me.ButtonNumberingRules = New Button With {.Name = "ButtonNumberingRules", .Text = "Numbering Rules", .CommandName = "NumberingRules"}
        ' PopupMenu12 and the other numbered popups are named by a counter, not by what they
        ' contain. To find which menu belongs to which drop-down, read the Popup assignments in
        ' the wiring pass below.
        Me.DropDownSelection = New DropDown With {.Name = "DropDownSelection", .Text = "Selection", .CommandName = "DropDownSelection"}
        Me.PopupMenu12 = New PopupMenu(Me.components) With {.Name = "PopupMenu12"}
        ' DropDownInsert and DropDownDelete are SplitButtons. Their main parts run the general
        ' commands InsertGeneral and DeleteGeneral, and their arrows open long menus of specific
        ' insert or delete actions.
        Me.DropDownInsert = New SplitButton With {.Name = "DropDownInsert", .Text = "Insert", .CommandName = "InsertGeneral"}
        Me.PopupMenuInsert = New PopupMenu(Me.components) With {.Name = "PopupMenuInsert"}
        Me.DropDownDelete = New SplitButton With {.Name = "DropDownDelete", .Text = "Delete", .CommandName = "DeleteGeneral"}
        Me.PopupMenuDelete = New PopupMenu(Me.components) With {.Name = "PopupMenuDelete"}
        Me.DropDownFormat = New DropDown With {.Name = "DropDownFormat", .Text = "Format", .CommandName = "DropDownFormat"}
        Me.PopupMenuFormatCells = New PopupMenu(Me.components) With {.Name = "PopupMenuFormatCells"}
        Me.ButtonEditSelection = New Button With {.Name = "ButtonEditSelection", .Text = "Edit Selection", .CommandName = "EditSelection"}
        Me.ButtonAdjustQuantities = New Button With {.Name = "ButtonAdjustQuantities", .Text = "Adjust Quantities", .CommandName = "AdjustQuantities"}
        Me.ButtonSelectAll = New Button With {.Name = "ButtonSelectAll", .Text = "Select All", .CommandName = "SelectAll"}
        Me.ButtonInverseSelection = New Button With {.Name = "ButtonInverseSelection", .Text = "Inverse Selection", .CommandName = "InverseSelection"}
        Me.ButtonInsertCells = New Button With {.Name = "ButtonInsertCells", .Text = "Insert Cells", .CommandName = "InsertCells"}
        Me.ButtonInsertRowBefore = New Button With {.Name = "ButtonInsertRowBefore", .Text = "Insert Row Before", .CommandName = "InsertRowBefore"}
        Me.ButtonInsertRowAfter = New Button With {.Name = "ButtonInsertRowAfter", .Text = "Insert Row After", .CommandName = "InsertRowAfter"}
        Me.ButtonInsertFirstRow = New Elegant.Ui.Button With {.Name = "ButtonInsertFirstRow", .Text = "Insert First Row", .CommandName = "InsertFirstRow"}
        Me.ButtonInsertColumns = New Button With {.Name = "ButtonInsertColumns", .Text = "Insert Columns", .CommandName = "InsertColumns"}
        Me.ButtonInsertSheet = New Button With {.Name = "ButtonInsertSheet", .Text = "Insert Sheet", .CommandName = "InsertSheet"}
        ' Separator7 and Separator115 split the insert menu into three runs: sheet items (cells,
        ' rows, columns, sheet), then task and Gantt items, then the hyperlink entry on its own.
        Me.Separator7 = New Separator With {.Name = "Separator7"}
        Me.ButtonInsertTask = New Button With {.Name = "ButtonInsertTask", .Text = "Insert Task", .CommandName = "InsertTask"}
        Me.ButtonInsertSubTask = New Button With {.Name = "ButtonInsertSubTask", .Text = "Insert Sub Task", .CommandName = "InsertSubTask"}
        ' ButtonInsertParent and ButtonDeleteParent carry InsertParent and DeleteParent.
        ' ButtonInsertParent2 and ButtonDeleteParent2 on the cash data tab reuse those command
        ' names, so both tabs reach the same two commands.
        Me.ButtonInsertParent = New Elegant.Ui.Button With {.Name = "ButtonInsertParent", .Text = "Insert Parent", .CommandName = "InsertParent"}
        Me.ButtonInsertTaskInGantt = New Button With {.Name = "ButtonInsertTaskInGantt", .Text = "Insert Task In Gantt", .CommandName = "InsertTaskInGantt"}
        Me.ButtonInsertGroupInGantt = New Button With {.Name = "ButtonInsertGroupInGantt", .Text = "Insert Group In Gantt", .CommandName = "InsertGroupInGantt"}
        Me.Separator115 = New Separator With {.Name = "Separator115"}
        Me.ButtonInsertHyperlink = New Button With {.Name = "ButtonInsertHyperlink", .Text = "Insert Hyperlink", .CommandName = "InsertHyperlink"}
        Me.ButtonDeleteCells = New Button With {.Name = "ButtonDeleteCells", .Text = "Delete Cells", .CommandName = "DeleteCells"}
        Me.ButtonDeleteRows = New Button With {.Name = "ButtonDeleteRows", .Text = "Delete Rows", .CommandName = "DeleteRows"}
        Me.ButtonDeleteColumns = New Button With {.Name = "ButtonDeleteColumns", .Text = "Delete Columns", .CommandName = "DeleteColumns"}
        Me.ButtonDeleteSheet = New Button With {.Name = "ButtonDeleteSheet", .Text = "Delete Sheet", .CommandName = "DeleteSheet"}
        Me.ButtonDeleteParent = New Elegant.Ui.Button With {.Name = "ButtonDeleteParent", .Text = "Delete Parent", .CommandName = "DeleteParent"}
        Me.Separator1 = New Separator With {.Name = "Separator1"}
        Me.ButtonClearCellsContent = New Button With {.Name = "ButtonClearCellsContent", .Text = "Clear Cells Content", .CommandName = "ClearCellsContent"}
        Me.ButtonClearAll = New Button With {.Name = "ButtonClearAll", .Text = "Clear All", .CommandName = "ClearAll"}
        ' ButtonDeleteWhereQuantityIsNull sits in the middle block of the delete menu, between
        ' Separator1 and Separator5, with the two clear commands rather than with the row and
        ' column deletions.
        Me.ButtonDeleteWhereQuantityIsNull = New Button With {.Name = "ButtonDeleteWhereQuantityIsNull", .Text = "Delete Where Quantity Is Null", .CommandName = "DeleteWhereQuantityIsNull"}
        Me.Separator5 = New Separator With {.Name = "Separator5"}
        Me.ButtonDeleteTaskOrBranch = New Button With {.Name = "ButtonDeleteTaskOrBranch", .Text = "Delete Task Or Branch", .CommandName = "DeleteTaskOrBranch"}
        Me.ButtonDeleteInGantt = New Button With {.Name = "ButtonDeleteInGantt", .Text = "Delete In Gantt", .CommandName = "DeleteInGantt"}
        Me.ButtonDeleteHyperlink = New Button With {.Name = "ButtonDeleteHyperlink", .Text = "Delete Hyperlink", .CommandName = "DeleteHyperlink"}
        Me.ButtonRowHeight = New Button With {.Name = "ButtonRowHeight", .Text = "Row Height", .CommandName = "RowHeight"}
        Me.ButtonAutofitRowHeight = New Button With {.Name = "ButtonAutofitRowHeight", .Text = "Autofit Row Height", .CommandName = "AutofitRowHeight"}
        Me.ButtonColumnWidth = New Button With {.Name = "ButtonColumnWidth", .Text = "Column Width", .CommandName = "ColumnWidth"}
        Me.ButtonAutofitColumnWidth = New Button With {.Name = "ButtonAutofitColumnWidth", .Text = "Autofit Column Width", .CommandName = "AutofitColumnWidth"}
        Me.ButtonDefaultWidth = New Button With {.Name = "ButtonDefaultWidth", .Text = "Default Width", .CommandName = "DefaultWidth"}
        Me.Separator25 = New Separator With {.Name = "Separator25"}
        ' DropDownHideRows and DropDownVisibleArea are placed inside the Format popup further
        ' down, so their own popups open as a second-level cascade. DropDownVisibleArea has no
        ' command name; DropDownHideRows carries HideAndUnhide.
        Me.DropDownHideRows = New DropDown With {.Name = "DropDownHideRows", .Text = "Hide and Unhide", .CommandName = "HideAndUnhide"}
        Me.PopupMenu16 = New PopupMenu(Me.components) With {.Name = "PopupMenu16"}
        Me.DropDownVisibleArea = New Elegant.Ui.DropDown With {.Name = "DropDownVisibleArea", .Text = "Visible Area"}
        Me.PopupMenu48 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu48"}
        Me.Separator26 = New Separator With {.Name = "Separator26"}
        Me.ButtonRenameSheet = New Button With {.Name = "ButtonRenameSheet", .Text = "Rename Sheet", .CommandName = "RenameSheet"}
        Me.ButtonMoveSheet = New Button With {.Name = "ButtonMoveSheet", .Text = "Move Sheet", .CommandName = "MoveSheet"}
        Me.Separator27 = New Separator With {.Name = "Separator27"}
        ' ToggleButtonLockUnlockCells is one toggle standing for both states, locked and unlocked,
        ' through its pressed state, rather than two separate buttons.
        Me.ToggleButtonLockUnlockCells = New ToggleButton With {.Name = "ToggleButtonLockUnlockCells", .Text = "Lock Unlock Cells", .CommandName = "LockUnlockCells"}
        Me.ButtonFormatCells = New Button With {.Name = "ButtonFormatCells", .Text = "Format Cells", .CommandName = "FormatCells"}
        Me.ButtonConditionalFormat = New Button With {.Name = "ButtonConditionalFormat", .Text = "Conditional Format", .CommandName = "ConditionalFormat"}
        Me.ButtonHideRows = New Button With {.Name = "ButtonHideRows", .Text = "Hide Rows", .CommandName = "HideRows"}
        Me.ButtonHideColumns = New Button With {.Name = "ButtonHideColumns", .Text = "Hide Columns", .CommandName = "HideColumns"}
        Me.ButtonHideSheet = New Button With {.Name = "ButtonHideSheet", .Text = "Hide Sheet", .CommandName = "HideSheet"}
        Me.ButtonUnhideRows = New Button With {.Name = "ButtonUnhideRows", .Text = "Unhide Rows", .CommandName = "UnhideRows"}
        Me.ButtonUnhideColumns = New Button With {.Name = "ButtonUnhideColumns", .Text = "Unhide Columns", .CommandName = "UnhideColumns"}
        Me.ButtonUnhideSheet = New Button With {.Name = "ButtonUnhideSheet", .Text = "Unhide Sheet", .CommandName = "UnhideSheet"}
        Me.ButtonSetVisibleArea = New Elegant.Ui.Button With {.Name = "ButtonSetVisibleArea", .Text = "Set Visible Area", .CommandName = "SetVisibleArea"}
        Me.ButtonEraseVisibleArea = New Elegant.Ui.Button With {.Name = "ButtonEraseVisibleArea", .Text = "Erase Visible Area", .CommandName = "EraseVisibleArea"}
        ' DropDownCompute is a SplitButton whose main part runs DropDownCompute. Its arrow lists
        ' ComputeAll and ComputeCosts, the same two command names carried by PanelComputeAllButton
        ' and PanelComputeCostsButton in the status bar.
        Me.DropDownCompute = New Elegant.Ui.SplitButton With {.Name = "DropDownCompute", .Text = "Compute", .CommandName = "DropDownCompute"}
        Me.PopupMenu2 = New PopupMenu(Me.components) With {.Name = "PopupMenu2"}
        Me.DropDownRemoveForcedValues = New DropDown With {.Name = "DropDownRemoveForcedValues", .Text = "Forced Values", .CommandName = "DropDownRemoveForcedValues"}
        Me.PopupMenu9 = New PopupMenu(Me.components) With {.Name = "PopupMenu9"}
        ' The three check boxes carry SetResetOption, SetUnitTotal and SetResetForced. Being check
        ' boxes, they hold a checked state that can be read or set, and they sit directly in the
        ' Compute group rather than in a menu.
        Me.CheckBoxOption = New CheckBox With {.Name = "CheckBoxOption", .Text = "Option", .CommandName = "SetResetOption"}
        Me.CheckBoxTotalUnit = New CheckBox With {.Name = "CheckBoxTotalUnit", .Text = "Total Unit", .CommandName = "SetUnitTotal"}
        Me.CheckBoxForced = New CheckBox With {.Name = "CheckBoxForced", .Text = "Forced", .CommandName = "SetResetForced"}
        ' ButtonRefreshData runs Refresh, the same command name as PanelRefreshButton in the
        ' status bar, so the ribbon and the status bar reach one command.
        Me.ButtonRefreshData = New Elegant.Ui.Button With {.Name = "ButtonRefreshData", .Text = "Refresh Data", .CommandName = "Refresh"}
        Me.ButtonComputeAll = New Button With {.Name = "ButtonComputeAll", .Text = "Compute All", .CommandName = "ComputeAll"}
        Me.ButtonComputeCosts = New Button With {.Name = "ButtonComputeCosts", .Text = "Compute Costs", .CommandName = "ComputeCosts"}
        Me.ButtonRemoveForcedInBoq = New Button With {.Name = "ButtonRemoveForcedInBoq", .Text = "Remove Forced In Boq", .CommandName = "RemoveForcedInBoq"}
        Me.ButtonRemoveForcedInDetails = New Button With {.Name = "ButtonRemoveForcedInDetails", .Text = "Remove Forced In Details", .CommandName = "RemoveForcedInDetails"}
        Me.Separator42 = New Separator With {.Name = "Separator42"}
        ' DropDownForceAllSellingPrices carries its own command, ForceAllSellingPrices, and is
        ' nested inside PopupMenu9. That gives a cascade whose three entries use that same name
        ' with a suffix: ForceAllSellingPricesWBS, ForceAllSellingPricesIncidence and
        ' ForceAllSellingPricesMinutes.
        Me.DropDownForceAllSellingPrices = New Elegant.Ui.DropDown With {.Name = "DropDownForceAllSellingPrices", .Text = "Force All Selling Prices", .CommandName = "ForceAllSellingPrices"}
        Me.PopupMenu45 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu45"}
        Me.Separator43 = New Separator With {.Name = "Separator43"}
        Me.ButtonRemoveAllOptions = New Button With {.Name = "ButtonRemoveAllOptions", .Text = "Remove All Options", .CommandName = "RemoveAllOptions"}
        Me.ButtonForcePricesInWBS = New Elegant.Ui.Button With {.Name = "ButtonForcePricesInWBS", .Text = "Force Prices In WBS", .CommandName = "ForceAllSellingPricesWBS"}
        Me.ButtonForceIncidenceAtWBS = New Elegant.Ui.Button With {.Name = "ButtonForceIncidenceAtWBS", .Text = "Force Incidence At WBS", .CommandName = "ForceAllSellingPricesIncidence"}
        Me.ButtonForcePricesInMinutes = New Elegant.Ui.Button With {.Name = "ButtonForcePricesInMinutes", .Text = "Force Prices In Minutes", .CommandName = "ForceAllSellingPricesMinutes"}
        ' Three controls carry Undo (DropDownUndo, UndoButton and ButtonUndo1) and three carry
        ' Redo (DropDownRedo, Button122 and ButtonUndo2). Whatever their field names suggest,
        ' ButtonUndo2 is a Redo button by both caption and command.
        Me.DropDownUndo = New SplitButton With {.Name = "DropDownUndo", .Text = "Undo", .CommandName = "Undo"}
        Me.UndoMenu = New PopupMenu(Me.components) With {.Name = "UndoMenu"}
        Me.DropDownRedo = New SplitButton With {.Name = "DropDownRedo", .Text = "Redo", .CommandName = "Redo"}
        Me.RedoMenu = New PopupMenu(Me.components) With {.Name = "RedoMenu"}
        Me.UndoButton = New Button With {.Name = "UndoButton", .Text = "Undo", .CommandName = "Undo"}
        Me.Button122 = New Button With {.Name = "Button122", .Text = "Redo", .CommandName = "Redo"}
        Me.ButtonUndo1 = New Button With {.Name = "ButtonUndo1", .Text = "Undo 1", .CommandName = "Undo"}
        Me.ButtonUndo2 = New Button With {.Name = "ButtonUndo2", .Text = "Redo", .CommandName = "Redo"}
        ' ButtonShortSave carries Save, as do BackstageViewButtonSave and
        ' SaveOfApplicationMenuButton, so all three lead to one command.
        Me.ButtonShortSave = New Button With {.Name = "ButtonShortSave", .Text = "Save", .CommandName = "Save"}

        ' The wiring pass starts here. Every control above already exists, so the popups can be
        ' handed to their drop-downs and items to their menus in any order within this block. The
        ' order of each array, however, fixes the order in which entries are held.
        Me.DropDownPaste.Popup = Me.PopupMenuPaste
        ' Items.AddRange takes an array of System.Windows.Forms.Control, which is why separators
        ' and nested DropDowns can sit between buttons in one call. PopupMenuPaste ends up with
        ' five entries, from Paste Cells down to Paste Special.
        Me.PopupMenuPaste.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonPasteCells, Me.ButtonPasteRows, Me.ButtonPasteTaskOrBranchSameLevel,
            Me.ButtonPasteTaskOrBranchNextLevel, Me.ButtonPasteSpecial})
        Me.DropDownCut.Popup = Me.popupMenuCut
        Me.popupMenuCut.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonCutCells, Me.ButtonCutRows, Me.ButtonCutTaskOrBranch})
        Me.DropDownCopy.Popup = Me.PopupMenuCopy
        Me.PopupMenuCopy.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonCopyCells, Me.ButtonCopyRows, Me.ButtonCopyTaskOrBranch})
        ' The Clipboard group itself shows only the three drop-downs and the Format Painter
        ' toggle. The cut, copy and paste variants are reached only by opening a drop-down.
        Me.RibbonGroupGlossary.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownPaste, Me.DropDownCut, Me.DropDownCopy, Me.ToggleButtonFormatPainter})
        ' The group's corner launcher has its own command name, Glossary, separate from the
        ' group's command name RibbonGroupGlossary. The launcher needs both settings: the name
        ' here and the visibility flag on the next line.
        Me.RibbonGroupGlossary.DialogLauncherButtonCommandName = "Glossary"
        Me.RibbonGroupGlossary.DialogLauncherButtonVisible = True
        ' Only the four style toggles go into this strip. Grouping them is purely visual; each
        ' toggle keeps its own command and Tag.
        Me.ButtonGroupBoldItalic.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButtonBold, Me.ToggleButtonItalic, Me.ToggleButtonInderline, Me.ToggleButtonStrikeThrough})
        Me.DropDownBorders.Popup = Me.PopupMenuBorders
        ' PopupMenuBorders ends up with twelve entries: four single borders, a separator, the no,
        ' all and outside borders, a separator, the thick box, a separator, and More Borders.
        Me.PopupMenuBorders.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonBottomBorder, Me.ButtonTopBorder, Me.ButtonLeftBorder, Me.ButtonRightBorder, Me.Separator2,
            Me.ButtonNoBorder, Me.ButtonAllBorders, Me.ButtonOutsideBorders, Me.Separator3, Me.ButtonThickBox,
            Me.Separator4, Me.ButtonMoreBorders})
        ' The borders SplitButton is wrapped alone in ButtonGroupBorders, so it lays out as a
        ' one-item strip next to the other strips of the Font group.
        Me.ButtonGroupBorders.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownBorders})
        Me.ButtonGroupFontFlags.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonSizeMore, Me.ButtonSizeLess, Me.ButtonApplyFonts, Me.ButtonApplyPolice})
        Me.DropDownMarkers.Popup = Me.popupMenuMarkers
        ' PopupMenuMarkers lists the eraser first and then seven colours: blue, red, purple, pink,
        ' orange, yellow and green.
        Me.popupMenuMarkers.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonEraseMarker, Me.ButtonBlueMarker, Me.ButtonRedMarker, Me.ButtonPurpleMarker,
            Me.ButtonPinkMarker, Me.ButtonOrangeMarker, Me.ButtonYellowMarker, Me.ButtonGreenMarker})
        ' ButtonGroupColors keeps each picker beside its own no-fill toggle: the background picker
        ' and No fill, then the font picker and Automatic, then the marker split button last.
        Me.ButtonGroupColors.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownPaintBackGround, Me.ToggleButtonBackgroundNoFill, Me.DropDownFontColor,
            Me.ToggleButtonForegroundNoFill, Me.DropDownMarkers})
        ' The Font group receives six entries: the font and size combos, then the four button
        ' strips. The launcher configured next uses FontLauncher, which again differs from the
        ' group's command name.
        Me.RibbonGroupFont.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ComboBoxFont, Me.ComboBoxFontSize, Me.ButtonGroupBoldItalic, Me.ButtonGroupBorders,
            Me.ButtonGroupFontFlags, Me.ButtonGroupColors})
        Me.RibbonGroupFont.DialogLauncherButtonCommandName = "FontLauncher"
        Me.RibbonGroupFont.DialogLauncherButtonVisible = True
        Me.DropDownCenterAndMerge.Popup = Me.popupMenuMerge
        Me.popupMenuMerge.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonMergeAndCenter, Me.ButtonCenterAcross, Me.ButtonMergeCells, Me.ButtonUnmergeCells})
        Me.ButtonGroupHalign.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButtonAlignLeft, Me.ToggleButtonAlignCenter, Me.ToggleButtonAlignRight,
            Me.ToggleButtonAlignJustify})
        ' The Alignment group holds just two entries: the merge split button and the four-toggle
        ' alignment strip. Its launcher, set on the next two lines, uses AlignmentLauncher.
        Me.RibbonGroupAlignment.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownCenterAndMerge, Me.ButtonGroupHalign})
        Me.RibbonGroupAlignment.DialogLauncherButtonCommandName = "AlignmentLauncher"
        Me.RibbonGroupAlignment.DialogLauncherButtonVisible = True
        Me.DropDownGoto.Popup = Me.PopupMenuGoto
        Me.PopupMenuGoto.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonGotoCellReference, Me.ButtonGotoTask, Me.ButtonGotoBookmark, Me.ButtonGotoParentTask})
        Me.DropDownFind.Popup = Me.PopupMenuFind
        Me.PopupMenuFind.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonFind, Me.ButtonReplace})
        Me.SplitButtonListBookmark.Popup = Me.popupMenuBookmarks
        Me.popupMenuBookmarks.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonAddBookmark, Me.ButtonListBookmark})
        Me.DropDownTasks.Popup = Me.popupMenuTasks
        Me.popupMenuTasks.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonExpandAll, Me.ButtonCollapseBranches})
        Me.DropDownNumbers.Popup = Me.PopupMenuNumbering
        Me.PopupMenuNumbering.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonNumberCurrentBranch, Me.ButtonNumberEntireEstimate, Me.ButtonNumberingRules})
        ' The Navigate group holds five entries in the order Go To, Find, Bookmarks, Tasks and
        ' Numbering. Every action under Go To and Numbering is one click deeper, inside a menu.
        Me.RibbonGroupNavigate.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownGoto, Me.DropDownFind, Me.SplitButtonListBookmark, Me.DropDownTasks, Me.DropDownNumbers})
        Me.DropDownSelection.Popup = Me.PopupMenu12
        Me.PopupMenu12.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonEditSelection, Me.ButtonAdjustQuantities, Me.ButtonSelectAll, Me.ButtonInverseSelection})
        Me.DropDownInsert.Popup = Me.PopupMenuInsert
        ' PopupMenuInsert takes fourteen entries. Six act on the sheet (cells, two row positions,
        ' first row, columns and sheet), five act on tasks and the Gantt chart, one is the
        ' hyperlink, and two separators mark the runs.
        Me.PopupMenuInsert.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonInsertCells, Me.ButtonInsertRowBefore, Me.ButtonInsertRowAfter, Me.ButtonInsertFirstRow,
            Me.ButtonInsertColumns, Me.ButtonInsertSheet, Me.Separator7, Me.ButtonInsertTask,
            Me.ButtonInsertSubTask, Me.ButtonInsertParent, Me.ButtonInsertTaskInGantt,
            Me.ButtonInsertGroupInGantt, Me.Separator115, Me.ButtonInsertHyperlink})
        Me.DropDownDelete.Popup = Me.PopupMenuDelete
        ' PopupMenuDelete takes thirteen entries. Five are deletions of cells, rows, columns,
        ' sheet and parent; three are clearing entries; three act on tasks, the Gantt chart and
        ' hyperlinks; two separators divide these runs.
        Me.PopupMenuDelete.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonDeleteCells, Me.ButtonDeleteRows, Me.ButtonDeleteColumns, Me.ButtonDeleteSheet,
            Me.ButtonDeleteParent, Me.Separator1, Me.ButtonClearCellsContent, Me.ButtonClearAll,
            Me.ButtonDeleteWhereQuantityIsNull, Me.Separator5, Me.ButtonDeleteTaskOrBranch,
            Me.ButtonDeleteInGantt, Me.ButtonDeleteHyperlink})
        Me.DropDownHideRows.Popup = Me.PopupMenu16
        ' The hide and unhide menu lists the three hides first and then the three unhides, each
        ' run in the same order: rows, columns, sheet.
        Me.PopupMenu16.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonHideRows, Me.ButtonHideColumns, Me.ButtonHideSheet, Me.ButtonUnhideRows,
            Me.ButtonUnhideColumns, Me.ButtonUnhideSheet})
        Me.DropDownVisibleArea.Popup = Me.PopupMenu48
        Me.PopupMenu48.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonSetVisibleArea, Me.ButtonEraseVisibleArea})
        Me.DropDownFormat.Popup = Me.PopupMenuFormatCells
        ' PopupMenuFormatCells places the two nested DropDowns, hide/unhide and visible area,
        ' between Separator25 and Separator26. Opening Format therefore shows the size entries
        ' first, then the two cascades, then the sheet commands, then lock and format; fifteen
        ' entries in all.
        Me.PopupMenuFormatCells.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonRowHeight, Me.ButtonAutofitRowHeight, Me.ButtonColumnWidth, Me.ButtonAutofitColumnWidth,
            Me.ButtonDefaultWidth, Me.Separator25, Me.DropDownHideRows, Me.DropDownVisibleArea, Me.Separator26,
            Me.ButtonRenameSheet, Me.ButtonMoveSheet, Me.Separator27, Me.ToggleButtonLockUnlockCells,
            Me.ButtonFormatCells, Me.ButtonConditionalFormat})
        ' The Cells group shows only its four drop-downs, so every selection, insert, delete and
        ' format command on this side of the tab is at least one click deep.
        Me.RibbonGroupCells.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownSelection, Me.DropDownInsert, Me.DropDownDelete, Me.DropDownFormat})
        Me.DropDownCompute.Popup = Me.PopupMenu2
        Me.PopupMenu2.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonComputeAll, Me.ButtonComputeCosts})
        Me.DropDownForceAllSellingPrices.Popup = Me.PopupMenu45
        Me.PopupMenu45.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonForcePricesInWBS, Me.ButtonForceIncidenceAtWBS, Me.ButtonForcePricesInMinutes})
        Me.DropDownRemoveForcedValues.Popup = Me.PopupMenu9
        ' PopupMenu9 holds two forced-value removals, Separator42, the nested force-prices
        ' DropDown, Separator43 and Remove All Options: six entries, one of which opens a further
        ' menu.
        Me.PopupMenu9.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonRemoveForcedInBoq, Me.ButtonRemoveForcedInDetails, Me.Separator42,
            Me.DropDownForceAllSellingPrices, Me.Separator43, Me.ButtonRemoveAllOptions})
        ' The Compute group receives six entries: the compute split button, the forced-values
        ' drop-down, the three check boxes and Refresh Data.
        Me.RibbonGroupCompute.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownCompute, Me.DropDownRemoveForcedValues, Me.CheckBoxOption, Me.CheckBoxTotalUnit,
            Me.CheckBoxForced, Me.ButtonRefreshData})
        ' RibbonGroupHidden is filled and added to HomeTab like any other group. Its seven
        ' controls therefore exist in the ribbon tree with their Undo, Redo and Save command
        ' names, and only the group's visibility keeps them off the tab.
        Me.RibbonGroupHidden.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownUndo, Me.DropDownRedo, Me.UndoButton, Me.Button122, Me.ButtonUndo1, Me.ButtonUndo2,
            Me.ButtonShortSave})
        ' The groups are added to the tab only after each one is complete, in the order Clipboard,
        ' Font, Alignment, Navigate, Cells, Compute and the hidden group.
        Me.HomeTab.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.RibbonGroupGlossary, Me.RibbonGroupFont, Me.RibbonGroupAlignment, Me.RibbonGroupNavigate,
            Me.RibbonGroupCells, Me.RibbonGroupCompute, Me.RibbonGroupHidden})
        ' The group is hidden only after it has been added. SetBlankImages later walks Controls
        ' collections without looking at Visible, so the hidden group's controls still get their
        ' blank images.
        Me.RibbonGroupHidden.Visible = False
    End Sub

    ''' <summary>The Data tab: databases, Microsoft Excel and Word exchanges, data edit and filtering.</summary>
    Private Sub InitializeDataTab()
        ' The Data tab uses the same two-pass layout as the Home tab: all controls are created
        ' first, then popups are attached and the five groups are filled.
        Me.DataTab = New RibbonTabPage With {.Name = "DataTab", .Text = "Data"}
        Me.RibbonGroupDatabases = New RibbonGroup With {.Name = "RibbonGroupDatabases", .Text = "Databases", .CommandName = "RibbonGroupDatabases"}
        Me.RibbonGroupMicrosoftExcel = New RibbonGroup With {.Name = "RibbonGroupMicrosoftExcel", .Text = "Microsoft Excel", .CommandName = "RibbonGroupMicrosoftExcel"}
        Me.RibbonGroupMicrosoftWord = New RibbonGroup With {.Name = "RibbonGroupMicrosoftWord", .Text = "Microsoft Word", .CommandName = "RibbonGroupMicrosoftWord"}
        ' RibbonGroupDataEdit is the only group on this tab without a command name.
        ' RibbonGroupFiltering's command name is Filtering, not a copy of its field name.
        Me.RibbonGroupDataEdit = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupDataEdit", .Text = "Data Edit"}
        Me.RibbonGroupFiltering = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupFiltering", .Text = "Filtering", .CommandName = "Filtering"}
        ' DropDownOpenDatabases is a SplitButton whose main part runs OpenChoiceDatabases. Its
        ' arrow opens a twelve-entry menu of database, web update and rebate commands split by two
        ' separators.
        Me.DropDownOpenDatabases = New Elegant.Ui.SplitButton With {.Name = "DropDownOpenDatabases", .Text = "Open Databases", .CommandName = "OpenChoiceDatabases"}
        Me.PopupMenuDatabases = New PopupMenu(Me.components) With {.Name = "PopupMenuDatabases"}
        ' OpenSourceOfRowButton2 and ButtonOpenSourceOfRow both carry OpenSourceOfRow. One stands
        ' directly in the Databases group and the other sits inside the split button's menu, so
        ' the command is reachable from both places.
        Me.OpenSourceOfRowButton2 = New Elegant.Ui.Button With {.Name = "OpenSourceOfRowButton2", .Text = "Open Source Of Row", .CommandName = "OpenSourceOfRow"}
        Me.ButtonRecordArticles = New Button With {.Name = "ButtonRecordArticles", .Text = "Record Articles", .CommandName = "RecordArticles"}
        Me.ButtonUpdateArticles = New Button With {.Name = "ButtonUpdateArticles", .Text = "Update Articles", .CommandName = "UpdateArticles"}
        Me.ButtonUpdateRows = New Button With {.Name = "ButtonUpdateRows", .Text = "Update Rows", .CommandName = "UpdateRows"}
        Me.ButtonRecordSet = New Button With {.Name = "ButtonRecordSet", .Text = "Record Set", .CommandName = "RecordSet"}
        Me.ButtonUpdateSet = New Button With {.Name = "ButtonUpdateSet", .Text = "Update Set", .CommandName = "UpdateSet"}
        ' DropDownInsertReference is a SplitButton. Its main part carries DropDownInsertReference,
        ' while the first menu entry carries InsertReference, so the two parts do not run the same
        ' command.
        Me.DropDownInsertReference = New SplitButton With {.Name = "DropDownInsertReference", .Text = "Insert Reference", .CommandName = "DropDownInsertReference"}
        Me.PopupMenuInsertReference = New PopupMenu(Me.components) With {.Name = "PopupMenuInsertReference"}
        Me.ButtonOpenFavoriteDatabase = New Elegant.Ui.Button With {.Name = "ButtonOpenFavoriteDatabase", .Text = "Open Favorite Database", .CommandName = "OpenFavoriteDatabase"}
        ' ButtonOpenFavoriteDatabase runs OpenFavoriteDatabase, while ButtonFavoriteDatabase runs
        ' FavoriteDatabases, with a plural s. The two names are easy to confuse when matching
        ' buttons to commands.
        Me.ButtonFavoriteDatabase = New Elegant.Ui.Button With {.Name = "ButtonFavoriteDatabase", .Text = "Favorite Database", .CommandName = "FavoriteDatabases"}
        Me.ButtonOpenAllDatabase = New Elegant.Ui.Button With {.Name = "ButtonOpenAllDatabase", .Text = "Open All Database", .CommandName = "OpenAllDatabases"}
        ' ButtonManagementPaths is captioned Databases Paths and runs OpenDatabasePaths; neither
        ' text matches its field name.
        Me.ButtonManagementPaths = New Elegant.Ui.Button With {.Name = "ButtonManagementPaths", .Text = "Databases Paths", .CommandName = "OpenDatabasePaths"}
        Me.Separator13 = New Separator With {.Name = "Separator13"}
        Me.ButtonOpenSourceOfRow = New Button With {.Name = "ButtonOpenSourceOfRow", .Text = "Open Source Of Row", .CommandName = "OpenSourceOfRow"}
        Me.ButtonUpdateOverTheWeb = New Button With {.Name = "ButtonUpdateOverTheWeb", .Text = "Update Over The Web", .CommandName = "UpdateOverTheWeb"}
        Me.ButtonSetRemoteSite = New Button With {.Name = "ButtonSetRemoteSite", .Text = "Set Remote Site", .CommandName = "SetRemoteSite"}
        Me.Separator14 = New Separator With {.Name = "Separator14"}
        Me.ButtonOpenDiscountsList = New Button With {.Name = "ButtonOpenDiscountsList", .Text = "Open Discounts List", .CommandName = "OpenDiscountsList"}
        Me.ButtonSetRebatesContext = New Button With {.Name = "ButtonSetRebatesContext", .Text = "Set Rebates Context", .CommandName = "SetRebatesContext"}
        ' ToggleButtonUseExternalRebates is the only toggle in the databases menu, so its pressed
        ' state is what shows whether external rebates are in use.
        Me.ToggleButtonUseExternalRebates = New ToggleButton With {.Name = "ToggleButtonUseExternalRebates", .Text = "Use External Rebates", .CommandName = "UseExternalRebates"}
        Me.ButtonInsertReference = New Button With {.Name = "ButtonInsertReference", .Text = "Insert Reference", .CommandName = "InsertReference"}
        ' ButtonInsertReferencePrefix runs InsertReferenceUsingAPrefix, a longer name than either
        ' its field or its caption.
        Me.ButtonInsertReferencePrefix = New Button With {.Name = "ButtonInsertReferencePrefix", .Text = "Insert Reference Prefix", .CommandName = "InsertReferenceUsingAPrefix"}
        Me.ButtonInsertReferenceFromEstimate = New Button With {.Name = "ButtonInsertReferenceFromEstimate", .Text = "Insert Reference From Estimate", .CommandName = "InsertReferenceFromEstimate"}
        Me.Separator15 = New Separator With {.Name = "Separator15"}
        Me.ButtonSetPrefixDefinitions = New Button With {.Name = "ButtonSetPrefixDefinitions", .Text = "Set Prefix Definitions", .CommandName = "SetPrefixDefinitions"}
        ' DropDownExcel opens the export, import and in-row workbook entries.
        ' SplitButtonCreateWorkbook, created next, runs CreateWorkbook from its main part, and its
        ' arrow lists the three create variants for the WBS, minutes and row workbooks.
        Me.DropDownExcel = New DropDown With {.Name = "DropDownExcel", .Text = "Excel", .CommandName = "DropDownExcel"}
        Me.PopupMenuExcel = New PopupMenu(Me.components) With {.Name = "PopupMenuExcel"}
        Me.SplitButtonCreateWorkbook = New SplitButton With {.Name = "SplitButtonCreateWorkbook", .Text = "Create Workbook", .CommandName = "CreateWorkbook"}
        Me.PopupMenu47 = New PopupMenu(Me.components) With {.Name = "PopupMenu47"}
        Me.ButtonExportToExcel = New Button With {.Name = "ButtonExportToExcel", .Text = "Export To Excel", .CommandName = "ExportToExcel"}
        ' The three export variants build their command names on ExportToExcel:
        ' ExportToExcelComplete, ExportToExcelWithFormulas and ExportToExcelFormulas.
        Me.ButtonExportCompleteWorkbook = New Elegant.Ui.Button With {.Name = "ButtonExportCompleteWorkbook", .Text = "Export Complete Workbook", .CommandName = "ExportToExcelComplete"}
        Me.ButtonExportWithFormulas = New Elegant.Ui.Button With {.Name = "ButtonExportWithFormulas", .Text = "Export With Formulas", .CommandName = "ExportToExcelWithFormulas"}
        Me.ButtonExportFormulas = New Elegant.Ui.Button With {.Name = "ButtonExportFormulas", .Text = "Export Formulas", .CommandName = "ExportToExcelFormulas"}
        Me.Separator16 = New Separator With {.Name = "Separator16"}
        Me.ButtonImportFromExcel = New Button With {.Name = "ButtonImportFromExcel", .Text = "Import From Excel", .CommandName = "ImportFromExcel"}
        ' ButtonUpdateFromExcel is bound to ReImportFromExcel, so the update action is the
        ' re-import command, not a command named after its caption.
        Me.ButtonUpdateFromExcel = New Button With {.Name = "ButtonUpdateFromExcel", .Text = "Update From Excel", .CommandName = "ReImportFromExcel"}
        Me.ButtonFileConverters = New Button With {.Name = "ButtonFileConverters", .Text = "File Converters", .CommandName = "FileConverters"}
        Me.Separator17 = New Separator With {.Name = "Separator17"}
        Me.ButtonEditInRowWorkbook = New Button With {.Name = "ButtonEditInRowWorkbook", .Text = "Edit In Row Workbook", .CommandName = "EditInRowWorkbook"}
        ' DeleteInRowWorkbook is a Button whose field has no Button prefix; its Name and command
        ' name are the same text.
        Me.DeleteInRowWorkbook = New Button With {.Name = "DeleteInRowWorkbook", .Text = "Delete In Row Workbook", .CommandName = "DeleteInRowWorkbook"}
        Me.ButtonCreateInWBSWorkbook = New Button With {.Name = "ButtonCreateInWBSWorkbook", .Text = "Create In WBS Workbook", .CommandName = "CreateInWBSWorkbook"}
        Me.ButtonCreateInMinutesWorkbook = New Button With {.Name = "ButtonCreateInMinutesWorkbook", .Text = "Create In Minutes Workbook", .CommandName = "CreateInMinutesWorkbook"}
        Me.ButtonCreateInRowWorkbook = New Button With {.Name = "ButtonCreateInRowWorkbook", .Text = "Create In Row Workbook", .CommandName = "CreateInRowWorkbook"}
        ' DropDownWord opens the technical and in-row document commands. DropDownInRowDocument has
        ' no command name and only cascades to import and export. The two external-document
        ' buttons stand directly in the group.
        Me.DropDownWord = New DropDown With {.Name = "DropDownWord", .Text = "Word", .CommandName = "DropDownWord"}
        Me.PopupMenuDocuments = New PopupMenu(Me.components) With {.Name = "PopupMenuDocuments"}
        Me.DropDownInRowDocument = New Elegant.Ui.DropDown With {.Name = "DropDownInRowDocument", .Text = "Document In Row"}
        Me.PopupMenu49 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu49"}
        Me.ButtonExternalDocument = New Elegant.Ui.Button With {.Name = "ButtonExternalDocument", .Text = "External Document", .CommandName = "EditExternalDocument"}
        Me.ButtonCreateExternalDocument = New Elegant.Ui.Button With {.Name = "ButtonCreateExternalDocument", .Text = "Create External Document", .CommandName = "CreateExternalDocument"}
        Me.ButtonShowTechnicalDocument = New Button With {.Name = "ButtonShowTechnicalDocument", .Text = "Show Technical Document", .CommandName = "ShowTechnicalDocument"}
        ' The field keeps the spelling ButtonRefereshTechnicalDocument, while its caption and
        ' command are spelled RefreshTechnicalDocument.
        Me.ButtonRefereshTechnicalDocument = New Button With {.Name = "ButtonRefereshTechnicalDocument", .Text = "Refresh Technical Document", .CommandName = "RefreshTechnicalDocument"}
        Me.ButtonNewTechnicalDocument = New Button With {.Name = "ButtonNewTechnicalDocument", .Text = "New Technical Document", .CommandName = "NewTechnicalDocument"}
        Me.Separator23 = New Separator With {.Name = "Separator23"}
        Me.ButtonCreateInRowDocument = New Button With {.Name = "ButtonCreateInRowDocument", .Text = "Create In Row Document", .CommandName = "CreateInRowDocument"}
        Me.ButtonEditInRowDocument = New Button With {.Name = "ButtonEditInRowDocument", .Text = "Edit In Row Document", .CommandName = "EditInRowDocument"}
        Me.ButtonDeleteInRowDocument = New Button With {.Name = "ButtonDeleteInRowDocument", .Text = "Delete In Row Document", .CommandName = "DeleteInRowDocument"}
        Me.ButtonImportDocument = New Elegant.Ui.Button With {.Name = "ButtonImportDocument", .Text = "Import Document", .CommandName = "ImportInRowDocument"}
        Me.ButtonExportDocument = New Elegant.Ui.Button With {.Name = "ButtonExportDocument", .Text = "Export Document", .CommandName = "ExportInRowDocument"}
        ' ToggleButtonDataEditEdit keeps the edit state pressed. The new and delete entries next
        ' to it are plain buttons that act once.
        Me.ToggleButtonDataEditEdit = New ToggleButton With {.Name = "ToggleButtonDataEditEdit", .Text = "Data Edit Edit", .CommandName = "DataEditEdit"}
        Me.ButtonDataEditNew = New Elegant.Ui.Button With {.Name = "ButtonDataEditNew", .Text = "Data Edit New", .CommandName = "DataEditNew"}
        Me.ButtonDataEditDelete = New Elegant.Ui.Button With {.Name = "ButtonDataEditDelete", .Text = "Data Edit Delete", .CommandName = "DataEditDelete"}
        Me.ButtonCreateEstimateMgt = New Elegant.Ui.Button With {.Name = "ButtonCreateEstimateMgt", .Text = "Create Estimate Mgt", .CommandName = "CreateEstimateMgt"}
        Me.ButtonLinkEstimateMgt = New Elegant.Ui.Button With {.Name = "ButtonLinkEstimateMgt", .Text = "Link Estimate Mgt", .CommandName = "LinkEstimateMgt"}
        Me.ButtonOpenEstimateMgt = New Elegant.Ui.Button With {.Name = "ButtonOpenEstimateMgt", .Text = "Open Estimate Mgt", .CommandName = "OpenEstimateMgt"}
        Me.ButtonEditUnderExcel = New Elegant.Ui.Button With {.Name = "ButtonEditUnderExcel", .Text = "Edit Under Excel", .CommandName = "EditUnderExcel"}
        ' The Filtering group runs in this order: apply and display all, then ComboBoxFilterMgt
        ' bound to ManagementFilters with its add and delete buttons, then Refresh List last.
        Me.ButtonApplyFilter = New Elegant.Ui.Button With {.Name = "ButtonApplyFilter", .Text = "Apply Filter", .CommandName = "ApplyFilter"}
        Me.ButtonDisplayAll = New Elegant.Ui.Button With {.Name = "ButtonDisplayAll", .Text = "Display All", .CommandName = "DisplayAll"}
        Me.ComboBoxFilterMgt = New ComboBox With {.Name = "ComboBoxFilterMgt", .Text = "Filter Mgt", .CommandName = "ManagementFilters"}
        Me.ButtonAddFilterMgt = New Elegant.Ui.Button With {.Name = "ButtonAddFilterMgt", .Text = "Add Filter Mgt", .CommandName = "AddFilterMgt"}
        Me.ButtonDeleteFilterMgt = New Elegant.Ui.Button With {.Name = "ButtonDeleteFilterMgt", .Text = "Delete Filter Mgt", .CommandName = "DeleteFilterMgt"}
        Me.ButtonRefreshList = New Elegant.Ui.Button With {.Name = "ButtonRefreshList", .Text = "Refresh List", .CommandName = "RefreshList"}

        Me.DropDownOpenDatabases.Popup = Me.PopupMenuDatabases
        Me.PopupMenuDatabases.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonOpenFavoriteDatabase, Me.ButtonFavoriteDatabase, Me.ButtonOpenAllDatabase,
            Me.ButtonManagementPaths, Me.Separator13, Me.ButtonOpenSourceOfRow, Me.ButtonUpdateOverTheWeb,
            Me.ButtonSetRemoteSite, Me.Separator14, Me.ButtonOpenDiscountsList, Me.ButtonSetRebatesContext,
            Me.ToggleButtonUseExternalRebates})
        Me.DropDownInsertReference.Popup = Me.PopupMenuInsertReference
        Me.PopupMenuInsertReference.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonInsertReference, Me.ButtonInsertReferencePrefix, Me.ButtonInsertReferenceFromEstimate,
            Me.Separator15, Me.ButtonSetPrefixDefinitions})
        ' The Databases group holds eight entries, with the open-databases split button first and
        ' the insert-reference split button last.
        Me.RibbonGroupDatabases.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownOpenDatabases, Me.OpenSourceOfRowButton2, Me.ButtonRecordArticles,
            Me.ButtonUpdateArticles, Me.ButtonUpdateRows, Me.ButtonRecordSet, Me.ButtonUpdateSet,
            Me.DropDownInsertReference})
        Me.DropDownExcel.Popup = Me.PopupMenuExcel
        ' PopupMenuExcel ends up with eleven entries: four exports, Separator16, three import and
        ' converter entries, Separator17, then the two in-row workbook entries.
        Me.PopupMenuExcel.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonExportToExcel, Me.ButtonExportCompleteWorkbook, Me.ButtonExportWithFormulas,
            Me.ButtonExportFormulas, Me.Separator16, Me.ButtonImportFromExcel, Me.ButtonUpdateFromExcel,
            Me.ButtonFileConverters, Me.Separator17, Me.ButtonEditInRowWorkbook, Me.DeleteInRowWorkbook})
        Me.SplitButtonCreateWorkbook.Popup = Me.PopupMenu47
        Me.PopupMenu47.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonCreateInWBSWorkbook, Me.ButtonCreateInMinutesWorkbook, Me.ButtonCreateInRowWorkbook})
        ' Only two controls go into this group; every other spreadsheet command is reached through
        ' their menus.
        Me.RibbonGroupMicrosoftExcel.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownExcel, Me.SplitButtonCreateWorkbook})
        Me.DropDownWord.Popup = Me.PopupMenuDocuments
        ' PopupMenuDocuments holds seven entries: three technical-document entries, Separator23,
        ' then create, edit and delete for the in-row document.
        Me.PopupMenuDocuments.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonShowTechnicalDocument, Me.ButtonRefereshTechnicalDocument, Me.ButtonNewTechnicalDocument,
            Me.Separator23, Me.ButtonCreateInRowDocument, Me.ButtonEditInRowDocument,
            Me.ButtonDeleteInRowDocument})
        Me.DropDownInRowDocument.Popup = Me.PopupMenu49
        Me.PopupMenu49.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonImportDocument, Me.ButtonExportDocument})
        Me.RibbonGroupMicrosoftWord.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownWord, Me.DropDownInRowDocument, Me.ButtonExternalDocument,
            Me.ButtonCreateExternalDocument})
        Me.RibbonGroupDataEdit.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButtonDataEditEdit, Me.ButtonDataEditNew, Me.ButtonDataEditDelete,
            Me.ButtonCreateEstimateMgt, Me.ButtonLinkEstimateMgt, Me.ButtonOpenEstimateMgt,
            Me.ButtonEditUnderExcel})
        Me.RibbonGroupFiltering.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonApplyFilter, Me.ButtonDisplayAll, Me.ComboBoxFilterMgt, Me.ButtonAddFilterMgt,
            Me.ButtonDeleteFilterMgt, Me.ButtonRefreshList})
        ' The five groups are added in the order Databases, spreadsheet, word processor, Data Edit
        ' and Filtering.
        Me.DataTab.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.RibbonGroupDatabases, Me.RibbonGroupMicrosoftExcel, Me.RibbonGroupMicrosoftWord,
            Me.RibbonGroupDataEdit, Me.RibbonGroupFiltering})
    End Sub

    ''' <summary>The View tab: what the sheets show, summaries, progress, windows and nomenclatures.</summary>
    Private Sub InitializeViewTab()
        ' The View tab follows the same two-pass layout. Its Show group gathers display toggles in
        ' one popup, its window group carries layout Tags, and its Nomenclatures group is made
        ' almost entirely of combo boxes.
        Me.ViewTab = New RibbonTabPage With {.Name = "ViewTab", .Text = "View"}
        Me.RibbonGroupShow = New RibbonGroup With {.Name = "RibbonGroupShow", .Text = "Show", .CommandName = "RibbonGroupShow"}
        Me.RibbonGroupSummarize = New RibbonGroup With {.Name = "RibbonGroupSummarize", .Text = "Summarize", .CommandName = "RibbonGroupSummarize"}
        Me.RibbonGroupProgress = New RibbonGroup With {.Name = "RibbonGroupProgress", .Text = "Progress", .CommandName = "RibbonGroupProgress"}
        Me.RibbonGroupWindows = New RibbonGroup With {.Name = "RibbonGroupWindows", .Text = "Windows", .CommandName = "RibbonGroupWindows"}
        Me.RibbonGroupNomenclatures = New RibbonGroup With {.Name = "RibbonGroupNomenclatures", .Text = "Nomenclatures", .CommandName = "RibbonGroupNomenclatures"}
        ' DropDownShowHideFlags collects the display toggles. Because each one keeps its pressed
        ' state, the open popup shows which display flags are currently on.
        Me.DropDownShowHideFlags = New DropDown With {.Name = "DropDownShowHideFlags", .Text = "Show or Hide", .CommandName = "DropDownShowHideFlags"}
        Me.PopupMenu14 = New PopupMenu(Me.components) With {.Name = "PopupMenu14"}
        Me.ButtonBoQSpacing = New Button With {.Name = "ButtonBoQSpacing", .Text = "Bo Q Spacing", .CommandName = "BoQSpacing"}
        Me.ButtonSetDetails = New Elegant.Ui.Button With {.Name = "ButtonSetDetails", .Text = "Set Details", .CommandName = "SetDetails"}
        ' ShowContextualTabsCheckBox has no command name, so the name binding does not attach it
        ' to a command. It sits directly in the Show group.
        Me.ShowContextualTabsCheckBox = New CheckBox With {.Name = "ShowContextualTabsCheckBox", .Text = "Show Contextual Tabs"}
        Me.ToggleButtonGridlines = New ToggleButton With {.Name = "ToggleButtonGridlines", .Text = "Gridlines", .CommandName = "Gridlines"}
        Me.ToggleButtonHeaders = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonHeaders", .Text = "Headers", .CommandName = "Headers"}
        Me.ToggleButtonFormulaBar = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonFormulaBar", .Text = "Formula Bar", .CommandName = "FormulaBar"}
        Me.Separator51 = New Separator With {.Name = "Separator51"}
        ' ToggleButtonShowFirstRow runs ShowFirstRows, in the plural, while its caption says Show
        ' First Row.
        Me.ToggleButtonShowAllRows = New ToggleButton With {.Name = "ToggleButtonShowAllRows", .Text = "Show All Rows", .CommandName = "ShowAllRows"}
        Me.ToggleButtonShowFirstRow = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonShowFirstRow", .Text = "Show First Row", .CommandName = "ShowFirstRows"}
        Me.ToggleButtonShowTotalRows = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonShowTotalRows", .Text = "Show Total Rows", .CommandName = "ShowTotalRows"}
        Me.ToggleButtonGroupDetails = New ToggleButton With {.Name = "ToggleButtonGroupDetails", .Text = "Group Details", .CommandName = "GroupDetails"}
        Me.ToggleButtonNullQuantityRows = New ToggleButton With {.Name = "ToggleButtonNullQuantityRows", .Text = "Null Quantity Rows", .CommandName = "NullQuantityRows"}
        Me.ToggleButtonShowDescription = New ToggleButton With {.Name = "ToggleButtonShowDescription", .Text = "Show Description", .CommandName = "ShowDescription"}
        Me.ToggleButtonShowColorMarks = New ToggleButton With {.Name = "ToggleButtonShowColorMarks", .Text = "Show Color Marks", .CommandName = "ShowColorMarks"}
        Me.ToggleButtonShowBottomView = New ToggleButton With {.Name = "ToggleButtonShowBottomView", .Text = "Show Bottom View", .CommandName = "ShowBottomView"}
        Me.Separator52 = New Separator With {.Name = "Separator52"}
        ' ToggleButtonVAT carries ShowVAT. TotalAmountExcludingVAT, created next to it, has no
        ' command name at all.
        Me.ToggleButtonVAT = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonVAT", .Text = "VAT", .CommandName = "ShowVAT"}
        Me.TotalAmountExcludingVAT = New ToggleButton With {.Name = "TotalAmountExcludingVAT", .Text = "Total Amount Excluding VAT"}
        ' DropDownBreakdown holds the selection and whole-estimate breakdowns.
        ' ButtonSummarizeEstimates is not in that menu; it sits beside the drop-down in the group.
        Me.DropDownBreakdown = New DropDown With {.Name = "DropDownBreakdown", .Text = "Breakdown", .CommandName = "DropDownBreakdown"}
        Me.PopupMenuBreakdown = New PopupMenu(Me.components) With {.Name = "PopupMenuBreakdown"}
        Me.ButtonSummarizeEstimates = New Button With {.Name = "ButtonSummarizeEstimates", .Text = "Summarize Estimates", .CommandName = "SummarizeEstimates"}
        Me.ButtonBreakdownSelection = New Button With {.Name = "ButtonBreakdownSelection", .Text = "Breakdown Selection", .CommandName = "BreakdownSelection"}
        Me.ButtonBreakdownEntireEstimate = New Button With {.Name = "ButtonBreakdownEntireEstimate", .Text = "Breakdown Entire Estimate", .CommandName = "BreakdownEntireEstimate"}
        Me.DropDownProgress = New DropDown With {.Name = "DropDownProgress", .Text = "Progress", .CommandName = "DropDownProgress"}
        Me.PopupMenu4 = New PopupMenu(Me.components) With {.Name = "PopupMenu4"}
        ' The two progress commands are SelectProgressVersion and SetProgressPercentOnSelection,
        ' both longer than their field names.
        Me.ButtonSelectVersion = New Button With {.Name = "ButtonSelectVersion", .Text = "Select Version", .CommandName = "SelectProgressVersion"}
        Me.ButtonSetPercentOfSelection = New Button With {.Name = "ButtonSetPercentOfSelection", .Text = "Set Percent Of Selection", .CommandName = "SetProgressPercentOnSelection"}
        Me.DropDownArrangeAll = New DropDown With {.Name = "DropDownArrangeAll", .Text = "Arrange All", .CommandName = "DropDownArrangeAll"}
        Me.PopupMenu15 = New PopupMenu(Me.components) With {.Name = "PopupMenu15"}
        Me.DropDownSwitchWindows = New DropDown With {.Name = "DropDownSwitchWindows", .Text = "Switch Windows", .CommandName = "DropDownSwitchWindows"}
        Me.SwitchWindowsMenu = New PopupMenu(Me.components) With {.Name = "SwitchWindowsMenu"}
        Me.DropDownFreezePanes = New DropDown With {.Name = "DropDownFreezePanes", .Text = "Freeze Panes", .CommandName = "DropDownFreezePanes"}
        Me.PopupMenu10 = New PopupMenu(Me.components) With {.Name = "PopupMenu10"}
        ' Each arrange button has its own command plus a Tag naming a layout: Horizontal,
        ' Vertical, Cascade or ArrangeIcons. Cascade and ArrangeIcons are spelled exactly like
        ' System.Windows.Forms.MdiLayout members, but that enum names its tile layouts
        ' TileHorizontal and TileVertical. The Tags are therefore not a one-to-one copy of the
        ' enum's names.
        Me.ButtonWindowHorizontal = New Button With {.Name = "ButtonWindowHorizontal", .Text = "Window Horizontal", .CommandName = "WindowHorizontal", .Tag = "Horizontal"}
        Me.ButtonWindowVertical = New Button With {.Name = "ButtonWindowVertical", .Text = "Window Vertical", .CommandName = "WindowVertical", .Tag = "Vertical"}
        Me.ButtonWindowCascade = New Button With {.Name = "ButtonWindowCascade", .Text = "Window Cascade", .CommandName = "WindowCascade", .Tag = "Cascade"}
        Me.ButtonWindowArrangeIcons = New Button With {.Name = "ButtonWindowArrangeIcons", .Text = "Window Arrange Icons", .CommandName = "WindowArrangeIcons", .Tag = "ArrangeIcons"}
        ' The three freeze entries end up together in the Freeze Panes popup, each bound to its
        ' own command.
        Me.ButtonFreezePanes = New Button With {.Name = "ButtonFreezePanes", .Text = "Freeze Panes", .CommandName = "FreezePanes"}
        Me.ButtonFreezeTopRows = New Button With {.Name = "ButtonFreezeTopRows", .Text = "Freeze Top Rows", .CommandName = "FreezeTopRows"}
        Me.ButtonFreezeLeftColumns = New Button With {.Name = "ButtonFreezeLeftColumns", .Text = "Freeze Left Columns", .CommandName = "FreezeLeftColumns"}
        ' The Nomenclatures group holds six combo boxes. The field prefixes vary (cmdNomenFilter
        ' is a ComboBox too), and cmbSort2 carries NomenclaturesSortBy.
        Me.cmbNomenGroupBy = New ComboBox With {.Name = "cmbNomenGroupBy", .Text = "Group By", .CommandName = "NomenclaturesGroupBy"}
        Me.cmdNomenFilter = New ComboBox With {.Name = "cmdNomenFilter", .Text = "Filter", .CommandName = "NomenclaturesFilter"}
        Me.cmbNomenMode = New ComboBox With {.Name = "cmbNomenMode", .Text = "Mode", .CommandName = "NomenclaturesMode"}
        Me.cmbSort2 = New Elegant.Ui.ComboBox With {.Name = "cmbSort2", .Text = "Sort By", .CommandName = "NomenclaturesSortBy"}
        Me.cmbNomenTask = New Elegant.Ui.ComboBox With {.Name = "cmbNomenTask", .Text = "Task", .CommandName = "NomenclaturesTask"}
        Me.cmbNomenColor = New Elegant.Ui.ComboBox With {.Name = "cmbNomenColor", .Text = "Colour", .CommandName = "NomenclaturesColor"}
        ' ToggleButtonHatInNomen, bound to HatInNomenclatures, is the only toggle in the
        ' Nomenclatures group and is added last.
        Me.ToggleButtonHatInNomen = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonHatInNomen", .Text = "Hat In Nomenclatures", .CommandName = "HatInNomenclatures"}

        Me.DropDownShowHideFlags.Popup = Me.PopupMenu14
        ' PopupMenu14 gets fifteen entries: three sheet toggles, Separator51, eight row and view
        ' toggles, Separator52, and two VAT toggles.
        Me.PopupMenu14.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButtonGridlines, Me.ToggleButtonHeaders, Me.ToggleButtonFormulaBar, Me.Separator51,
            Me.ToggleButtonShowAllRows, Me.ToggleButtonShowFirstRow, Me.ToggleButtonShowTotalRows,
            Me.ToggleButtonGroupDetails, Me.ToggleButtonNullQuantityRows, Me.ToggleButtonShowDescription,
            Me.ToggleButtonShowColorMarks, Me.ToggleButtonShowBottomView, Me.Separator52, Me.ToggleButtonVAT,
            Me.TotalAmountExcludingVAT})
        ' The Show group holds four entries: the show/hide drop-down, BoQ spacing, Set Details and
        ' the contextual-tabs check box.
        Me.RibbonGroupShow.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownShowHideFlags, Me.ButtonBoQSpacing, Me.ButtonSetDetails, Me.ShowContextualTabsCheckBox})
        Me.DropDownBreakdown.Popup = Me.PopupMenuBreakdown
        Me.PopupMenuBreakdown.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonBreakdownSelection, Me.ButtonBreakdownEntireEstimate})
        Me.RibbonGroupSummarize.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownBreakdown, Me.ButtonSummarizeEstimates})
        Me.DropDownProgress.Popup = Me.PopupMenu4
        Me.PopupMenu4.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonSelectVersion, Me.ButtonSetPercentOfSelection})
        ' The Progress group holds only its drop-down.
        Me.RibbonGroupProgress.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownProgress})
        Me.DropDownArrangeAll.Popup = Me.PopupMenu15
        Me.PopupMenu15.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonWindowHorizontal, Me.ButtonWindowVertical, Me.ButtonWindowCascade,
            Me.ButtonWindowArrangeIcons})
        Me.DropDownFreezePanes.Popup = Me.PopupMenu10
        Me.PopupMenu10.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonFreezePanes, Me.ButtonFreezeTopRows, Me.ButtonFreezeLeftColumns})
        ' The Windows group holds three drop-downs: arrange, switch and freeze.
        Me.RibbonGroupWindows.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownArrangeAll, Me.DropDownSwitchWindows, Me.DropDownFreezePanes})
        Me.RibbonGroupNomenclatures.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.cmbNomenGroupBy, Me.cmdNomenFilter, Me.cmbNomenMode, Me.cmbSort2, Me.cmbNomenTask,
            Me.cmbNomenColor, Me.ToggleButtonHatInNomen})
        ' The five groups go onto ViewTab in the order Show, Summarize, Progress, Windows and
        ' Nomenclatures.
        Me.ViewTab.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.RibbonGroupShow, Me.RibbonGroupSummarize, Me.RibbonGroupProgress, Me.RibbonGroupWindows,
            Me.RibbonGroupNomenclatures})
    End Sub

    ''' <summary>The Automation tab: links, macros, user macros, collaboration, automatic databases, formulas and partner applications.</summary>
    Private Sub InitializeAutomationTab()
        ' The Automation tab fills seven groups in the same two-pass way. The last group holds a
        ' single DropDown that cascades to nine partner menus.
        Me.AutomationTab = New RibbonTabPage With {.Name = "AutomationTab", .Text = "Automation"}
        Me.RibbonGroupLinks = New RibbonGroup With {.Name = "RibbonGroupLinks", .Text = "Links", .CommandName = "RibbonGroupLinks"}
        Me.RibbonGroupMacros = New RibbonGroup With {.Name = "RibbonGroupMacros", .Text = "Macros", .CommandName = "RibbonGroupMacros"}
        ' RibbonGroupUserMacro has no command name, and neither does RibbonGroup2; every other
        ' group on this tab has one.
        Me.RibbonGroupUserMacro = New RibbonGroup With {.Name = "RibbonGroupUserMacro", .Text = "User Macros"}
        Me.RibbonGroupCollaboration = New RibbonGroup With {.Name = "RibbonGroupCollaboration", .Text = "Collaboration", .CommandName = "RibbonGroupCollaboration"}
        Me.RibbonGroupAutoDatabases = New RibbonGroup With {.Name = "RibbonGroupAutoDatabases", .Text = "Automatic Databases", .CommandName = "RibbonGroupAutoDatabases"}
        Me.RibbonGroupFormulas = New RibbonGroup With {.Name = "RibbonGroupFormulas", .Text = "Formulas", .CommandName = "RibbonGroupFormulas"}
        ' RibbonGroup2 is the Partner Applications group, which only its caption reveals.
        Me.RibbonGroup2 = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroup2", .Text = "Partner Applications"}
        Me.DropDownLinks = New DropDown With {.Name = "DropDownLinks", .Text = "Links", .CommandName = "DropDownLinks"}
        Me.PopupMenuLinks = New PopupMenu(Me.components) With {.Name = "PopupMenuLinks"}
        Me.ButtonAutoCreateLinks = New Button With {.Name = "ButtonAutoCreateLinks", .Text = "Auto Create Links", .CommandName = "AutoCreateLinks"}
        Me.ButtonRemoveAllLinks = New Button With {.Name = "ButtonRemoveAllLinks", .Text = "Remove All Links", .CommandName = "RemoveAllLinks"}
        Me.ButtonDisplayLinks = New Button With {.Name = "ButtonDisplayLinks", .Text = "Display Links", .CommandName = "DisplayLinks"}
        Me.Separator48 = New Separator With {.Name = "Separator48"}
        ' ButtonCreateStandardLink is declared as a ToggleButton despite its Button prefix, so it
        ' keeps a pressed state. ButtonCreateOptionalLink beside it is a plain button.
        Me.ButtonCreateStandardLink = New ToggleButton With {.Name = "ButtonCreateStandardLink", .Text = "Create Standard Link", .CommandName = "CreateStandardLink"}
        Me.ButtonCreateOptionalLink = New Button With {.Name = "ButtonCreateOptionalLink", .Text = "Create Optional Link", .CommandName = "CreateOptionalLink"}
        Me.ButtonDeleteLink = New Button With {.Name = "ButtonDeleteLink", .Text = "Delete Link", .CommandName = "DeleteLink"}
        Me.DropDownMacros = New DropDown With {.Name = "DropDownMacros", .Text = "Macros", .CommandName = "DropDownMacros"}
        Me.PopupMenuMacros = New PopupMenu(Me.components) With {.Name = "PopupMenuMacros"}
        Me.DropDownRequests = New DropDown With {.Name = "DropDownRequests", .Text = "Requests", .CommandName = "DropDownRequests"}
        Me.PopupMenu3 = New PopupMenu(Me.components) With {.Name = "PopupMenu3"}
        Me.DropDownEventsManagement = New Elegant.Ui.DropDown With {.Name = "DropDownEventsManagement", .Text = "Events", .CommandName = "EventsManagement"}
        Me.PopupMenuEventsManagement = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenuEventsManagement"}
        ' ButtonSelectFunction stands directly in the Macros group, after the three drop-downs.
        Me.ButtonSelectFunction = New Button With {.Name = "ButtonSelectFunction", .Text = "Select Function", .CommandName = "SelectFunction"}
        Me.ButtonEditMacro = New Button With {.Name = "ButtonEditMacro", .Text = "Edit Macro", .CommandName = "EditMacro"}
        Me.ButtonRunMacro = New Button With {.Name = "ButtonRunMacro", .Text = "Run Macro", .CommandName = "RunMacro"}
        Me.ButtonOpenQDVMacro = New Button With {.Name = "ButtonOpenQDVMacro", .Text = "Open QDV Macro", .CommandName = "OpenQDVMacro"}
        Me.ButtonRequestEditor = New Button With {.Name = "ButtonRequestEditor", .Text = "Request Editor", .CommandName = "RequestEditor"}
        Me.ButtonExecuteRequest = New Button With {.Name = "ButtonExecuteRequest", .Text = "Execute Request", .CommandName = "ExecuteRequest"}
        Me.ButtonOpenQDVEvents = New Elegant.Ui.Button With {.Name = "ButtonOpenQDVEvents", .Text = "Open QDV Events", .CommandName = "OpenQDVEvents"}
        ' ButtonOpenEstimateEvents has no command name, unlike the three other entries of the
        ' events menu.
        Me.ButtonOpenEstimateEvents = New Elegant.Ui.Button With {.Name = "ButtonOpenEstimateEvents", .Text = "Open Estimate Events"}
        Me.ButtonOpenSetDatabaseEvents = New Button With {.Name = "ButtonOpenSetDatabaseEvents", .Text = "Open Set Database Events", .CommandName = "OpenSetDatabaseEvents"}
        Me.ButtonOpenManagementDatabaseEvents = New Button With {.Name = "ButtonOpenManagementDatabaseEvents", .Text = "Open Management Database Events", .CommandName = "OpenManagementDatabaseEvents"}
        ' There are ten user macro buttons with command names UserMacro1 to UserMacro10, each
        ' number matching its caption. ButtonUserMacro10 is written with the full
        ' Elegant.Ui.Button name but is the same type as the other nine.
        Me.ButtonUserMacro1 = New Button With {.Name = "ButtonUserMacro1", .Text = "User Macro 1", .CommandName = "UserMacro1"}
        Me.ButtonUserMacro2 = New Button With {.Name = "ButtonUserMacro2", .Text = "User Macro 2", .CommandName = "UserMacro2"}
        Me.ButtonUserMacro3 = New Button With {.Name = "ButtonUserMacro3", .Text = "User Macro 3", .CommandName = "UserMacro3"}
        Me.ButtonUserMacro4 = New Button With {.Name = "ButtonUserMacro4", .Text = "User Macro 4", .CommandName = "UserMacro4"}
        Me.ButtonUserMacro5 = New Button With {.Name = "ButtonUserMacro5", .Text = "User Macro 5", .CommandName = "UserMacro5"}
        Me.ButtonUserMacro6 = New Button With {.Name = "ButtonUserMacro6", .Text = "User Macro 6", .CommandName = "UserMacro6"}
        Me.ButtonUserMacro7 = New Button With {.Name = "ButtonUserMacro7", .Text = "User Macro 7", .CommandName = "UserMacro7"}
        Me.ButtonUserMacro8 = New Button With {.Name = "ButtonUserMacro8", .Text = "User Macro 8", .CommandName = "UserMacro8"}
        Me.ButtonUserMacro9 = New Button With {.Name = "ButtonUserMacro9", .Text = "User Macro 9", .CommandName = "UserMacro9"}
        Me.ButtonUserMacro10 = New Elegant.Ui.Button With {.Name = "ButtonUserMacro10", .Text = "User Macro 10", .CommandName = "UserMacro10"}
        ' The Collaboration group holds DropDownSharing, DropDownScenarios,
        ' DropDownImportSettings, TglUnlockFileForParent and Merge Fields. DropDownImportSettings,
        ' despite its name, is a Button bound to ImportSettings.
        Me.DropDownSharing = New DropDown With {.Name = "DropDownSharing", .Text = "Sharing", .CommandName = "DropDownSharing"}
        Me.PopupMenuSharing = New PopupMenu(Me.components) With {.Name = "PopupMenuSharing"}
        Me.DropDownScenarios = New DropDown With {.Name = "DropDownScenarios", .Text = "Scenarios", .CommandName = "DropDownScenarios"}
        Me.PopupMenuScenario = New PopupMenu(Me.components) With {.Name = "PopupMenuScenario"}
        Me.DropDownImportSettings = New Button With {.Name = "DropDownImportSettings", .Text = "Import Settings", .CommandName = "ImportSettings"}
        ' TglUnlockFileForParent and ToggleUnlockFileForParent are two toggles with the same
        ' command, UnLockFile. One stands in the group and the other sits inside the sharing
        ' popup.
        Me.TglUnlockFileForParent = New ToggleButton With {.Name = "TglUnlockFileForParent", .Text = "Unlock File For Parent", .CommandName = "UnLockFile"}
        Me.ButtonMergeFields = New Button With {.Name = "ButtonMergeFields", .Text = "Merge Fields", .CommandName = "MergeFields"}
        ' ButtonShowSharing is a ToggleButton, bound to ShowSharingColumns.
        Me.ButtonShowSharing = New ToggleButton With {.Name = "ButtonShowSharing", .Text = "Show Sharing", .CommandName = "ShowSharingColumns"}
        Me.Separator31 = New Separator With {.Name = "Separator31"}
        Me.ButtonCreateFileFor = New Button With {.Name = "ButtonCreateFileFor", .Text = "Create File For", .CommandName = "CreateFileFor"}
        Me.ButtonCreateFileForParent = New Button With {.Name = "ButtonCreateFileForParent", .Text = "Create File For Parent", .CommandName = "CreateFileForParent"}
        Me.ButtonImportDataFrom = New Button With {.Name = "ButtonImportDataFrom", .Text = "Import Data From", .CommandName = "ImportDataFrom"}
        Me.Separator32 = New Separator With {.Name = "Separator32"}
        Me.ToggleButtonCentralizedStorage = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonCentralizedStorage", .Text = "Centralized Storage", .CommandName = "CentralizedStorage"}
        Me.ToggleUnlockFileForParent = New Elegant.Ui.ToggleButton With {.Name = "ToggleUnlockFileForParent", .Text = "Unlock File For Parent", .CommandName = "UnLockFile"}
        Me.ButtonApplyScenario = New Button With {.Name = "ButtonApplyScenario", .Text = "Apply Scenario", .CommandName = "ApplyScenario"}
        Me.ButtonEditScenarios = New Button With {.Name = "ButtonEditScenarios", .Text = "Edit Scenarios", .CommandName = "EditScenarios"}
        ' DropDownUpdateEstimate has a command of its own, UpdateEstimate, in addition to its
        ' four-entry menu. ButtonUpdateRows1 in that menu runs UpdateRowsWhole, a different
        ' command from the Data tab's UpdateRows.
        Me.DropDownUpdateEstimate = New DropDown With {.Name = "DropDownUpdateEstimate", .Text = "Update Estimate", .CommandName = "UpdateEstimate"}
        Me.PopupMenu5 = New PopupMenu(Me.components) With {.Name = "PopupMenu5"}
        Me.DropDownCreateDatabase = New DropDown With {.Name = "DropDownCreateDatabase", .Text = "Create Database", .CommandName = "DropDownCreateDatabase"}
        Me.PopupMenu7 = New PopupMenu(Me.components) With {.Name = "PopupMenu7"}
        Me.ButtonUpdateWhole = New Button With {.Name = "ButtonUpdateWhole", .Text = "Update Whole Estimate", .CommandName = "UpdateWholeEstimate"}
        Me.ButtonFastUpdateEstimate = New Button With {.Name = "ButtonFastUpdateEstimate", .Text = "Fast Update Estimate", .CommandName = "FastUpdateEstimate"}
        Me.ButtonUpdateWithNewBoQ = New Button With {.Name = "ButtonUpdateWithNewBoQ", .Text = "Update With New Bo Q", .CommandName = "UpdateWithNewBoQ"}
        Me.ButtonUpdateRows1 = New Button With {.Name = "ButtonUpdateRows1", .Text = "Update Rows", .CommandName = "UpdateRowsWhole"}
        Me.ButtonBuildEstimateDatabase = New Button With {.Name = "ButtonBuildEstimateDatabase", .Text = "Build Estimate Database", .CommandName = "BuildEstimateDatabase"}
        Me.ButtonBuildContractDatabase = New Button With {.Name = "ButtonBuildContractDatabase", .Text = "Build Contract Database", .CommandName = "BuildContractDatabase"}
        ' The global variables menu receives eight entries: view, edit global, edit project and
        ' remove variables, a separator, then manage names, paste name and write variables.
        Me.DropDownGlobalVariables = New DropDown With {.Name = "DropDownGlobalVariables", .Text = "Global Variables", .CommandName = "DropDownGlobalVariables"}
        Me.PopupMenu6 = New PopupMenu(Me.components) With {.Name = "PopupMenu6"}
        Me.DropDownTargetValue = New DropDown With {.Name = "DropDownTargetValue", .Text = "Target Value", .CommandName = "DropDownTargetValue"}
        Me.PopupMenu8 = New PopupMenu(Me.components) With {.Name = "PopupMenu8"}
        Me.ButtonGetValue = New Button With {.Name = "ButtonGetValue", .Text = "Get Value", .CommandName = "GetValue"}
        Me.ButtonViewGlobalVariables = New Button With {.Name = "ButtonViewGlobalVariables", .Text = "View Global Variables", .CommandName = "ViewGlobalVariables"}
        Me.ButtonEditGlobalVariables = New Button With {.Name = "ButtonEditGlobalVariables", .Text = "Edit Global Variables", .CommandName = "EditGlobalVariables"}
        Me.ButtonEditProjectVariables = New Elegant.Ui.Button With {.Name = "ButtonEditProjectVariables", .Text = "Edit Project Variables", .CommandName = "EditProjectVariables"}
        Me.ButtonRemovePMPVariables = New Elegant.Ui.Button With {.Name = "ButtonRemovePMPVariables", .Text = "Remove PMP Variables", .CommandName = "RemovePMPVariables"}
        Me.Separator38 = New Separator With {.Name = "Separator38"}
        Me.ButtonManageNames = New Button With {.Name = "ButtonManageNames", .Text = "Manage Names", .CommandName = "ManageNames"}
        Me.ButtonPasteName = New Button With {.Name = "ButtonPasteName", .Text = "Paste Name", .CommandName = "PasteName"}
        ' ButtonWriteVariables runs WriteVariable, in the singular.
        Me.ButtonWriteVariables = New Button With {.Name = "ButtonWriteVariables", .Text = "Write Variables", .CommandName = "WriteVariable"}
        ' The target value menu holds three entries: settings, set compensation row and reach
        ' compensation row. ButtonGetValue sits outside it, directly in the Formulas group.
        Me.ButtonSettingsTargetValue = New Button With {.Name = "ButtonSettingsTargetValue", .Text = "Settings Target Value", .CommandName = "SettingsTargetValue"}
        Me.ButtonSetCompensationRow = New Button With {.Name = "ButtonSetCompensationRow", .Text = "Set Compensation Row", .CommandName = "SetCompensationRow"}
        Me.ButtonReachCompensationRow = New Elegant.Ui.Button With {.Name = "ButtonReachCompensationRow", .Text = "Reach Compensation Row", .CommandName = "ReachCompensationRow"}
        ' DropDownPartnerApplications carries DropDownPartnerApp. Its popup holds nine DropDowns,
        ' each with its own popup, so every partner entry is two menus deep.
        Me.DropDownPartnerApplications = New Elegant.Ui.DropDown With {.Name = "DropDownPartnerApplications", .Text = "Partner Applications", .CommandName = "DropDownPartnerApp"}
        Me.PopupMenu42 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu42"}
        ' DropDownTopDown's command name differs from its field name and caption; search by the
        ' command name to find its binding.
        Me.DropDownTopDown = New Elegant.Ui.DropDown With {.Name = "DropDownTopDown", .Text = "Top Down", .CommandName = "DropDownTruePlanning"}
        Me.PopupMenu43 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu43"}
        Me.DropDownAutocad = New Elegant.Ui.DropDown With {.Name = "DropDownAutocad", .Text = "AutoCAD", .CommandName = "DropDownAutoCad"}
        Me.PopupMenu44 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu44"}
        ' Of the nine partner DropDowns, the first two carry command names and the remaining
        ' seven, starting here, carry none; they serve only to open their popups.
        Me.DropDownSchneiderElectric = New Elegant.Ui.DropDown With {.Name = "DropDownSchneiderElectric", .Text = "Schneider Electric"}
        Me.PopupMenu46 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu46"}
        Me.DropDownLegrand = New DropDown With {.Name = "DropDownLegrand", .Text = "Legrand"}
        Me.PopupMenu51 = New PopupMenu(Me.components) With {.Name = "PopupMenu51"}
        Me.DropDownElecCalc = New DropDown With {.Name = "DropDownElecCalc", .Text = "ElecCalc"}
        Me.PopupMenu53 = New PopupMenu(Me.components) With {.Name = "PopupMenu53"}
        Me.DropDownVecteurPlus = New DropDown With {.Name = "DropDownVecteurPlus", .Text = "Vecteur Plus"}
        Me.PopupMenu54 = New PopupMenu(Me.components) With {.Name = "PopupMenu54"}
        Me.DropDownSpigao = New DropDown With {.Name = "DropDownSpigao", .Text = "SPIGAO"}
        Me.PopupMenu55 = New PopupMenu(Me.components) With {.Name = "PopupMenu55"}
        Me.DropDownCEBEO = New DropDown With {.Name = "DropDownCEBEO", .Text = "CEBEO"}
        Me.PopupMenu58 = New PopupMenu(Me.components) With {.Name = "PopupMenu58"}
        Me.DropDownREXEL = New DropDown With {.Name = "DropDownREXEL", .Text = "REXEL"}
        Me.PopupMenu59 = New PopupMenu(Me.components) With {.Name = "PopupMenu59"}
        Me.ButtonEditUnderTruePlanning = New Elegant.Ui.Button With {.Name = "ButtonEditUnderTruePlanning", .Text = "Edit Under True Planning", .CommandName = "EditUnderTruePlanning"}
        Me.Separator98 = New Elegant.Ui.Separator With {.Name = "Separator98"}
        Me.ButtonExportToTruePlanning = New Elegant.Ui.Button With {.Name = "ButtonExportToTruePlanning", .Text = "Export To True Planning", .CommandName = "ExportToTruePlanning"}
        Me.ButtonImportFromTruePlanning = New Elegant.Ui.Button With {.Name = "ButtonImportFromTruePlanning", .Text = "Import From True Planning", .CommandName = "ImportFromTruePlanning"}
        Me.ButtonImplementTopDownColumns = New Elegant.Ui.Button With {.Name = "ButtonImplementTopDownColumns", .Text = "Implement Top Down Columns", .CommandName = "ImplementTopDownColumn"}
        Me.ButtonDeleteTPViewerInfo = New Elegant.Ui.Button With {.Name = "ButtonDeleteTPViewerInfo", .Text = "Delete TP Viewer Info", .CommandName = "DeleteTPViewerInfo"}
        ' ToggleButtonQueryForeignProgram is the only toggle in its menu; the other six entries
        ' there are a separator and plain buttons.
        Me.ToggleButtonQueryForeignProgram = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonQueryForeignProgram", .Text = "Query Foreign Program", .CommandName = "QueryForeignProgram"}
        Me.ButtonImportFromAutoCad = New Elegant.Ui.Button With {.Name = "ButtonImportFromAutoCad", .Text = "Import From Auto Cad", .CommandName = "ImportFromAutoCad"}
        Me.ButtonSettingsAutocad = New Button With {.Name = "ButtonSettingsAutocad", .Text = "Settings AutoCAD", .CommandName = "SettingsAutoCad"}
        Me.ButtonImportFromRapsodie = New Elegant.Ui.Button With {.Name = "ButtonImportFromRapsodie", .Text = "Import From Rapsodie", .CommandName = "ImportFromRapsodie"}
        Me.ButtonSettingsRapsodie = New Button With {.Name = "ButtonSettingsRapsodie", .Text = "Settings Rapsodie", .CommandName = "SettingsRapsodie"}
        Me.ButtonImportFromXLPro3 = New Button With {.Name = "ButtonImportFromXLPro3", .Text = "Import From XL Pro 3", .CommandName = "ImportFromXLPro3"}
        Me.ButtonSettingsXLPro3 = New Button With {.Name = "ButtonSettingsXLPro3", .Text = "Settings XL Pro 3", .CommandName = "SettingsXLPro3"}
        Me.ButtonImportFromElecCalc = New Button With {.Name = "ButtonImportFromElecCalc", .Text = "Import From Elec Calc", .CommandName = "ImportFromElecCalc"}
        Me.ButtonSettingsElecCalc = New Button With {.Name = "ButtonSettingsElecCalc", .Text = "Settings Elec Calc", .CommandName = "SettingsElecCalc"}
        Me.ButtonImportFromVecteurPlus = New Button With {.Name = "ButtonImportFromVecteurPlus", .Text = "Import From Vecteur Plus", .CommandName = "ImportFromVecteurPlus"}
        Me.ButtonExportToVecteurPlus = New Button With {.Name = "ButtonExportToVecteurPlus", .Text = "Export To Vecteur Plus", .CommandName = "ExportToVecteurPlus"}
        Me.ButtonVecteurPlusWebSite = New Button With {.Name = "ButtonVecteurPlusWebSite", .Text = "Vecteur Plus Web Site", .CommandName = "VecteurPlusWebSite"}
        Me.ButtonImportFromSpigao = New Button With {.Name = "ButtonImportFromSpigao", .Text = "Import From Spigao", .CommandName = "ImportFromSpigao"}
        Me.ButtonExportToSpigao = New Button With {.Name = "ButtonExportToSpigao", .Text = "Export To Spigao", .CommandName = "ExportToSpigao"}
        ' Separator33 and Separator35 split PopupMenu55, the longest partner menu with eleven
        ' entries, into three runs: import and export, then project, view and folder entries, then
        ' settings, download and about.
        Me.Separator33 = New Separator With {.Name = "Separator33"}
        Me.ButtonImportLocalSpigaoProject = New Button With {.Name = "ButtonImportLocalSpigaoProject", .Text = "Import Local Spigao Project", .CommandName = "ImportLocalSpigaoProject"}
        Me.ButtonViewSelectionInSPIGAOBOQ = New Button With {.Name = "ButtonViewSelectionInSPIGAOBOQ", .Text = "View Selection In SPIGAOBOQ", .CommandName = "ViewSelectionInSPIGAOBOQ"}
        Me.ButtonView360SPIGAO = New Button With {.Name = "ButtonView360SPIGAO", .Text = "View 360 SPIGAO", .CommandName = "View360SPIGAO"}
        Me.ButtonOpenFolderSPIGAO = New Button With {.Name = "ButtonOpenFolderSPIGAO", .Text = "Open Folder SPIGAO", .CommandName = "OpenFolderSPIGAO"}
        Me.Separator35 = New Separator With {.Name = "Separator35"}
        Me.ButtonUserSettingsSpigao = New Button With {.Name = "ButtonUserSettingsSpigao", .Text = "User Settings Spigao", .CommandName = "UserSettingsSpigao"}
        Me.ButtonDownloadAndInstallSpigao = New Button With {.Name = "ButtonDownloadAndInstallSpigao", .Text = "Download And Install Spigao", .CommandName = "DownloadAndInstallSpigao"}
        Me.ButtonAboutSPIGAO = New Button With {.Name = "ButtonAboutSPIGAO", .Text = "About SPIGAO", .CommandName = "AboutSPIGAO"}
        ' The two download buttons have no command name, and each is the only entry of its menu,
        ' PopupMenu58 or PopupMenu59.
        Me.ButtonDownloadCEBEO = New Button With {.Name = "ButtonDownloadCEBEO", .Text = "Download CEBEO"}
        Me.ButtonDownloadREXEL = New Button With {.Name = "ButtonDownloadREXEL", .Text = "Download REXEL"}

        Me.DropDownLinks.Popup = Me.PopupMenuLinks
        Me.PopupMenuLinks.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonAutoCreateLinks, Me.ButtonRemoveAllLinks, Me.ButtonDisplayLinks, Me.Separator48,
            Me.ButtonCreateStandardLink, Me.ButtonCreateOptionalLink, Me.ButtonDeleteLink})
        ' RibbonGroupLinks holds only DropDownLinks. All seven link entries live in its popup,
        ' with Separator48 between the bulk actions and the single-link actions.
        Me.RibbonGroupLinks.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownLinks})
        Me.DropDownMacros.Popup = Me.PopupMenuMacros
        Me.PopupMenuMacros.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonEditMacro, Me.ButtonRunMacro, Me.ButtonOpenQDVMacro})
        Me.DropDownRequests.Popup = Me.PopupMenu3
        Me.PopupMenu3.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonRequestEditor, Me.ButtonExecuteRequest})
        Me.DropDownEventsManagement.Popup = Me.PopupMenuEventsManagement
        Me.PopupMenuEventsManagement.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonOpenQDVEvents, Me.ButtonOpenEstimateEvents, Me.ButtonOpenSetDatabaseEvents,
            Me.ButtonOpenManagementDatabaseEvents})
        ' The Macros group receives four entries: macros, requests and events drop-downs, and
        ' Select Function.
        Me.RibbonGroupMacros.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownMacros, Me.DropDownRequests, Me.DropDownEventsManagement, Me.ButtonSelectFunction})
        ' The ten user macro buttons go in numeric order, 1 through 10.
        Me.RibbonGroupUserMacro.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonUserMacro1, Me.ButtonUserMacro2, Me.ButtonUserMacro3, Me.ButtonUserMacro4,
            Me.ButtonUserMacro5, Me.ButtonUserMacro6, Me.ButtonUserMacro7, Me.ButtonUserMacro8,
            Me.ButtonUserMacro9, Me.ButtonUserMacro10})
        Me.DropDownSharing.Popup = Me.PopupMenuSharing
        ' PopupMenuSharing gets eight entries: the sharing toggle, Separator31, three file
        ' entries, Separator32, then the two toggles for storage and unlocking.
        Me.PopupMenuSharing.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonShowSharing, Me.Separator31, Me.ButtonCreateFileFor, Me.ButtonCreateFileForParent,
            Me.ButtonImportDataFrom, Me.Separator32, Me.ToggleButtonCentralizedStorage,
            Me.ToggleUnlockFileForParent})
        Me.DropDownScenarios.Popup = Me.PopupMenuScenario
        Me.PopupMenuScenario.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonApplyScenario, Me.ButtonEditScenarios})
        ' The Collaboration group receives its five entries; the unlock toggle here and the one in
        ' the sharing menu carry the same command.
        Me.RibbonGroupCollaboration.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownSharing, Me.DropDownScenarios, Me.DropDownImportSettings, Me.TglUnlockFileForParent,
            Me.ButtonMergeFields})
        Me.DropDownUpdateEstimate.Popup = Me.PopupMenu5
        Me.PopupMenu5.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonUpdateWhole, Me.ButtonFastUpdateEstimate, Me.ButtonUpdateWithNewBoQ, Me.ButtonUpdateRows1})
        Me.DropDownCreateDatabase.Popup = Me.PopupMenu7
        Me.PopupMenu7.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonBuildEstimateDatabase, Me.ButtonBuildContractDatabase})
        ' The Automatic Databases group holds only the two drop-downs: update estimate and create
        ' database.
        Me.RibbonGroupAutoDatabases.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownUpdateEstimate, Me.DropDownCreateDatabase})
        Me.DropDownGlobalVariables.Popup = Me.PopupMenu6
        Me.PopupMenu6.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonViewGlobalVariables, Me.ButtonEditGlobalVariables, Me.ButtonEditProjectVariables,
            Me.ButtonRemovePMPVariables, Me.Separator38, Me.ButtonManageNames, Me.ButtonPasteName,
            Me.ButtonWriteVariables})
        Me.DropDownTargetValue.Popup = Me.PopupMenu8
        Me.PopupMenu8.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonSettingsTargetValue, Me.ButtonSetCompensationRow, Me.ButtonReachCompensationRow})
        ' The Formulas group holds the variables drop-down, the target value drop-down and Get
        ' Value.
        Me.RibbonGroupFormulas.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownGlobalVariables, Me.DropDownTargetValue, Me.ButtonGetValue})
        Me.DropDownTopDown.Popup = Me.PopupMenu43
        Me.PopupMenu43.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonEditUnderTruePlanning, Me.Separator98, Me.ButtonExportToTruePlanning,
            Me.ButtonImportFromTruePlanning, Me.ButtonImplementTopDownColumns, Me.ButtonDeleteTPViewerInfo,
            Me.ToggleButtonQueryForeignProgram})
        Me.DropDownAutocad.Popup = Me.PopupMenu44
        Me.PopupMenu44.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonImportFromAutoCad, Me.ButtonSettingsAutocad})
        Me.DropDownSchneiderElectric.Popup = Me.PopupMenu46
        Me.PopupMenu46.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonImportFromRapsodie, Me.ButtonSettingsRapsodie})
        Me.DropDownLegrand.Popup = Me.PopupMenu51
        Me.PopupMenu51.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonImportFromXLPro3, Me.ButtonSettingsXLPro3})
        Me.DropDownElecCalc.Popup = Me.PopupMenu53
        Me.PopupMenu53.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonImportFromElecCalc, Me.ButtonSettingsElecCalc})
        Me.DropDownVecteurPlus.Popup = Me.PopupMenu54
        Me.PopupMenu54.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonImportFromVecteurPlus, Me.ButtonExportToVecteurPlus, Me.ButtonVecteurPlusWebSite})
        Me.DropDownSpigao.Popup = Me.PopupMenu55
        Me.PopupMenu55.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonImportFromSpigao, Me.ButtonExportToSpigao, Me.Separator33,
            Me.ButtonImportLocalSpigaoProject, Me.ButtonViewSelectionInSPIGAOBOQ, Me.ButtonView360SPIGAO,
            Me.ButtonOpenFolderSPIGAO, Me.Separator35, Me.ButtonUserSettingsSpigao,
            Me.ButtonDownloadAndInstallSpigao, Me.ButtonAboutSPIGAO})
        Me.DropDownCEBEO.Popup = Me.PopupMenu58
        Me.PopupMenu58.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonDownloadCEBEO})
        Me.DropDownREXEL.Popup = Me.PopupMenu59
        Me.PopupMenu59.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonDownloadREXEL})
        Me.DropDownPartnerApplications.Popup = Me.PopupMenu42
        ' PopupMenu42 takes the nine partner DropDowns. Since each was given its own popup above,
        ' opening the partner menu offers a second-level cascade per entry.
        Me.PopupMenu42.Items.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownTopDown, Me.DropDownAutocad, Me.DropDownSchneiderElectric, Me.DropDownLegrand,
            Me.DropDownElecCalc, Me.DropDownVecteurPlus, Me.DropDownSpigao, Me.DropDownCEBEO, Me.DropDownREXEL})
        Me.RibbonGroup2.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownPartnerApplications})
        ' The seven groups are added to AutomationTab, with the partner group last.
        Me.AutomationTab.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.RibbonGroupLinks, Me.RibbonGroupMacros, Me.RibbonGroupUserMacro, Me.RibbonGroupCollaboration,
            Me.RibbonGroupAutoDatabases, Me.RibbonGroupFormulas, Me.RibbonGroup2})
    End Sub

    ''' <summary>The Build tab (conversion module): converting tools, columns mapping and estimate building.</summary>
    Private Sub InitializeBuildTab()
        ' The Build tab fills four groups. RibbonGroup1, captioned Converting Tools, has no
        ' command name.
        Me.BuildTab = New RibbonTabPage With {.Name = "BuildTab", .Text = "Build"}
        Me.RibbonGroup1 = New RibbonGroup With {.Name = "RibbonGroup1", .Text = "Converting Tools"}
        Me.RibbonGroupColumnsManagement = New RibbonGroup With {.Name = "RibbonGroupColumnsManagement", .Text = "Columns Management", .CommandName = "RibbonGroupColumnsManagement"}
        Me.RibbonGroupEstimateTools = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupEstimateTools", .Text = "Estimate Tools", .CommandName = "RibbonGroupEstimateTools"}
        Me.RibbonGroupExportOrEdit = New RibbonGroup With {.Name = "RibbonGroupExportOrEdit", .Text = "Export or Edit", .CommandName = "RibbonGroupExportOrEdit"}
        ' Button2 is captioned Load Settings and runs LoadCnvSettings, the counterpart of
        ' ButtonSaveCnvSettings next to it.
        Me.Button2 = New Button With {.Name = "Button2", .Text = "Load Settings", .CommandName = "LoadCnvSettings"}
        Me.ButtonSaveCnvSettings = New Button With {.Name = "ButtonSaveCnvSettings", .Text = "Save Cnv Settings", .CommandName = "SaveCnvSettings"}
        Me.ButtonSelectTemplate = New Button With {.Name = "ButtonSelectTemplate", .Text = "Select Template", .CommandName = "SelectTemplate"}
        Me.ButtonSelectBOQSheets = New Button With {.Name = "ButtonSelectBOQSheets", .Text = "Select BOQ Sheets", .CommandName = "SelectBOQSheets"}
        ' DropDownBuildIdentify has no command name. Its two toggles select identification by
        ' reference or by five fields.
        Me.DropDownBuildIdentify = New DropDown With {.Name = "DropDownBuildIdentify", .Text = "Identification"}
        Me.PopupMenu39 = New PopupMenu(Me.components) With {.Name = "PopupMenu39"}
        Me.ToggleButtonIdentReference = New ToggleButton With {.Name = "ToggleButtonIdentReference", .Text = "Identify Reference", .CommandName = "IdentificationReference"}
        Me.ToggleButtonIdent5fields = New ToggleButton With {.Name = "ToggleButtonIdent5fields", .Text = "Identify 5 Fields", .CommandName = "Identification5fields"}
        ' DropDownImplement's menu holds ten entries: the header row, Separator62, the two column
        ' mappings, Separator70, load, copy and remove mapping, then include and exclude rows.
        Me.DropDownImplement = New DropDown With {.Name = "DropDownImplement", .Text = "Implement", .CommandName = "DropDownImplement"}
        Me.PopupMenu17 = New PopupMenu(Me.components) With {.Name = "PopupMenu17"}
        ' Auto Leveling and Match Both BoQs stand directly in the Columns Management group, beside
        ' the Implement drop-down.
        Me.ButtonAutoLeveling = New Button With {.Name = "ButtonAutoLeveling", .Text = "Auto Leveling", .CommandName = "AutoLeveling"}
        ' The caption reads Match Both BoQs, while the command is MatchbothBOQs; the two use
        ' different case.
        Me.ButtonMatchbothBOQs = New Button With {.Name = "ButtonMatchbothBOQs", .Text = "Match Both BoQs", .CommandName = "MatchbothBOQs"}
        Me.ButtonSetHeaderRow = New Elegant.Ui.Button With {.Name = "ButtonSetHeaderRow", .Text = "Set Header Row", .CommandName = "SetHeaderRow"}
        Me.Separator62 = New Separator With {.Name = "Separator62"}
        Me.MapColumnButton = New Button With {.Name = "MapColumnButton", .Text = "Map Column", .CommandName = "MapColumn"}
        Me.MapColumnToWBSButton = New Button With {.Name = "MapColumnToWBSButton", .Text = "Map Column To WBS", .CommandName = "MapColumnToWBS"}
        Me.Separator70 = New Separator With {.Name = "Separator70"}
        Me.ButtonLoadMapping = New Button With {.Name = "ButtonLoadMapping", .Text = "Load Mapping", .CommandName = "LoadMapping"}
        Me.ButtonCopyMapping = New Button With {.Name = "ButtonCopyMapping", .Text = "Copy Mapping", .CommandName = "CopyMapping"}
        Me.ButtonRemoveMapping = New Button With {.Name = "ButtonRemoveMapping", .Text = "Remove Mapping", .CommandName = "RemoveMapping"}
        Me.ButtonIncludeRows = New Button With {.Name = "ButtonIncludeRows", .Text = "Include Rows", .CommandName = "IncludeRows"}
        Me.ButtonExcludeRows = New Button With {.Name = "ButtonExcludeRows", .Text = "Exclude Rows", .CommandName = "ExcludeRows"}
        ' The Estimate Tools group holds exactly two entries, in the order Check Estimate Data
        ' then Build Estimate.
        Me.ButtonCheckEstimateData = New Button With {.Name = "ButtonCheckEstimateData", .Text = "Check Estimate Data", .CommandName = "CheckEstimateData"}
        Me.ButtonBuildEstimate = New Elegant.Ui.Button With {.Name = "ButtonBuildEstimate", .Text = "Build Estimate", .CommandName = "BuildEstimate"}
        Me.ButtonExportDBToMsExcel = New Button With {.Name = "ButtonExportDBToMsExcel", .Text = "Export To Microsoft Excel", .CommandName = "ExportDbToMsExcel"}
        Me.ExportDbToOpenOffice = New Button With {.Name = "ExportDbToOpenOffice", .Text = "Export To OpenOffice", .CommandName = "ExportDbToOpenOffice"}

        Me.DropDownBuildIdentify.Popup = Me.PopupMenu39
        Me.PopupMenu39.Items.AddRange(New System.Windows.Forms.Control() {Me.ToggleButtonIdentReference, Me.ToggleButtonIdent5fields})
        Me.RibbonGroup1.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.Button2, Me.ButtonSaveCnvSettings, Me.ButtonSelectTemplate, Me.ButtonSelectBOQSheets,
            Me.DropDownBuildIdentify})
        Me.DropDownImplement.Popup = Me.PopupMenu17
        Me.PopupMenu17.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonSetHeaderRow, Me.Separator62, Me.MapColumnButton, Me.MapColumnToWBSButton, Me.Separator70,
            Me.ButtonLoadMapping, Me.ButtonCopyMapping, Me.ButtonRemoveMapping, Me.ButtonIncludeRows,
            Me.ButtonExcludeRows})
        ' The Columns Management group holds three entries: the Implement drop-down, Auto Leveling
        ' and Match Both BoQs.
        Me.RibbonGroupColumnsManagement.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownImplement, Me.ButtonAutoLeveling, Me.ButtonMatchbothBOQs})
        Me.RibbonGroupEstimateTools.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonCheckEstimateData, Me.ButtonBuildEstimate})
        Me.RibbonGroupExportOrEdit.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonExportDBToMsExcel, Me.ExportDbToOpenOffice})
        ' The four groups go onto BuildTab in the order converting, columns, estimate and export.
        Me.BuildTab.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.RibbonGroup1, Me.RibbonGroupColumnsManagement, Me.RibbonGroupEstimateTools,
            Me.RibbonGroupExportOrEdit})
    End Sub

    ''' <summary>The Administration tab: column layout, configuration and backups.</summary>
    Private Sub InitializeAdministrationTab()
        ' The Administration tab fills three groups (Layout, Configuration and Backup) in the same
        ' two-pass way.
        Me.AdministrationTab = New Elegant.Ui.RibbonTabPage With {.Name = "AdministrationTab", .Text = "Administration"}
        Me.RibbonGroupLayout = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupLayout", .Text = "Layout", .CommandName = "RibbonGroupLayout"}
        Me.RibbonGroupConfiguration = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupConfiguration", .Text = "Configuration", .CommandName = "RibbonGroupConfiguration"}
        Me.RibbonGroupBackup = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupBackup", .Text = "Backup", .CommandName = "RibbonGroupBackup"}
        ' ToggleButtonEditMode keeps its pressed state and is the first entry of the Layout group.
        Me.ToggleButtonEditMode = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonEditMode", .Text = "Edit Mode", .CommandName = "EditMode"}
        Me.DropDownLayout = New Elegant.Ui.DropDown With {.Name = "DropDownLayout", .Text = "Layout", .CommandName = "DropDownLayout"}
        Me.PopupMenu11 = New PopupMenu(Me.components) With {.Name = "PopupMenu11"}
        ' SplitButtonInsertSpecialColumn is actually a DropDown despite its name. It carries
        ' InsertSpecialColumn and opens the eight-entry special column menu.
        Me.SplitButtonInsertSpecialColumn = New Elegant.Ui.DropDown With {.Name = "SplitButtonInsertSpecialColumn", .Text = "Insert Special Column", .CommandName = "InsertSpecialColumn"}
        Me.PopupMenu40 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu40"}
        Me.ButtonInsertFreeField = New Elegant.Ui.Button With {.Name = "ButtonInsertFreeField", .Text = "Insert Free Field", .CommandName = "InsertFreeField"}
        ' ButtonMoveColumnLeft2, ButtonMoveColumnRight2, ButtonAddColumn and ButtonAddSetOfFields2
        ' stand directly in the Layout group. They share command names with ButtonMoveColumnLeft,
        ' ButtonMoveColumnRight, ButtonAddColumns and ButtonAddSetOfFields in the Layout popup, so
        ' both places run the same commands.
        Me.ButtonMoveColumnLeft2 = New Elegant.Ui.Button With {.Name = "ButtonMoveColumnLeft2", .Text = "Move Column Left", .CommandName = "MoveSelectedColumnLeft"}
        Me.ButtonMoveColumnRight2 = New Elegant.Ui.Button With {.Name = "ButtonMoveColumnRight2", .Text = "Move Column Right", .CommandName = "MoveSelectedColumnRight"}
        Me.ButtonAddColumn = New Elegant.Ui.Button With {.Name = "ButtonAddColumn", .Text = "Add Column", .CommandName = "AddColumns"}
        Me.ButtonAddSetOfFields2 = New Elegant.Ui.Button With {.Name = "ButtonAddSetOfFields2", .Text = "Add Set Of Fields", .CommandName = "AddSetOfFields"}
        ' SplitButtonFieldsManager is a true SplitButton. Its main part runs FieldsManager, and
        ' its arrow opens three settings entries bound to SetFieldsManager, WBSFieldsManager and
        ' MinutesFieldsManager.
        Me.SplitButtonFieldsManager = New SplitButton With {.Name = "SplitButtonFieldsManager", .Text = "Fields Manager", .CommandName = "FieldsManager"}
        Me.PopupMenu57 = New PopupMenu(Me.components) With {.Name = "PopupMenu57"}
        Me.ButtonAddColumns = New Button With {.Name = "ButtonAddColumns", .Text = "Add Columns", .CommandName = "AddColumns"}
        Me.ButtonAddSetOfFields = New Button With {.Name = "ButtonAddSetOfFields", .Text = "Add Set Of Fields", .CommandName = "AddSetOfFields"}
        Me.ButtonAddReturnColumn = New Button With {.Name = "ButtonAddReturnColumn", .Text = "Add Return Column", .CommandName = "AddReturnColumn"}
        ' ButtonPasteColumns runs PasteColumn, in the singular.
        Me.ButtonPasteColumns = New Button With {.Name = "ButtonPasteColumns", .Text = "Paste Columns", .CommandName = "PasteColumn"}
        Me.Separator44 = New Separator With {.Name = "Separator44"}
        Me.ButtonDeleteSelectedColumn = New Button With {.Name = "ButtonDeleteSelectedColumn", .Text = "Delete Selected Columns", .CommandName = "DeleteSelectedColumns"}
        Me.ButtonCutSelectedColumn = New Button With {.Name = "ButtonCutSelectedColumn", .Text = "Cut Selected Columns", .CommandName = "CutSelectedColumns"}
        Me.ButtonMoveColumnRight = New Button With {.Name = "ButtonMoveColumnRight", .Text = "Move Column Right", .CommandName = "MoveSelectedColumnRight"}
        Me.ButtonMoveColumnLeft = New Button With {.Name = "ButtonMoveColumnLeft", .Text = "Move Column Left", .CommandName = "MoveSelectedColumnLeft"}
        Me.Separator47 = New Separator With {.Name = "Separator47"}
        ' The Layout popup ends with five layout entries: default layout, default titles, save,
        ' load and reset. ButtonResetLayoutForUsers is bound to ResetColumnLayout.
        Me.ButtonDefaultLayout = New Button With {.Name = "ButtonDefaultLayout", .Text = "Default Layout", .CommandName = "DefaultLayout"}
        Me.ButtonDefaultColumnTitles = New Elegant.Ui.Button With {.Name = "ButtonDefaultColumnTitles", .Text = "Default Column Titles", .CommandName = "DefaultColumnTitles"}
        Me.ButtonSaveColumnLayout = New Elegant.Ui.Button With {.Name = "ButtonSaveColumnLayout", .Text = "Save Column Layout", .CommandName = "SaveColumnLayout"}
        Me.ButtonLoadColumnLayout = New Elegant.Ui.Button With {.Name = "ButtonLoadColumnLayout", .Text = "Load Column Layout", .CommandName = "LoadColumnLayout"}
        Me.ButtonResetLayoutForUsers = New Elegant.Ui.Button With {.Name = "ButtonResetLayoutForUsers", .Text = "Reset Layout For Users", .CommandName = "ResetColumnLayout"}
        ' Each special column entry carries InsertSpecialColumn followed by a word from its
        ' caption, such as InsertSpecialColumnOwner or InsertSpecialColumnMergingDate, through to
        ' InsertSpecialColumnWorkbook.
        Me.ButtonOwner = New Elegant.Ui.Button With {.Name = "ButtonOwner", .Text = "Owner", .CommandName = "InsertSpecialColumnOwner"}
        Me.ButtonMergeID = New Elegant.Ui.Button With {.Name = "ButtonMergeID", .Text = "Merge ID", .CommandName = "InsertSpecialColumnMergeID"}
        Me.ButtonMergingDate = New Elegant.Ui.Button With {.Name = "ButtonMergingDate", .Text = "Merging Date", .CommandName = "InsertSpecialColumnMergingDate"}
        Me.ButtonSourceFile = New Elegant.Ui.Button With {.Name = "ButtonSourceFile", .Text = "Source File", .CommandName = "InsertSpecialColumnSourceFile"}
        Me.Separator92 = New Elegant.Ui.Separator With {.Name = "Separator92"}
        Me.ButtonLanguages = New Elegant.Ui.Button With {.Name = "ButtonLanguages", .Text = "Languages", .CommandName = "InsertSpecialColumnLanguages"}
        Me.ButtonDocument = New Elegant.Ui.Button With {.Name = "ButtonDocument", .Text = "Document", .CommandName = "InsertSpecialColumnDocument"}
        Me.ButtonWorkbook = New Button With {.Name = "ButtonWorkbook", .Text = "Workbook", .CommandName = "InsertSpecialColumnWorkbook"}
        Me.ButtonFieldsManager = New Button With {.Name = "ButtonFieldsManager", .Text = "Fields Manager Settings", .CommandName = "SetFieldsManager"}
        Me.ButtonWBSFieldsManager = New Button With {.Name = "ButtonWBSFieldsManager", .Text = "WBS Fields Manager", .CommandName = "WBSFieldsManager"}
        Me.ButtonMinutesFieldsManager = New Button With {.Name = "ButtonMinutesFieldsManager", .Text = "Minutes Fields Manager", .CommandName = "MinutesFieldsManager"}
        Me.ButtonPermissions = New Elegant.Ui.Button With {.Name = "ButtonPermissions", .Text = "Permissions", .CommandName = "Permissions"}
        ' ButtonNumberingRules2 runs NumberingRulesMain, which is not the NumberingRules command
        ' of the Home tab's numbering menu.
        Me.ButtonNumberingRules2 = New Elegant.Ui.Button With {.Name = "ButtonNumberingRules2", .Text = "Numbering Rules", .CommandName = "NumberingRulesMain"}
        ' DropDownGeneralSettings and ButtonGeneralSettings, the first entry of its popup, both
        ' carry GeneralSettings.
        Me.DropDownGeneralSettings = New DropDown With {.Name = "DropDownGeneralSettings", .Text = "General Settings", .CommandName = "GeneralSettings"}
        Me.PopupMenu50 = New PopupMenu(Me.components) With {.Name = "PopupMenu50"}
        Me.ToggleButtonManageArticleDatabase = New ToggleButton With {.Name = "ToggleButtonManageArticleDatabase", .Text = "Manage Article Database", .CommandName = "ManageArticleDatabase"}
        ' ButtonCustomizeRibbonMnu has no command name. ButtonOpenLogFilesMnu carries
        ' OpenLogFiles, the same command as ButtonOpenLogFiles in the backstage tools menu.
        Me.ButtonCustomizeRibbonMnu = New Elegant.Ui.Button With {.Name = "ButtonCustomizeRibbonMnu", .Text = "Customize Ribbon"}
        Me.ButtonOpenLogFilesMnu = New Elegant.Ui.Button With {.Name = "ButtonOpenLogFilesMnu", .Text = "Open Log Files", .CommandName = "OpenLogFiles"}
        ' ToggleButtonEncrypt keeps a pressed state and is the last entry of the Configuration
        ' group.
        Me.ToggleButtonEncrypt = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonEncrypt", .Text = "Encrypt", .CommandName = "Encrypt"}
        Me.ButtonGeneralSettings = New Elegant.Ui.Button With {.Name = "ButtonGeneralSettings", .Text = "General Settings", .CommandName = "GeneralSettings"}
        Me.ButtonDomainSettings = New Elegant.Ui.Button With {.Name = "ButtonDomainSettings", .Text = "Domain Settings", .CommandName = "DomainSettings"}
        Me.ButtonPerformanceTuning = New Button With {.Name = "ButtonPerformanceTuning", .Text = "Performance Tuning", .CommandName = "PerformanceTuning"}
        Me.ButtonResetProfile = New Elegant.Ui.Button With {.Name = "ButtonResetProfile", .Text = "Reset Profile", .CommandName = "ResetProfile"}
        Me.ButtonProfileMgt = New Button With {.Name = "ButtonProfileMgt", .Text = "Profile Mgt", .CommandName = "ProfileMgt"}
        ' DropDownBackup and DropDownArchive each open a two-entry menu: make backup and backup
        ' settings, then move files and remove selection.
        Me.DropDownBackup = New Elegant.Ui.DropDown With {.Name = "DropDownBackup", .Text = "Backup", .CommandName = "DropDownBackup"}
        Me.PopupMenu21 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu21"}
        Me.DropDownArchive = New Elegant.Ui.DropDown With {.Name = "DropDownArchive", .Text = "Archive", .CommandName = "DropDownArchive"}
        Me.PopupMenu22 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu22"}
        Me.ButtonMakeBackup = New Elegant.Ui.Button With {.Name = "ButtonMakeBackup", .Text = "Make Backup", .CommandName = "MakeBackup"}
        Me.ButtonBackupSettings = New Elegant.Ui.Button With {.Name = "ButtonBackupSettings", .Text = "Backup Settings", .CommandName = "BackupSettings"}
        Me.ButtonMoveFiles = New Elegant.Ui.Button With {.Name = "ButtonMoveFiles", .Text = "Move Files", .CommandName = "MoveFiles"}
        Me.ButtonRemoveSelection = New Elegant.Ui.Button With {.Name = "ButtonRemoveSelection", .Text = "Remove Selection", .CommandName = "RemoveSelection"}

        Me.DropDownLayout.Popup = Me.PopupMenu11
        ' PopupMenu11 receives fifteen entries: four add or paste entries, Separator44, four
        ' delete, cut or move entries, Separator47, then five layout entries.
        Me.PopupMenu11.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonAddColumns, Me.ButtonAddSetOfFields, Me.ButtonAddReturnColumn, Me.ButtonPasteColumns,
            Me.Separator44, Me.ButtonDeleteSelectedColumn, Me.ButtonCutSelectedColumn, Me.ButtonMoveColumnRight,
            Me.ButtonMoveColumnLeft, Me.Separator47, Me.ButtonDefaultLayout, Me.ButtonDefaultColumnTitles,
            Me.ButtonSaveColumnLayout, Me.ButtonLoadColumnLayout, Me.ButtonResetLayoutForUsers})
        Me.SplitButtonInsertSpecialColumn.Popup = Me.PopupMenu40
        ' PopupMenu40 gets eight entries: four special columns, Separator92, then languages,
        ' document and workbook.
        Me.PopupMenu40.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonOwner, Me.ButtonMergeID, Me.ButtonMergingDate, Me.ButtonSourceFile, Me.Separator92,
            Me.ButtonLanguages, Me.ButtonDocument, Me.ButtonWorkbook})
        Me.SplitButtonFieldsManager.Popup = Me.PopupMenu57
        Me.PopupMenu57.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonFieldsManager, Me.ButtonWBSFieldsManager, Me.ButtonMinutesFieldsManager})
        ' The Layout group receives nine entries, with the edit mode toggle first and the fields
        ' manager split button last.
        Me.RibbonGroupLayout.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButtonEditMode, Me.DropDownLayout, Me.SplitButtonInsertSpecialColumn,
            Me.ButtonInsertFreeField, Me.ButtonMoveColumnLeft2, Me.ButtonMoveColumnRight2, Me.ButtonAddColumn,
            Me.ButtonAddSetOfFields2, Me.SplitButtonFieldsManager})
        Me.DropDownGeneralSettings.Popup = Me.PopupMenu50
        Me.PopupMenu50.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonGeneralSettings, Me.ButtonDomainSettings, Me.ButtonPerformanceTuning, Me.ButtonResetProfile,
            Me.ButtonProfileMgt})
        ' The Configuration group receives seven entries, from Permissions to the Encrypt toggle.
        Me.RibbonGroupConfiguration.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonPermissions, Me.ButtonNumberingRules2, Me.DropDownGeneralSettings,
            Me.ToggleButtonManageArticleDatabase, Me.ButtonCustomizeRibbonMnu, Me.ButtonOpenLogFilesMnu,
            Me.ToggleButtonEncrypt})
        Me.DropDownBackup.Popup = Me.PopupMenu21
        Me.PopupMenu21.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonMakeBackup, Me.ButtonBackupSettings})
        Me.DropDownArchive.Popup = Me.PopupMenu22
        Me.PopupMenu22.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonMoveFiles, Me.ButtonRemoveSelection})
        Me.RibbonGroupBackup.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownBackup, Me.DropDownArchive})
        ' The three groups go onto AdministrationTab in the order Layout, Configuration and
        ' Backup.
        Me.AdministrationTab.Controls.AddRange(New System.Windows.Forms.Control() {Me.RibbonGroupLayout, Me.RibbonGroupConfiguration, Me.RibbonGroupBackup})
    End Sub

    ''' <summary>The contextual tab shown with the planner (Gantt) views.</summary>
    Private Sub InitializeContextualTabPlanner()
        ' A contextual tab group holds its own tab pages. Here it has one page, RibbonTabPlanner,
        ' which receives three groups and is added to the group at the end of this method.
        ' InitializeComponent then adds the group to ContextualTabGroups, not to TabPages.
        Me.ContextualTabPlanner = New RibbonContextualTabGroup With {.Name = "ContextualTabPlanner", .Text = "Planner"}
        Me.RibbonTabPlanner = New RibbonTabPage With {.Name = "RibbonTabPlanner", .Text = "Planner"}
        Me.RibbonGroupPlannerOrganize = New RibbonGroup With {.Name = "RibbonGroupPlannerOrganize", .Text = "Organize", .CommandName = "RibbonGroupPlannerOrganize"}
        Me.RibbonGroupPlannerResources = New RibbonGroup With {.Name = "RibbonGroupPlannerResources", .Text = "Resources", .CommandName = "RibbonGroupPlannerResources"}
        Me.RibbonGroupPlannerExport = New RibbonGroup With {.Name = "RibbonGroupPlannerExport", .Text = "Export", .CommandName = "RibbonGroupPlannerExport"}
        Me.DropDownViewGantt = New DropDown With {.Name = "DropDownViewGantt", .Text = "View", .CommandName = "DropDownViewGantt"}
        Me.PopupMenu19 = New PopupMenu(Me.components) With {.Name = "PopupMenu19"}
        Me.DropDownZoomSettings = New DropDown With {.Name = "DropDownZoomSettings", .Text = "Zoom Settings", .CommandName = "DropDownZoomSettings"}
        Me.PopupMenu20 = New PopupMenu(Me.components) With {.Name = "PopupMenu20"}
        Me.ButtonSetGanttASAP = New Button With {.Name = "ButtonSetGanttASAP", .Text = "Set Gantt ASAP", .CommandName = "SetGanttASAP"}
        Me.ButtonCalendar = New Button With {.Name = "ButtonCalendar", .Text = "Calendar", .CommandName = "SetCalendar"}
        Me.ButtonGanttSettings = New Button With {.Name = "ButtonGanttSettings", .Text = "Gantt Settings", .CommandName = "GanttSettings"}
        ' lblGanttSettings starts with empty text and is the last entry of the Organize group.
        Me.lblGanttSettings = New Elegant.Ui.Label With {.Name = "lblGanttSettings", .Text = ""}
        ' The zoom commands come in pairs. ButtonZoomToFit1 and ButtonCenterToday1 in the View
        ' popup carry ZoomToFit and CenterToday, the same names as ButtonZoomToFit and
        ' ButtonCenterToday in the Zoom Settings popup.
        Me.ButtonZoomIn = New Button With {.Name = "ButtonZoomIn", .Text = "Zoom In", .CommandName = "ZoomIn"}
        Me.ButtonZoomOut = New Button With {.Name = "ButtonZoomOut", .Text = "Zoom Out", .CommandName = "ZoomOut"}
        Me.ButtonZoomToFit1 = New Button With {.Name = "ButtonZoomToFit1", .Text = "Zoom To Fit", .CommandName = "ZoomToFit"}
        Me.ButtonCenterToday1 = New Button With {.Name = "ButtonCenterToday1", .Text = "Center Today", .CommandName = "CenterToday"}
        ' ButtonSetZoomToGranularity and ButtonSetZoomToMinute are ToggleButtons despite their
        ' Button prefix, so each keeps a pressed state.
        Me.ButtonSetZoomToGranularity = New ToggleButton With {.Name = "ButtonSetZoomToGranularity", .Text = "Set Zoom To Granularity", .CommandName = "SetZoomToGranularity"}
        Me.ButtonSetZoomToMinute = New ToggleButton With {.Name = "ButtonSetZoomToMinute", .Text = "Set Zoom To Minute", .CommandName = "SetZoomToMinute"}
        Me.ButtonZoomToFit = New Button With {.Name = "ButtonZoomToFit", .Text = "Zoom To Fit", .CommandName = "ZoomToFit"}
        Me.ButtonCenterToday = New Button With {.Name = "ButtonCenterToday", .Text = "Center Today", .CommandName = "CenterToday"}
        Me.ButtonGanttAdjustResources = New Button With {.Name = "ButtonGanttAdjustResources", .Text = "Gantt Adjust Resources", .CommandName = "GanttAdjustResources"}
        Me.DropDownMSProject = New Elegant.Ui.DropDown With {.Name = "DropDownMSProject", .Text = "MS Project", .CommandName = "MSProject"}
        Me.PopupMenu41 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu41"}
        Me.ButtonGanttXML = New Button With {.Name = "ButtonGanttXML", .Text = "Gantt XML", .CommandName = "GanttXML"}
        ' buttonGanttImage starts with a lower-case letter. Its Name string uses the same
        ' spelling, and its command is GanttImage.
        Me.buttonGanttImage = New Button With {.Name = "buttonGanttImage", .Text = "Gantt Image", .CommandName = "GanttImage"}
        Me.ButtonExportMSProject = New Elegant.Ui.Button With {.Name = "ButtonExportMSProject", .Text = "Export MS Project", .CommandName = "ExportMSProject"}
        Me.ButtonImportMSProject = New Elegant.Ui.Button With {.Name = "ButtonImportMSProject", .Text = "Import MS Project", .CommandName = "ImportMSProject"}

        Me.DropDownViewGantt.Popup = Me.PopupMenu19
        Me.PopupMenu19.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonZoomIn, Me.ButtonZoomOut, Me.ButtonZoomToFit1, Me.ButtonCenterToday1})
        Me.DropDownZoomSettings.Popup = Me.PopupMenu20
        Me.PopupMenu20.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonSetZoomToGranularity, Me.ButtonSetZoomToMinute, Me.ButtonZoomToFit, Me.ButtonCenterToday})
        ' The Organize group receives six entries: the view and zoom drop-downs, three buttons and
        ' the settings label.
        Me.RibbonGroupPlannerOrganize.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownViewGantt, Me.DropDownZoomSettings, Me.ButtonSetGanttASAP, Me.ButtonCalendar,
            Me.ButtonGanttSettings, Me.lblGanttSettings})
        Me.RibbonGroupPlannerResources.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonGanttAdjustResources})
        Me.DropDownMSProject.Popup = Me.PopupMenu41
        Me.PopupMenu41.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonExportMSProject, Me.ButtonImportMSProject})
        Me.RibbonGroupPlannerExport.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownMSProject, Me.ButtonGanttXML, Me.buttonGanttImage})
        Me.RibbonTabPlanner.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.RibbonGroupPlannerOrganize, Me.RibbonGroupPlannerResources, Me.RibbonGroupPlannerExport})
        ' The only page is added to ContextualTabPlanner after its groups are complete.
        Me.ContextualTabPlanner.TabPages.AddRange(New RibbonTabPage() {Me.RibbonTabPlanner})
    End Sub

    ''' <summary>The contextual tab shown with the report views.</summary>
    Private Sub InitializeReportingContextualTab()
        ' The Report page receives seven groups: files, settings, style, edit, language,
        ' multi-report and print.
        Me.ReportingContextualTab = New RibbonContextualTabGroup With {.Name = "ReportingContextualTab", .Text = "Reporting"}
        Me.TabPageReport = New RibbonTabPage With {.Name = "TabPageReport", .Text = "Report"}
        Me.RibbonGroupReportFiles = New RibbonGroup With {.Name = "RibbonGroupReportFiles", .Text = "Files", .CommandName = "RibbonGroupReportFiles"}
        Me.RibbonGroupReportSettings = New RibbonGroup With {.Name = "RibbonGroupReportSettings", .Text = "Settings", .CommandName = "RibbonGroupReportSettings"}
        Me.RibbonGroupReportStyle = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupReportStyle", .Text = "Style", .CommandName = "RibbonGroupReportStyle"}
        Me.RibbonGroupReportEdit = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupReportEdit", .Text = "Edit", .CommandName = "RibbonGroupReportEdit"}
        Me.RibbonGroupReportLanguage = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupReportLanguage", .Text = "Language", .CommandName = "RibbonGroupReportLanguage"}
        ' RibbonGroupMultiReport has no command name. RibbonGroupPrint carries Print, the same
        ' command name as ButtonPrintReport inside it.
        Me.RibbonGroupMultiReport = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupMultiReport", .Text = "Multi Report"}
        Me.RibbonGroupPrint = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupPrint", .Text = "Print", .CommandName = "Print"}
        ' ButtonLoadReports is a SplitButton. Its main part runs ReportLoad, and its arrow lists
        ' the standard, recent and default loads.
        Me.ButtonLoadReports = New SplitButton With {.Name = "ButtonLoadReports", .Text = "Load", .CommandName = "ReportLoad"}
        Me.PopupMenu25 = New PopupMenu(Me.components) With {.Name = "PopupMenu25"}
        ' The numbered fields on this tab (Button85, DropDown12, ToggleButton5 and so on) say
        ' nothing about their role; read each one's caption and command name instead.
        Me.Button85 = New Button With {.Name = "Button85", .Text = "Save", .CommandName = "ReportSave"}
        ' DropDown12 is the Snapshot drop-down, bound to ReportSnapshot. Its menu stores a
        ' snapshot, reads one, or applies current data to one.
        Me.DropDown12 = New DropDown With {.Name = "DropDown12", .Text = "Snapshot", .CommandName = "ReportSnapshot"}
        Me.PopupMenu23 = New PopupMenu(Me.components) With {.Name = "PopupMenu23"}
        Me.ButtonReportStructure = New Button With {.Name = "ButtonReportStructure", .Text = "Report Structure", .CommandName = "ReportStructure"}
        ' SplitButtonExport and DropDownAnalytics have no command names. Their menu entries do
        ' carry commands: PDFReport and ExportReportToExcel, and the four analytics entries.
        Me.SplitButtonExport = New SplitButton With {.Name = "SplitButtonExport", .Text = "Export"}
        Me.PopupMenu56 = New PopupMenu(Me.components) With {.Name = "PopupMenu56"}
        Me.DropDownAnalytics = New DropDown With {.Name = "DropDownAnalytics", .Text = "Analytics"}
        Me.PopupMenu52 = New PopupMenu(Me.components) With {.Name = "PopupMenu52"}
        Me.Button81 = New Button With {.Name = "Button81", .Text = "Load Standard", .CommandName = "ReportLoadStandard"}
        Me.Button82 = New Button With {.Name = "Button82", .Text = "Load Recent", .CommandName = "ReportLoadRecent"}
        Me.Button84 = New Button With {.Name = "Button84", .Text = "Load Default", .CommandName = "ReportLoadDefault"}
        Me.Button74 = New Button With {.Name = "Button74", .Text = "Store Snapshot", .CommandName = "ReportStoreSnapshot"}
        Me.Button75 = New Button With {.Name = "Button75", .Text = "Read Snapshot", .CommandName = "ReportReadSnapshot"}
        Me.Button76 = New Button With {.Name = "Button76", .Text = "Apply Current Data To Snapshot", .CommandName = "ReportApplyCurrentDataToSnapshot"}
        Me.ButtonPDFReport = New Button With {.Name = "ButtonPDFReport", .Text = "PDF Report", .CommandName = "PDFReport"}
        Me.ButtonExcelReport = New Button With {.Name = "ButtonExcelReport", .Text = "Export To Excel", .CommandName = "ExportReportToExcel"}
        ' The four analytics entries use command names that start with Button, identical to their
        ' field names.
        Me.ButtonCreateDataSource = New Button With {.Name = "ButtonCreateDataSource", .Text = "Create Data Source", .CommandName = "ButtonCreateDataSource"}
        Me.ButtonReportingEngine = New Button With {.Name = "ButtonReportingEngine", .Text = "Reporting Engine", .CommandName = "ButtonReportingEngine"}
        Me.ButtonReportDesigner = New Button With {.Name = "ButtonReportDesigner", .Text = "Report Designer", .CommandName = "ButtonReportDesigner"}
        Me.ButtonViewReports = New Button With {.Name = "ButtonViewReports", .Text = "View Reports", .CommandName = "ButtonViewReports"}
        ' DropDown13 is a SplitButton despite its name. Its main part runs ReportPageBreaks, and
        ' its arrow offers add, remove and remove all.
        Me.DropDown13 = New SplitButton With {.Name = "DropDown13", .Text = "Page Breaks", .CommandName = "ReportPageBreaks"}
        Me.PopupMenu24 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu24"}
        ' DropDown8, Hide Show, opens the largest menu on the tab: twenty-three entries, split by
        ' Separator63 and Separator64 into row toggles, totals and grouping toggles, and colour
        ' toggles.
        Me.DropDown8 = New DropDown With {.Name = "DropDown8", .Text = "Hide Show", .CommandName = "ReportHideShow"}
        Me.PopupMenu26 = New PopupMenu(Me.components) With {.Name = "PopupMenu26"}
        Me.DropDown9 = New DropDown With {.Name = "DropDown9", .Text = "Miscellaneous", .CommandName = "ReportMiscellaneous"}
        Me.PopupMenu27 = New PopupMenu(Me.components) With {.Name = "PopupMenu27"}
        ' DropDown10, Totals, has no command name and only opens its four-entry menu.
        Me.DropDown10 = New Elegant.Ui.DropDown With {.Name = "DropDown10", .Text = "Totals"}
        Me.PopupMenu29 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu29"}
        Me.DropDown14 = New Elegant.Ui.DropDown With {.Name = "DropDown14", .Text = "Security", .CommandName = "ReportSecurity"}
        Me.PopupMenu28 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu28"}
        ' cmbHideTotals and btnHideLevels are not inside any menu; they stand directly in the
        ' Settings group after the five drop-downs.
        Me.cmbHideTotals = New ComboBox With {.Name = "cmbHideTotals", .Text = "Hide Totals", .CommandName = "ReportHideTotals"}
        Me.btnHideLevels = New Elegant.Ui.Button With {.Name = "btnHideLevels", .Text = "Hide Levels", .CommandName = "HideLevels"}
        Me.Button90 = New Elegant.Ui.Button With {.Name = "Button90", .Text = "Add Page Break", .CommandName = "ReportAddPageBreak"}
        Me.Button91 = New Elegant.Ui.Button With {.Name = "Button91", .Text = "Remove Page Break", .CommandName = "ReportRemovePageBreak"}
        Me.Button92 = New Elegant.Ui.Button With {.Name = "Button92", .Text = "Remove All Page Breaks", .CommandName = "ReportRemoveAllPageBreaks"}
        Me.ToggleButton5 = New ToggleButton With {.Name = "ToggleButton5", .Text = "Detailed Rows", .CommandName = "ReportDetailedRows"}
        Me.ToggleButton6 = New ToggleButton With {.Name = "ToggleButton6", .Text = "No Headers In Export", .CommandName = "ReportNoHeadersInExport"}
        Me.ToggleButton7 = New ToggleButton With {.Name = "ToggleButton7", .Text = "Database Of Estimate", .CommandName = "ReportDatabaseOfEstimate"}
        Me.ToggleButton8 = New ToggleButton With {.Name = "ToggleButton8", .Text = "Overhead Costs Minute", .CommandName = "ReportOverheadCostsMinute"}
        Me.ToggleButton10 = New ToggleButton With {.Name = "ToggleButton10", .Text = "Prices On Detailed Rows", .CommandName = "ReportPricesOnDetailedRows"}
        Me.ToggleButtonPricesPerUnit = New ToggleButton With {.Name = "ToggleButtonPricesPerUnit", .Text = "Prices Per Unit", .CommandName = "ReportPricesPerUnit"}
        Me.ToggleButton9 = New ToggleButton With {.Name = "ToggleButton9", .Text = "Grid Lines", .CommandName = "ReportGridLines"}
        Me.Separator63 = New Separator With {.Name = "Separator63"}
        Me.ToggleButton12 = New ToggleButton With {.Name = "ToggleButton12", .Text = "Details Of Options", .CommandName = "ReportDetailsOfOptions"}
        Me.ToggleButton13 = New ToggleButton With {.Name = "ToggleButton13", .Text = "Groups Contents", .CommandName = "ReportGroupsContents"}
        Me.ToggleButtonHideGroupDetailPrices = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonHideGroupDetailPrices", .Text = "Hide Group Detail Prices", .CommandName = "ReportHideGroupDetailPrices"}
        Me.ToggleButtonExpandAllSets = New ToggleButton With {.Name = "ToggleButtonExpandAllSets", .Text = "Expand All Sets", .CommandName = "ReportExpandAllSets"}
        Me.ToggleButtonSortAndGroupRows = New ToggleButton With {.Name = "ToggleButtonSortAndGroupRows", .Text = "Sort And Group Rows", .CommandName = "ReportSortAndGroupRows"}
        Me.ToggleButton22 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton22", .Text = "Grand Total Row", .CommandName = "ReportGrandTotalRow"}
        Me.ToggleButton33 = New ToggleButton With {.Name = "ToggleButton33", .Text = "Global Total Rows", .CommandName = "ReportGlobalTotalRows"}
        Me.ToggleButton18 = New ToggleButton With {.Name = "ToggleButton18", .Text = "Value Added Tax Rows", .CommandName = "ReportValueAddedTaxRows"}
        ' The field is spelled ShowTotalsIInBranches, while its command is
        ' ReportShowTotalsInBranch, in the singular.
        Me.ShowTotalsIInBranches = New ToggleButton With {.Name = "ShowTotalsIInBranches", .Text = "Show Totals In Branches", .CommandName = "ReportShowTotalsInBranch"}
        Me.ToggleButton35 = New ToggleButton With {.Name = "ToggleButton35", .Text = "Page Break Before Options", .CommandName = "ReportPageBreakBeforeOptions"}
        ' ToggleButtonTakeAllRowsIDIQ is bound to TakeAllRowsRegardlessTheirQuantities, one of the
        ' few entries in this menu without the Report prefix on its command.
        Me.ToggleButtonTakeAllRowsIDIQ = New ToggleButton With {.Name = "ToggleButtonTakeAllRowsIDIQ", .Text = "Take All Rows", .CommandName = "TakeAllRowsRegardlessTheirQuantities"}
        Me.Separator64 = New Separator With {.Name = "Separator64"}
        ' ToggleButtonColorMarkers carries the command ReportColorMakers, spelled as written; bind
        ' and search by that exact text.
        Me.ToggleButtonColorMarkers = New ToggleButton With {.Name = "ToggleButtonColorMarkers", .Text = "Color Markers", .CommandName = "ReportColorMakers"}
        Me.ToggleButtonColorGroups = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonColorGroups", .Text = "Color Groups", .CommandName = "ReportColorGroups"}
        Me.ToggleButtonColorBase = New ToggleButton With {.Name = "ToggleButtonColorBase", .Text = "Color Base", .CommandName = "ReportColorBase"}
        Me.ButtonEditFamilyTable = New Button With {.Name = "ButtonEditFamilyTable", .Text = "Edit Family Table", .CommandName = "ReportEditFamilyTable"}
        Me.ToggleButton15 = New ToggleButton With {.Name = "ToggleButton15", .Text = "Call Of Contracts", .CommandName = "ReportCallOfContracts"}
        Me.ToggleButtonCocWithDatabase = New ToggleButton With {.Name = "ToggleButtonCocWithDatabase", .Text = "Coc With Database", .CommandName = "ReportCoCWithDatabase"}
        Me.ToggleButtonCoCWithTable = New ToggleButton With {.Name = "ToggleButtonCoCWithTable", .Text = "Co C With Table", .CommandName = "ReportCoCWithTable"}
        Me.ButtonAllowance = New Elegant.Ui.Button With {.Name = "ButtonAllowance", .Text = "Allowance", .CommandName = "ReportAllowance"}
        Me.ToggleButton16 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton16", .Text = "Sub Totals Title Color", .CommandName = "ReportSubTotalsTitleColor"}
        ' The caption says Ignore WBS Structure, but the command is ReportIgnoreBOQStructure.
        Me.ToggleButtonIgnoreWBSStructure = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonIgnoreWBSStructure", .Text = "Ignore WBS Structure", .CommandName = "ReportIgnoreBOQStructure"}
        Me.ToggleButton20 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton20", .Text = "Accurate Selling Prices", .CommandName = "ReportAccurateSellingPrices"}
        Me.ToggleButton21 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton21", .Text = "Accurate Costs", .CommandName = "ReportAccurateCosts"}
        ' Button83 and Button93 are ToggleButtons, whatever their names say. Together with
        ' ToggleButton17 (Change Password) they make up the Security menu.
        Me.Button83 = New Elegant.Ui.ToggleButton With {.Name = "Button83", .Text = "Lock Report", .CommandName = "ReportLockReport"}
        Me.Button93 = New Elegant.Ui.ToggleButton With {.Name = "Button93", .Text = "Unlock Report", .CommandName = "ReportUnlockReport"}
        Me.ToggleButton17 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton17", .Text = "Change Password", .CommandName = "ReportChangePassword"}
        ' Label1 and ComboBox1 are the whole Style group: a caption and the combo bound to
        ' ReportType.
        Me.Label1 = New Elegant.Ui.Label With {.Name = "Label1", .Text = "Report Type"}
        Me.ComboBox1 = New Elegant.Ui.ComboBox With {.Name = "ComboBox1", .Text = "Type", .CommandName = "ReportType"}
        ' The Edit group receives eight toggles. ToggleButton23 (Bottom Area Of WBS) is placed
        ' after ToggleButton27, so the group's order does not follow the numbers.
        Me.ToggleButton24 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton24", .Text = "Header", .CommandName = "ReportHeader"}
        Me.ToggleButton25 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton25", .Text = "Page Header", .CommandName = "ReportPageHeader"}
        Me.ToggleButton26 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton26", .Text = "Footer", .CommandName = "ReportFooter"}
        Me.ToggleButton27 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton27", .Text = "Option Page", .CommandName = "ReportOptionPage"}
        Me.ToggleButton23 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton23", .Text = "Bottom Area Of WBS", .CommandName = "ReportBottomAreaOfWBS"}
        Me.ToggleButton28 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton28", .Text = "WBS Bottom", .CommandName = "ReportWBSBottom"}
        Me.ToggleButton29 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton29", .Text = "Core Estimate", .CommandName = "ReportCoreEstimate"}
        Me.ToggleButton30 = New Elegant.Ui.ToggleButton With {.Name = "ToggleButton30", .Text = "Optional Area", .CommandName = "ReportOptionalArea"}
        Me.Button79 = New Elegant.Ui.Button With {.Name = "Button79", .Text = "Set Language", .CommandName = "ReportSetLanguage"}
        Me.Button80 = New Elegant.Ui.Button With {.Name = "Button80", .Text = "Amounts In Words", .CommandName = "ReportAmountsInWords"}
        Me.ButtonShowLanguage = New Elegant.Ui.Button With {.Name = "ButtonShowLanguage", .Text = "Show Language", .CommandName = "ShowLanguage"}
        Me.ButtonMultiSettings = New Elegant.Ui.Button With {.Name = "ButtonMultiSettings", .Text = "Settings", .CommandName = "MultiReportSettings"}
        ' Label14, captioned Part, sits next to ComboReportPart, which is bound to ReportPart, in
        ' the Multi Report group.
        Me.Label14 = New Label With {.Name = "Label14", .Text = "Part"}
        Me.ComboReportPart = New ComboBox With {.Name = "ComboReportPart", .Text = "Report Part", .CommandName = "ReportPart"}
        Me.ButtonPrintReport = New Elegant.Ui.Button With {.Name = "ButtonPrintReport", .Text = "Print", .CommandName = "Print"}
        Me.ButtonPrintPreview = New Elegant.Ui.Button With {.Name = "ButtonPrintPreview", .Text = "Print Preview", .CommandName = "PrintPreview"}
        Me.ButtonPageSetup = New Elegant.Ui.Button With {.Name = "ButtonPageSetup", .Text = "Page Setup", .CommandName = "PageSetup"}

        Me.ButtonLoadReports.Popup = Me.PopupMenu25
        Me.PopupMenu25.Items.AddRange(New System.Windows.Forms.Control() {Me.Button81, Me.Button82, Me.Button84})
        Me.DropDown12.Popup = Me.PopupMenu23
        Me.PopupMenu23.Items.AddRange(New System.Windows.Forms.Control() {Me.Button74, Me.Button75, Me.Button76})
        Me.SplitButtonExport.Popup = Me.PopupMenu56
        Me.PopupMenu56.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonPDFReport, Me.ButtonExcelReport})
        Me.DropDownAnalytics.Popup = Me.PopupMenu52
        Me.PopupMenu52.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonCreateDataSource, Me.ButtonReportingEngine, Me.ButtonReportDesigner, Me.ButtonViewReports})
        Me.RibbonGroupReportFiles.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonLoadReports, Me.Button85, Me.DropDown12, Me.ButtonReportStructure, Me.SplitButtonExport,
            Me.DropDownAnalytics})
        Me.DropDown13.Popup = Me.PopupMenu24
        Me.PopupMenu24.Items.AddRange(New System.Windows.Forms.Control() {Me.Button90, Me.Button91, Me.Button92})
        Me.DropDown8.Popup = Me.PopupMenu26
        ' PopupMenu26 gets its twenty-three entries in one array, with both separators inside it.
        Me.PopupMenu26.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButton5, Me.ToggleButton6, Me.ToggleButton7, Me.ToggleButton8, Me.ToggleButton10,
            Me.ToggleButtonPricesPerUnit, Me.ToggleButton9, Me.Separator63, Me.ToggleButton12, Me.ToggleButton13,
            Me.ToggleButtonHideGroupDetailPrices, Me.ToggleButtonExpandAllSets, Me.ToggleButtonSortAndGroupRows,
            Me.ToggleButton22, Me.ToggleButton33, Me.ToggleButton18, Me.ShowTotalsIInBranches, Me.ToggleButton35,
            Me.ToggleButtonTakeAllRowsIDIQ, Me.Separator64, Me.ToggleButtonColorMarkers,
            Me.ToggleButtonColorGroups, Me.ToggleButtonColorBase})
        Me.DropDown9.Popup = Me.PopupMenu27
        Me.PopupMenu27.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonEditFamilyTable, Me.ToggleButton15, Me.ToggleButtonCocWithDatabase,
            Me.ToggleButtonCoCWithTable, Me.ButtonAllowance})
        Me.DropDown10.Popup = Me.PopupMenu29
        Me.PopupMenu29.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButton16, Me.ToggleButtonIgnoreWBSStructure, Me.ToggleButton20, Me.ToggleButton21})
        Me.DropDown14.Popup = Me.PopupMenu28
        Me.PopupMenu28.Items.AddRange(New System.Windows.Forms.Control() {Me.Button83, Me.Button93, Me.ToggleButton17})
        ' The Settings group receives seven entries: five drop-downs, the hide-totals combo and
        ' the hide-levels button.
        Me.RibbonGroupReportSettings.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDown13, Me.DropDown8, Me.DropDown9, Me.DropDown10, Me.DropDown14, Me.cmbHideTotals,
            Me.btnHideLevels})
        Me.RibbonGroupReportStyle.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.ComboBox1})
        Me.RibbonGroupReportEdit.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButton24, Me.ToggleButton25, Me.ToggleButton26, Me.ToggleButton27, Me.ToggleButton23,
            Me.ToggleButton28, Me.ToggleButton29, Me.ToggleButton30})
        Me.RibbonGroupReportLanguage.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button79, Me.Button80, Me.ButtonShowLanguage})
        Me.RibbonGroupMultiReport.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonMultiSettings, Me.Label14, Me.ComboReportPart})
        Me.RibbonGroupPrint.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonPrintReport, Me.ButtonPrintPreview, Me.ButtonPageSetup})
        ' The seven groups go onto TabPageReport, which is then added to its contextual group.
        Me.TabPageReport.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.RibbonGroupReportFiles, Me.RibbonGroupReportSettings, Me.RibbonGroupReportStyle,
            Me.RibbonGroupReportEdit, Me.RibbonGroupReportLanguage, Me.RibbonGroupMultiReport,
            Me.RibbonGroupPrint})
        Me.ReportingContextualTab.TabPages.AddRange(New RibbonTabPage() {Me.TabPageReport})
    End Sub

    ''' <summary>The contextual tab shown with the article and set databases.</summary>
    Private Sub InitializeContextualTabDatabase()
        ' The Database contextual group holds one page, RibbonTabPage1, which receives six groups.
        Me.ContextualTabDatabase = New Elegant.Ui.RibbonContextualTabGroup With {.Name = "ContextualTabDatabase", .Text = "Database"}
        Me.RibbonTabPage1 = New Elegant.Ui.RibbonTabPage With {.Name = "RibbonTabPage1", .Text = "Database"}
        Me.RibbonGroupManageSets = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupManageSets", .Text = "Sets", .CommandName = "RibbonGroupManageSets"}
        Me.RibbonGroupManageArticles = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupManageArticles", .Text = "Articles", .CommandName = "RibbonGroupManageArticles"}
        Me.RibbonGroupDbaseAutomation = New RibbonGroup With {.Name = "RibbonGroupDbaseAutomation", .Text = "Automation", .CommandName = "RibbonGroupDbaseAutomation"}
        Me.RibbonGroupCheckAndOptimize = New RibbonGroup With {.Name = "RibbonGroupCheckAndOptimize", .Text = "Check and Optimize", .CommandName = "RibbonGroupCheckAndOptimize"}
        Me.RibbonGroupDbaseExport = New RibbonGroup With {.Name = "RibbonGroupDbaseExport", .Text = "Export", .CommandName = "RibbonGroupDbaseExport"}
        Me.RibbonGroupTest = New RibbonGroup With {.Name = "RibbonGroupTest", .Text = "Test", .CommandName = "RibbonGroupTest"}
        Me.DropDownSets = New Elegant.Ui.DropDown With {.Name = "DropDownSets", .Text = "Sets", .CommandName = "DropDownSets"}
        Me.PopupMenu18 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu18"}
        ' ButtonInsertNewSet, ButtonDeleteSelectedSet and ButtonSeekSet stand directly in the Sets
        ' group. Their copies with suffix 2, inside DropDownSets' popup, carry the same commands.
        ' The popup also adds CloneSet, which appears only there.
        Me.ButtonInsertNewSet = New Elegant.Ui.Button With {.Name = "ButtonInsertNewSet", .Text = "Insert New Set", .CommandName = "InsertNewSet"}
        Me.ButtonDeleteSelectedSet = New Elegant.Ui.Button With {.Name = "ButtonDeleteSelectedSet", .Text = "Delete Selected Set", .CommandName = "DeleteSelectedSet"}
        Me.ButtonSeekSet = New Button With {.Name = "ButtonSeekSet", .Text = "Seek Set", .CommandName = "SeekSet"}
        Me.ButtonInsertNewSet2 = New Elegant.Ui.Button With {.Name = "ButtonInsertNewSet2", .Text = "Insert New Set", .CommandName = "InsertNewSet"}
        Me.ButtonCloneSelectedSet = New Elegant.Ui.Button With {.Name = "ButtonCloneSelectedSet", .Text = "Clone Selected Set", .CommandName = "CloneSet"}
        Me.ButtonDeleteSelectedSet2 = New Elegant.Ui.Button With {.Name = "ButtonDeleteSelectedSet2", .Text = "Delete Selected Set", .CommandName = "DeleteSelectedSet"}
        Me.ButtonSeekSet2 = New Button With {.Name = "ButtonSeekSet2", .Text = "Seek Set", .CommandName = "SeekSet"}
        Me.DropDownArticles = New Elegant.Ui.DropDown With {.Name = "DropDownArticles", .Text = "Articles", .CommandName = "DropDownArticles"}
        Me.PopupMenu31 = New Elegant.Ui.PopupMenu(Me.components) With {.Name = "PopupMenu31"}
        ' ButtonInstertNewArticle keeps that field spelling, while its caption and command say
        ' Insert New Article. It shares InsertNewArticle with ButtonInsertNewArticle2, and the
        ' source and seek buttons are paired in the same way.
        Me.ButtonInstertNewArticle = New Button With {.Name = "ButtonInstertNewArticle", .Text = "Insert New Article", .CommandName = "InsertNewArticle"}
        Me.ButtonOpenSource = New Button With {.Name = "ButtonOpenSource", .Text = "Open Source", .CommandName = "OpenArticleSource"}
        Me.ButtonSeekArticle = New Button With {.Name = "ButtonSeekArticle", .Text = "Seek Article", .CommandName = "SeekArticle"}
        Me.ButtonAddFields = New Button With {.Name = "ButtonAddFields", .Text = "Add Fields", .CommandName = "AddFields"}
        Me.ButtonInsertNewArticle2 = New Elegant.Ui.Button With {.Name = "ButtonInsertNewArticle2", .Text = "Insert New Article", .CommandName = "InsertNewArticle"}
        Me.ButtonCloneSelectedArticle = New Elegant.Ui.Button With {.Name = "ButtonCloneSelectedArticle", .Text = "Clone Selected Article", .CommandName = "CloneSelectedArticle"}
        Me.ButtonDeleteSelectedArticle = New Elegant.Ui.Button With {.Name = "ButtonDeleteSelectedArticle", .Text = "Delete Selected Article", .CommandName = "DeleteSelectedArticle"}
        Me.ButtonInsertVirtualArticle = New Button With {.Name = "ButtonInsertVirtualArticle", .Text = "Insert Virtual Article", .CommandName = "InsertVirtualArticle"}
        Me.ButtonOpenArticleSource2 = New Button With {.Name = "ButtonOpenArticleSource2", .Text = "Open Article Source", .CommandName = "OpenArticleSource"}
        Me.ButtonSeekArticles2 = New Button With {.Name = "ButtonSeekArticles2", .Text = "Seek Article", .CommandName = "SeekArticle"}
        Me.DropDownBehavior = New DropDown With {.Name = "DropDownBehavior", .Text = "Behavior", .CommandName = "DropDownBehavior"}
        Me.PopupMenu37 = New PopupMenu(Me.components) With {.Name = "PopupMenu37"}
        Me.DropDownWorkbook = New DropDown With {.Name = "DropDownWorkbook", .Text = "Workbook", .CommandName = "DropDownWorkbook"}
        Me.PopupMenu32 = New PopupMenu(Me.components) With {.Name = "PopupMenu32"}
        Me.DropDownDocument = New DropDown With {.Name = "DropDownDocument", .Text = "Document", .CommandName = "DropDownDocument"}
        Me.PopupMenu33 = New PopupMenu(Me.components) With {.Name = "PopupMenu33"}
        Me.ButtonEditTree = New Button With {.Name = "ButtonEditTree", .Text = "Edit Tree", .CommandName = "EditTree"}
        Me.ButtonToEstimate = New Button With {.Name = "ButtonToEstimate", .Text = "To Estimate", .CommandName = "ToEstimate"}
        ' The Behavior menu receives thirteen entries: two identification toggles, a separator,
        ' two lock toggles, a separator, four tree field toggles, a separator and two mapping
        ' toggles.
        Me.ToggleButtonIdentifyReferenceOnly = New ToggleButton With {.Name = "ToggleButtonIdentifyReferenceOnly", .Text = "Identify Reference Only", .CommandName = "IdentifyReferenceOnly"}
        Me.ToggleButtonIdentifyAllFields = New ToggleButton With {.Name = "ToggleButtonIdentifyAllFields", .Text = "Identify All Fields", .CommandName = "IdentifyAllFields"}
        Me.Separator73 = New Separator With {.Name = "Separator73"}
        Me.ToggleButtonLockInEstimates = New ToggleButton With {.Name = "ToggleButtonLockInEstimates", .Text = "Lock In Estimates", .CommandName = "LockInEstimates"}
        Me.ToggleButtonUnlockInEstimates = New ToggleButton With {.Name = "ToggleButtonUnlockInEstimates", .Text = "Unlock In Estimates", .CommandName = "UnLockInEstimates"}
        Me.Separator74 = New Separator With {.Name = "Separator74"}
        ' For each tree field toggle, the Tag equals the end of its command name:
        ' TreeFieldIdentificationFamily carries Tag Family, and
        ' TreeFieldIdentificationUserDefinedField carries UserDefinedField.
        Me.ToggleButtonTreeFieldReference = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonTreeFieldReference", .Text = "Tree Field Reference", .CommandName = "TreeFieldIdentificationReference", .Tag = "Reference"}
        Me.ToggleButtonTreeFieldFamily = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonTreeFieldFamily", .Text = "Tree Field Family", .CommandName = "TreeFieldIdentificationFamily", .Tag = "Family"}
        Me.ToggleButtonTreeFieldUserDefinedField = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonTreeFieldUserDefinedField", .Text = "Tree Field User Defined Field", .CommandName = "TreeFieldIdentificationUserDefinedField", .Tag = "UserDefinedField"}
        Me.ToggleButtonTreeFieldManufacturer = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonTreeFieldManufacturer", .Text = "Tree Field Manufacturer", .CommandName = "TreeFieldIdentificationManufacturer", .Tag = "Manufacturer"}
        Me.Separator75 = New Separator With {.Name = "Separator75"}
        Me.ToggleButtonMapNegotiation = New ToggleButton With {.Name = "ToggleButtonMapNegotiation", .Text = "Map Negotiation On Material", .CommandName = "MapNegotiationOnMaterial"}
        Me.ToggleButtonMapEfficiency = New ToggleButton With {.Name = "ToggleButtonMapEfficiency", .Text = "Map Efficiency On Workforce", .CommandName = "MapEfficiencyOnWorkforce"}
        Me.ButtonInsertWorkbook = New Button With {.Name = "ButtonInsertWorkbook", .Text = "Insert Workbook", .CommandName = "InsertWorkbook"}
        Me.ButtonInsertBlankWorkbook = New Button With {.Name = "ButtonInsertBlankWorkbook", .Text = "Insert Blank Workbook", .CommandName = "InsertBlankWorkbook"}
        Me.ButtonRemoveWorkbook = New Button With {.Name = "ButtonRemoveWorkbook", .Text = "Remove Workbook", .CommandName = "RemoveWorkbook"}
        ' The caption Edit WB Kunder Excel is the field name split into words, and the command
        ' name is EditWBKunderExcel.
        Me.ButtonEditWBKunderExcel = New Button With {.Name = "ButtonEditWBKunderExcel", .Text = "Edit WB Kunder Excel", .CommandName = "EditWBKunderExcel"}
        Me.ButtonInsertDocument = New Button With {.Name = "ButtonInsertDocument", .Text = "Insert Document", .CommandName = "InsertDocument"}
        Me.ButtonInsertBlankDocument = New Button With {.Name = "ButtonInsertBlankDocument", .Text = "Insert Blank Document", .CommandName = "InsertBlankDocument"}
        Me.ButtonRemoveDocument = New Button With {.Name = "ButtonRemoveDocument", .Text = "Remove Document", .CommandName = "RemoveDocument"}
        Me.ButtonEditDocumentUnderWord = New Button With {.Name = "ButtonEditDocumentUnderWord", .Text = "Edit Document Under Word", .CommandName = "EditDocumentUnderWord"}
        Me.DropDownReplace = New DropDown With {.Name = "DropDownReplace", .Text = "Replace", .CommandName = "DropDownReplace"}
        Me.PopupMenu34 = New PopupMenu(Me.components) With {.Name = "PopupMenu34"}
        Me.DropDownIntegrity = New DropDown With {.Name = "DropDownIntegrity", .Text = "Integrity", .CommandName = "DropDownIntegrity"}
        Me.PopupMenu35 = New PopupMenu(Me.components) With {.Name = "PopupMenu35"}
        ' ButtonOptimize stands directly in the Check and Optimize group, after the Replace and
        ' Integrity drop-downs.
        Me.ButtonOptimize = New Button With {.Name = "ButtonOptimize", .Text = "Optimize", .CommandName = "Optimize"}
        Me.ButtonUpdateAllMatchingArticles = New Button With {.Name = "ButtonUpdateAllMatchingArticles", .Text = "Update All Matching Articles", .CommandName = "UpdateAllMatchingArticles"}
        Me.ButtonReplaceAField = New Button With {.Name = "ButtonReplaceAField", .Text = "Replace A Field", .CommandName = "ReplaceAField"}
        Me.ButtonCheckCurrentSet = New Button With {.Name = "ButtonCheckCurrentSet", .Text = "Check Current Set", .CommandName = "CheckCurrentSet"}
        Me.ButtonCheckAllSets = New Button With {.Name = "ButtonCheckAllSets", .Text = "Check All Sets", .CommandName = "CheckAllSets"}
        Me.DropDownExcel2 = New DropDown With {.Name = "DropDownExcel2", .Text = "Excel", .CommandName = "DropDownExcel2"}
        Me.PopupMenu36 = New PopupMenu(Me.components) With {.Name = "PopupMenu36"}
        Me.DropDownWord2 = New DropDown With {.Name = "DropDownWord2", .Text = "Word", .CommandName = "DropDownWord2"}
        Me.PopupMenu38 = New PopupMenu(Me.components) With {.Name = "PopupMenu38"}
        Me.ButtonExportAccordingToFilter = New Button With {.Name = "ButtonExportAccordingToFilter", .Text = "Export According To Filter", .CommandName = "ExportAccordingToFilter"}
        Me.ButtonExportWorkbookToExcel = New Button With {.Name = "ButtonExportWorkbookToExcel", .Text = "Export Workbook To Excel", .CommandName = "ExportWorkbookToExcel"}
        Me.ButtonExportDocumentToWord = New Button With {.Name = "ButtonExportDocumentToWord", .Text = "Export Document To Word", .CommandName = "ExportDocumentToWord"}
        ' The Test group receives CreateTestSetDbase, UserManagement, and a toggle bound to the
        ' command Test.
        Me.ButtonCreateTestSetDbase = New Button With {.Name = "ButtonCreateTestSetDbase", .Text = "Create Test Set Dbase", .CommandName = "CreateTestSetDbase"}
        Me.ButtonUserManagement = New Button With {.Name = "ButtonUserManagement", .Text = "User Management", .CommandName = "UserManagement"}
        Me.ToggleButtonTest = New ToggleButton With {.Name = "ToggleButtonTest", .Text = "Test", .CommandName = "Test"}

        Me.DropDownSets.Popup = Me.PopupMenu18
        Me.PopupMenu18.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonInsertNewSet2, Me.ButtonCloneSelectedSet, Me.ButtonDeleteSelectedSet2, Me.ButtonSeekSet2})
        Me.RibbonGroupManageSets.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownSets, Me.ButtonInsertNewSet, Me.ButtonDeleteSelectedSet, Me.ButtonSeekSet})
        Me.DropDownArticles.Popup = Me.PopupMenu31
        Me.PopupMenu31.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonInsertNewArticle2, Me.ButtonCloneSelectedArticle, Me.ButtonDeleteSelectedArticle,
            Me.ButtonInsertVirtualArticle, Me.ButtonOpenArticleSource2, Me.ButtonSeekArticles2})
        Me.RibbonGroupManageArticles.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownArticles, Me.ButtonInstertNewArticle, Me.ButtonOpenSource, Me.ButtonSeekArticle,
            Me.ButtonAddFields})
        Me.DropDownBehavior.Popup = Me.PopupMenu37
        Me.PopupMenu37.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButtonIdentifyReferenceOnly, Me.ToggleButtonIdentifyAllFields, Me.Separator73,
            Me.ToggleButtonLockInEstimates, Me.ToggleButtonUnlockInEstimates, Me.Separator74,
            Me.ToggleButtonTreeFieldReference, Me.ToggleButtonTreeFieldFamily,
            Me.ToggleButtonTreeFieldUserDefinedField, Me.ToggleButtonTreeFieldManufacturer, Me.Separator75,
            Me.ToggleButtonMapNegotiation, Me.ToggleButtonMapEfficiency})
        Me.DropDownWorkbook.Popup = Me.PopupMenu32
        Me.PopupMenu32.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonInsertWorkbook, Me.ButtonInsertBlankWorkbook, Me.ButtonRemoveWorkbook,
            Me.ButtonEditWBKunderExcel})
        Me.DropDownDocument.Popup = Me.PopupMenu33
        Me.PopupMenu33.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonInsertDocument, Me.ButtonInsertBlankDocument, Me.ButtonRemoveDocument,
            Me.ButtonEditDocumentUnderWord})
        Me.RibbonGroupDbaseAutomation.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.DropDownBehavior, Me.DropDownWorkbook, Me.DropDownDocument, Me.ButtonEditTree,
            Me.ButtonToEstimate})
        Me.DropDownReplace.Popup = Me.PopupMenu34
        Me.PopupMenu34.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonUpdateAllMatchingArticles, Me.ButtonReplaceAField})
        Me.DropDownIntegrity.Popup = Me.PopupMenu35
        Me.PopupMenu35.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonCheckCurrentSet, Me.ButtonCheckAllSets})
        Me.RibbonGroupCheckAndOptimize.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownReplace, Me.DropDownIntegrity, Me.ButtonOptimize})
        Me.DropDownExcel2.Popup = Me.PopupMenu36
        Me.PopupMenu36.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonExportAccordingToFilter, Me.ButtonExportWorkbookToExcel})
        Me.DropDownWord2.Popup = Me.PopupMenu38
        Me.PopupMenu38.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonExportDocumentToWord})
        Me.RibbonGroupDbaseExport.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownExcel2, Me.DropDownWord2})
        Me.RibbonGroupTest.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonCreateTestSetDbase, Me.ButtonUserManagement, Me.ToggleButtonTest})
        Me.RibbonTabPage1.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.RibbonGroupManageSets, Me.RibbonGroupManageArticles, Me.RibbonGroupDbaseAutomation,
            Me.RibbonGroupCheckAndOptimize, Me.RibbonGroupDbaseExport, Me.RibbonGroupTest})
        ' The finished page is added to ContextualTabDatabase, and InitializeComponent later adds
        ' that group to MainRibbon.
        Me.ContextualTabDatabase.TabPages.AddRange(New RibbonTabPage() {Me.RibbonTabPage1})
    End Sub

    ''' <summary>The contextual tab shown with the cash data view.</summary>
    Private Sub InitializeContextualTabCashData()
        ' The Cash Data group holds one page, TabPageCash, with two groups, neither of which has a
        ' command name.
        Me.ContextualTabCashData = New Elegant.Ui.RibbonContextualTabGroup With {.Name = "ContextualTabCashData", .Text = "Cash Data"}
        Me.TabPageCash = New Elegant.Ui.RibbonTabPage With {.Name = "TabPageCash", .Text = "Cash"}
        Me.RibbonGroupSpreading = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupSpreading", .Text = "Spreading"}
        Me.RibbonGroupDistributionCurve = New Elegant.Ui.RibbonGroup With {.Name = "RibbonGroupDistributionCurve", .Text = "Distribution Curve"}
        ' The four spreading toggles carry Manual, ManualAided, PropagateFormula and
        ' AutomaticWithCurve; the last is the command of ToggleButtonWithCurve.
        Me.ToggleButtonManual = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonManual", .Text = "Manual", .CommandName = "Manual"}
        Me.ToggleButtonManualAided = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonManualAided", .Text = "Manual Aided", .CommandName = "ManualAided"}
        Me.ToggleButtonPropagateFormula = New Ui.ToggleButton With {.Name = "ToggleButtonPropagateFormula", .Text = "Propagate Formula", .CommandName = "PropagateFormula"}
        Me.ToggleButtonWithCurve = New Elegant.Ui.ToggleButton With {.Name = "ToggleButtonWithCurve", .Text = "With Curve", .CommandName = "AutomaticWithCurve"}
        ' ComboBoxSelectCurve is bound to SelectCurve and heads the Distribution Curve group,
        ' followed by the set and remove curve buttons.
        Me.ComboBoxSelectCurve = New Elegant.Ui.ComboBox With {.Name = "ComboBoxSelectCurve", .Text = "Select Curve", .CommandName = "SelectCurve"}
        Me.ButtonSetCurve = New Elegant.Ui.Button With {.Name = "ButtonSetCurve", .Text = "Set Curve", .CommandName = "SetCurve"}
        Me.ButtonRemoveCurve = New Elegant.Ui.Button With {.Name = "ButtonRemoveCurve", .Text = "Remove Curve", .CommandName = "RemoveCurve"}
        Me.ButtonCashFlowCurve = New Button With {.Name = "ButtonCashFlowCurve", .Text = "Cash Flow Curve", .CommandName = "CashFlowCurve"}
        Me.ButtonArrangeItems = New Button With {.Name = "ButtonArrangeItems", .Text = "Arrange Items", .CommandName = "ArrangeItems"}
        ' ButtonInsertParent2 and ButtonDeleteParent2 reuse InsertParent and DeleteParent from the
        ' Home tab's insert and delete menus.
        Me.ButtonInsertParent2 = New Button With {.Name = "ButtonInsertParent2", .Text = "Insert Parent", .CommandName = "InsertParent"}
        Me.ButtonDeleteParent2 = New Button With {.Name = "ButtonDeleteParent2", .Text = "Delete Parent", .CommandName = "DeleteParent"}
        ' ToggleAssignParent keeps a pressed state and is the last entry of the Distribution Curve
        ' group.
        Me.ToggleAssignParent = New ToggleButton With {.Name = "ToggleAssignParent", .Text = "Assign Parent", .CommandName = "AssignParent"}

        Me.RibbonGroupSpreading.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ToggleButtonManual, Me.ToggleButtonManualAided, Me.ToggleButtonPropagateFormula,
            Me.ToggleButtonWithCurve})
        Me.RibbonGroupDistributionCurve.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ComboBoxSelectCurve, Me.ButtonSetCurve, Me.ButtonRemoveCurve, Me.ButtonCashFlowCurve,
            Me.ButtonArrangeItems, Me.ButtonInsertParent2, Me.ButtonDeleteParent2, Me.ToggleAssignParent})
        Me.TabPageCash.Controls.AddRange(New System.Windows.Forms.Control() {Me.RibbonGroupSpreading, Me.RibbonGroupDistributionCurve})
        Me.ContextualTabCashData.TabPages.AddRange(New RibbonTabPage() {Me.TabPageCash})
    End Sub

    ''' <summary>The backstage view opened by the File button: file commands, recent documents, print, help and tools pages.</summary>
    Private Sub InitializeBackstageView()
        ' The backstage view is built like the tabs. Buttons and pages are created, the pages'
        ' panels are positioned and filled, and the final AddRange gives the view its eighteen
        ' entries.
        Me.SampleBackstageView = New BackstageView With {.Name = "SampleBackstageView"}
        Me.BackstageViewButtonNew = New BackstageViewButton With {.Name = "BackstageViewButtonNew", .Text = "New", .CommandName = "NewEstimate"}
        Me.BackstageViewButtonSave = New BackstageViewButton With {.Name = "BackstageViewButtonSave", .Text = "Save", .CommandName = "Save"}
        Me.BackstageViewButtonSaveAs = New BackstageViewButton With {.Name = "BackstageViewButtonSaveAs", .Text = "Save As", .CommandName = "SaveAs"}
        Me.BackstageViewButtonOpen = New BackstageViewButton With {.Name = "BackstageViewButtonOpen", .Text = "Open", .CommandName = "Open"}
        Me.BackstageViewButtonBrowser = New BackstageViewButton With {.Name = "BackstageViewButtonBrowser", .Text = "Browser", .CommandName = "Browser"}
        Me.BackstageViewButtonClose = New BackstageViewButton With {.Name = "BackstageViewButtonClose", .Text = "Close", .CommandName = "Close"}
        Me.BackstageViewSeparator1 = New BackstageViewSeparator With {.Name = "BackstageViewSeparator1"}
        ' BackstageViewPageRecent has no command name, while BackstageViewPage2, captioned Print,
        ' carries PrintPage.
        Me.BackstageViewPageRecent = New BackstageViewPage With {.Name = "BackstageViewPageRecent", .Text = "Recent"}
        Me.BackstageViewPage2 = New BackstageViewPage With {.Name = "BackstageViewPage2", .Text = "Print", .CommandName = "PrintPage"}
        Me.BackstageViewButtonSamples = New BackstageViewButton With {.Name = "BackstageViewButtonSamples", .Text = "Samples", .CommandName = "Samples"}
        Me.BackstageViewSeparator2 = New BackstageViewSeparator With {.Name = "BackstageViewSeparator2"}
        Me.BackstageViewPageHelp = New BackstageViewPage With {.Name = "BackstageViewPageHelp", .Text = "Help"}
        Me.BackstageViewButtonOptions = New BackstageViewButton With {.Name = "BackstageViewButtonOptions", .Text = "Options", .CommandName = "Options"}
        Me.BackstageViewPageTools = New BackstageViewPage With {.Name = "BackstageViewPageTools", .Text = "Tools"}
        Me.BackstageViewButton3 = New Elegant.Ui.BackstageViewButton With {.Name = "BackstageViewButton3", .Text = "Report Generator", .CommandName = "ReportGenerator"}
        Me.BackstageViewButton5 = New Elegant.Ui.BackstageViewButton With {.Name = "BackstageViewButton5", .Text = "Database Convertor", .CommandName = "DatabaseConvertor"}
        Me.BackstageViewSeparator3 = New BackstageViewSeparator With {.Name = "BackstageViewSeparator3"}
        ' BackstageViewButtonExit is bound to ExitApp.
        Me.BackstageViewButtonExit = New BackstageViewButton With {.Name = "BackstageViewButtonExit", .Text = "Exit", .CommandName = "ExitApp"}
        ' Both pin lists carry command names: PinListRecentDocuments and PinListRecentPlaces.
        Me.PinListRecentDocuments = New PinList With {.Name = "PinListRecentDocuments", .CommandName = "PinListRecentDocuments"}
        Me.PinListRecentPlaces = New PinList With {.Name = "PinListRecentPlaces", .CommandName = "PinListRecentPlaces"}
        Me.BackstageViewPanel1 = New BackstageViewPanel With {.Name = "BackstageViewPanel1"}
        ' PanelPrintPage is a System.Windows.Forms.Panel, written out in full. PanelHelpPage and
        ' Panel1 further down take a CommandName, so those are the library's Panel type.
        Me.PanelPrintPage = New System.Windows.Forms.Panel With {.Name = "PanelPrintPage"}
        ' ButtonPrintout has no command name, so the name binding does not attach it to a command.
        Me.ButtonPrintout = New Button With {.Name = "ButtonPrintout", .Text = "Print"}
        Me.Label8 = New Label With {.Name = "Label8", .Text = "Copies"}
        ' The copy count and page range boxes get no Minimum, Maximum or Value here, so they keep
        ' the defaults of their type.
        Me.NumericUpDownPrintCopies = New NumericUpDown With {.Name = "NumericUpDownPrintCopies"}
        Me.Separator84 = New Elegant.Ui.Separator With {.Name = "Separator84"}
        Me.Label6 = New Label With {.Name = "Label6", .Text = "Print what"}
        ' ComboBoxPrintWhat is bound to SelectWhatToPrint. ComboPrinter and the page size and
        ' orientation combos have no command name and start with empty text.
        Me.ComboBoxPrintWhat = New ComboBox With {.Name = "ComboBoxPrintWhat", .Text = "", .CommandName = "SelectWhatToPrint"}
        Me.PrinterProperties = New Label With {.Name = "PrinterProperties", .Text = "Printer properties"}
        Me.ComboPrinter = New ComboBox With {.Name = "ComboPrinter", .Text = ""}
        Me.Separator85 = New Elegant.Ui.Separator With {.Name = "Separator85"}
        Me.Label7 = New Label With {.Name = "Label7", .Text = "Pages"}
        Me.NumericUpDownFromPage = New NumericUpDown With {.Name = "NumericUpDownFromPage"}
        Me.NumericUpDownToPage = New NumericUpDown With {.Name = "NumericUpDownToPage"}
        Me.ComboBoxPageSize = New ComboBox With {.Name = "ComboBoxPageSize", .Text = ""}
        Me.ComboBoxOrientation = New ComboBox With {.Name = "ComboBoxOrientation", .Text = ""}
        Me.Separator86 = New Separator With {.Name = "Separator86"}
        Me.PageSetup = New Label With {.Name = "PageSetup", .Text = "Page setup"}
        Me.PictureBox3 = New PictureBox With {.Name = "PictureBox3"}
        Me.backstageViewPanel2 = New BackstageViewPanel With {.Name = "backstageViewPanel2"}
        ' PanelHelpPage carries BackstageViewPanelHelp, and Panel1 later carries
        ' BackstageViewPanelTools.
        Me.PanelHelpPage = New Panel With {.Name = "PanelHelpPage", .CommandName = "BackstageViewPanelHelp"}
        Me.PictureBox2 = New PictureBox With {.Name = "PictureBox2"}
        Me.PanelCorporate = New Panel With {.Name = "PanelCorporate"}
        Me.LabelCorporateLicense = New Label With {.Name = "LabelCorporateLicense", .Text = "Corporate licence"}
        Me.LabelCompany = New Label With {.Name = "LabelCompany", .Text = ""}
        Me.LabelFraudulentLicense = New Label With {.Name = "LabelFraudulentLicense", .Text = "Fraudulent licence"}
        Me.PictureBoxLogoCompany = New PictureBox With {.Name = "PictureBoxLogoCompany"}
        Me.Label5 = New Label With {.Name = "Label5", .Text = "LorsaTro"}
        Me.VersionLabel = New Label With {.Name = "VersionLabel", .Text = "Version"}
        Me.LicenseIDLabel = New Label With {.Name = "LicenseIDLabel", .Text = "Licence ID"}
        Me.LicenseCodeLabel = New Label With {.Name = "LicenseCodeLabel", .Text = "Licence code"}
        Me.ProgrammingAllowedLabel = New Label With {.Name = "ProgrammingAllowedLabel", .Text = "Programming allowed"}
        Me.Label2 = New Label With {.Name = "Label2", .Text = ""}
        ' MainSiteUrl is a Label captioned Web site; its position on the help page is set further
        ' down.
        Me.MainSiteUrl = New Label With {.Name = "MainSiteUrl", .Text = "Web site"}
        ' ButtonManageLicense and ButtonGetExtendedEdition have no command name.
        Me.ButtonManageLicense = New Elegant.Ui.Button With {.Name = "ButtonManageLicense", .Text = "Manage Licence"}
        Me.ButtonGetExtendedEdition = New Button With {.Name = "ButtonGetExtendedEdition", .Text = "Get Extended Edition"}
        Me.SeparatorAbout = New Separator With {.Name = "SeparatorAbout"}
        ' ButtonHelpPageHelp and ButtonHelpPageContactUs carry commands, but ButtonHelpPageMyHelp,
        ' placed between them, does not.
        Me.ButtonHelpPageHelp = New Elegant.Ui.Button With {.Name = "ButtonHelpPageHelp", .Text = "Help", .CommandName = "HelpPageHelp"}
        Me.ButtonHelpPageMyHelp = New Button With {.Name = "ButtonHelpPageMyHelp", .Text = "My Help"}
        Me.ButtonHelpPageContactUs = New Button With {.Name = "ButtonHelpPageContactUs", .Text = "Contact Us", .CommandName = "HelpPageContactUs"}
        Me.SeparatorVersion = New Separator With {.Name = "SeparatorVersion"}
        Me.Label3 = New Label With {.Name = "Label3", .Text = "Updates"}
        ' ComboBoxUpdate and ButtonUpdateNow have no command names, and the combo starts empty.
        Me.ComboBoxUpdate = New ComboBox With {.Name = "ComboBoxUpdate", .Text = ""}
        Me.ButtonUpdateNow = New Button With {.Name = "ButtonUpdateNow", .Text = "Update Now"}
        Me.DownloadAddress = New Elegant.Ui.Label With {.Name = "DownloadAddress", .Text = ""}
        Me.Label10 = New Elegant.Ui.Label With {.Name = "Label10", .Text = "Theme"}
        Me.ComboBoxThemes = New Elegant.Ui.ComboBox With {.Name = "ComboBoxThemes", .Text = ""}
        ' RTLCheckBox has no command name and sits on the same row as the theme combo.
        Me.RTLCheckBox = New CheckBox With {.Name = "RTLCheckBox", .Text = "Right to left"}
        ' Separator113 is the only separator given a Text, Licence.
        Me.Separator113 = New Separator With {.Name = "Separator113", .Text = "Licence"}
        Me.Button42 = New Elegant.Ui.Button With {.Name = "Button42", .Text = "What's New"}
        Me.Button38 = New Button With {.Name = "Button38", .Text = "Report a Bug"}
        Me.Panel1 = New Panel With {.Name = "Panel1", .CommandName = "BackstageViewPanelTools"}
        ' DropDownTools carries the whole backstage tools menu: twenty entries split by three
        ' separators.
        Me.DropDownTools = New DropDown With {.Name = "DropDownTools", .Text = "Tools", .CommandName = "DropDownTools"}
        Me.PopupMenu1 = New PopupMenu(Me.components) With {.Name = "PopupMenu1"}
        Me.ButtonDeclareEstimate = New Button With {.Name = "ButtonDeclareEstimate", .Text = "Declare Estimate", .CommandName = "DeclareEstimate"}
        Me.ButtonReindexEstimate = New Button With {.Name = "ButtonReindexEstimate", .Text = "Reindex Estimate", .CommandName = "ReindexEstimate"}
        Me.ButtonCompactEstimate = New Button With {.Name = "ButtonCompactEstimate", .Text = "Compact Estimate", .CommandName = "CompactEstimate"}
        Me.ButtonRepairEstimate = New Button With {.Name = "ButtonRepairEstimate", .Text = "Repair Estimate", .CommandName = "RepairEstimate"}
        Me.ButtonGetSettingsFromOtherEstimate = New Button With {.Name = "ButtonGetSettingsFromOtherEstimate", .Text = "Get Settings From Other Estimate", .CommandName = "GetSettingsFromOtherEstimate"}
        Me.ButtonClearEstimate = New Button With {.Name = "ButtonClearEstimate", .Text = "Clear Estimate", .CommandName = "ClearEstimate"}
        Me.Separator55 = New Separator With {.Name = "Separator55"}
        ' The estimate-or-database entries do not follow their field names.
        ' ButtonCompactEstimateOrDatabase runs CompactAnEstimateOrDatabase,
        ' ButtonRepairEstimateOrDatabase runs RepairAnEstimate, and ButtonDeleteEstimateOrDatabase
        ' runs DeleteAnEstimate.
        Me.ButtonCompactEstimateOrDatabase = New Button With {.Name = "ButtonCompactEstimateOrDatabase", .Text = "Compact Estimate Or Database", .CommandName = "CompactAnEstimateOrDatabase"}
        Me.ButtonRepairEstimateOrDatabase = New Button With {.Name = "ButtonRepairEstimateOrDatabase", .Text = "Repair Estimate Or Database", .CommandName = "RepairAnEstimate"}
        Me.ButtonDeleteEstimateOrDatabase = New Button With {.Name = "ButtonDeleteEstimateOrDatabase", .Text = "Delete Estimate Or Database", .CommandName = "DeleteAnEstimate"}
        Me.ButtonCompactAnEstimate = New Button With {.Name = "ButtonCompactAnEstimate", .Text = "Compact An Estimate", .CommandName = "CompactAnEstimate"}
        Me.ButtonExpandAnEstimate = New Button With {.Name = "ButtonExpandAnEstimate", .Text = "Expand An Estimate", .CommandName = "ExpandAnEstimate"}
        Me.ButtonRecoverAnEstimate = New Button With {.Name = "ButtonRecoverAnEstimate", .Text = "Recover An Estimate", .CommandName = "RecoverAnEstimate"}
        Me.Separator56 = New Separator With {.Name = "Separator56"}
        ' ButtonPerformance runs PerformanceAndSafety.
        Me.ButtonPerformance = New Button With {.Name = "ButtonPerformance", .Text = "Performance", .CommandName = "PerformanceAndSafety"}
        Me.ButtonNewEstimateSettings = New Button With {.Name = "ButtonNewEstimateSettings", .Text = "New Estimate Settings", .CommandName = "NewEstimateSettings"}
        Me.Separator57 = New Separator With {.Name = "Separator57"}
        Me.ButtonCreateTestEstimate = New Button With {.Name = "ButtonCreateTestEstimate", .Text = "Create Test Estimate", .CommandName = "CreateTestEstimate"}
        ' ButtonCustomizeRibbon has no command name, just like ButtonCustomizeRibbonMnu on the
        ' Administration tab.
        Me.ButtonCustomizeRibbon = New Button With {.Name = "ButtonCustomizeRibbon", .Text = "Customize Ribbon"}
        Me.ButtonOpenLogFiles = New Button With {.Name = "ButtonOpenLogFiles", .Text = "Open Log Files", .CommandName = "OpenLogFiles"}

        ' The recent documents list gets a fixed width of 420 px on the left, and the places list
        ' is set to Fill.
        Me.PinListRecentDocuments.Dock = System.Windows.Forms.DockStyle.Left
        Me.PinListRecentDocuments.Width = 420
        Me.PinListRecentPlaces.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackstageViewPageRecent.Controls.AddRange(New System.Windows.Forms.Control() {Me.PinListRecentDocuments, Me.PinListRecentPlaces})
        ' The print page's controls are placed by hand, with labels at x 20 and inputs at x 120.
        ' Each input sits 2 px above its label, for example the copies box at y 68 beside its
        ' label at y 70. Separators at y 100, 172 and 274 divide the blocks.
        Me.ButtonPrintout.Location = New System.Drawing.Point(20, 20)
        Me.Label8.Location = New System.Drawing.Point(20, 70)
        Me.NumericUpDownPrintCopies.Location = New System.Drawing.Point(120, 68)
        Me.Separator84.Location = New System.Drawing.Point(20, 100)
        Me.Label6.Location = New System.Drawing.Point(20, 112)
        Me.ComboBoxPrintWhat.Location = New System.Drawing.Point(120, 110)
        Me.PrinterProperties.Location = New System.Drawing.Point(20, 142)
        Me.ComboPrinter.Location = New System.Drawing.Point(120, 140)
        Me.Separator85.Location = New System.Drawing.Point(20, 172)
        Me.Label7.Location = New System.Drawing.Point(20, 184)
        Me.NumericUpDownFromPage.Location = New System.Drawing.Point(120, 182)
        ' The to-page box sits at x 200, 80 px right of the from-page box, on the same row at y
        ' 182.
        Me.NumericUpDownToPage.Location = New System.Drawing.Point(200, 182)
        ' The page size and orientation combos sit at x 20, at y 214 and y 244, with no label of
        ' their own.
        Me.ComboBoxPageSize.Location = New System.Drawing.Point(20, 214)
        Me.ComboBoxOrientation.Location = New System.Drawing.Point(20, 244)
        Me.Separator86.Location = New System.Drawing.Point(20, 274)
        Me.PageSetup.Location = New System.Drawing.Point(20, 286)
        ' PictureBox3 is the lowest item on the print page, at y 316, below the Page setup label
        ' at y 286.
        Me.PictureBox3.Location = New System.Drawing.Point(20, 316)
        Me.PanelPrintPage.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonPrintout, Me.Label8, Me.NumericUpDownPrintCopies, Me.Separator84, Me.Label6,
            Me.ComboBoxPrintWhat, Me.PrinterProperties, Me.ComboPrinter, Me.Separator85, Me.Label7,
            Me.NumericUpDownFromPage, Me.NumericUpDownToPage, Me.ComboBoxPageSize, Me.ComboBoxOrientation,
            Me.Separator86, Me.PageSetup, Me.PictureBox3})
        ' The print page nests three levels deep: PanelPrintPage fills BackstageViewPanel1, and
        ' that panel fills BackstageViewPage2.
        Me.PanelPrintPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackstageViewPanel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.PanelPrintPage})
        Me.BackstageViewPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackstageViewPage2.Controls.AddRange(New System.Windows.Forms.Control() {Me.BackstageViewPanel1})
        ' Inside PanelCorporate the four controls stack 24 px apart, at y 0, 24, 48 and 72.
        Me.LabelCorporateLicense.Location = New System.Drawing.Point(0, 0)
        Me.LabelCompany.Location = New System.Drawing.Point(0, 24)
        Me.LabelFraudulentLicense.Location = New System.Drawing.Point(0, 48)
        Me.PictureBoxLogoCompany.Location = New System.Drawing.Point(0, 72)
        Me.PanelCorporate.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.LabelCorporateLicense, Me.LabelCompany, Me.LabelFraudulentLicense, Me.PictureBoxLogoCompany})
        Me.PictureBox2.Location = New System.Drawing.Point(10, 10)
        ' PanelCorporate sits at (10, 120) in backstageViewPanel2, below PictureBox2 at (10, 10).
        Me.PanelCorporate.Location = New System.Drawing.Point(10, 120)
        Me.backstageViewPanel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox2, Me.PanelCorporate})
        ' The help page's text rows sit 24 px apart, from VersionLabel at y 48 down to MainSiteUrl
        ' at y 168. The first label, at y 20, is 28 px above the next.
        Me.Label5.Location = New System.Drawing.Point(20, 20)
        Me.VersionLabel.Location = New System.Drawing.Point(20, 48)
        Me.LicenseIDLabel.Location = New System.Drawing.Point(20, 72)
        Me.LicenseCodeLabel.Location = New System.Drawing.Point(20, 96)
        Me.ProgrammingAllowedLabel.Location = New System.Drawing.Point(20, 120)
        Me.Label2.Location = New System.Drawing.Point(20, 144)
        Me.MainSiteUrl.Location = New System.Drawing.Point(20, 168)
        ' Help page buttons sit in columns at x 20, 200 and 380, 180 px apart. The button rows are
        ' at y 200, 244, 286 and 392.
        Me.ButtonManageLicense.Location = New System.Drawing.Point(20, 200)
        Me.ButtonGetExtendedEdition.Location = New System.Drawing.Point(200, 200)
        Me.SeparatorAbout.Location = New System.Drawing.Point(20, 232)
        Me.ButtonHelpPageHelp.Location = New System.Drawing.Point(20, 244)
        Me.ButtonHelpPageMyHelp.Location = New System.Drawing.Point(200, 244)
        Me.ButtonHelpPageContactUs.Location = New System.Drawing.Point(380, 244)
        Me.SeparatorVersion.Location = New System.Drawing.Point(20, 276)
        Me.Label3.Location = New System.Drawing.Point(20, 288)
        Me.ComboBoxUpdate.Location = New System.Drawing.Point(120, 286)
        Me.ButtonUpdateNow.Location = New System.Drawing.Point(380, 286)
        Me.DownloadAddress.Location = New System.Drawing.Point(20, 316)
        Me.Label10.Location = New System.Drawing.Point(20, 348)
        Me.ComboBoxThemes.Location = New System.Drawing.Point(120, 346)
        ' RTLCheckBox sits at x 300, on the theme row at y 348.
        Me.RTLCheckBox.Location = New System.Drawing.Point(300, 348)
        Me.Separator113.Location = New System.Drawing.Point(20, 380)
        Me.Button42.Location = New System.Drawing.Point(20, 392)
        Me.Button38.Location = New System.Drawing.Point(200, 392)
        Me.PanelHelpPage.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.Label5, Me.VersionLabel, Me.LicenseIDLabel, Me.LicenseCodeLabel, Me.ProgrammingAllowedLabel,
            Me.Label2, Me.MainSiteUrl, Me.ButtonManageLicense, Me.ButtonGetExtendedEdition, Me.SeparatorAbout,
            Me.ButtonHelpPageHelp, Me.ButtonHelpPageMyHelp, Me.ButtonHelpPageContactUs, Me.SeparatorVersion,
            Me.Label3, Me.ComboBoxUpdate, Me.ButtonUpdateNow, Me.DownloadAddress, Me.Label10, Me.ComboBoxThemes,
            Me.RTLCheckBox, Me.Separator113, Me.Button42, Me.Button38})
        ' backstageViewPanel2 is docked on the right of the help page with a width of 300 px, and
        ' PanelHelpPage is set to Fill.
        Me.backstageViewPanel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.backstageViewPanel2.Width = 300
        Me.PanelHelpPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackstageViewPageHelp.Controls.AddRange(New System.Windows.Forms.Control() {Me.backstageViewPanel2, Me.PanelHelpPage})
        Me.DropDownTools.Popup = Me.PopupMenu1
        Me.PopupMenu1.Items.AddRange(New System.Windows.Forms.Control() {
            Me.ButtonDeclareEstimate, Me.ButtonReindexEstimate, Me.ButtonCompactEstimate,
            Me.ButtonRepairEstimate, Me.ButtonGetSettingsFromOtherEstimate, Me.ButtonClearEstimate,
            Me.Separator55, Me.ButtonCompactEstimateOrDatabase, Me.ButtonRepairEstimateOrDatabase,
            Me.ButtonDeleteEstimateOrDatabase, Me.ButtonCompactAnEstimate, Me.ButtonExpandAnEstimate,
            Me.ButtonRecoverAnEstimate, Me.Separator56, Me.ButtonPerformance, Me.ButtonNewEstimateSettings,
            Me.Separator57, Me.ButtonCreateTestEstimate, Me.ButtonCustomizeRibbon, Me.ButtonOpenLogFiles})
        ' DropDownTools is the only control on the tools page, at (20, 20) inside Panel1.
        Me.DropDownTools.Location = New System.Drawing.Point(20, 20)
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.DropDownTools})
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackstageViewPageTools.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1})
        ' The view receives eighteen entries in the order given, with three separators: file
        ' buttons, then the recent, print and samples entries, then help, options, tools and two
        ' tool buttons, then Exit.
        Me.SampleBackstageView.Items.AddRange(New System.Windows.Forms.Control() {
            Me.BackstageViewButtonNew, Me.BackstageViewButtonSave, Me.BackstageViewButtonSaveAs,
            Me.BackstageViewButtonOpen, Me.BackstageViewButtonBrowser, Me.BackstageViewButtonClose,
            Me.BackstageViewSeparator1, Me.BackstageViewPageRecent, Me.BackstageViewPage2,
            Me.BackstageViewButtonSamples, Me.BackstageViewSeparator2, Me.BackstageViewPageHelp,
            Me.BackstageViewButtonOptions, Me.BackstageViewPageTools, Me.BackstageViewButton3,
            Me.BackstageViewButton5, Me.BackstageViewSeparator3, Me.BackstageViewButtonExit})
    End Sub

    ''' <summary>The status bar: status labels on the left, refresh and compute buttons and the zoom on the right.</summary>
    Private Sub InitializeStatusBar()
        ' The status bar is assembled bottom-up: labels and buttons go into panes, the panes go
        ' into the controls area or the notifications area, and both areas go into StatusBar.
        Me.StatusBar = New StatusBar With {.Name = "StatusBar"}
        Me.statusBarControlsArea1 = New StatusBarControlsArea With {.Name = "statusBarControlsArea1"}
        Me.statusBarNotificationsArea1 = New StatusBarNotificationsArea With {.Name = "statusBarNotificationsArea1"}
        Me.statusBarPane1 = New StatusBarPane With {.Name = "statusBarPane1"}
        Me.statusBarPane2 = New StatusBarPane With {.Name = "statusBarPane2"}
        Me.StatusBarPane7 = New StatusBarPane With {.Name = "StatusBarPane7"}
        Me.statusBarPane3 = New StatusBarPane With {.Name = "statusBarPane3"}
        Me.statusBarPane4 = New StatusBarPane With {.Name = "statusBarPane4"}
        Me.statusBarPane5 = New StatusBarPane With {.Name = "statusBarPane5"}
        Me.StatusBarPane9 = New StatusBarPane With {.Name = "StatusBarPane9"}
        ' UserProfileLabel is a Label with a command name, ChangeUserProfile.
        Me.UserProfileLabel = New Elegant.Ui.Label With {.Name = "UserProfileLabel", .Text = "", .CommandName = "ChangeUserProfile"}
        Me.ProgressStatusLabel = New Label With {.Name = "ProgressStatusLabel", .Text = ""}
        Me.lblFreeText = New Label With {.Name = "lblFreeText", .Text = ""}
        Me.lblSum = New Label With {.Name = "lblSum", .Text = ""}
        Me.lblAverage = New Label With {.Name = "lblAverage", .Text = ""}
        Me.lblCount = New Label With {.Name = "lblCount", .Text = ""}
        Me.SpecialMentionLabel = New Label With {.Name = "SpecialMentionLabel", .Text = ""}
        ' BtnFreeze, the two version buttons and the two progress buttons all start with empty
        ' text.
        Me.BtnFreeze = New Elegant.Ui.Button With {.Name = "BtnFreeze", .Text = ""}
        Me.Btn2Version = New Elegant.Ui.Button With {.Name = "Btn2Version", .Text = ""}
        Me.BtnVersion = New Elegant.Ui.Button With {.Name = "BtnVersion", .Text = ""}
        Me.btn2Progress = New Button With {.Name = "btn2Progress", .Text = ""}
        Me.btnProgress = New Button With {.Name = "btnProgress", .Text = ""}
        Me.PagingLabel = New Elegant.Ui.Label With {.Name = "PagingLabel", .Text = ""}
        Me.statusBarPane6 = New StatusBarPane With {.Name = "statusBarPane6"}
        Me.buttonGroup1 = New ButtonGroup With {.Name = "buttonGroup1"}
        ' ScaleIndicatorButton starts as 100%, matching ZoomSlider's starting Value of 100 within
        ' its 0 to 200 range; 100 is the midpoint of that range.
        Me.ScaleIndicatorButton = New Button With {.Name = "ScaleIndicatorButton", .Text = "100%"}
        Me.ZoomSlider = New Slider With {.Name = "ZoomSlider", .CommandName = "ZoomSlider", .Minimum = 0, .Maximum = 200, .Value = 100}
        Me.LblTime = New Label With {.Name = "LblTime", .Text = ""}
        ' The three status bar buttons carry Refresh, ComputeCosts and ComputeAll, the same
        ' commands as ButtonRefreshData and the compute menu on the Home tab.
        Me.PanelRefreshButton = New Button With {.Name = "PanelRefreshButton", .Text = "", .CommandName = "Refresh"}
        Me.PanelComputeCostsButton = New Button With {.Name = "PanelComputeCostsButton", .Text = "", .CommandName = "ComputeCosts"}
        Me.PanelComputeAllButton = New Button With {.Name = "PanelComputeAllButton", .Text = "", .CommandName = "ComputeAll"}

        ' Six panes hold one label each: the profile, progress, free text, sum, average and count
        ' labels.
        Me.statusBarPane1.Controls.AddRange(New System.Windows.Forms.Control() {Me.UserProfileLabel})
        Me.statusBarPane2.Controls.AddRange(New System.Windows.Forms.Control() {Me.ProgressStatusLabel})
        Me.StatusBarPane7.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFreeText})
        Me.statusBarPane3.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSum})
        Me.statusBarPane4.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblAverage})
        Me.statusBarPane5.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCount})
        ' StatusBarPane9 holds seven controls: the special mention label, five buttons and the
        ' paging label.
        Me.StatusBarPane9.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.SpecialMentionLabel, Me.BtnFreeze, Me.Btn2Version, Me.BtnVersion, Me.btn2Progress, Me.btnProgress,
            Me.PagingLabel})
        ' The controls area receives seven panes, with StatusBarPane7 placed between
        ' statusBarPane2 and statusBarPane3.
        Me.statusBarControlsArea1.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.statusBarPane1, Me.statusBarPane2, Me.StatusBarPane7, Me.statusBarPane3, Me.statusBarPane4,
            Me.statusBarPane5, Me.StatusBarPane9})
        Me.buttonGroup1.Controls.AddRange(New System.Windows.Forms.Control() {
            Me.PanelRefreshButton, Me.PanelComputeCostsButton, Me.PanelComputeAllButton})
        ' statusBarPane6 holds the three-button group, the scale button, the zoom slider and the
        ' time label, and is the only pane in the notifications area.
        Me.statusBarPane6.Controls.AddRange(New System.Windows.Forms.Control() {Me.buttonGroup1, Me.ScaleIndicatorButton, Me.ZoomSlider, Me.LblTime})
        Me.statusBarNotificationsArea1.Controls.AddRange(New System.Windows.Forms.Control() {Me.statusBarPane6})
        Me.StatusBar.Controls.AddRange(New System.Windows.Forms.Control() {Me.statusBarControlsArea1, Me.statusBarNotificationsArea1})
    End Sub

    ''' <summary>The application menu, used when the File button shows a menu instead of the backstage view.</summary>
    Private Sub InitializeApplicationMenu()
        ' The application menu is registered in Me.components, the same container the popup menus
        ' use.
        Me.applicationMenu1 = New ApplicationMenu(Me.components) With {.Name = "applicationMenu1"}
        ' These buttons carry NewEstimate, Open, Save, SaveAs and Close, the same command names as
        ' the backstage buttons, so either File route reaches the same commands.
        Me.NewButton = New Button With {.Name = "NewButton", .Text = "New", .CommandName = "NewEstimate"}
        Me.OpenOfApplicationMenuButton = New Button With {.Name = "OpenOfApplicationMenuButton", .Text = "Open", .CommandName = "Open"}
        Me.SaveOfApplicationMenuButton = New Button With {.Name = "SaveOfApplicationMenuButton", .Text = "Save", .CommandName = "Save"}
        Me.SaveAsDropDown = New DropDown With {.Name = "SaveAsDropDown", .Text = "Save As", .CommandName = "SaveAs"}
        Me.separator19 = New Separator With {.Name = "separator19"}
        Me.CloseOfApplicationMenuButton = New Button With {.Name = "CloseOfApplicationMenuButton", .Text = "Close", .CommandName = "Close"}

        ' The application menu receives six entries, with separator19 before Close.
        Me.applicationMenu1.Items.AddRange(New System.Windows.Forms.Control() {
            Me.NewButton, Me.OpenOfApplicationMenuButton, Me.SaveOfApplicationMenuButton, Me.SaveAsDropDown,
            Me.separator19, Me.CloseOfApplicationMenuButton})
    End Sub

    ''' <summary>
    ''' Controls outside the ribbon tree: separators the modules hide, the theme list, the panel of the
    ''' window buttons, the distribution-curve picture (a plain picture box, kept on the form over the
    ''' ribbon's right end, shown by the cash data view) and the timers.
    ''' </summary>
    Private Sub InitializeOtherControls()
        Me.Separator8 = New Separator With {.Name = "Separator8"}
        Me.Separator10 = New Separator With {.Name = "Separator10"}
        Me.Separator22 = New Separator With {.Name = "Separator22"}
        Me.Separator28 = New Separator With {.Name = "Separator28"}
        Me.Separator45 = New Separator With {.Name = "Separator45"}
        Me.Separator53 = New Separator With {.Name = "Separator53"}
        Me.Separator54 = New Separator With {.Name = "Separator54"}
        Me.Separator59 = New Elegant.Ui.Separator With {.Name = "Separator59"}
        Me.Separator65 = New Separator With {.Name = "Separator65"}
        Me.Separator68 = New Separator With {.Name = "Separator68"}
        Me.VisualThemeComboBox = New ComboBox With {.Name = "VisualThemeComboBox", .Text = "Visual Theme Combo Box"}
        Me.FormControlsPanel = New Panel With {.Name = "FormControlsPanel"}
        Me.FormControlsHorizontalLayoutPanel = New HorizontalLayoutPanel With {.Name = "FormControlsHorizontalLayoutPanel"}
        Me.FormControlsPanel.Controls.Add(Me.FormControlsHorizontalLayoutPanel)
        ' PictureBoxCurve is 184 by 48 px and starts hidden.
        Me.PictureBoxCurve = New PictureBox With {.Name = "PictureBoxCurve", .Size = New System.Drawing.Size(184, 48), .Visible = False}
        ' The picture's x is 1280 - 200 = 1080. With a width of 184, its right edge is at 1264,
        ' which leaves 16 px to the 1280 px client width; it sits 56 px from the top.
        Me.PictureBoxCurve.Location = New System.Drawing.Point(1280 - 200, 56)
        ' Anchoring to Top and Right keeps the 16 px right margin and the 56 px top offset when
        ' the form is resized.
        Me.PictureBoxCurve.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        ' The four timers are registered in Me.components. A System.Windows.Forms.Timer starts
        ' disabled with a 100 ms Interval, so none of them ticks until code starts it.
        Me.TimerDelayLoad = New System.Windows.Forms.Timer(Me.components)
        ' BlinkingTimer's Interval is 500 ms, so once enabled it ticks twice a second.
        Me.BlinkingTimer = New System.Windows.Forms.Timer(Me.components) With {.Interval = 500}
        Me.TimerSignUp = New System.Windows.Forms.Timer(Me.components)
        Me.TimerCheckServer = New System.Windows.Forms.Timer(Me.components)
    End Sub

    ''' <summary>
    ''' The form's own lists and the print preview of the backstage print page, which the code reads
    ''' from the constructor on: the tabs hidden by derogation, the printable objects, the menu
    ''' visibility list, and the 184 points of the distribution curve (filled by the cash data view).
    ''' </summary>
    Private Sub InitializeFormState()
        ' HiddenMenuTabsByDerogation starts as an empty list of strings.
        Me.HiddenMenuTabsByDerogation = New List(Of String)
        ' The SortedList keeps print objects ordered by key using the default string comparer;
        ' adding an existing key throws.
        Me.PrintObjects = New SortedList(Of String, PrintObject)
        ' FlatListOfAllMenuControls maps a string key to a Boolean and starts empty; a duplicate
        ' key passed to Add throws.
        Me.FlatListOfAllMenuControls = New Dictionary(Of String, Boolean)
        ' ctrlPrintPreview receives the form itself through its constructor.
        Me.PrintPreviewControl = New ctrlPrintPreview(Me)
        ' In VB, ReDim takes an upper bound, so pts gets indices 0 to 183, 184 elements in all,
        ' the same count as PictureBoxCurve's width in pixels.
        ReDim Me.pts(183)
        ' SetBlankImages runs last because it only reaches controls already attached under
        ' MainRibbon when it is called.
        Me.SetBlankImages(Me.MainRibbon)
    End Sub

    ''' <summary>
    ''' The images of the ribbon's controls are missing: each control gets blank placeholders of the
    ''' small (16 px) and large (32 px) sizes, so that it can stand in the quick access toolbar.
    ''' </summary>
    Private Sub SetBlankImages(parent As System.Windows.Forms.Control)
        ' The walk is a depth-first recursion over each Controls collection, so it goes as deep as
        ' the control tree and visits each parent before its children.
        For Each child As System.Windows.Forms.Control In parent.Controls
            ' TryCast yields Nothing for controls that are not Elegant.Ui controls, such as the
            ' Windows Forms panel on the print page. Those controls get no images but are still
            ' descended into.
            Dim elegant = TryCast(child, Elegant.Ui.Control)
            ' The test looks only at DefaultSmallImage. A control with a small image but no large
            ' one keeps no large image, and one with a large image but no small one has its large
            ' image replaced.
            If elegant IsNot Nothing AndAlso elegant.DefaultSmallImage Is Nothing Then
                ' A new Bitmap of this size uses the 32-bit ARGB format and starts with all pixels
                ' zero, which makes it fully transparent. Each control gets its own pair of
                ' bitmaps.
                elegant.DefaultSmallImage = New System.Drawing.Bitmap(16, 16)
                elegant.DefaultLargeImage = New System.Drawing.Bitmap(32, 32)
            End If
            ' The recursion runs for every child whatever its type or visibility, which is how
            ' controls inside non-Elegant panels and hidden groups are reached.
            Me.SetBlankImages(child)
        Next
    End Sub

End Class
