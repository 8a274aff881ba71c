' Lets the user edit the bottom "overview" workbook of the minutes, nomenclature, WBS-minutes and
' Gantt views, and exposes the estimate's insert and display options. It also routes tab switches,
' context-menu commands, mouse clicks and timer ticks to the per-view controllers, clears
' child-window fields when those windows close, and runs Excel macros on request from the user
' API. BottomActivate picks the main and bottom workbook views from the WhereAmI code and hands
' the bottom one to clBottom. When clBottom raises WorkbookClosed or WorkbookSavedAndClosed,
' BottomDeactivate runs. It finds the same pair from the same code, so the active view must not
' change while the bottom pane is being edited.
#Region "Imports"
Imports System.Windows.Forms
Imports System.IO
Imports Elegant.Ui
Imports Quick_Devis.NET
Imports System.Deployment.Application
Imports MelneRia
Imports System.Xml
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports LorsaTroAPI
Imports LorsaTroAPIGui
Imports Elegant.Ui.RibbonTabGroupOwner
Imports SP = SpreadsheetGear
Imports AlroNia
Imports LorsaTro_Gantt
Imports LorsaTroAPIExcel
Imports LorsaTroAPIMSWord
Imports GemBox.Spreadsheet
Imports LorsaTroAPIWordGBDoc
Imports System.Xml.Serialization
Imports System.Linq
Imports QDAPI
Imports QDVUserAPI
Imports VectorDraw.Generics
#End Region

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate
    Implements IExecutionContextProvider


    ''' <summary>
    ''' Enters bottom-pane editing for the current view. The main sheet is dimmed under a cover
    ''' shape, the tabs are locked, and a clBottom configurator is attached to the matching bottom
    ''' workbook view.
    ''' </summary>
    Private Sub BottomActivate()
        Try

            Dim BottomWorkbookview, MainWorkbookView As MelneRia.MyWorkbookView
            ' Each code maps to one main/bottom pair, and BottomDeactivate repeats this mapping,
            ' so both Select blocks must stay identical.
            Dim CurrentTab As String = WhereAmI(False, False)


            Select Case CurrentTab
                Case "M"
                    MainWorkbookView = wbViewMinutes
                    BottomWorkbookview = wbViewMinutesBottom
                Case "N"
                    MainWorkbookView = wbViewNomen
                    BottomWorkbookview = wbViewNomenBottom
                Case "C2"
                    MainWorkbookView = wbViewWBSMinutes
                    BottomWorkbookview = wbViewWBSMinutesBottom
                Case "P2"
                    MainWorkbookView = wbViewGantt
                    BottomWorkbookview = wbViewGanttBottom

                ' Views without a bottom pane leave before any UI state is touched, so there is
                ' nothing to undo.
                Case Else
                    Exit Sub

            End Select


            Dim MainSheet As IWorksheet = MainWorkbookView.ActiveWorksheet
            ' Command events stay unsubscribed for the whole editing session; only
            ' BottomDeactivate subscribes them again.
            UnSubscribeCommandsEvents()
            ' Disabling the tabs keeps the active view fixed. If it changed, WhereAmI in
            ' BottomDeactivate would return another code, and the cover and splitter would not be
            ' restored.
            TabControl1.Enabled = False
            InfoPanelTop.Visible = True
            lblInfoTop.Text = My.Resources.Resources.LeaveItRightMouse
            ' A half-transparent grey 1000x1000 rectangle at the sheet origin greys out the main
            ' sheet. BottomDeactivate finds it by the name "EmbeddedCover", so the name must not
            ' change.
            Dim TempShape As SpreadsheetGear.Shapes.IShape = MainSheet.Shapes.AddShape(SpreadsheetGear.Shapes.AutoShapeType.Rectangle, 0, 0, 1000, 1000)
            TempShape.Name = "EmbeddedCover"
            TempShape.Fill.BackColor.RGB = SpreadsheetGear.Colors.Gray
            TempShape.Fill.Transparency = 0.5

            ' Collapsing Panel1 hides the main view, so only the bottom workbook is shown while
            ' editing.
            BottomViewSplitter.Panel1Collapsed = True


            ' Headings, 100% zoom, the A1 selection, unfrozen panes and a horizontal scroll bar
            ' give the bottom sheet an editing layout. BottomDeactivate restores the zoom from the
            ' main sheet and hides the scroll bar again.
            BottomWorkbookview.ActiveWorksheet.WindowInfo.DisplayHeadings = True
            BottomWorkbookview.ActiveWorksheet.WindowInfo.Zoom = 100
            BottomWorkbookview.ActiveWorksheet.Cells(0, 0).Select()
            BottomWorkbookview.ActiveWorksheet.WindowInfo.FreezePanes = False
            BottomWorkbookview.ActiveWorkbook.WindowInfo.DisplayHorizontalScrollBar = True


            ' clBottom is a WithEvents field, so assigning it here connects BottomWorkbookClosed
            ' and BottomWorkbookSavedAndClosed to this instance.
            clBottom = New clConfigureBottom(MdiParent, Me, BottomWorkbookview, MatchingEstimate, AddressOf SetCurrentConnector)


            AdaptControlsToSelectedTab()



        Catch Err As Exception

            ' Any failure rolls back through BottomDeactivate, which disposes clBottom, re-enables
            ' the tabs and removes the cover if it was added, before the error is reported.
            BottomDeactivate()

            MyError(Err, True)

        End Try



    End Sub

    ''' <summary>
    ''' Leaves bottom-pane editing. clBottom is disposed and cleared whatever view is active, but
    ''' the UI is only restored for the four views that BottomActivate handles.
    ''' </summary>
    Private Sub BottomDeactivate()

        If clBottom IsNot Nothing Then
            clBottom.Dispose()
        End If

        clBottom = Nothing

        GC.Collect()

        Dim BottomWorkbookview, MainWorkbookView As MelneRia.MyWorkbookView

        Select Case WhereAmI(False, False)
            Case "M"
                MainWorkbookView = wbViewMinutes
                BottomWorkbookview = wbViewMinutesBottom
            Case "N"
                MainWorkbookView = wbViewNomen
                BottomWorkbookview = wbViewNomenBottom
            Case "C2"
                MainWorkbookView = wbViewWBSMinutes
                BottomWorkbookview = wbViewWBSMinutesBottom
            Case "P2"
                MainWorkbookView = wbViewGantt
                BottomWorkbookview = wbViewGanttBottom

            Case Else
                ' For any other code only the clBottom cleanup above has taken place.
                Exit Sub


        End Select

        Dim MainSheet As SP.IWorksheet = MainWorkbookView.ActiveWorksheet


        MainWorkbookView.SelectAndBringToFront()


        AdaptControlsToSelectedTab()
        SubscribeCommandsEvents()


        TabControl1.Enabled = True
        InfoPanelTop.Visible = False
        BottomViewSplitter.Panel1Collapsed = False

        ' The bottom view gets the overview context menu back for normal, non-editing use.
        BottomWorkbookview.ContextMenuStrip = ContextMenuOverview

        ' Zoom is copied from the main sheet so both panes match again, replacing the 100% set
        ' during activation.
        BottomWorkbookview.ActiveWorksheet.WindowInfo.Zoom = MainWorkbookView.ActiveWorksheet.WindowInfo.Zoom

        BottomWorkbookview.ActiveWorkbook.WindowInfo.DisplayHorizontalScrollBar = False
        ' Only the first shape named EmbeddedCover is deleted. Exit For also stops the enumeration
        ' right after the collection was changed by the delete.
        For Each shp As SpreadsheetGear.Shapes.IShape In MainSheet.Shapes
            If shp.Name = "EmbeddedCover" Then
                shp.Delete()
                Exit For
            End If
        Next

        ' The view's controller recomputes its selection-dependent state now that the main sheet
        ' is active again.
        Select Case WhereAmI(False, False)
            Case "M"
                clMinutes.RangeSelectionChanged()
            Case "N"
                clNomen.RangeSelectionChanged()
            Case "C2"
                clWBSMinutes.RangeSelectionChanged()

            Case "P2"
                clGantt.RangeSelectionChanged()
        End Select


    End Sub

    ''' <summary>
    ''' Raised when the bottom workbook closes without saving, so nothing is stored and editing
    ''' simply ends.
    ''' </summary>
    Private Sub BottomWorkbookClosed(ByVal Bottom As clConfigureBottom) Handles clBottom.WorkbookClosed
        BottomDeactivate()
    End Sub

    ''' <summary>
    ''' Raised when the bottom workbook is saved and closed. The compressed workbook bytes are
    ''' stored in the estimate under a per-view key and the view is repainted. If Excelblob is
    ''' Nothing, nothing is stored but editing still ends.
    ''' </summary>
    Private Sub BottomWorkbookSavedAndClosed(ByVal Bottom As clConfigureBottom) Handles clBottom.WorkbookSavedAndClosed
        Dim blobComp As Byte()
        Dim blob As Byte()
        If clBottom.Excelblob IsNot Nothing Then
            blob = clBottom.Excelblob
            blobComp = MyAPI.CompressByteArray(blob, "MyName")

            Select Case WhereAmI(False, False)

                Case "M"

                    ' Each view uses its own key ("#MinutesOverview#", "#NomenOverview#",
                    ' "#WBSMinutesOverview#", "#GanttOverview#"). The minutes view repaints with
                    ' the one-argument RepaintView, while the others pass three flags.
                    MatchingEstimate.SaveBlobToEnviron("#MinutesOverview#", blobComp, -1, True)

                    clMinutes.RepaintView(True)

                Case "N"

                    MatchingEstimate.SaveBlobToEnviron("#NomenOverview#", blobComp, -1, True)

                    clNomen.RepaintView(True, True, True)
                Case "C2"
                    MatchingEstimate.SaveBlobToEnviron("#WBSMinutesOverview#", blobComp, -1, True)

                    clWBSMinutes.RepaintView(True, True, True)
                Case "P2"
                    MatchingEstimate.SaveBlobToEnviron("#GanttOverview#", blobComp, -1, True)

                    clGantt.RepaintView(True, True, True)

            End Select
        End If

        BottomDeactivate()
    End Sub

    ''' <summary>
    ''' The getter returns the form's list. The setter replaces it, writes it to the estimate
    ''' information as one string built by FavoritesUtility, and refreshes the favorite buttons.
    ''' </summary>
    Property FavoriteDatabases As List(Of String) Implements MelneRia.IEstimateOptions.FavoriteDatabases
        Get
            Return FastOpenDbases
        End Get
        Set(value As List(Of String))
            FastOpenDbases = value
            MatchingEstimate.SetInformation("FastOpenDbases", 0, FavoritesUtility.GetFavoriteDatabasesListString(FastOpenDbases), False, True)
            AdaptFavoritesButtons(False)
        End Set
    End Property
    ''' <summary>
    ''' Enables the open-favorite button only when the list is not empty and closing is False.
    ''' Otherwise, if the main form uses the grey button, the grey variant is taken off the disable
    ''' list; if not, the normal button is disabled. For example, closing=True with three favorites
    ''' takes the Else branch.
    ''' </summary>
    Sub AdaptFavoritesButtons(Optional closing As Boolean = False)
        If MainForm IsNot Nothing Then
            If FastOpenDbases.Count > 0 And Not closing Then
                MainForm.RemoveFromDisableList("ButtonOpenFavoriteDatabase")
            Else

                If MainForm.IsGreyButton() Then
                    MainForm.RemoveFromDisableList("ButtonOpenFavoriteDatabaseGrey")
                Else
                    MainForm.AddToDisableList("ButtonOpenFavoriteDatabase")
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets the fields-manager split button to WBS or Minutes mode from the current view. WhereAmI2
    ''' is checked second, so "C1M" and "C1B" override the first choice. Codes in neither list leave
    ''' the button unchanged.
    ''' </summary>
    Private Sub AdaptManagerButtons()
        If MainForm IsNot Nothing Then

            Select Case WhereAmI(False, False)
                Case "A", "B", "C1"
                    MainForm.AdaptSplitButtonFieldsManager("WBS")
                Case "M", "N", "O"
                    MainForm.AdaptSplitButtonFieldsManager("Minutes")

            End Select

            Select Case WhereAmI2(False)
                Case "C1M"
                    MainForm.AdaptSplitButtonFieldsManager("Minutes")
                Case "C1B"
                    MainForm.AdaptSplitButtonFieldsManager("WBS")
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Only removes the macro button from the main form; nothing is added back here.
    ''' </summary>
    Private Sub AdaptButtonUserMacro()
        If MainForm IsNot Nothing Then
            MainForm.RemoveButtonMacro()
        End If
    End Sub

    ''' <summary>
    ''' This property and the two after it read and write MatchingEstimate directly; the form keeps
    ''' no copy of them.
    ''' </summary>
    Property DoNotBoldFaceTitlesOfSets As Boolean Implements IEstimateOptions.DoNotBoldFaceTitlesOfSets
        Get
            Return MatchingEstimate.DoNotBoldFaceTitlesOfSets
        End Get
        Set(value As Boolean)
            MatchingEstimate.DoNotBoldFaceTitlesOfSets = value
        End Set
    End Property
    Property Insert999999999WhenMissing As Boolean Implements IEstimateOptions.Insert999999999WhenMissing
        Get
            Return MatchingEstimate.Insert999999999WhenMissing
        End Get
        Set(value As Boolean)
            MatchingEstimate.Insert999999999WhenMissing = value
        End Set
    End Property
    Property Set999InMissingArticles As Boolean Implements IEstimateOptions.Set999InMissingArticles
        Get
            Return MatchingEstimate.Set999InMissingArticles
        End Get
        Set(value As Boolean)
            MatchingEstimate.Set999InMissingArticles = value
        End Set
    End Property

    ''' <summary>
    ''' This and the next four insert options keep a form field and also persist it through
    ''' SetInformation with the Boolean as the value and an empty string. The getter returns the
    ''' form field, not the stored information.
    ''' </summary>
    Private Property EstimateInsertAsSet As Boolean Implements MelneRia.IEstimateOptions.InsertAsSet
        Get
            Return InsertAsSet
        End Get
        Set(ByVal value As Boolean)
            InsertAsSet = value
            MatchingEstimate.SetInformation("InsertAsSet", value, "", False, True)

        End Set
    End Property
    Private Property EstimateInsertGroupTitle As Boolean Implements MelneRia.IEstimateOptions.InsertGroupTitle
        Get
            Return InsertGroupTitle
        End Get
        Set(ByVal value As Boolean)
            InsertGroupTitle = value
            MatchingEstimate.SetInformation("InsertGroupTitle", value, "", False, True)

        End Set
    End Property
    Private Property EstimateInsertSubGroupTitle As Boolean Implements MelneRia.IEstimateOptions.InsertSubGroupTitle
        Get
            Return InsertSubGroupTitle
        End Get
        Set(ByVal value As Boolean)
            InsertSubGroupTitle = value
            MatchingEstimate.SetInformation("InsertSubGroupTitle", value, "", False, True)

        End Set
    End Property
    Private Property EstimateEstimateMarkImportedGroup As Boolean Implements MelneRia.IEstimateOptions.MarkImportedGroup
        Get
            Return MarkImportedGroup
        End Get
        Set(ByVal value As Boolean)
            MarkImportedGroup = value
            MatchingEstimate.SetInformation("MarkImportedGroup", value, "", False, True)

        End Set
    End Property
    Private Property EstimateBlankRowsBetweenSets As Boolean Implements MelneRia.IEstimateOptions.BlankRowsBetweenSets
        Get
            Return BlankRowsBetweenSets
        End Get
        Set(ByVal value As Boolean)
            BlankRowsBetweenSets = value
            MatchingEstimate.SetInformation("BlankRowsBetweenSets", value, "", False, True)

        End Set
    End Property


    ''' <summary>
    ''' Comes from the user profile and cannot be set through the options interface.
    ''' </summary>
    Public ReadOnly Property AllowDbaseSettings As Boolean Implements MelneRia.IEstimateOptions.AllowDbaseSettings
        Get
            Return clUserProfile.DbaseSettings
        End Get
    End Property

    Private Sub ContextMenuOverview_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuOverview.Opening

    End Sub

    ''' <summary>
    ''' One handler serves all ten tab pages. Invalidating the tab control makes it repaint, so the
    ''' headers show the changed back colour.
    ''' </summary>
    Private Sub TabPage1_BackColorChanged(sender As System.Object, e As System.EventArgs) Handles TabPage1.BackColorChanged, TabPage10.BackColorChanged, TabPage2.BackColorChanged, TabPage3.BackColorChanged, TabPage4.BackColorChanged, TabPage5.BackColorChanged, TabPage6.BackColorChanged, TabPage7.BackColorChanged, TabPage8.BackColorChanged, TabPage9.BackColorChanged
        TabControl1.Invalidate()
    End Sub

    ''' <summary>
    ''' Ignored while the form is disposing or while a view switch or reindex is running, so
    ''' selection changes made during those operations do not start a second switch.
    ''' </summary>
    Private Sub LeftTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LeftTabControl.SelectedIndexChanged
        If Not MyDisposing Then
            If Not SwitchViewBusy AndAlso Not ReindexBusy Then
                If LeftTabControl.SelectedTab Is TabLeftBoQ Then
                    SwitchView()
                Else
                    ' After switching to minutes, any context other than "C2" sends the selection
                    ' back to the BoQ tab. That change raises this handler again, which calls
                    ' SwitchView for the BoQ tab.
                    If LeftTabControl.SelectedTab Is TabLeftMinutes Then
                        SwitchView()
                        Dim ctx As String = WhereAmI(True, False)
                        If ctx <> "C2" Then LeftTabControl.SelectedTab = TabLeftBoQ
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each right-hand tab starts its own switch routine. Unlike the left and planner tabs, no busy
    ''' flags are checked here.
    ''' </summary>
    Private Sub RightTabControl_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles RightTabControl.SelectedIndexChanged
        If Not MyDisposing Then
            If RightTabControl.SelectedTab Is TabRightWBS Then
                SwitchToBoQ(False)

            ElseIf RightTabControl.SelectedTab Is TabRightHat Then

                SwitchToHat(False, False)


            ElseIf RightTabControl.SelectedTab Is TabRightMinutes Then

                SwitchToMinutes(False, False)

            ElseIf RightTabControl.SelectedTab Is TabRightNomen Then

                SwitchToNomenclatures()
            ElseIf RightTabControl.SelectedTab Is TabRightOverhead Then
                SwitchToOverhead()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Whatever tab is clicked is passed to SwitchPlannerView, and then the selection snaps back to
    ''' PlannerTab when they differ. That assignment raises this handler again.
    ''' </summary>
    Private Sub TabControlPlanner_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControlPlanner.SelectedIndexChanged

        If Not MyDisposing Then
            If Not SwitchViewBusy AndAlso Not ReindexBusy Then
                SwitchPlannerView(TabControlPlanner.SelectedTab)
                If TabControlPlanner.SelectedTab IsNot PlannerTab Then
                    TabControlPlanner.SelectedTab = PlannerTab
                End If
            End If
        End If

    End Sub



    Private Sub TabLeftMinutes_BackColorChanged(sender As Object, e As System.EventArgs) Handles TabLeftMinutes.BackColorChanged
        LeftTabControl.Invalidate()
    End Sub

    Private Sub TabRightPlannerMinutes_BackColorChanged(sender As Object, e As System.EventArgs) Handles TabRightPlannerMinutes.BackColorChanged
        TabControlPlanner.Invalidate()

    End Sub

    ''' <summary>
    ''' Top-down columns are inserted only in the reports view ("R"). The BoQ view ("B") and every
    ''' other view ignore the command. The three handlers below follow the same pattern with their
    ''' own column keys.
    ''' </summary>
    Private Sub CostMaterialToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CostMaterialToolStripMenuItem.Click


        Select Case WhereAmI(False, False)
            Case "B"
                Exit Sub


            Case "R"

                clReports.InsertColumns("_TopDownCostOfNonLabor")
            Case Else
                Exit Sub
        End Select
    End Sub

    Private Sub TimeLaborToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TimeLaborToolStripMenuItem.Click

        Select Case WhereAmI(False, False)
            Case "B"
                Exit Sub


            Case "R"
                clReports.InsertColumns("_TopDownHours")
            Case Else
                Exit Sub
        End Select
    End Sub

    Private Sub CostLaborToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CostLaborToolStripMenuItem.Click

        Select Case WhereAmI(False, False)
            Case "B"
                Exit Sub


            Case "R"
                clReports.InsertColumns("_TopDownCostOfLabor")

            Case Else
                Exit Sub

        End Select
    End Sub

    Private Sub TotalCostTopDownToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TotalCostTopDownToolStripMenuItem.Click

        Select Case WhereAmI(False, False)
            Case "B"
                Exit Sub


            Case "R"
                clReports.InsertColumns("_TopDownTotalCost")

            Case Else
                Exit Sub
        End Select
    End Sub
    ''' <summary>
    ''' Clearing the field lets the next search open a fresh window. The minutes view is repainted
    ''' only when it is active and ShowAlwaysExpanded is off.
    ''' </summary>
    Private Sub MinutesSearch_Disposed(sender As Object, e As System.EventArgs) Handles MinutesSearch.Disposed
        MinutesSearch = Nothing
        If Not ShowAlwaysExpanded Then
            Select Case WhereAmI(False, False)
                Case "M"
                    clMinutes.RepaintView(False)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Showing or hiding the bookmark list triggers the same conditional minutes repaint as the
    ''' disposal handlers.
    ''' </summary>
    Private Sub frmBookmarks_VisibleChanged(sender As Object, e As EventArgs) Handles frmBookmarks.VisibleChanged
        If Not ShowAlwaysExpanded Then
            Select Case WhereAmI(False, False)
                Case "M"
                    clMinutes.RepaintView(False)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Clears the field so ListBookmark creates a new list next time, then applies the conditional
    ''' minutes repaint.
    ''' </summary>
    Private Sub frmBookmarks_Disposed(sender As Object, e As System.EventArgs) Handles frmBookmarks.Disposed
        frmBookmarks = Nothing
        If Not ShowAlwaysExpanded Then
            Select Case WhereAmI(False, False)
                Case "M"
                    clMinutes.RepaintView(False)
            End Select
        End If
    End Sub
    Private Sub frmMissingList_Disposed(sender As Object, e As System.EventArgs) Handles frmMissingList.Disposed
        frmMissingList = Nothing
        If Not ShowAlwaysExpanded Then
            Select Case WhereAmI(False, False)
                Case "M"
                    clMinutes.RepaintView(False)
            End Select
        End If
    End Sub
    Private Sub frmAnomalies_Disposed(sender As Object, e As System.EventArgs) Handles frmAnomalies.Disposed

        frmAnomalies = Nothing
        If Not ShowAlwaysExpanded Then
            Select Case WhereAmI(False, False)
                Case "M"
                    clMinutes.RepaintView(False)
            End Select
        End If
    End Sub

    Private Sub frmAllVersions_Disposed(sender As Object, e As System.EventArgs) Handles frmAllVersions.Disposed
        frmAllVersions = Nothing

    End Sub
    ''' <summary>
    ''' Besides clearing the field, the BoQ controller releases its all-versions resources, if that
    ''' controller exists.
    ''' </summary>
    Private Sub frmAllVersionsWBS_Disposed(sender As Object, e As System.EventArgs) Handles frmAllVersionsWBS.Disposed
        frmAllVersionsWBS = Nothing

        If clBoq IsNot Nothing Then
            clBoq.ClearAllVersionResources()
        End If

    End Sub

    Private Sub GeneralSearch_Disposed(sender As Object, e As EventArgs) Handles GeneralSearch.Disposed
        GeneralSearch = Nothing
    End Sub
    Private Sub Glossary_Disposed(sender As Object, e As EventArgs) Handles Glossary.Disposed
        Glossary = Nothing
    End Sub
    Private Sub FormulaEditor_Disposed(sender As Object, e As EventArgs) Handles FormulaEditor.Disposed
        FormulaEditor = Nothing
    End Sub

    ''' <summary>
    ''' Mouse-downs on the overhead and nomenclature sheets are forwarded to their controllers for
    ''' outline handling.
    ''' </summary>
    Private Sub wbViewOverhead_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles wbViewOverhead.MouseDown
        clOverhead.HandleMouseDownForOutlines(sender, e)

    End Sub

    Private Sub wbViewNomen_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles wbViewNomen.MouseDown
        clNomen.HandleMouseDownForOutlines(sender, e)

    End Sub

    ''' <summary>
    ''' Branch and group commands act only in the overhead view ("O"); in any other view they do
    ''' nothing.
    ''' </summary>
    Private Sub CreateABranchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CreateABranchToolStripMenuItem.Click

        Select Case WhereAmI(False, False)
            Case "O"

                clOverhead.CreateABranch()

            Case Else
                Exit Sub
        End Select

    End Sub
    Private Sub RemoveBranchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveBranchToolStripMenuItem.Click

        Select Case WhereAmI(False, False)
            Case "O"

                clOverhead.RemoveBranch()

            Case Else
                Exit Sub
        End Select

    End Sub

    Private Sub AppendToAboveGroupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AppendToAboveGroupToolStripMenuItem.Click

        Select Case WhereAmI(False, False)
            Case "O"

                clOverhead.AppendToGroup()

            Case Else
                Exit Sub
        End Select

    End Sub
    Private Sub RemoveFromGroupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveFromGroupToolStripMenuItem.Click


        Select Case WhereAmI(False, False)
            Case "O"

                clOverhead.RemoveFromGroup()

            Case Else
                Exit Sub
        End Select

    End Sub

    Private Sub ArrangeItemsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ArrangeItemsToolStripMenuItem.Click

        Select Case WhereAmI(False, False)
            Case "O"

                clOverhead.ArrangeItems()

            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' A right-click on the BoQ sheet ends link mode.
    ''' </summary>
    Private Sub wbViewBoQ_MouseDown(sender As Object, e As MouseEventArgs) Handles wbViewBoQ.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then clBoq.LeaveLinkMode()
    End Sub

    Private Sub frmEstimate_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus

    End Sub

    ''' <summary>
    ''' One-shot timer: it disables itself first, so each start gives a single tick. Tag must hold
    ''' two parts split by "|", for example "A|B" gives CreateLink("A", "B", True). Createlinkbusy
    ''' is True while the link is being created.
    ''' </summary>
    Private Sub CreateLinkTimer_Tick(sender As Object, e As EventArgs) Handles CreateLinkTimer.Tick
        Createlinkbusy = True
        CreateLinkTimer.Enabled = False
        Dim tempstr As String() = CreateLinkTimer.Tag.split("|")

        clBoq.CreateLink(tempstr(0), tempstr(1), True)
        Createlinkbusy = False
        clBoq.AdaptRibbon()
    End Sub


    Private Sub wbViewBoQ_Click(sender As System.Object, e As System.EventArgs) Handles wbViewBoQ.Click

        ' The screen cursor position is converted to client coordinates, then mapped to the cell
        ' range under it, before it is passed to the BoQ controller.
        Dim p As Point = wbViewBoQ.PointToClient(Cursor.Position)
        Dim r As IRange = wbViewBoQ.LocationToRange(p)

        clBoq.Clicked(r)

    End Sub

    ''' <summary>
    ''' Shared click handler for the embedded and overhead sheets. A click on a cell other than the
    ''' active one, while FormatPainter data is True, marks a format-painter click. A frozen version
    ''' or an open progress statement then locks the workbook.
    ''' </summary>
    Private Sub wbView_Click(sender As System.Object, e As System.EventArgs) Handles wbViewEmbedded.Click, wbViewOverhead.Click

        Dim wbView As WorkbookView = sender

        Dim p As Point = wbView.PointToClient(Cursor.Position)
        Dim r As IRange = wbView.LocationToRange(p)

        If r IsNot Nothing AndAlso r.Address <> wbView.ActiveCell.Address AndAlso CBool(ApplicationCommands.FormatPainter.Data) Then
            Elegant.Ui.MainForm.FormatPainterCellClicked = True
        End If
        If MatchingEstimate.VersionFrozen OrElse MatchingEstimate.ProgressStatement > 0 Then
            PreventEditionOfFrozenWorkbooks(wbView)
        End If


    End Sub

    ''' <summary>
    ''' Creates a MyFullyLockedCommandmanager for the view's workbook set unless the active command
    ''' manager already has that type. The type check prevents a second one from being created on
    ''' each click.
    ''' </summary>
    Private Sub PreventEditionOfFrozenWorkbooks(wBView As WorkbookView)
        If MatchingEstimate.VersionFrozen OrElse MatchingEstimate.ProgressStatement > 0 Then
            If TypeOf wBView.ActiveCommandManager IsNot MelneRia.MyFullyLockedCommandmanager Then

                Dim lockedManager As New MelneRia.MyFullyLockedCommandmanager(wBView.ActiveWorkbookSet)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Each tick adds one to TimeUsed and shows it as minutes, a dot and two-digit seconds. For
    ''' example, 125 gives Minutes=2 and Seconds=5, shown as "2.05"; 600 gives "10.00".
    ''' </summary>
    Private Sub TimeUsedTimer_Tick(sender As Object, e As EventArgs) Handles TimeUsedTimer.Tick
        If MainForm IsNot Nothing Then
            MyAPI.MainSettings.TimeUsed += 1
            Dim secs As Integer = MyAPI.MainSettings.TimeUsed
            Dim Minutes As Integer = MyAPI.MainSettings.TimeUsed \ 60
            Dim Seconds As Integer = secs - (Minutes * 60)
            Dim secStr As String
            If Seconds < 10 Then
                secStr = ".0"
            Else
                secStr = "."
            End If
            Dim result As String = Minutes.ToString & secStr & Seconds.ToString
            MainForm.LblTime.Text = result
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The bookmark window is created on first use and reused afterwards. It is refreshed and
    ''' shown, owned by this form, only when it is not already visible.
    ''' </summary>
    Public Sub ListBookmark()
        If frmBookmarks Is Nothing Then
            frmBookmarks = New frmBookMarklist(Me)
        End If
        If Not frmBookmarks.Visible Then
            frmBookmarks.RefreshList()
            frmBookmarks.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when mismatch checking is turned off. Otherwise any open missing-list window is
    ''' closed, and a new one is built from MissingData.
    ''' </summary>
    Public Sub ShowMissinglist(ByVal MissingData As DataTable)
        If MatchingEstimate.doNotCheckForMismatch = False Then
            CloseMissingListWindow()
            frmMissingList = New frmMissinglist(Me, MissingData)
            frmMissingList.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' Finds an Excel macro by name and runs it. The name is taken from the user-profile macro list
    ''' when IsStoredToEstimate is False, or from the estimate's macros otherwise; matching ignores
    ''' case. Errors come back through MessageStack. On success MessageStack is left as the caller
    ''' passed it.
    ''' </summary>
    Public Sub RunExcelInternalMacroFromUserAPI(MacroName As String, IsStoredToEstimate As Boolean, ByRef MessageStack() As String) Implements QDAPI.IMacrosFrmEstimate.RunExcelInternalMacroFromUserAPI

        Dim MacroFile As String = ""
        Dim RootPath As String = ""

        If Not IsStoredToEstimate Then
            If IO.File.Exists(MyAPI.GetUserProfilePath() + "QDVMacroList.xml") Then

                Dim definition(0) As MacroDefinitions


                Dim reader = New IO.StreamReader(MyAPI.GetUserProfilePath() + "QDVMacroList.xml")
                Dim serializer As New XmlSerializer(definition.GetType())
                Try

                    ' Deserialization errors are swallowed, and definition keeps the array it had
                    ' before the call.
                    definition = DirectCast(serializer.Deserialize((reader)), MacroDefinitions())
                Catch

                End Try

                reader.Close()

                For I As Integer = 0 To UBound(definition)
                    If definition(I).Name IsNot Nothing AndAlso MacroName.ToLower() = definition(I).Name.ToLower() Then
                        MacroFile = definition(I).FullPath
                        RootPath = definition(I).RootPath
                        Dim Img As String = definition(I).ImgIndex
                        Exit For
                    End If
                Next I
            End If
        Else

            Dim MacroList As Dictionary(Of String, String) = MacroOwner.GetAllMacros()

            Dim TempMacroFound As String = ""
            Dim TempExcelMacroName As String = ""
            Dim KeyExcelMacro As String = ""

            Dim TempWords As String()
            For Each Item As KeyValuePair(Of String, String) In MacroList
                ' InStr returns a position, and any nonzero position counts as True, so every key
                ' containing "#EXCEL#" is checked. The value must have the form "name|root": for
                ' example, "Totals | Sheet1" gives name "Totals" and root "Sheet1".
                If InStr(Item.Key, "#EXCEL#") Then
                    TempWords = Split(Item.Value.Trim, "|")

                    TempExcelMacroName = TempWords(0).Trim
                    If TempExcelMacroName.ToLower = MacroName.ToLower Then
                        TempMacroFound = TempWords(1).Trim
                        KeyExcelMacro = Item.Key
                        Exit For

                    End If
                End If
            Next

            If KeyExcelMacro <> "" Then
                ' The stored macro is extracted to a new temporary file, and that file path is
                ' what RunExcelMacro receives.
                Dim MacroPath As String = MyAPI.GetQdvTempFileName("qdvxlmacro", "QDVtemp_", False)

                Try
                    MacroOwner.GetMacro(KeyExcelMacro, MacroPath, True)
                Catch myerr As Exception
                    ' On extraction failure the user sees a message, and the method returns
                    ' without writing to MessageStack.
                    MsgBox(My.Resources.Resources.UnableToGetXLMacro & vbCrLf & vbCrLf & myerr.Message & "!", MsgBoxStyle.Exclamation, "", Nothing)

                    Exit Sub

                End Try
                MacroFile = MacroPath
                RootPath = TempMacroFound
                ' The stored name replaces the caller's name, so its casing is the one passed on
                ' to RunExcelMacro.
                MacroName = TempExcelMacroName



            End If

        End If

        If MacroFile <> "" Then
            Dim MacroError As String = RunExcelMacro(MacroName, MacroFile, RootPath)
            If MacroError <> "" Then
                ' ReDim replaces the caller's ByRef array with a single-element array, dropping
                ' any earlier entries.
                ReDim MessageStack(0)
                MessageStack(0) = MacroError
            End If
        Else
            ReDim MessageStack(0)
            MessageStack(0) = String.Format(My.Resources.Resources.CannotFindExcelMacro, MacroName)
        End If


    End Sub

End Class
End Namespace
