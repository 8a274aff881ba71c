' Holds the state and construction of a form that manages sets in two workbook views. The wider
' one, wbView1, holds the set sheet, and wbView2 holds the article and data sheets. The
' constructor stores the main form, the edit flag and the API object first. It then builds the
' designer controls and event tables, configures both views and caches their worksheets. Several
' properties have side effects. Setting AllowF7F8 toggles two insert buttons, and setting
' ActiveEstimate calls AdaptToNrFields. Replacing GroupDB discards the cached user-API set
' database, which SetDbInUserApiFormat rebuilds lazily on its next read.
Imports System.Data.SqlClient
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms
Imports LorsaTro
Imports LorsaTro.Data
Imports LorsaTro.Common
Imports MelneRia
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports Excel = SpreadsheetGear
Imports QDVUserAPI

Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form

    Implements IEditColumns
    Implements IMultipleSets
    Implements QDVUserAPI.IExecutionContextProvider

    Dim WithEvents btnCancelSelection As Elegant.Ui.Button
    Dim WithEvents btnInsWithReplace As Elegant.Ui.Button
    Dim WithEvents btnExport As Elegant.Ui.Button
    Dim WithEvents btnSelectArtDB As Elegant.Ui.Button
    Dim WithEvents btnEditingView As Elegant.Ui.Button
    Dim WithEvents btnFindInDbase As Elegant.Ui.Button
    Dim WithEvents btnReducedView As Elegant.Ui.Button
    Dim WithEvents btnStandardView As Elegant.Ui.Button

    ''' <summary>
    ''' Both dictionaries are keyed by command, so each command can hold at most one stored executed
    ''' handler and one data-changed handler.
    ''' </summary>
    Friend ExecuteHandlers As New Dictionary(Of Elegant.Ui.Command, Elegant.Ui.CommandExecutedEventHandler)
    Friend DataChangedHandlers As New Dictionary(Of Elegant.Ui.Command, Elegant.Ui.CommandDataEventHandler)
    Friend MySettings As New frmSetManager.Settings()
    Friend EditMode As Boolean = False
    Friend ProtectCounter As Integer = 0
    Friend Filter As String = ""
    Friend FilterOnTree As Boolean = False
    Friend ColumnSelected As Boolean = False
    Private _inProgress As Boolean = False
    Friend FirstDataColumn As Integer = 2
    Friend CurrentSettings As New QDAPI.Common.CurrentSettings()
    Friend InputColor As SpreadsheetGear.Drawing.Color = System.Drawing.Color.LightYellow
    Friend StoredRowID As Long = -1
    Friend ReinitFlag As Boolean = False
    Friend Maxcol As Integer = 0
    Friend FirstVisibleColumn As Integer = 1
    Friend OwnChangesBusy As Boolean = False
    Friend ValidationListSets As New SortedList(Of Integer, List(Of String))
    Friend ValidationListData As New SortedList(Of Integer, List(Of String))
    Friend ValidationListArticles As New SortedList(Of Integer, List(Of String))
    Friend ShownNames As New Dictionary(Of String, String)
    Friend fieldnames As New List(Of String)
    Friend Mnemonics As New Dictionary(Of String, String)
    Friend ShownNamesData As New Dictionary(Of String, String)
    Friend fieldnamesData As New List(Of String)
    Friend MnemonicsData As New Dictionary(Of String, String)
    Friend FullDatabaseIsPublicAndLocked As Boolean = False
    Friend EmbeddedMode As Boolean = False
    Friend OldPanelText As String = ""
    Friend SelectingNewSet As Boolean = False
    Friend FirstSet As Integer = 0
    Friend ActualMode As mode = mode.StandAlone
    Friend GroupImage As New QDAPI.ArticleDatabase.ArticlesImage()
    Friend MustBeStored As Boolean = False
    Friend dragBoxFromMouseDown As System.Drawing.Rectangle = System.Drawing.Rectangle.Empty
    Friend DragDropEffect As System.Windows.Forms.DragDropEffects = System.Windows.Forms.DragDropEffects.All
    Friend Initialized As Boolean = False
    Friend mTreeLoaded As Boolean = False
    Friend mSelectionInProgress As Boolean = False
    Friend mShowtree As Boolean = False
    Friend mShowarticle As Boolean = False
    Friend ColQuantity As Integer = 1
    ''' <summary>
    ''' These column indexes start at -1 until they are assigned, while ColQuantity starts at 1.
    ''' </summary>
    Friend ColDescription As Integer = -1
    Friend ColReference As Integer = -1
    Friend ColFamily As Integer = -1
    Friend ColUserField As Integer = -1
    Friend ColManufacturer As Integer = -1
    Friend ColKeepDepth As Integer = -1
    Friend ColRowID As Integer = -1
    Friend ColWord As Integer = -1
    Friend ColExcel As Integer = -1
    Friend MaxRow As Integer = 0
    Friend MaxRow2 As Integer = 0
    ''' <summary>
    ''' The current sort pair starts equal to the normal sort pair, "Description" at column 2.
    ''' </summary>
    Friend SortColumnID As String = "Description"
    Friend SortColumn As Integer = 2
    Friend NormalSortColumnID As String = "Description"
    Friend NormalSortColumn As Integer = 2
    Friend LastNonEditViewMode As LorsaTro.Common.ViewMode = LorsaTro.Common.ViewMode.Standard
    Private _CurrentViewMode As LorsaTro.Common.ViewMode = LorsaTro.Common.ViewMode.Standard
    Friend CurrentGroupID As Long = -1
    Friend mSelectingArticle As Boolean = False
    Friend appPath As String = ""
    Friend DefaultGlobalOptionValues As New SortedList(Of String, Double)
    Friend DefaultGlobalOptionText As New SortedList(Of String, String)
    Friend TextChangingByProgram As Boolean = False
    Friend ShapeExplorerBusy As Boolean = False
    Friend KeysDecimal As Boolean = False
    Friend cancellationManager As New QDVUserAPI.ExecutionCancellationManager()


    Public ReadOnly Property CurrentDataBase As frmSetManager._CurrentDbase
        Get
            Return CurrentDbase
        End Get
    End Property
    Public ReadOnly Property CurrentViewMode As LorsaTro.Common.ViewMode
        Get
            Return Me._CurrentViewMode
        End Get
    End Property

    Private _AllowF7F8 As Boolean = False
    ''' <summary>
    ''' The setter keeps both insert buttons in step with the flag, so reading AllowF7F8 also tells
    ''' whether they are enabled.
    ''' </summary>
    Public Property AllowF7F8 As Boolean
        Get
            Return Me._AllowF7F8
        End Get
        Set(value As Boolean)
            Me._AllowF7F8 = value
            Me.btnIns.Enabled = value
            Me.btnInsWithReplace.Enabled = value
        End Set
    End Property
    Public Property ActiveEstimate() As QDAPI.Estimate
        Get
            Return Me._ActiveEstimate
        End Get
        Set(value As QDAPI.Estimate)
            ' The estimate is stored before AdaptToNrFields runs, so that call sees the new value.
            Me._ActiveEstimate = value
            Me.AdaptToNrFields()
        End Set
    End Property
    Public ReadOnly Property GlobalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo)
        Get
            ' Without an active estimate this returns Nothing rather than an empty dictionary, so
            ' callers must test for Nothing.
            If Me._ActiveEstimate Is Nothing Then
                Return Nothing
            Else
                Return Me._ActiveEstimate.GetGlobalVariables(-1)
            End If
        End Get
    End Property

    Friend Property GroupDB As QDAPI.GroupDatabase
        Set(value As QDAPI.GroupDatabase)
            ' The cache is cleared only when a different object is assigned; assigning the same
            ' database again keeps the existing wrapper.
            If Me._groupDB IsNot value Then
                Me._SetDbInUserApiFormat = Nothing
            End If
            Me._groupDB = value
        End Set
        Get
            Return _groupDB
        End Get
    End Property


    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ZoomFactor As Integer
        Get
            Dim usedWb As SpreadsheetGear.Windows.Forms.WorkbookView
            ' The zoom is read from whichever view has focus, with wbView1 used whenever wbView2
            ' is not focused.
            If Me.wbView2.Focused Then
                'Dit maakt niets uit -> beide werkboeken moeten hetzelfde zoompercentage hebben.
                usedWb = Me.wbView2
            Else
                usedWb = Me.wbView1
            End If
            Return usedWb.ActiveWorksheetWindowInfo.Zoom

        End Get
    End Property


    Private Sub SetSliderValue(ByVal zoomFactor As Integer)
        ' The slider is only updated when this form is the active MDI child, so a background form
        ' cannot move the shared zoom control.
        If MdiParent IsNot Nothing AndAlso Object.ReferenceEquals(Me, MdiParent.ActiveMdiChild) Then
            Dim tmpAdaptRibbonBusy As Boolean = MDIChildHandler.AdaptRibbonBusy
            ' The previous AdaptRibbonBusy value is saved and restored in Finally. If SetZoomValue
            ' throws, the flag still returns to what it was, including True when an outer caller
            ' had set it.
            MDIChildHandler.AdaptRibbonBusy = True
            Try
                MainForm.SetZoomValue(zoomFactor, True)
            Finally
                MDIChildHandler.AdaptRibbonBusy = tmpAdaptRibbonBusy
            End Try
        End If

    End Sub

    Private Sub wbView2_ActiveTabChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs)
        SetSliderValue(ZoomFactor)
    End Sub
    Private Sub ww_ZoomChanged(ByVal sender As MyWorkbookView)
        SetSliderValue(ZoomFactor)
    End Sub
    Friend ReadOnly Property SetDbInUserApiFormat As QdvSetDatabase
        Get
            ' The wrapper is built only once per GroupDB. It stays Nothing while GroupDB is
            ' Nothing, and each rebuild also replaces _QdvProxy.
            If Me._SetDbInUserApiFormat Is Nothing AndAlso Me.GroupDB IsNot Nothing Then

                _QdvProxy = New QdvProxy(myAPI, Nothing, Nothing)
                Me._SetDbInUserApiFormat = UserApiObjectFactory.CreateQdvSetDatabase(Me.GroupDB, Me)

            End If
            Return Me._SetDbInUserApiFormat
        End Get
    End Property
    Friend ReadOnly Property SetDbMacroOwner As IMacroOwner
        Get
            ' Returns Nothing when no set database wrapper can be built.
            If Me.SetDbInUserApiFormat IsNot Nothing Then
                Return MacroOwnerExtensionMethods.GetMacroOwner(Me.SetDbInUserApiFormat)
            End If

            Return Nothing
        End Get
    End Property


    Public Sub New(ByVal MyMainform As Elegant.Ui.MainForm, ByVal EditMode As Boolean, ByVal qdvApi As QDAPI.Common)

        Me.MainForm = MyMainform
        ' Me is needed because the parameter has the same name as the field.
        Me.EditMode = EditMode

        Me.myAPI = qdvAPi

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeEventTables()

        ' Background calculation is off in both views.
        Me.wbView1.BackgroundCalculation = False
        Me.wbView2.BackgroundCalculation = False
        Me.wbView1.ContextMenuStrip = SetMenuStrip
        Me.wbView2.ContextMenuStrip = ArticlesMenuStrip

        ' This selects cell (2, 1) of the set sheet. Switching FreezePanes off and then on again
        ' applies the freeze anew after this selection change.
        Me.wbView1.RangeSelection = Me.wbView1.ActiveWorksheet.Cells(2, 1)
        Me.wbView1.ActiveWorksheetWindowInfo.FreezePanes = False
        Me.wbView1.ActiveWorksheetWindowInfo.FreezePanes = True

        Me.wbView1.Mainform = Me.MainForm
        Me.wbView2.Mainform = Me.MainForm

        ' Only the articles view is given AllowSums, fill docking and a calling form, and the
        ' embedded view starts hidden.
        Me.wbView2.AllowSums = True
        Me.wbView2.Dock = DockStyle.Fill
        Me.wbViewEmbedded.Dock = DockStyle.Fill
        Me.wbViewEmbedded.Visible = False

        Me.wbView2.CallingForm = Me

        'Add undo object.
        clundo = New clUndo(Me)

        ' GroupValues and ArticleValues refer to the same worksheet objects as GroupSheet and
        ' ArticleSheet, not to copies.
        GroupSheet = Me.wbView1.ActiveWorksheet
        GroupValues = GroupSheet

        ArticleSheet = Me.wbView2.ActiveWorkbook.Worksheets(0)
        ArticleValues = ArticleSheet

        ' The articles workbook must have at least two worksheets: index 0 is the article sheet
        ' and index 1 is the data sheet.
        DataSheet = Me.wbView2.ActiveWorkbook.Worksheets(1)

        ' This list is gathered once, from the workbook as it stands during construction.
        ListOfSpinnerAndScrollControls = Utility.GetListOfSpinnerAndScrollControls(Me.wbView2.ActiveWorkbook)

        ' The insert buttons start disabled.
        Me.AllowF7F8 = False
        Me.appPath = myAPI.GetUserPath()

        ' Global options are initialized last, after appPath has been read from the API.
        Me.InitializeGlobalOptions()

    End Sub


End Class
