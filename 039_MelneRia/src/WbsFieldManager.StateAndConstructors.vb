' Builds and holds the editing state of a form that edits WBS fields in a SpreadsheetGear workbook
' view. The constructor opens the WbsFieldManager.xlsx workbook from the startup folder, stores
' the API, repository and estimate, reads the license version, then calls Init. Init configures
' the view, loads the default fields keyed by NumericID, registers the formula columns and
' localizes the workbook. Pending additions, updates and deletions are tracked per field id. The
' ShowDialog overloads record the read-only flag and the field to navigate to before the modal
' dialog opens.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports SpreadsheetGear
Imports QDAPI
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports Elegant.Ui
Imports MelneRia
Imports System.Drawing

Partial Public Class WbsFieldManager
    Inherits System.Windows.Forms.Form

    Private WithEvents FormulaBar1 As SpreadsheetGear.Windows.Forms.FormulaBar

#Region "private members"

    Dim WithEvents wbView As MyWorkbookView
    Private FormulaCols As List(Of Integer) = New List(Of Integer)

    ''' <summary>
    ''' Row counts keyed by sheet index; read it through SheetRowsCounts so the default entries
    ''' exist.
    ''' </summary>
    Private _SheetRowsCounts As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

    Private AddedFields As Dictionary(Of Integer, WbsField) = New Dictionary(Of Integer, WbsField) ' stockage des nouvelles colonnes
    Private UpdatedFields As Dictionary(Of Integer, WbsField) = New Dictionary(Of Integer, WbsField) ' stockage des colonnes modifiées
    Private DeletedFields As List(Of Integer) = New List(Of Integer) ' stockage des colonnes supprimées

    Private ignoreRangeChangedEvent As Boolean = False

    Private qdvVersion As LorsaTro.Common.LicenseVersion.QDV7Versions = LorsaTro.Common.LicenseVersion.QDV7Versions.NoLicense
    Private readOnlyMode As Boolean = False
    ''' <summary>
    ''' Stays -1 unless a ShowDialog overload supplies another field id.
    ''' </summary>
    Private fieldToNavigateAtLoad As Integer = -1

    Private ReadOnly Property ActiveEditedField As WbsField
        Get
            If Me.wbView.ActiveCell Is Nothing Then
                Return Nothing
            End If
            Dim activeField As WbsField = Nothing
            ' The field id sits in column index 1 of the active row; an empty cell converts to 0.
            Dim field_id As Integer = CInt(Me.wbView.ActiveCell.Worksheet.Cells(Me.wbView.ActiveCell.Row, 1).Value)
            ' TryGetValue leaves activeField as Nothing when the id is not among the edited
            ' fields.
            Me.editedFields.TryGetValue(field_id, activeField)
            Return activeField
        End Get
    End Property

    Private ReadOnly Property ActiveSheetIndex As Integer
        Get
            Return Me.wbView.ActiveWorksheet.Index
        End Get
    End Property

    Private ReadOnly Property ActiveSheet As IWorksheet
        Get
            Return Me.wbView.ActiveWorksheet
        End Get
    End Property

    Private ReadOnly Property ActiveSheetValues As Advanced.Cells.IValues
        Get
            Return CType(Me.ActiveSheet, Advanced.Cells.IValues)
        End Get
    End Property

    Private ReadOnly Property SheetRowsCounts As IDictionary(Of Integer, Integer)
        Get
            ' Seeds sheets 0, 1 and 2 with a count of 0 on first access, so callers can index
            ' these sheets without a key check.
            If Me._SheetRowsCounts.Count = 0 Then
                Me._SheetRowsCounts.Add(0, 0)
                Me._SheetRowsCounts.Add(1, 0)
                Me._SheetRowsCounts.Add(2, 0)
            End If
            Return Me._SheetRowsCounts
        End Get
    End Property

    Private Shared ReadOnly Property HideColor As SpreadsheetGear.Drawing.Color
        Get
            Return SpreadsheetGear.Colors.LightGray
        End Get
    End Property

#End Region

#Region "constructors"
    ''' <summary>
    ''' InitializeComponent must run before wbView is used. Closing every open workbook first leaves
    ''' the template as the only workbook in the set.
    ''' </summary>
    Public Sub New(ByVal qdvApi As QDAPI.Common, ByVal fieldsRepository As WbsFieldsRepository, ByVal estimate As QDAPI.Estimate)
        MyBase.New()


        InitializeComponent()
        Me.wbView.BackgroundCalculation = False

        Me.wbView.ActiveWorkbookSet.Workbooks.Close()
        Me.wbView.ActiveWorkbookSet.Workbooks.Open(CommonUtility.ApplicationStartupPath() & "\WbsFieldManager.xlsx")

        Me.qdvApi = qdvApi
        Me.fieldsRepository = fieldsRepository
        Me.estimate = estimate
        qdvVersion = LicenseVersion.WhichVersion()
        ' Init reads fieldsRepository, so the assignments above must come first.
        Init()
    End Sub


#End Region
    Private Sub Init()

        Me.wbView.BackgroundCalculation = False
        ' defining general workbookview properties

        Me.wbView.ActiveWorkbook.Worksheets(0).Select()
        Me.wbView.ActiveWorkbook.Worksheets(0).Cells(0, 0).Select()

        ' Définit les différents comportements d'édition, de déplacement, etc. supplémentaires
        Dim behaviors As New MyWorkbookView.ViewBehavior
        behaviors.OwnEdit = True
        behaviors.MinRowForScrollUp = 2
        Me.wbView.SetBehavior(behaviors)

        ' We load the field defaultFields locally
        defaultFields = New Dictionary(Of Integer, WbsField)
        For Each Field As WbsField In fieldsRepository.GetDefaultFields()
            ' Dictionary.Add throws if two default fields share a NumericID.
            defaultFields.Add(Field.NumericID, Field)
        Next

        ' Zero-based column indexes 10 and 11.
        FormulaCols.Add(10)
        FormulaCols.Add(11)

        fieldsRepository.LocalizeWorkbookForWbs(Me.wbView.ActiveWorkbook)

    End Sub
    ''' <summary>
    ''' Shadows hides Form.ShowDialog only when called through a WbsFieldManager reference; a call
    ''' through a Form reference skips setting these two fields.
    ''' </summary>
    Public Shadows Function ShowDialog(ByVal owner As IWin32Window, readOnlyMode As Boolean, fieldToNavigate As Integer) As DialogResult
        Me.readOnlyMode = readOnlyMode
        Me.fieldToNavigateAtLoad = fieldToNavigate
        Return MyBase.ShowDialog(owner)
    End Function

    Public Shadows Function ShowDialog(readOnlyMode As Boolean, fieldToNavigate As Integer) As DialogResult
        Me.readOnlyMode = readOnlyMode
        Me.fieldToNavigateAtLoad = fieldToNavigate
        Return MyBase.ShowDialog()
    End Function

End Class
