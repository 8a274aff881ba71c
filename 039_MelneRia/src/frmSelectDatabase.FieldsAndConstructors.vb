' Holds the fields and constructors of a form for choosing a database. Each constructor call
' stores the API object, allowed database types, permissions, progress bar and main form in
' fields. It then restores a saved window size, keeps the window on screen, and loads the database
' types and paths. The shorter constructor passes True for opening remote databases and forwards
' to the full one.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Diagnostics.CodeAnalysis 'allows to suppress warnings
Imports Elegant.Ui
Imports Microsoft.VisualBasic.FileIO
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports Ixdaza.Gantt
Imports Ixdaza.CommonApi
Imports MelneRia
Imports LorsaTro_ODBC_API
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.Drawing
Imports LorsaTro.Data.SqlXAPI

Partial Public Class frmSelectDatabase
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' PowerPacks panel, shape containers and line shapes, declared WithEvents so handlers can
    ''' attach to them with Handles clauses.
    ''' </summary>
    Private WithEvents Panel3 As System.Windows.Forms.Panel
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer4 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer5 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer6 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape

    '***********************************************
    ' GLOBAL VARIABLES
    '***********************************************

    ' Determines if the estimate options form has ever been activated
    Private _estimateOptionsInitialized As Boolean = False

    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so callers can read or add to it straight after
    ''' construction.
    ''' </summary>
    Public Property JustAddedDatabases As New List(Of String)

    ''' <summary>
    ''' The three Modified flags all start False, so a newly opened form begins with nothing marked
    ''' as changed.
    ''' </summary>
    Private ModifiedPath As Boolean = False
    Private SortColumn As Integer = 0
    Private btnstates As Collection

    Private ModifiedList As Boolean = False
    Private ModifiedPrefix As Boolean = False
    Dim NextResearch As Integer = 0

    Dim dbInfos As New List(Of QDAPI.QDVDatabaseInfo)
    Dim NBFavoriteDatabase As Integer = 50
    Dim ListGeneralDerogate As List(Of PrefixXlsx) = New List(Of PrefixXlsx)
    Dim ListDatabasesPrefix As List(Of PrefixXlsx) = New List(Of PrefixXlsx)

    ''' <summary>
    ''' Full constructor: every field it assigns is set before LoadDatabaseTypes and LoadPaths run
    ''' at the end.
    ''' </summary>
    Public Sub New(MyAPI As QDAPI.Common, Mode As EAllowedDatabaseTypes, allowNew As Boolean, allowOpeningOfRemoteDatabase As Boolean, waitingBar As QDAPI.INotifyProgress, mainForm As MainForm)


        ' This call is required by the designer.
        InitializeComponent()

        ' Read only after InitializeComponent, because the designer code is what sets the button's
        ' text.
        _btnOpenText = btnOpen.Text
        _waitingBar = waitingBar
        _myAPI = MyAPI
        _allowedDatabaseTypes = Mode
        Me.MainForm = mainForm

        _allowNewDatabase = allowNew
        _allowOpeningOfRemoteDatabase = allowOpeningOfRemoteDatabase

        ' Must be assigned before the size lines below, which read DatabaseListWidth and
        ' DatabaseListHeight from it.
        Settings = MyAPI.CommonSettings

        ' set default size or last known size
        Width = If(Settings.DatabaseListWidth <> (-1), Settings.DatabaseListWidth, Width)
        ' A stored -1 keeps the designer size; a stored width of 800 and height of -1 gives width
        ' 800 and the designer height.
        Height = If(Settings.DatabaseListHeight <> (-1), Settings.DatabaseListHeight, Height)

        ' Applied after the restored size so that a saved size too large for the current screen
        ' still fits.
        Bounds = CommonUtility.ConstrainToScreen(Bounds)

        ' Add any initialization after the InitializeComponent() call.
        LoadDatabaseTypes()
        ' Runs last, once the allowed types, permissions and settings are already in place.
        LoadPaths(False)

    End Sub

    ''' <summary>
    ''' Constructor to select database - allows a new database of default type to be created
    ''' if desired.
    ''' </summary>
    Public Sub New(MyAPI As QDAPI.Common, Mode As EAllowedDatabaseTypes, allowNew As Boolean, waitingBar As QDAPI.INotifyProgress, mainForm As MainForm)

        ' By default, remote databases can be opened
        Me.New(MyAPI, Mode, allowNew, True, waitingBar, mainForm)

    End Sub

End Class
