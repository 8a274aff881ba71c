' Declares part of a Windows Forms dialog class: a Dispose override that releases the designer's
' component container, the dialog's controls held as event-raising fields, and private fields that
' carry the form's working state. Because the class is Partial, any other declaration of
' frmSelectDatabase in the project shares these members and can use them.
Imports Elegant.Ui
Imports QDAPI
Imports System.Data.SQLite
Imports Ixdaza.UserApi.Directory
Imports MelneRia
Imports LorsaTro.Data
Imports LorsaTro.Common

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSelectDatabase
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally ensures the base Form cleanup still runs if disposing the component
        ' container throws.
        Try
            ' The container is released only on an explicit Dispose call (disposing is True),
            ' never during finalization, and only when it was actually created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal releases the form's window handle and its child controls, so it runs
            ' last and on every path.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods of this class bind to these controls' events through Handles
    ''' clauses, and Friend exposes the controls to the rest of the assembly.
    ''' </summary>
    Friend WithEvents btnDown As Elegant.Ui.Button
    Friend WithEvents btnUp As Elegant.Ui.Button
    Friend WithEvents BtnUpPath As Elegant.Ui.Button
    Friend WithEvents BtnDownPath As Elegant.Ui.Button
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents BtnInfoPrefix As Elegant.Ui.Button
    Friend WithEvents lblText1 As System.Windows.Forms.Label
    Friend WithEvents BtnInfoPrefix1 As Elegant.Ui.Button
    Friend WithEvents chkGeneral As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkInsert999 As System.Windows.Forms.CheckBox
    Friend WithEvents chkBlankRowBetweenSets As System.Windows.Forms.CheckBox
    Friend WithEvents btnWebServices As System.Windows.Forms.Button
    Friend WithEvents cmbPaths As Elegant.Ui.ComboBox
    Friend WithEvents BtnAddPrefix As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ddDatabase As Elegant.Ui.DropDown
    Friend WithEvents PopupMenu1 As Elegant.Ui.PopupMenu
    Friend WithEvents btnSQLServer As Elegant.Ui.Button
    Friend WithEvents btnOracle As Elegant.Ui.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtEnterPath As System.Windows.Forms.TextBox
    Friend WithEvents btnInfo2 As Elegant.Ui.Button
    Friend WithEvents lblText3 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As Elegant.Ui.ComboBox
    Friend WithEvents cmbRemovePrefix As System.Windows.Forms.ComboBox
    Friend WithEvents RebatesManufacturerCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents LblResearch As System.Windows.Forms.Label
    Friend WithEvents TxbSearch As System.Windows.Forms.TextBox
    Friend WithEvents btnInfo1 As Elegant.Ui.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    ''' <summary>
    ''' Because the timer is declared WithEvents, its Tick event can be handled declaratively, and
    ''' it fires only while Enabled is True.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents FilenameColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chk999InArticles As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' None of these fields is initialized here, so references start as Nothing, Booleans as False
    ''' and the enum at its zero value until they are assigned.
    ''' </summary>
    Dim _myAPI As QDAPI.Common
    Dim _allowedDatabaseTypes As EAllowedDatabaseTypes
    Dim _currentDirectoryCmb As String
    Dim _allowNewDatabase As Boolean
    Dim _allowOpeningOfRemoteDatabase As Boolean
    Dim _waitingBar As QDAPI.INotifyProgress
    Dim _addingFavoriteDb As Boolean
    Dim _btnOpenText As String
    Dim _estimateOptions As IEstimateOptions
    Dim _selectedDatabaseInfo As QDAPI.QDVDatabaseInfo
    Dim _loadingPaths As Boolean
    Dim _conMgrRebates As LorsaTro.Data.ConnectionManager
    Dim _selectPathMode As Boolean
    ''' <summary>
    ''' TabToShow is Public and Settings is Friend, so calling code can set them before the form is
    ''' shown.
    ''' </summary>
    Public TabToShow As tabselect
    Dim MainForm As Elegant.Ui.MainForm
    Friend Settings As QDAPI.QDVSettingsCommon
    Private m_SortingColumnData As System.Windows.Forms.ColumnHeader
    Private m_SortingColumnPrefix As System.Windows.Forms.ColumnHeader
    Private m_SortingColumnPrefixPersonal As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' This ListView is not declared WithEvents, so Handles clauses cannot bind to its events.
    ''' </summary>
    Private SavelwDatabases As System.Windows.Forms.ListView

End Class
