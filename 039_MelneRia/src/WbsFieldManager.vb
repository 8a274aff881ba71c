' Declares part of a Windows Forms form: its disposal, the designer-held controls (an export
' button and a menu of field-insertion items) and the working state it keeps between events. That
' state is a QDAPI fields repository, estimate and common API handle, three integer-keyed
' dictionaries of WbsField values, a SpreadsheetGear range, a sorted validation list and a context
' menu.
Imports SpreadsheetGear
Imports VF = LorsaTro.Common.FileOperations
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports LorsaTro.Common.FileOperations
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class WbsFieldManager
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes base disposal run even if disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose call, not from finalization, and
            ' only if the designer created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to these controls through Handles clauses, and the
    ''' handlers follow whenever a field is reassigned.
    ''' </summary>
    Friend WithEvents btnExport As Button
    Friend WithEvents InsertFreeFieldToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertFieldFromExpandedWBSToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertSpecialFieldToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SharingToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents OwnerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MergeIdToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MergingDateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SourceFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents TaskInGanttToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DurationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StartDateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EndDateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TruePlanningToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TimeLaborToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CostLaborToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CostMaterialToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TotalCostTopDownToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator51 As ToolStripSeparator
    Friend WithEvents LanguagesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DocumentToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WorkbookToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WBSVariablesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SetNativeNameToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WBSVariablesWorkbooksToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DisplayInConverterToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator

    ''' <summary>
    ''' The prefix is a fixed string, so any code that builds or matches button names with it must
    ''' use this constant to stay in step.
    ''' </summary>
    Private Const BUTTON_NAME_PREFIX_BREAKDOWN_OPTIONS As String = "Btn_breakdown_options_"

    Dim fieldsRepository As QDAPI.WbsFieldsRepository
    Dim estimate As QDAPI.Estimate
    Dim qdvApi As QDAPI.Common

    ''' <summary>
    ''' The three dictionaries share key and value types, so the same integer key can address an
    ''' entry in each.
    ''' </summary>
    Dim originalFields As Dictionary(Of Integer, QDAPI.WbsField)
    Dim editedFields As Dictionary(Of Integer, QDAPI.WbsField)
    Dim defaultFields As Dictionary(Of Integer, QDAPI.WbsField)
    Dim CopyRange As SpreadsheetGear.IRange

    ''' <summary>
    ''' SortedList keeps its entries ordered by the integer key and rejects a duplicate key on Add.
    ''' </summary>
    Dim ValidationList As SortedList(Of Integer, MyWorkbookView.ValidationListInfo)

    Dim btnNewContextMenu As ContextMenuStrip

End Class
