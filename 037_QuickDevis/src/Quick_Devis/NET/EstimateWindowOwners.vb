' Declares, as parts of many partial classes and forms, fields that hold an estimate window
' (frmEstimate) and, for some, its undo manager (clUndo), so the other parts of each class can
' reach them. Nothing here assigns them, so each stays Nothing until code elsewhere sets it. VB
' identifiers ignore case, so frmestimate and frmEstimate name the same field, and no other part
' of the same class may declare either name again.
Namespace Quick_Devis.NET
' The estimate window each of these classes and dialogs works for, as their constructors set it
' (Me.frmEstimate = frmEstimate), and the undo manager of that window where they record their changes.

Partial Public Class clBoq
    ''' <summary>
    ''' Friend lets any code in the same assembly read or replace this reference, not only the class
    ''' itself.
    ''' </summary>
    Friend frmEstimate As frmEstimate
    Friend clUndo As clUndo
End Class

Partial Public Class clMinutes
    Friend frmEstimate As frmEstimate
    Friend clUndo As clUndo
End Class

Partial Public Class clNomen
    Friend frmEstimate As frmEstimate
    Friend clUndo As clUndo
End Class

Partial Public Class clOverhead
    Friend frmEstimate As frmEstimate
    Friend clUndo As clUndo
End Class

Partial Public Class clPlanner
    Friend frmestimate As frmEstimate
    Friend clUndo As clUndo
End Class

Partial Public MustInherit Class clReportsBase
    ''' <summary>
    ''' This MustInherit class gets only the window field here, with no undo field.
    ''' </summary>
    Friend frmEstimate As frmEstimate
End Class

Partial Public MustInherit Class clReports
    ''' <summary>
    ''' This part of clReports declares only the undo field.
    ''' </summary>
    Friend clUndo As clUndo
End Class

Partial Public Class clMultiReports
    Friend frmestimate As frmEstimate
End Class

Partial Public Class clReportSettings
    Friend frmestimate As frmEstimate
End Class

Partial Public Class clPartnerApplications
    Friend frmEstimate As frmEstimate
End Class

Partial Friend Class GemBoxProcess
    Friend frmEstimate As frmEstimate
End Class

Partial Public Class LoadSettings
    Friend frmestimate As frmEstimate
End Class

Partial Friend Class TemporarySetDbExecutionContextProvider
    ''' <summary>
    ''' This one is Private and has its own name, so only code inside this class can reach it, and
    ''' only as parentFrmEstimate.
    ''' </summary>
    Private parentFrmEstimate As frmEstimate
End Class

Partial Class frmVersions
    Friend frmestimate As frmEstimate
End Class

Partial Class frmBoQFormulaEditor
    Friend frmestimate As frmEstimate
End Class

Partial Class frmSummary
    Friend frmEstimate As frmEstimate
End Class

Partial Class frmShareEstimate
    Friend frmestimate As frmEstimate
End Class

Partial Class frmGantt
    Friend frmestimate As frmEstimate
    ''' <summary>
    ''' clundo differs from clUndo only in case, which VB treats as the same name, so code in this
    ''' form may write either spelling.
    ''' </summary>
    Friend clundo As clUndo
End Class

Partial Class frmBoQUserColumns
    Friend frmestimate As frmEstimate
End Class

Partial Class frmEditProfile
    Friend frmestimate As frmEstimate
End Class

Partial Class frmSearch
    Friend frmestimate As frmEstimate
End Class

Partial Class frmShowAllVersions
    Friend frmestimate As frmEstimate
End Class

Partial Class frmMultiSettings
    Friend frmestimate As frmEstimate
End Class

Partial Class frmTechnicalDocuments
    Friend frmEstimate As frmEstimate
End Class

Partial Class frmFonts
    Friend frmEstimate As frmEstimate
End Class

Partial Class frmInsertSetFollowUp
    Friend frmEstimate As frmEstimate
End Class

Partial Class frmImportSharedEstimate
    Friend frmestimate As frmEstimate
End Class

Partial Class frmEditSelection
    Friend frmestimate As frmEstimate
End Class

Partial Class frmPrintSettings
    Friend frmestimate As frmEstimate
End Class

Partial Class frmPermissions
    Friend frmestimate As frmEstimate
End Class

Partial Class frmSetDetails
    Friend frmestimate As frmEstimate
End Class

Partial Class frmArrangeItems
    Friend frmEstimate As frmEstimate
End Class

Partial Class frmGenerateLinks
    Friend frmEstimate As frmEstimate
End Class

Partial Class frmAutoNumbering
    Friend frmEstimate As frmEstimate
End Class

Partial Class frmCtrlK
    Friend frmEstimate As frmEstimate
    Friend clUndo As clUndo
End Class

Partial Class frmUpdateRows
    Friend frmEstimate As frmEstimate
    Friend clUndo As clUndo
End Class

Partial Class frmMissinglist
    ''' <summary>
    ''' The leading underscore makes _FrmEstimate a different identifier from frmEstimate, so code
    ''' in this form and the next two must use this exact name.
    ''' </summary>
    Friend _FrmEstimate As frmEstimate
End Class

Partial Class frmBookMarklist
    Friend _FrmEstimate As frmEstimate
End Class

Partial Class frmFileToEstimate
    Friend _FrmEstimate As frmEstimate
End Class

Partial Class frmGanttAssign
    Friend frmestimate As frmEstimate
End Class

Partial Class frmBoQCondensedCol
    Friend frmestimate As frmEstimate
End Class

Partial Public Class clUndo
    ''' <summary>Whether the sheet of the range being undone or redone was protected (BeforeUndoRedo to AfterUndoRedo).</summary>
    Private ProtectContents As Boolean
End Class

Partial Class frmShowAllVersionsWBS
    Friend frmestimate As frmEstimate
End Class

End Namespace
