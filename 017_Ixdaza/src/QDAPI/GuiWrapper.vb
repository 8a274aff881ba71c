Imports SpreadsheetGear

Namespace QDAPI

    ''' <summary>
    ''' The main window as the API reaches it: the window itself (IGuiInterface) and its waiting
    ''' bar. The main window creates it and gives it to Common.Mainform.
    ''' </summary>
    Public Class clGuiWrapper

        ''' <summary>The waiting bar of the main window (one that shows nothing while the API runs without it).</summary>
        Public Shared Property MainWaitingBar As APIWaitingBar = New APIWaitingBar(Nothing)
        ''' <summary>The view and context of the last selection the main window was told of.</summary>
        Public Shared Property ContextInfo As New Common.ContextInfo

        Private ReadOnly _Gui As IGuiInterface

        Public Sub New(ByVal MainForm As IGuiInterface, ByVal WaitingBar As INotifyProgress)
            _Gui = MainForm
            MainWaitingBar = New APIWaitingBar(WaitingBar)
        End Sub

        ''' <summary>The API the window of the estimate works with, given to the main window before it enables its ribbon.</summary>
        Public Property MyAPI_for_web As Common

        Public ReadOnly Property GuiInterface As IGuiInterface
            Get
                Return _Gui
            End Get
        End Property

        ''' <summary>The edition the licence of the main window allows.</summary>
        Public ReadOnly Property Version As LorsaTro.Common.LicenseVersion.QDV7Versions
            Get
                Dim window As Object = _Gui
                If window Is Nothing Then Return LorsaTro.Common.LicenseVersion.QDV7Versions.NoLicense
                Return CType(window.Version, LorsaTro.Common.LicenseVersion.QDV7Versions)
            End Get
        End Property

        ''' <summary>Tells the main window the selection changed, so that it enables its ribbon for the view and context.</summary>
        Public Sub EnableDisableControls(ByVal CurrentRange As IRange, ByVal CellToCheck As IRange, ByVal View As Common.QDVView, ByVal Context As Common.Context, Optional CurrentSettings As Common.CurrentSettings = Nothing, Optional DisableControls As List(Of String) = Nothing, Optional Context2 As Common.Context = Common.Context.Undefined, Optional User As String = "", Optional Transparency As Boolean = True, Optional ProgressStatement As Integer = 0, Optional ProfileInfo As List(Of String) = Nothing, Optional Spreading As String = "")
            ContextInfo = New Common.ContextInfo With {.View = View, .Context = Context, .Context2 = Context2}
            If CellToCheck IsNot Nothing Then
                ContextInfo.SheetName = CellToCheck.Worksheet.Name
                ContextInfo.Row = CellToCheck.Row
                ContextInfo.Column = CellToCheck.Column
            End If
            If _Gui IsNot Nothing Then _Gui.EnableDisableControls(CurrentRange, CellToCheck, View, Context, CurrentSettings, DisableControls, Context2, User, Transparency, ProgressStatement, ProfileInfo, Spreading)
        End Sub

        ' Members of the main window that are not in IGuiInterface are reached late-bound.

        ''' <summary>The active document window of the main window.</summary>
        Public ReadOnly Property ActiveMdiChild As Form
            Get
                Dim window = TryCast(_Gui, Form)
                Return If(window Is Nothing, Nothing, window.ActiveMdiChild)
            End Get
        End Property

        ''' <summary>The version of Word installed (0 when none).</summary>
        Public ReadOnly Property WordVersion As Integer
            Get
                Try
                    Dim window As Object = _Gui
                    Return If(window Is Nothing, 0, CInt(window.WordVersion))
                Catch
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>The version of Excel installed (0 when none).</summary>
        Public ReadOnly Property ExcelVersion As Integer
            Get
                Try
                    Dim window As Object = _Gui
                    Return If(window Is Nothing, 0, CInt(window.ExcelVersion))
                Catch
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>Opens a document in Word (WordUsage: "Articles", "Minutes", "TechDoc"...), merged with a data source when given.</summary>
        Public Function EditFileInWord(ByVal FileName As String, ByVal WordUsage As String, Optional ByVal DataSourceFile As String = "", Optional ByVal KeepWordOpen As Boolean = False, Optional ByVal ColumnID As String = "") As Object
            Dim window As Object = _Gui
            If window Is Nothing Then Return Nothing
            Return window.EditFileInWord(FileName, WordUsage, DataSourceFile, KeepWordOpen, ColumnID)
        End Function

        Public Sub SetZoomValue(ByVal ZoomValue As Integer, ByVal Enabled As Boolean)
            If _Gui IsNot Nothing Then _Gui.SetZoomValue(ZoomValue, Enabled)
        End Sub

        Public Sub FillUndoMenu(ByVal UndoButtons As List(Of Elegant.Ui.Button))
            Dim menus = TryCast(_Gui, ImacrosMDIMenus)
            If menus IsNot Nothing Then menus.FillUndoMenu(UndoButtons)
        End Sub

        Public Sub FillRedoMenu(ByVal RedoButtons As List(Of Elegant.Ui.Button))
            Dim menus = TryCast(_Gui, ImacrosMDIMenus)
            If menus IsNot Nothing Then menus.FillRedoMenu(RedoButtons)
        End Sub

        Public Sub AddRecentDocument(ByVal FileName As String, Optional ByVal Type As String = Nothing)
            If _Gui IsNot Nothing Then _Gui.AddRecentDocument(FileName, Type)
        End Sub

        Public Sub AddCopyPasteShortcuts()
            If _Gui IsNot Nothing Then _Gui.AddCopyPasteShortcuts()
        End Sub

        Public Sub RemoveCopyPasteShortcuts(ByVal AlsoDisableRibbon As Boolean)
            If _Gui IsNot Nothing Then _Gui.RemoveCopyPasteShortcuts(AlsoDisableRibbon)
        End Sub

        Public Function EditFileInExcel(ByVal FileName As String, Optional ByVal Workbook As IWorkbook = Nothing, Optional ByVal Visible As Boolean = True) As Microsoft.Office.Interop.Excel.Workbook
            If _Gui Is Nothing Then Return Nothing
            Return _Gui.EditFileInExcel(FileName, Workbook, Visible)
        End Function

    End Class

    ''' <summary>
    ''' The waiting bar of the main window as the API drives it: a stack of nested processes, each
    ''' with its name and progress. The bar itself (the window's INotifyProgress) shows them.
    ''' </summary>
    Public Class APIWaitingBar

        Private ReadOnly _Bar As Object

        Public Sub New(ByVal Bar As INotifyProgress)
            _Bar = Bar
        End Sub

        Public ReadOnly Property Bar As INotifyProgress
            Get
                Return CType(_Bar, INotifyProgress)
            End Get
        End Property

        Public Property OperationName As String
            Get
                Return If(_Bar Is Nothing, "", CType(_Bar, INotifyProgress).OperationName)
            End Get
            Set(value As String)
                If _Bar IsNot Nothing Then CType(_Bar, INotifyProgress).OperationName = value
            End Set
        End Property

        Public Sub StartProcess(ByVal Name As String, Optional ByVal MaxValue As Integer = 100, Optional ByVal AutoProgress As Boolean = True,
                                Optional ByVal StopRunningProcess As Boolean = False, Optional ByVal TimeBeforeShowing As Integer = 5000)
            If _Bar IsNot Nothing Then Bar.StartProcess(Name, MaxValue, AutoProgress, StopRunningProcess, TimeBeforeShowing)
        End Sub

        ''' <summary>Shows the progress (and the text) of the current process.</summary>
        Public Sub UpdateProgress(ByVal Name As String, ByVal Value As Integer)
            If _Bar IsNot Nothing Then _Bar.UpdateProgress(Name, Value)
        End Sub

        Public Sub UpdateProgress(ByVal Value As Integer)
            UpdateProgress(OperationName, Value)
        End Sub

        Public Sub StopProcess()
            If _Bar IsNot Nothing Then Bar.StopProcess()
        End Sub

        Public Sub StopAllProcesses()
            If _Bar IsNot Nothing Then Bar.StopAllProcesses()
        End Sub

        Public Sub SetLogging(ByVal Enabled As Boolean, ByVal LogFileName As String, ByVal Append As Boolean)
            If _Bar IsNot Nothing Then _Bar.SetLogging(Enabled, LogFileName, Append)
        End Sub

    End Class

    ''' <summary>A small window that shows what a long operation is doing.</summary>
    Public Class frmEditableProgressPanel
        Inherits Form

        Private ReadOnly lblCaption As New Label With {.Dock = DockStyle.Top, .Height = 24, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
        Private ReadOnly lblDescription As New Label With {.Dock = DockStyle.Fill}

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            TopMost = True
            ClientSize = New Size(360, 80)
            Padding = New Padding(8)
            Controls.Add(lblDescription)
            Controls.Add(lblCaption)
        End Sub

        Public WriteOnly Property SetCaption As String
            Set(value As String)
                lblCaption.Text = value
                Text = value
                Refresh()
            End Set
        End Property

        Public WriteOnly Property SetDescription As String
            Set(value As String)
                lblDescription.Text = value
                Refresh()
            End Set
        End Property

        Public Sub ShowWaitingForm()
            Show()
            Refresh()
        End Sub

    End Class

    ''' <summary>One control of the ribbon (tab, group, button...) as listed for the menus of the macros.</summary>
    Public Class QDVMenus_APIControl
        Public Name As String = ""
        Public Text As String = ""
        Public Type As String = ""
        Public CommandName As String = ""
        Public ParentControlName As String = ""
        Public ParentControlText As String = ""
        Public ParentControlType As String = ""
        Public InitialStateIsVisible As Boolean
        Public BestImage As Image
        Public Controls As List(Of QDVMenus_APIControl)
    End Class

End Namespace
