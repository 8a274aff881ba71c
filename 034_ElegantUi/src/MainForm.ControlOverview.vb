' Builds a catalogue of the main window's UI controls, both as a spreadsheet listing and as a
' name-to-control dictionary, and keeps an active flag in step with window activation.
' CreateControlOverview writes a header row, then walks the ribbon tab pages, the contextual tab
' pages, the backstage items and the status bar in that order. Each visited control gets one row
' and one dictionary entry. FillNextLevel recurses below each container and shares a single row
' counter passed by reference, so rows stay in visiting order. Column 10 records how deep each
' control sits.
Imports System.Windows.Forms
Imports QDAPI
Imports LorsaTroAPI
Imports LorsaTro.Common
Imports QDV
Imports ADVTools

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDV.IProgressStatus
    Implements QDAPI.ImacrosMDIMenus
    Implements QDAPI.IGuiInterface
    Implements LorsaTro.Common.IMyWWMainform

#Region "Declaration"

#End Region

#Region "Method - For Analysis"
    ''' <summary>
    ''' Writes one row per child of control1 and recurses into each child, so a whole subtree is
    ''' listed depth-first with every parent directly above its descendants. Only the container
    ''' kinds tested below are opened; any other control is a leaf and produces nothing here. The
    ''' first matching type test wins. Row is ByRef, so when the call returns the caller's counter
    ''' points past the last row written. Separators are skipped entirely.
    ''' </summary>
    Private Sub FillNextLevel(ByVal sheet As SpreadsheetGear.IWorksheet, ByRef row As Integer, ByVal control1 As Control, ByVal depth As Integer, ByVal CtrlOverview As Dictionary(Of String, Control))
        'control allready stored in Excel, now go one level down and analyze those controls
        If TypeOf control1 Is ButtonGroup Then
            ' Children of a button group are read from its Controls collection, unlike split
            ' buttons and drop-downs, which expose theirs through a popup menu.
            Dim group As ButtonGroup = DirectCast(control1, ButtonGroup)
            For Each ctrl As Control In group.Controls
                If IsSeparator(sheet, row, ctrl, 1) Then
                    Continue For
                Else
                    ' Copies the ancestor path from the row above into columns 0 to depth-1. The
                    ' row above is either the parent or an earlier sibling's subtree, and both
                    ' carry the same prefix, so the copy is correct. Example: at depth 3, with
                    ' "Home", "Clipboard", "Paste" above, the child row gets those three values,
                    ' and its own name goes into column 3.
                    For i = 0 To depth - 1
                        sheet.Cells(row, i).Value = sheet.Cells(row - 1, i).Value
                    Next
                    sheet.Cells(row, depth).Value = ctrl.name
                    ' Columns 7 to 10 hold the command name, the full .NET type name, the control
                    ' name again and the numeric depth, independent of how deep the path columns
                    ' go.
                    sheet.Cells(row, 7).Value = ctrl.commandName
                    sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                    sheet.Cells(row, 9).Value = ctrl.name
                    sheet.Cells(row, 10).Value = depth
                    ' Advance before recursing so that grandchildren are written below this row
                    ' and copy their prefix from it.
                    row += 1
                    If CtrlOverview IsNot Nothing Then
                        ' Dictionary.Add throws ArgumentException when the name is already
                        ' present, so every listed control must have a distinct name across the
                        ' whole overview. A Nothing dictionary writes only the sheet.
                        CtrlOverview.Add(ctrl.name, ctrl)
                    End If
                    ' Grandchildren are placed one column further right.
                    FillNextLevel(sheet, row, ctrl, depth + 1, CtrlOverview)
                End If
            Next
        ElseIf TypeOf control1 Is SplitButton Then
            Dim splitButt As SplitButton = DirectCast(control1, SplitButton)
            ' DirectCast of Nothing yields Nothing, which the next check handles. A popup of
            ' another type raises InvalidCastException.
            Dim Popup As PopupMenu = DirectCast(splitButt.Popup, PopupMenu)
            If Popup IsNot Nothing Then
                For Each ctrl As Control In Popup.Items
                    If IsSeparator(sheet, row, ctrl, depth) Then
                        Continue For
                    Else
                        For i = 0 To depth - 1
                            sheet.Cells(row, i).Value = sheet.Cells(row - 1, i).Value
                        Next
                        sheet.Cells(row, depth).Value = ctrl.name
                        sheet.Cells(row, 7).Value = ctrl.commandName
                        sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                        sheet.Cells(row, 9).Value = ctrl.name
                        sheet.Cells(row, 10).Value = depth
                        row += 1
                        If CtrlOverview IsNot Nothing Then
                            CtrlOverview.Add(ctrl.name, ctrl)
                        End If
                        FillNextLevel(sheet, row, ctrl, depth + 1, CtrlOverview)
                    End If
                Next
            End If
        ElseIf TypeOf control1 Is DropDown Then
            ' Same handling as a split button. Items are taken from the attached popup menu when
            ' one exists.
            Dim dropDownControl As DropDown = DirectCast(control1, DropDown)
            Dim Popup As PopupMenu = DirectCast(dropDownControl.Popup, PopupMenu)
            If Popup IsNot Nothing Then
                For Each ctrl As Control In Popup.Items
                    If IsSeparator(sheet, row, ctrl, depth) Then
                        Continue For
                    Else
                        For i = 0 To depth - 1
                            sheet.Cells(row, i).Value = sheet.Cells(row - 1, i).Value
                        Next
                        sheet.Cells(row, depth).Value = ctrl.name
                        sheet.Cells(row, 7).Value = ctrl.commandName
                        sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                        sheet.Cells(row, 9).Value = ctrl.name
                        sheet.Cells(row, 10).Value = depth
                        row += 1
                        If CtrlOverview IsNot Nothing Then
                            CtrlOverview.Add(ctrl.name, ctrl)
                        End If
                        FillNextLevel(sheet, row, ctrl, depth + 1, CtrlOverview)
                    End If
                Next
            End If
        ElseIf TypeOf control1 Is BackstageViewPage Then
            ' Backstage page children are enumerated without a type on the loop variable. The
            ' control named PreviewControl is skipped together with everything inside it, so it
            ' appears neither in the sheet nor in the dictionary.
            Dim grp As BackstageViewPage = DirectCast(control1, BackstageViewPage)
            For Each ctrl In grp.Controls
                'name of backstagemenu is preview
                If ctrl.name = "PreviewControl" Then Continue For
                If IsSeparator(sheet, row, ctrl, depth) Then
                    Continue For
                Else
                    For i = 0 To depth - 1
                        sheet.Cells(row, i).Value = sheet.Cells(row - 1, i).Value
                    Next
                    sheet.Cells(row, depth).Value = ctrl.Name
                    sheet.Cells(row, 7).Value = ctrl.commandName
                    sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                    sheet.Cells(row, 9).Value = ctrl.Name
                    sheet.Cells(row, 10).Value = depth
                    row += 1
                    If CtrlOverview IsNot Nothing Then
                        CtrlOverview.Add(ctrl.Name, ctrl)
                    End If
                    FillNextLevel(sheet, row, ctrl, depth + 1, CtrlOverview)
                End If
            Next
        ElseIf TypeOf control1 Is Panel Then
            ' Panels get the same treatment as backstage pages, including the PreviewControl
            ' exclusion.
            Dim grp As Panel = DirectCast(control1, Panel)
            For Each ctrl In grp.Controls
                'name of backstagemenu is preview
                If ctrl.name = "PreviewControl" Then Continue For
                If IsSeparator(sheet, row, ctrl, depth) Then
                    Continue For
                Else
                    For i = 0 To depth - 1
                        sheet.Cells(row, i).Value = sheet.Cells(row - 1, i).Value
                    Next
                    sheet.Cells(row, depth).Value = ctrl.Name
                    sheet.Cells(row, 7).Value = ctrl.commandName
                    sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                    sheet.Cells(row, 9).Value = ctrl.Name
                    sheet.Cells(row, 10).Value = depth
                    row += 1
                    If CtrlOverview IsNot Nothing Then
                        CtrlOverview.Add(ctrl.Name, ctrl)
                    End If
                    FillNextLevel(sheet, row, ctrl, depth + 1, CtrlOverview)
                End If
            Next
        ElseIf TypeOf control1 Is StatusBarPane Then
            ' Status bar panes and the areas below them are opened through their Controls
            ' collections, so nested status bar content is listed too.
            Dim grp As StatusBarPane = DirectCast(control1, StatusBarPane)
            For Each ctrl As Control In grp.Controls
                If IsSeparator(sheet, row, ctrl, depth) Then
                    Continue For
                Else
                    For i = 0 To depth - 1
                        sheet.Cells(row, i).Value = sheet.Cells(row - 1, i).Value
                    Next
                    sheet.Cells(row, depth).Value = ctrl.name
                    sheet.Cells(row, 7).Value = ctrl.commandName
                    sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                    sheet.Cells(row, 9).Value = ctrl.name
                    sheet.Cells(row, 10).Value = depth
                    row += 1
                    If CtrlOverview IsNot Nothing Then
                        CtrlOverview.Add(ctrl.name, ctrl)
                    End If
                    FillNextLevel(sheet, row, ctrl, depth + 1, CtrlOverview)
                End If
            Next
        ElseIf TypeOf control1 Is StatusBarAreaBase Then
            Dim grp As StatusBarAreaBase = DirectCast(control1, StatusBarAreaBase)
            For Each ctrl As Control In grp.Controls
                If IsSeparator(sheet, row, ctrl, depth) Then
                    Continue For
                Else
                    For i = 0 To depth - 1
                        sheet.Cells(row, i).Value = sheet.Cells(row - 1, i).Value
                    Next
                    sheet.Cells(row, depth).Value = ctrl.name
                    sheet.Cells(row, 7).Value = ctrl.commandName
                    sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                    sheet.Cells(row, 9).Value = ctrl.name
                    sheet.Cells(row, 10).Value = depth
                    row += 1
                    If CtrlOverview IsNot Nothing Then
                        CtrlOverview.Add(ctrl.name, ctrl)
                    End If
                    FillNextLevel(sheet, row, ctrl, depth + 1, CtrlOverview)
                End If
            Next
        End If

    End Sub
    Private Sub PushMoreStuffForJavaScript(ByRef Sheet As SpreadsheetGear.IWorksheet, ByVal Row As Integer, ByVal control1 As Object)
        'quite complex, so we decided not to add more stuff
    End Sub
    ''' <summary>
    ''' Decides only from the runtime type of the control. Sheet, Row and Level do not affect the
    ''' result, so callers passing 1 or depth get the same answer.
    ''' </summary>
    Private Function IsSeparator(ByRef Sheet As SpreadsheetGear.IWorksheet, ByRef Row As Integer, ByVal [Control] As Object, ByVal Level As Integer) As Boolean
        If TypeOf [Control] Is Separator Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Produces the overview dictionary, keyed by control name, and fills a worksheet in the same
    ''' pass. Top-level sources are written at fixed levels: tab pages go through
    ''' FillInfoFromTabPage, and backstage and status bar items are written at level 2 with their
    ''' contents from level 3.
    ''' </summary>
    Private Function CreateControlOverview() As Dictionary(Of String, Control)

        Dim ViewControlOverView As New Dictionary(Of String, Control)

        ' The worksheet comes from a newly created in-memory workbook.
        Dim sheet As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbook().Worksheets(0)
        ' Columns 0 to 6 form the path from tab down to nested controls. Columns 7 to 10 are the
        ' fixed descriptive columns that FillNextLevel also writes.
        sheet.Cells(0, 0).Value = "Tab"
        sheet.Cells(0, 1).Value = "Group"
        sheet.Cells(0, 2).Value = "Control Level 2"
        sheet.Cells(0, 3).Value = "Control Level 3"
        sheet.Cells(0, 4).Value = "Control Level 4"
        sheet.Cells(0, 5).Value = "Control Level 5"
        sheet.Cells(0, 6).Value = "Control Level 6"
        sheet.Cells(0, 7).Value = "CommandName"
        sheet.Cells(0, 8).Value = "ControlType"
        sheet.Cells(0, 9).Value = "ControlName"
        sheet.Cells(0, 10).Value = "Level"

        ' Row 0 is the header, so data starts at row 1. The same counter is shared by every
        ' section below.
        Dim row As Integer = 1

        ' Regular tabs are listed before contextual ones, so rows follow that order.
        For Each tab As RibbonTabPage In MainRibbon.TabPages
            FillInfoFromTabPage(sheet, row, tab, ViewControlOverView)
        Next
        ' Contextual tab pages are nested one level deeper in the ribbon, inside their groups, but
        ' are written the same way as regular tabs.
        For Each contextualTabGroup As RibbonContextualTabGroup In MainRibbon.ContextualTabGroups
            For Each tab As RibbonTabPage In contextualTabGroup.TabPages
                FillInfoFromTabPage(sheet, row, tab, ViewControlOverView)
            Next
        Next

        'SampleBackstageView
        For Each ctrl As Control In SampleBackstageView.Items
            'only first level is shown, in other level bug
            If TypeOf ctrl Is Separator Then
                Continue For
            Else
                ' Backstage items have no tab or group, so the view's name fills both path
                ' columns. The item goes in column 2 to match the level written in column 10.
                sheet.Cells(row, 0).Value = "SampleBackstageView"
                sheet.Cells(row, 1).Value = "SampleBackstageView"
                sheet.Cells(row, 2).Value = ctrl.name
                sheet.Cells(row, 7).Value = ctrl.commandName
                sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                sheet.Cells(row, 9).Value = ctrl.name
                sheet.Cells(row, 10).Value = 2
                row += 1
                ViewControlOverView.Add(ctrl.name, ctrl)
                ' BackstageViewPage2 keeps its own row and dictionary entry. Only its children are
                ' left unlisted.
                If ctrl Is BackstageViewPage2 Then
                    'double event there
                Else
                    ' Children start at depth 3, the column right of the item written in column 2.
                    FillNextLevel(sheet, row, ctrl, 3, ViewControlOverView)
                End If
            End If
        Next

        'StatusBar
        For Each ctrl As Control In StatusBar.Controls
            'only first level is shown, in other level bug
            If TypeOf ctrl Is Separator Then
                Continue For
            Else
                ' Status bar items follow the backstage layout: the fixed label fills columns 0
                ' and 1, and the item sits at level 2.
                sheet.Cells(row, 0).Value = "StatusBar"
                sheet.Cells(row, 1).Value = "StatusBar"
                sheet.Cells(row, 2).Value = ctrl.name
                sheet.Cells(row, 7).Value = ctrl.commandName
                sheet.Cells(row, 8).Value = ctrl.GetType().ToString
                sheet.Cells(row, 9).Value = ctrl.name
                sheet.Cells(row, 10).Value = 2
                row += 1
                ViewControlOverView.Add(ctrl.name, ctrl)
                ' Panes and areas are opened by FillNextLevel. Other status bar controls end here.
                FillNextLevel(sheet, row, ctrl, 3, ViewControlOverView)
            End If
        Next

        'autofit
        sheet.Cells(0, 0, 0, 10).EntireColumn.AutoFit()

        ' Only the dictionary leaves this method; the worksheet stays in the local workbook.
        Return ViewControlOverView

    End Function

    ''' <summary>
    ''' Sets the flag before calling QDV_activated, so the flag already reads True while that call
    ''' runs.
    ''' </summary>
    Private Sub MainForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        _IsActive = True
        Call QDV_activated()
    End Sub

    ''' <summary>
    ''' Handles Deactivate, the counterpart of Activated, so the flag is True only while the form is
    ''' the active window.
    ''' </summary>
    Private Sub MainForm_DeActivated(sender As Object, e As EventArgs) Handles Me.Deactivate
        _IsActive = False
    End Sub


#End Region

End Class
