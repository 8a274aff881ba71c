' Builds a summary dialog. The left panel, whose width stays fixed, holds a user combo box, eight
' colour toggle buttons and close, print, preview and export buttons. The right panel holds a
' spreadsheet view whose workbook receives the summary. The constructor must call
' InitializeComponent first, because it then reads the designer's controls. It takes its data from
' the calling estimate form: the estimate, the first two sheets of the estimate's bill of
' quantities workbook with fixed cell blocks on each, and per-view column maps.
Imports DevExpress.XtraEditors
Imports Ixdaza.Macro
Imports Ixdaza.UserApi
Imports QDAPI
Imports QDAPIApp
Imports QDAPIApp.Compilation
Imports AlroNia
Imports QDAPIColTagDef
Imports LorsaTro.ManagementBridge
Imports MelneRia
Imports MelneRia.ColDef
Imports MelneRia.ColorDefinitionZone
Imports MelneRia.SpreadSheetTools
Imports LorsaTroGroupManager
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports Ixdaza
Imports LorsaTro.Data
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSummary
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is Nothing when the designer created no components, and it is released
            ' only on an explicit dispose, not on finalisation.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally makes the base form dispose even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSummary))
        Me.WorkbookView1 = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.SplitContainer1 = New Elegant.Ui.SplitContainer()
        Me.cmbusers = New Elegant.Ui.ComboBox()
        Me.ButtonGroup1 = New Elegant.Ui.ButtonGroup()
        Me.btnWhite = New Elegant.Ui.ToggleButton()
        Me.btnBlue = New Elegant.Ui.ToggleButton()
        Me.btnRed = New Elegant.Ui.ToggleButton()
        Me.btnPurple = New Elegant.Ui.ToggleButton()
        Me.btnPink = New Elegant.Ui.ToggleButton()
        Me.btnOrange = New Elegant.Ui.ToggleButton()
        Me.btnYellow = New Elegant.Ui.ToggleButton()
        Me.btnGreen = New Elegant.Ui.ToggleButton()
        Me.ButtonGroup2 = New Elegant.Ui.ButtonGroup()
        Me.btnClose1 = New Elegant.Ui.Button()
        Me.btnPrint1 = New Elegant.Ui.Button()
        Me.btnPrintPreview1 = New Elegant.Ui.Button()
        Me.btnExport1 = New Elegant.Ui.Button()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ButtonGroup1.SuspendLayout()
        Me.ButtonGroup2.SuspendLayout()
        Me.SuspendLayout()
        '
        'WorkbookView1
        '
        Me.WorkbookView1.AllowChartExplorer = False
        Me.WorkbookView1.AllowEditCommands = False
        Me.WorkbookView1.AllowRangeExplorer = False
        Me.WorkbookView1.AllowShapeExplorer = False
        Me.WorkbookView1.AllowWorkbookDesigner = False
        Me.WorkbookView1.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.WorkbookView1, "WorkbookView1")
        Me.WorkbookView1.FormulaBar = Nothing
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'SplitContainer1
        '
        resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Id = "f9185f88-8eba-41e5-a0e5-6c69f0e2a423"
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.cmbusers)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ButtonGroup1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ButtonGroup2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.WorkbookView1)
        '
        'cmbusers
        '
        resources.ApplyResources(Me.cmbusers, "cmbusers")
        Me.cmbusers.FormattingEnabled = False
        Me.cmbusers.Id = "f1b125f4-0c7c-4651-b3f9-ea51ed2b360c"
        Me.cmbusers.ItemHeight = 13
        Me.cmbusers.Name = "cmbusers"
        Me.cmbusers.TextEditorWidth = 128
        '
        'ButtonGroup1
        '
        Me.ButtonGroup1.Controls.Add(Me.btnWhite)
        Me.ButtonGroup1.Controls.Add(Me.btnBlue)
        Me.ButtonGroup1.Controls.Add(Me.btnRed)
        Me.ButtonGroup1.Controls.Add(Me.btnPurple)
        Me.ButtonGroup1.Controls.Add(Me.btnPink)
        Me.ButtonGroup1.Controls.Add(Me.btnOrange)
        Me.ButtonGroup1.Controls.Add(Me.btnYellow)
        Me.ButtonGroup1.Controls.Add(Me.btnGreen)
        resources.ApplyResources(Me.ButtonGroup1, "ButtonGroup1")
        Me.ButtonGroup1.Name = "ButtonGroup1"
        '
        'btnWhite
        '
        resources.ApplyResources(Me.btnWhite, "btnWhite")
        Me.btnWhite.Id = "1b9f28fe-7302-4b42-873c-aeb44337c3de"
        Me.btnWhite.Name = "btnWhite"
        Me.btnWhite.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnWhite.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnBlue
        '
        resources.ApplyResources(Me.btnBlue, "btnBlue")
        Me.btnBlue.Id = "5a1d6697-bac8-4daa-8a78-ef8e643b3b07"
        Me.btnBlue.KeyTip = """BLUE"""
        Me.btnBlue.Name = "btnBlue"
        Me.btnBlue.ScreenTip.Text = resources.GetString("btnBlue.ScreenTip.Text")
        Me.btnBlue.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnBlue.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnRed
        '
        resources.ApplyResources(Me.btnRed, "btnRed")
        Me.btnRed.Id = "05ea12b0-e2bc-4e43-adf8-07b00b6abb6f"
        Me.btnRed.Name = "btnRed"
        Me.btnRed.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnRed.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnPurple
        '
        resources.ApplyResources(Me.btnPurple, "btnPurple")
        Me.btnPurple.Id = "b5013baf-c9b0-4711-9f7e-7961ace9bda1"
        Me.btnPurple.Name = "btnPurple"
        Me.btnPurple.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnPurple.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnPink
        '
        resources.ApplyResources(Me.btnPink, "btnPink")
        Me.btnPink.Id = "af1c49cc-6616-4718-a1fc-0a99be338ad2"
        Me.btnPink.Name = "btnPink"
        Me.btnPink.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnPink.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnOrange
        '
        resources.ApplyResources(Me.btnOrange, "btnOrange")
        Me.btnOrange.Id = "82aa49e7-092f-4bf9-a03e-f14c7464fb5f"
        Me.btnOrange.Name = "btnOrange"
        Me.btnOrange.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnOrange.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnYellow
        '
        resources.ApplyResources(Me.btnYellow, "btnYellow")
        Me.btnYellow.Id = "4fbaf6f0-0c4c-455f-8d25-639185c88a62"
        Me.btnYellow.Name = "btnYellow"
        Me.btnYellow.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnYellow.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnGreen
        '
        resources.ApplyResources(Me.btnGreen, "btnGreen")
        Me.btnGreen.Id = "b52e7a13-07fd-4aad-afdc-9eade9bf9cd7"
        Me.btnGreen.Name = "btnGreen"
        Me.btnGreen.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnGreen.SmallImages.Images"), System.Drawing.Image))})
        '
        'ButtonGroup2
        '
        Me.ButtonGroup2.Controls.Add(Me.btnClose1)
        Me.ButtonGroup2.Controls.Add(Me.btnPrint1)
        Me.ButtonGroup2.Controls.Add(Me.btnPrintPreview1)
        Me.ButtonGroup2.Controls.Add(Me.btnExport1)
        resources.ApplyResources(Me.ButtonGroup2, "ButtonGroup2")
        Me.ButtonGroup2.Name = "ButtonGroup2"
        '
        'btnClose1
        '
        Me.btnClose1.Id = "7102e6c2-e7e1-444e-a8ae-c7aa6165bad6"
        resources.ApplyResources(Me.btnClose1, "btnClose1")
        Me.btnClose1.Name = "btnClose1"
        '
        'btnPrint1
        '
        Me.btnPrint1.Id = "4a348385-b2c3-47b4-96e9-ed8ce7d714a5"
        resources.ApplyResources(Me.btnPrint1, "btnPrint1")
        Me.btnPrint1.Name = "btnPrint1"
        '
        'btnPrintPreview1
        '
        Me.btnPrintPreview1.Id = "f37c3261-dd87-41b9-bd68-9c136b6e205f"
        resources.ApplyResources(Me.btnPrintPreview1, "btnPrintPreview1")
        Me.btnPrintPreview1.Name = "btnPrintPreview1"
        '
        'btnExport1
        '
        Me.btnExport1.Id = "460ab75d-0c60-41bf-9956-e98859168783"
        resources.ApplyResources(Me.btnExport1, "btnExport1")
        Me.btnExport1.Name = "btnExport1"
        Me.btnExport1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnExport1.SmallImages.Images"), System.Drawing.Image))})
        '
        'frmSummary
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.SplitContainer1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSummary"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ButtonGroup1.ResumeLayout(False)
        Me.ButtonGroup2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' The view is read-only for the user, since its edit commands and explorer and designer
    ''' dialogs are turned off in InitializeComponent.
    ''' </summary>
    Friend WithEvents WorkbookView1 As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents SplitContainer1 As Elegant.Ui.SplitContainer
    Friend WithEvents ButtonGroup1 As Elegant.Ui.ButtonGroup
    Friend WithEvents btnWhite As Elegant.Ui.ToggleButton
    Friend WithEvents btnBlue As Elegant.Ui.ToggleButton
    Friend WithEvents btnRed As Elegant.Ui.ToggleButton
    Friend WithEvents btnPurple As Elegant.Ui.ToggleButton
    Friend WithEvents btnPink As Elegant.Ui.ToggleButton
    Friend WithEvents btnOrange As Elegant.Ui.ToggleButton
    Friend WithEvents btnYellow As Elegant.Ui.ToggleButton
    Friend WithEvents btnGreen As Elegant.Ui.ToggleButton
    Friend WithEvents ButtonGroup2 As Elegant.Ui.ButtonGroup
    Friend WithEvents btnPrint1 As Elegant.Ui.Button
    Friend WithEvents btnClose1 As Elegant.Ui.Button
    Friend WithEvents btnPrintPreview1 As Elegant.Ui.Button
    Friend WithEvents btnExport1 As Elegant.Ui.Button
    Friend WithEvents cmbusers As Elegant.Ui.ComboBox

    ''' <summary>
    ''' These fields are set once in the constructor and point into the estimate form's objects, so
    ''' changes made through them affect the estimate's workbook.
    ''' </summary>
    Private estimate As Estimate
    Private CondensedWorksheet As IWorksheet
    Private ExpandedWorksheet As IWorksheet
    Private CondensedValues As IValues
    Private CellsImageCondensed As IRange
    Private CellsImageDetailed As IRange
    Private wbView As MyWorkbookView
    Private VarColsMinutes As Dictionary(Of String, ColumnDefiner)
    Private VarColsNomen As Dictionary(Of String, ColumnDefiner)
    ''' <summary>
    ''' Holds the colour toggle that is currently chosen, starting as the white one.
    ''' </summary>
    Private ColorButton As Elegant.Ui.ToggleButton
    Private SumWbook As IWorkbook
    Private SumWorksheet As IWorksheet
    Private SumValues As SpreadsheetGear.Advanced.Cells.IValues
    Private RowInGrid = 0
    Private StoredType As frmSummary.type
    Private Initialized As Boolean = False
    ''' <summary>
    ''' Starts empty; each string key maps to its own integer-to-integer dictionary.
    ''' </summary>
    Private PositionToCols As New Dictionary(Of String, Dictionary(Of Integer, Integer))

    ''' <summary>
    ''' InitializeComponent has to run first, because btnWhite and WorkbookView1 are Nothing until
    ''' it creates them.
    ''' </summary>
    Public Sub New(ByVal _frmEstimate As frmEstimate, ByVal type As frmSummary.type)
        InitializeComponent()
        ColorButton = btnWhite
        ' Keeps the requested summary kind for use after construction.
        StoredType = type
        ' This must be set before MatchingEstimate and wbViewBoQ are read from it.
        Me.frmEstimate = _frmEstimate
        estimate = Me.frmEstimate.MatchingEstimate
        ' Both worksheets below come from this view, so they belong to the estimate form and not
        ' to this dialog.
        wbView = Me.frmEstimate.wbViewBoQ
        ' The condensed sheet must be at index 0 and the expanded one at index 1, so the estimate
        ' workbook needs at least two sheets.
        CondensedWorksheet = wbView.ActiveWorkbook.Worksheets(0)
        ExpandedWorksheet = wbView.ActiveWorkbook.Worksheets(1)
        ' The cast gives direct cell value access to the condensed sheet without going through
        ' ranges.
        CondensedValues = CType(CondensedWorksheet, IValues)
        ' Rows 0 to 65535 and columns 0 to 18 give 65536 rows by 19 columns, columns A to S.
        CellsImageCondensed = CondensedWorksheet.Range(0, 0, 65535, 18)
        ' The detailed block covers the same cells as the condensed one, so a cell at the same row
        ' and column lines up in both.
        CellsImageDetailed = ExpandedWorksheet.Range(0, 0, 65535, 18)
        ' The summary is built in the dialog's own workbook, not in the estimate's.
        SumWbook = WorkbookView1.ActiveWorkbook
        ' One column map is kept per view, minutes and nomenclature, both built with the same
        ' arguments.
        VarColsMinutes = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Minutes, False, "")
        VarColsNomen = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Nomenclature, False, "")
    End Sub

End Class
End Namespace
