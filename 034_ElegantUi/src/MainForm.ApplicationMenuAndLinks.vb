' Declares the form's references to the application-menu and ribbon controls. The save-as, print,
' prepare, send and publish groups each have a dropdown, a separator and a right-pane popup menu,
' and the link, macro and update commands sit at the end. The file holds no logic. Every field is
' declared WithEvents, so handlers written with Handles clauses elsewhere in MainForm attach to
' whatever instance the field holds. Each field stays Nothing until something assigns it.
Imports Microsoft.VisualBasic.PowerPacks
Imports Microsoft.Office.Interop
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing

Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because the field is WithEvents, assigning a new instance detaches the Handles-bound
    ''' handlers from the old control and attaches them to the new one.
    ''' </summary>
    Private WithEvents DocumentManagmentServerOfPublishButton As Button
    Private WithEvents BlogOfPublishButton As Button
    Private WithEvents DistributeTheDocumentToOtherPeopleSeparator As Separator
    ''' <summary>
    ''' The numeric suffixes on the popup-menu fields don't follow declaration order (5, 2, 4, 3,
    ''' 1), so find each one by its full name.
    ''' </summary>
    Private WithEvents applicationMenuRightPanePopupMenu5 As ApplicationMenuRightPanePopupMenu
    Private WithEvents PublishDropDown As DropDown
    Private WithEvents InternetFaxOfSendButton As Button
    Private WithEvents EmailOfSendButton As Button
    Private WithEvents SendACopyOfTheDocumentToOtherPeopleSeparator As Separator
    Private WithEvents applicationMenuRightPanePopupMenu2 As ApplicationMenuRightPanePopupMenu
    Private WithEvents SendDropDown As DropDown
    Private WithEvents RunCompatibilityCheckerButton As Button
    Private WithEvents MarkAsFinalButton As Button
    Private WithEvents AddADigitalSignatureButton As Button
    Private WithEvents RestrictPermissionDropDown As DropDown
    Private WithEvents EncryptDocumentButton As Button
    Private WithEvents InspectDocumentButton As Button
    Private WithEvents PropertiesButton As Button
    Private WithEvents PrepareTheDocumentForDistributionSeparator As Separator
    Private WithEvents applicationMenuRightPanePopupMenu4 As ApplicationMenuRightPanePopupMenu
    Private WithEvents PrepareDropDown As DropDown
    Private WithEvents PrintPreviewOfPrintOfApplicationMenuButton As Button
    Private WithEvents QuickPrintButton As Button
    Private WithEvents PrintOfPrintOfApplicationMenuButton As Button
    Private WithEvents PreviewAndPrintTheDocumentSeparator As Separator
    Private WithEvents applicationMenuRightPanePopupMenu3 As ApplicationMenuRightPanePopupMenu
    Private WithEvents PrintOfApplicationMenuDropDown As DropDown
    Private WithEvents separator19 As Separator
    Private WithEvents OtherFormatsButton As Button
    Private WithEvents FindAddInsForOtherFileFormatsButton As Button
    Private WithEvents Word97_2003DocumentButton As Button
    Private WithEvents WordTemplateButton As Button
    Private WithEvents WordDocumentButton As Button
    Private WithEvents SaveACopyOfTheDocumentSeparator As Separator
    Private WithEvents applicationMenuRightPanePopupMenu1 As ApplicationMenuRightPanePopupMenu
    Private WithEvents SaveAsDropDown As DropDown
    Private WithEvents SaveOfApplicationMenuButton As Button
    Private WithEvents OpenOfApplicationMenuButton As Button
    Private WithEvents NewButton As Button
    Private WithEvents DropDownLinks As DropDown
    Private WithEvents ButtonCreateOptionalLink As Button
    ''' <summary>
    ''' This is the only Public field here, so code outside MainForm can read or replace it, and
    ''' replacing it moves its Handles-bound handlers too.
    ''' </summary>
    Public WithEvents ButtonDeleteLink As Button
    Private WithEvents DropDownMacros As DropDown
    ''' <summary>
    ''' This is declared as a ToggleButton rather than the plain Button used by the neighbouring
    ''' commands.
    ''' </summary>
    Private WithEvents ButtonCreateStandardLink As ToggleButton
    Private WithEvents ButtonRecordArticles As Button
    Private WithEvents ButtonUpdateArticles As Button
    Private WithEvents ButtonUpdateRows As Button
    Private WithEvents ButtonRecordSet As Button
    Private WithEvents ButtonUpdateSet As Button
    Private WithEvents ButtonUpdateFromExcel As Button
    Private WithEvents ButtonFileConverters As Button
    ''' <summary>
    ''' Its name says DropDown, but its declared type is SplitButton.
    ''' </summary>
    Private WithEvents DropDownInsertReference As SplitButton

End Class
