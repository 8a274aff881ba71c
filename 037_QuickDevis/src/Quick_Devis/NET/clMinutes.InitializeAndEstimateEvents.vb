' Sets up the minutes grid and the overview workbook below it, tracks estimate events through
' flags, and opens views by turning a view type into a task index. Initialize must run first: it
' builds the grid, subscribes the event handlers and creates VarInfoOnPosition, which ReInit needs
' before it does anything. The event handlers do not redraw anything themselves. They only set
' shared flags (Invalidated, QuantityChanged, ReinitFlag, GroupQtyChanged) and quantity
' bookkeeping for other code to read later. dispose removes the subscriptions made in Initialize,
' and both OpenView overloads set ActualViewType before passing the task index to the six-argument
' OpenView.
Option Strict Off
Option Explicit On

Imports LorsaTroAPI
Imports QDAPI
Imports System.IO
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Formatting
Imports System.Data.SQLite
Imports MelneRia
Imports LorsaTro.Common
Imports System.Windows.Forms
Imports ECC = Qdv.EventControll.EventConstantControllerClass

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

    'Classe gérant l'affichage des minutes, et plus particulièrement des réposnes aux changements de quantité.
    'Soit un changement de quantité est sauvegardé, soit il ne l'est pas (l'utilisateur annule)
    'Si la quantité 0 rend l'enregistrement invalide on affiche rien
    'Cette classe met en correspondance les champs de la table Minutes det la grille

    '*****Initialisation ******************************************************************************************************************

    Friend Sub Initialize(Optional ByVal forced As Boolean = False)
        ' Runs once unless forced. Initialized is cleared at the start, so if a step fails it
        ' stays False and the next call tries the whole setup again.
        If Not Initialized Or forced Then
            Initialized = False
            Try
                stopWatch = Stopwatch.StartNew
                ' Both views close all their workbooks before a new one is added, so a forced
                ' re-initialization starts from empty workbook sets rather than adding to old
                ' ones.
                frmEstimate.wbViewMinutes.ActiveWorkbookSet.Workbooks.Close()
                frmEstimate.wbViewMinutesBottom.ActiveWorkbookSet.Workbooks.Close()
                With frmEstimate.wbViewMinutes.ActiveWorkbookSet.Workbooks.Add()
                    .FullName = "Minutes"
                    .WindowInfo.DisplayVerticalScrollBar = False
                End With
                estimate = frmEstimate.MatchingEstimate
                clUndo = frmEstimate.clUndo
                wbView = frmEstimate.wbViewMinutes
                ' wsheet and Cells both refer to the first worksheet of the workbook just added;
                ' the rest of the class formats and reads the grid through them.
                wsheet = wbView.ActiveWorkbook.Worksheets(0)
                Cells = wsheet
                wbViewBottom = frmEstimate.wbViewMinutesBottom
                'Charger l'overview
                Dim blob() As Byte
                ' The overview layout is stored in the estimate as a compressed blob and is
                ' inflated before being opened from memory. Without a blob, Overview.xlsx in the
                ' startup folder is used, and failing that a blank workbook.
                blob = estimate.GetBlobFromEnviron("#MinutesOverview#", -1, True)
                If blob Is Nothing Then
                    If File.Exists(CommonUtility.ApplicationStartupPath & "\Overview.xlsx") Then
                        wbViewBottom.ActiveWorkbookSet.Workbooks.Open(CommonUtility.ApplicationStartupPath & "\Overview.xlsx")
                    Else
                        wbViewBottom.ActiveWorkbookSet.Workbooks.Add()
                    End If
                Else
                    Dim arr() As Byte = estimate.MyAPI.InflateByteArray(blob)
                    wbViewBottom.ActiveWorkbookSet.Workbooks.OpenFromMemory(arr)
                End If
                ' Overview formatting has its own Try with an empty Catch, so a failure here
                ' leaves the overview partly formatted but does not stop the main grid from being
                ' set up.
                Try
                    With wbViewBottom.ActiveWorksheet
                        .Unprotect("")
                        .WindowInfo.DisplayHeadings = False
                    End With
                    With wbViewBottom
                        .ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = False
                        .ActiveWorkbookWindowInfo.DisplayVerticalScrollBar = False
                        .RangeSelection = .ActiveWorksheet.Cells(100, 100)
                        .ActiveWorksheet.WindowInfo.Panes(0).ScrollColumn = 0
                        .ActiveWorksheet.WindowInfo.FreezePanes = True
                        ' MultiLang is added to the overview's workbook set before the full
                        ' rebuild, so the rebuild calculates all formulas with it already present.
                        .ActiveWorkbookSet.Add(New MultiLang(estimate.MyAPI))
                    End With
                    wbViewBottom.ActiveWorkbookSet.CalculateFullRebuild()
                Catch ex As Exception
                End Try
                With wbView
                    ' Freeze panes split at the active cell, so selecting row 2, column 1 first
                    ' keeps header rows 0–1 and column 0 fixed while scrolling.
                    .RangeSelection = wsheet.Cells(2, 1)
                    wsheet.WindowInfo.FreezePanes = True
                End With
                wsheet.Workbook.WindowInfo.DisplayWorkbookTabs = False
                ' Every column from FirstSysCol to the last column of the workbook set is hidden;
                ' only columns before FirstSysCol are visible in the grid.
                wsheet.Cells(0, FirstSysCol, 0, wsheet.WorkbookSet.MaxColumns - 1).EntireColumn.Hidden = True
                With wsheet.Cells
                    .Font.Name = "Calibri"
                    .Font.Size = 11
                End With
                ' Row 0 and column 0 are painted light gray and row 1 steel blue, matching the
                ' area frozen above.
                wsheet.Cells(0, 0).EntireRow.Interior.Color = Colors.LightGray
                wsheet.Cells(1, 0).EntireRow.Interior.Color = SpreadsheetGear.Colors.LightSteelBlue
                wsheet.Cells(0, 0).EntireColumn.Interior.Color = Colors.LightGray
                wsheet.Cells(0, 0, 1, 0).Font.Bold = False
                wsheet.Cells(0, 0, 1, 0).Font.Italic = False

                'Abonnement au changements de quantité par les autres vues en minutes
                Dim behav As New MyWorkbookView.ViewBehavior
                ' The view handles editing, arrow keys and the mouse wheel itself. The direction
                ' after Enter comes from the estimate's editing flags, and the three delegates
                ' supply drag-and-drop for the view.
                behav.OwnEdit = True
                behav.MoveCursorDown = estimate.EditingOptions.GetFlag(clEditingOptions.FL.enterdown)
                behav.MoveCursorRight = estimate.EditingOptions.GetFlag(clEditingOptions.FL.enterright)
                behav.OwnArrowHandling = True
                behav.OwnMouseWheel = True
                behav.OnDragableObject = AddressOf OnDragableObject
                behav.OnDropableDestination = AddressOf OnDropableDestination
                behav.GetDragObject = AddressOf GetDragObject
                wbView.SetBehavior(behav)
                frmEstimate.chkOverview.Checked = estimate.MyAPI.MainSettings.OverviewInMinutes
                ' VarInfoOnPosition starts empty, and ReInit treats a count of 0 as a reason to
                ' rebuild the position tables.
                VarColsMinutes = GetColumnDefinitionMap()
                VarInfoOnPosition = New SortedList(Of Integer, VarInfo)
                ' These four subscriptions are the ones that dispose removes.
                AddHandler estimate.EstimateChanged, AddressOf EstimateChanged
                AddHandler estimate.QuantityChangedInSet, AddressOf QuantityChangedInSet
                AddHandler estimate.RowsDeletedInMinutes, AddressOf RowsDeletedInMinutes
                AddHandler wbView.SizeChanged, AddressOf WorkbookView1_SizeChanged

                'Options (pas besoin d'être loggué)
                MinutesFontSize = CInt(frmEstimate.GetGlobalOptionValue("MinutesFontSize", True))
                ' Numeric global options become Booleans by testing for nonzero: 0 means off, any
                ' other value means on.
                MinutesFreezePanes = frmEstimate.GetGlobalOptionValue("MinutesFreezePanes", True) <> 0
                MinutesSplitColumns = CInt(frmEstimate.GetGlobalOptionValue("MinutesSplitColumns", True))
                MinutesGridlines = frmEstimate.GetGlobalOptionValue("MinutesGridlines", True) <> 0
                MinutesShowAll = frmEstimate.GetGlobalOptionValue("MinutesShowAll", True) <> 0
                MinutesShowFirstRow = frmEstimate.GetGlobalOptionValue("MinutesShowFirstRow", True) <> 0
                MinutesShowTotal = frmEstimate.GetGlobalOptionValue("MinutesShowTotal", True) <> 0
                MinutesTaskColor = CInt(frmEstimate.GetGlobalOptionValue("MinutesTaskColor", True))
                MinutesGrouped = frmEstimate.GetGlobalOptionValue("MinutesGrouped", True) <> 0
                MinutesFontName = frmEstimate.GetGlobalOptionText("MinutesFontName", True)
                ' The timer is only set up and started when it is not already running, so a forced
                ' re-initialization leaves a running timer as it is.
                If Not ExtendTimer.Enabled Then
                    ExtendTimer.Interval = FirstSysCol
                    ExtendTimer.Enabled = True
                End If
                ' Set only after every step has succeeded.
                Initialized = True
            Catch ex As Exception
                ' The error is reported through MyError, and Initialized stays False.
                MyError(ex, True)
            End Try
        End If
    End Sub

#Region "EVENTS DE ESTIMATE"

    Public Sub QuantityChangedInSet(ByVal taskindex As String, ByVal linenumber As Integer)
        If Me Is frmEstimate.clMinutes Then
            'à ne prendre en compte que pour les nomenclatures, ET que si la quantité modifiée est entrée directement dans les minutes, et que "appliquer sur toute les lignes des nomenclatures" n'est pas coché
            If taskindex <> "YYYYYYYYYYYYYYYYYYYYYYYY" OrElse Not estimate.EditingOptions.GetFlag(clEditingOptions.FL.forceALL) Then
                QuantityChanged = True
                QuantityChangedTaskIndex = taskindex
                If linenumber > QuantityChangedLineNr Then QuantityChangedLineNr = linenumber
            End If
        End If
    End Sub

    Public Sub RowsDeletedInMinutes(ByVal taskindex As Object, ByVal linenumber As Object, ByVal NrOfRows As Object)
        If Me Is frmEstimate.clMinutes Then
            'à ne prendre en compte que pour les nomenclatures, ET que si la quantité modifiée est entrée directement dans les minutes, et que "appliquer sur toute les lignes des nomenclatures" n'est pas coché
            If taskindex <> "YYYYYYYYYYYYYYYYYYYYYYYY" OrElse Not estimate.EditingOptions.GetFlag(clEditingOptions.FL.forceALL) Then
                If QuantityChanged AndAlso QuantityChangedTaskIndex = taskindex AndAlso QuantityChangedLineNr >= linenumber Then
                    QuantityChangedLineNr -= NrOfRows
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns the kind of change into flags. Working-step and tensioner changes invalidate the view
    ''' only if their task is loaded, checked through TasksLoadedContainsKey. A surface-treatment
    ''' change also sets ReinitFlag so ReInit rebuilds the column map. Total-amount adjusting only
    ''' sets GroupQtyChanged.
    ''' </summary>
    Public Sub EstimateChanged(ByVal sender As Object, ByVal e As Estimate.EstimateChangedEventArgs)
        If Me Is frmEstimate.clMinutes Then
            Select Case e.ChangedPart
                Case Estimate.WhatIsChanged.EverythingExceptMinutesDatabase, Estimate.WhatIsChanged.RowheightOnly
                    Invalidated = True
                Case Estimate.WhatIsChanged.WorkingStepAdded, Estimate.WhatIsChanged.WorkingStepDeleted
                    If TasksLoadedContainsKey(e.TaskHexID) Then Invalidated = True
                Case Estimate.WhatIsChanged.TendAbstractAdded, Estimate.WhatIsChanged.TendAbstractDeleted 'Des tendeurs sans quantité ne doivent plus être pris en charge
                    If TasksLoadedContainsKey(e.TaskHexID) Then Invalidated = True
                Case Estimate.WhatIsChanged.SurfacetreatmentChanged
                    Invalidated = True
                    ReinitFlag = True
                Case Estimate.WhatIsChanged.TotalAmountAdjusting
                    GroupQtyChanged = True
            End Select
            ' Any change handled here resets the stored search column, except while a replace is
            ' running.
            If Not ReplaceBusy Then StoredSearchColumn = 0
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Undoes Initialize. The handlers are detached, and an empty behavior replaces the one holding
    ''' this instance's drag-and-drop delegates. Both timers are disposed, so the instance should
    ''' not be initialized again afterwards.
    ''' </summary>
    Friend Sub dispose()
        If estimate IsNot Nothing Then
            RemoveHandler estimate.EstimateChanged, AddressOf EstimateChanged
            RemoveHandler estimate.QuantityChangedInSet, AddressOf QuantityChangedInSet
            RemoveHandler estimate.RowsDeletedInMinutes, AddressOf RowsDeletedInMinutes
        End If
        Dim emptyBehav As New MyWorkbookView.ViewBehavior
        If wbView IsNot Nothing Then
            wbView.SetBehavior(emptyBehav)
            RemoveHandler wbView.SizeChanged, AddressOf WorkbookView1_SizeChanged
        End If
        DelayTimer.Dispose()
        ExtendTimer.Dispose()
    End Sub


    ''' <summary>
    ''' Leaving the database view checks kinds and currencies with a warning, and the result depends
    ''' on CheckCurrentDbaseView. Any other view ends editing if the grid was initialized and always
    ''' allows closing.
    ''' </summary>
    Friend Function CloseView() As Boolean
        If ActualViewType = ViewType.Database Then
            estimate.CheckKindIDsAndCurrencies(ShowWarning:=True)
            Return CheckCurrentDbaseView()
        Else
            If Initialized Then StartEditEndEdit(False)
            Return True
        End If
    End Function


    'VariablesTestées: ReinitFlag
    Friend Sub ReInit(Optional ByVal forced As Boolean = False)
        'permettre la détermination des variables lors ion de la première fois
        'Par défaut: VarInfoOnPosition=nothing au dépas,
        Dim result, result1, result2, errmsg As String
        ' VarInfoOnPosition is Nothing until Initialize has run, so ReInit does nothing before
        ' then. After that it rebuilds when forced, when ReinitFlag is set, or when the position
        ' table is empty.
        If VarInfoOnPosition IsNot Nothing AndAlso (forced Or ReinitFlag Or VarInfoOnPosition.Count = 0) Then
            SumFields = Nothing '...21 Mars 2012...
            VarColsMinutes = GetColumnDefinitionMap()
            result1 = estimate.CheckMustHandleAllocateOverheadAmount(VarColsMinutes)
            result2 = estimate.CheckMustHandleFormulaOnQuantity(VarColsMinutes)
            errmsg = estimate.CheckMustHandleThroughPut(VarColsMinutes)
            ' Non-empty messages are joined with a blank line between them. For example, "A", ""
            ' and "C" give "A", CRLF CRLF, "C", shown in a single message box.
            result = result1
            If result2 <> "" Then
                If result = "" Then result = result2 Else result = result & vbCrLf & vbCrLf & result2
            End If
            If errmsg <> "" Then
                If result = "" Then result = errmsg Else result = result & vbCrLf & vbCrLf & errmsg
            End If
            If result1 <> "" OrElse result2 <> "" OrElse errmsg <> "" Then 'les deux cas inverse-calcul et formule
                MsgBox(result, MsgBoxStyle.Exclamation, "")
            End If
            estimate.CheckmustHandleWorkbookWrittingToWBSVariables()
            ' The position tables are filled from the column map just rebuilt. ReinitFlag is
            ' cleared only after all of this has run.
            FillInfoOnPositionTables()
            ReinitFlag = False
        End If
    End Sub

    ''' <summary>
    ''' An exact key match wins. Otherwise, unless all tasks are shown, any loaded key starting with
    ''' SignificantPart(taskindex) counts, and the one with the smallest row is chosen: keys at rows
    ''' 12 and 7 return the row-7 entry. taskinfo is filled only when the caller passes a
    ''' non-Nothing value.
    ''' </summary>
    Private Function TasksLoadedContainsKey(ByVal taskindex As String, Optional ByRef taskinfo As LoadedTaskInfo = Nothing) As Boolean
        If TasksLoaded.ContainsKey(taskindex) Then
            If taskinfo IsNot Nothing Then taskinfo = TasksLoaded(taskindex)
            Return True
        Else
            If Not MinutesShowAll Then
                Dim sig As String = SignificantPart(taskindex)
                Dim smallestTaskinfo As LoadedTaskInfo = Nothing
                For n = 0 To TasksLoaded.Count - 1
                    If TasksLoaded.Keys(n).StartsWith(sig) Then
                        If smallestTaskinfo Is Nothing Then
                            smallestTaskinfo = TasksLoaded.Values(n)
                        Else
                            If smallestTaskinfo.row > TasksLoaded.Values(n).row Then
                                smallestTaskinfo = TasksLoaded.Values(n)
                            End If
                        End If
                    End If
                Next
                If smallestTaskinfo Is Nothing Then
                    Return False
                Else
                    If taskinfo IsNot Nothing Then taskinfo = smallestTaskinfo
                    Return True
                End If
            Else
                Return False
            End If
        End If
    End Function

#Region "OPEN NORMAL ********************************************************************************************************************************************"

    'Jamais appelée avec UseNomenclaturesPos=False
    'appelée avec ForceRepaint=true seulement au démarrage
    Friend Sub OpenView(ByVal viewtype As ViewType, Optional ByVal ArticleName As String = "", Optional ByVal ForceRepaint As Boolean = False, Optional ByVal SwitchToCorrespondingTab As Boolean = True)
        ' Stays an empty string if viewtype matches none of the cases below, and is passed on as
        ' it is.
        Dim taskindex As Object = ""
        ' The Busy state blocks re-entry. The Finally block restores Idle even on the early Exit
        ' Sub, and that exit also skips the final OpenView call.
        If State = ClassState.Busy Then Exit Sub
        State = ClassState.Busy
        Try
            If viewtype = ViewType.Database And Not estimate.DatabaseOfEstimate Then Exit Sub
            If viewtype = ViewType.Database Then estimate.MustAdaptDbaseTree = False
            If ActualViewType <> viewtype Then
                ' Leaving the database view lists any missing kinds and currencies before the view
                ' type is switched.
                If ActualViewType = ViewType.Database Then
                    Dim allmissingkindsandcurrencies As Dictionary(Of String, List(Of String))
                    allmissingkindsandcurrencies = estimate.CheckKindIDsAndCurrencies(ShowWarning:=True)
                    frmEstimate.EstimateCalc.ShowMissingList(allmissingkindsandcurrencies, estimate, Nothing)
                End If
                ActualViewType = viewtype
            End If
            Select Case viewtype
                Case ViewType.Database
                    ' Database and Hat views use fixed 24-character task indexes; the event
                    ' handlers above compare against the database one.
                    taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY"
                    frmEstimate.TreeViewAdapt(taskindex, ArticleName, 0, True, False)
                Case ViewType.Hat
                    taskindex = "ZZZZZZZZZZZZZZZZZZZZZZZZ"
                    frmEstimate.TreeViewAdapt(taskindex, "", 0, SwitchToCorrespondingTab, False)
                Case ViewType.Normal
                    ' A current task index is used only when it is exactly 24 characters.
                    ' Otherwise "001" is padded with zeros to 24 characters, and the tree is not
                    ' adapted.
                    If frmEstimate.CurrentEnvironment.taskindex.Length = 24 Then
                        taskindex = frmEstimate.CurrentEnvironment.taskindex
                        frmEstimate.TreeViewAdapt(taskindex, "", 0, True, False)
                    Else
                        taskindex = "001".PadRight(24, "0"c)
                    End If
            End Select
        Finally
            State = ClassState.Idle
        End Try
        ' Clearing StoredArticleName forces a repaint at startup.
        If ForceRepaint Then
            StoredArticleName = ""
        End If
        ' Called after State is back to Idle, outside the Try block.
        OpenView(CStr(taskindex), False, "", Nothing, True, ArticleName)
    End Sub


    ''' <summary>
    ''' Switching to the normal view from any other view sets ReinitFlag so that ReInit rebuilds the
    ''' column definitions. The tree is adapted to the task before the six-argument OpenView is
    ''' called.
    ''' </summary>
    Friend Sub OpenView(ByVal taskindex As String, Optional ByVal UseNomenclaturesPos As Boolean = False)
        If State = ClassState.Busy Then Exit Sub
        If ActualViewType <> ViewType.Normal Then
            If ActualViewType = ViewType.Database Then
                Dim allmissingkindsandcurrencies As Dictionary(Of String, List(Of String))
                allmissingkindsandcurrencies = estimate.CheckKindIDsAndCurrencies(ShowWarning:=True)
                frmEstimate.EstimateCalc.ShowMissingList(allmissingkindsandcurrencies, estimate, Nothing)
            End If
            ActualViewType = ViewType.Normal
            ReinitFlag = True
        End If
        frmEstimate.TreeViewAdapt(taskindex, "", 0, True, False)
        OpenView(taskindex, False, "", Nothing, UseNomenclaturesPos, "")
    End Sub

#End Region


End Class
End Namespace
