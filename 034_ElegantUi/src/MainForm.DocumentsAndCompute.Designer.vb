Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents Separator17 As Separator
    Friend WithEvents ButtonUpdateOverTheWeb As Button
    Friend WithEvents ButtonSetRemoteSite As Button
    Friend WithEvents ButtonOpenSourceOfRow As Button

    Private WithEvents ButtonEditInRowWorkbook As Button
    Private WithEvents DeleteInRowWorkbook As Button

    Private WithEvents Separator22 As Separator

    Friend WithEvents RibbonGroupMicrosoftWord As RibbonGroup
    Private WithEvents DropDownWord As DropDown
    Private WithEvents ButtonCreateInRowDocument As Button
    Private WithEvents ButtonEditInRowDocument As Button
    Private WithEvents ButtonDeleteInRowDocument As Button
    Friend WithEvents PopupMenuDocuments As PopupMenu
    Friend WithEvents Separator23 As Separator
    Friend WithEvents ButtonNewTechnicalDocument As Button
    Friend WithEvents ButtonRefereshTechnicalDocument As Button
    Friend WithEvents ButtonShowTechnicalDocument As Button
    Private WithEvents DropDownExcel As DropDown
    Friend WithEvents PopupMenuExcel As PopupMenu
    Friend WithEvents ButtonExportToExcel As Button
    Friend WithEvents PopupMenuFormatCells As PopupMenu
    Friend WithEvents ButtonRowHeight As Button
    Friend WithEvents ButtonAutofitRowHeight As Button
    Friend WithEvents ButtonColumnWidth As Button
    Friend WithEvents ButtonAutofitColumnWidth As Button
    Friend WithEvents ButtonDefaultWidth As Button
    Friend WithEvents ButtonRenameSheet As Button
    Friend WithEvents ButtonMoveSheet As Button
    Friend WithEvents ButtonFormatCells As Button
    Friend WithEvents Separator26 As Separator
    Friend WithEvents Separator25 As Separator
    Friend WithEvents Separator27 As Separator
    Friend WithEvents Separator28 As Separator
    Friend WithEvents Separator29 As Separator
    Friend WithEvents ToggleButtonLockUnlockCells As ToggleButton
    Friend WithEvents Separator30 As Separator

    Friend WithEvents RibbonGroupCollaboration As RibbonGroup
    Private WithEvents DropDownSharing As DropDown
    Friend WithEvents PopupMenuSharing As PopupMenu
    Friend WithEvents Separator31 As Separator
    Friend WithEvents ButtonCreateFileFor As Button
    Friend WithEvents ButtonShowSharing As ToggleButton
    Friend WithEvents Separator32 As Separator
    Friend WithEvents ButtonImportDataFrom As Button

    Private WithEvents DropDownScenarios As DropDown
    Friend WithEvents PopupMenuScenario As PopupMenu
    Friend WithEvents ButtonApplyScenario As Button
    Friend WithEvents ButtonEditScenarios As Button

    Friend WithEvents RibbonGroupCompute As RibbonGroup
    Friend WithEvents PopupMenu2 As PopupMenu

    Friend WithEvents ButtonComputeAll As Button
    Friend WithEvents ButtonComputeCosts As Button
    Private WithEvents CheckBoxOption As CheckBox
    Private WithEvents CheckBoxTotalUnit As CheckBox
    Private WithEvents DropDownNumbers As DropDown

    Friend WithEvents PopupMenuNumbering As PopupMenu
    Friend WithEvents ButtonNumberCurrentBranch As Button
    Friend WithEvents ButtonNumberEntireEstimate As Button
    Friend WithEvents ButtonNumberingRules As Button

    Friend WithEvents Separator12 As Separator
    Friend WithEvents Separator11 As Separator

    Friend WithEvents ViewTab As RibbonTabPage

    Friend WithEvents RibbonGroupSummarize As RibbonGroup
    Friend WithEvents PopupMenuBreakdown As PopupMenu
    Friend WithEvents ButtonBreakdownSelection As Button
    Friend WithEvents ButtonBreakdownEntireEstimate As Button

    Private WithEvents DropDownBreakdown As DropDown
    Private WithEvents DropDownRequests As DropDown
    Friend WithEvents PopupMenu3 As PopupMenu

    Friend WithEvents ButtonRequestEditor As Button
    Friend WithEvents ButtonExecuteRequest As Button
    Friend WithEvents RibbonGroupProgress As RibbonGroup
    Private WithEvents DropDownProgress As DropDown
    Friend WithEvents PopupMenu4 As PopupMenu
    Friend WithEvents ButtonSelectVersion As Button

End Class
