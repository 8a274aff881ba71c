' Runs the main form's print backstage page. Other code registers named print objects in
' PrintObjects: a worksheet or a worksheet callback, a list of printables, or a Gantt chart.
' AdaptViews copies their names into ComboBoxPrintWhat. Picking an entry goes through
' PreviewHandling, which either starts a 100 ms timer whose tick builds a PrintDocument for the
' preview, or leaves the preview empty for on-demand rendering. Printersettings is adopted from
' the first document built and then assigned to later ones, so the printer name, print range and
' copies carry across objects. GuiUpdating marks control changes made by code, so handlers neither
' store settings nor restart the preview during those changes.
Imports System.Drawing.Printing
Imports System.Globalization
Imports Elegant.Ui.QDV
Imports KS.Gantt
Imports QDAPI
Imports LorsaTro.Common
Imports PrintProperties1
Imports SpreadsheetGear

Partial Public Class MainForm
    Inherits Form
    Implements IProgressStatus, ImacrosMDIMenus, IGuiInterface, IMyWWMainform

    ''' <summary>
    ''' FormatPainterActive and FormatPainterCellClicked are shared flags that start False; nothing
    ''' in this file reads or changes them.
    ''' </summary>
    Public Shared FormatPainterActive As Boolean = False
    Public Shared FormatPainterCellClicked As Boolean = False
    Friend Shared OwnerCustomizedMenus As CustomizedMenus = Nothing
    ''' <summary>
    ''' The Excel and Word version fields start at -1 and are not touched in this file.
    ''' </summary>
    Private Shared _ExcelVersion As Integer = -1
    Private Shared _WordVersion As Integer = -1
    ''' <summary>
    ''' Each theme pairs a display name with an image resource. Several Office 2013 themes reuse the
    ''' same 16x16 resource, so only the name tells the lighter and darker variants apart.
    ''' </summary>
    Public Shared ReadOnly Office2010BlackTheme As New QDV.Theme("Office 2010 Black", My.Resources.Office2010Black)
    Public Shared ReadOnly Office2010BlueTheme As New QDV.Theme("Office 2010 Blue", My.Resources.Office2010Blue)
    Public Shared ReadOnly Office2010SilverTheme As New QDV.Theme("Office 2010 Silver", My.Resources.Office2010Silver)
    Public Shared ReadOnly Office2013AzureWhiteTheme As New QDV.Theme("Office 2013 Azure White", My.Resources.Office2013Azure16x16)
    Public Shared ReadOnly Office2013AzureLightGreyTheme As New QDV.Theme("Office 2013 Azure LightGrey", My.Resources.Office2013Azure16x16)
    Public Shared ReadOnly Office2013AzureDarkGreyTheme As New QDV.Theme("Office 2013 Azure DarkGrey", My.Resources.Office2013Azure16x16)
    Public Shared ReadOnly Office2013GreenWhiteTheme As New QDV.Theme("Office 2013 Green White", My.Resources.Office2013Green16x16)
    Public Shared ReadOnly Office2013GreenLightGreyTheme As New QDV.Theme("Office 2013 Green LightGrey", My.Resources.Office2013Green16x16)
    Public Shared ReadOnly Office2013GreenDarkGreyTheme As New QDV.Theme("Office 2013 Green DarkGrey", My.Resources.Office2013Green16x16)
    Public Shared ReadOnly Office2013OrangeWhiteTheme As New QDV.Theme("Office 2013 Orange White", My.Resources.Office2013Orange16x16)
    Public Shared ReadOnly Office2013OrangeLightGreyTheme As New QDV.Theme("Office 2013 Orange LightGrey", My.Resources.Office2013Orange16x16)
    Public Shared ReadOnly Office2013OrangeDarkGreyTheme As New QDV.Theme("Office 2013 Orange DarkGrey", My.Resources.Office2013Orange16x16)
    Public Shared ReadOnly Office2013RedWhiteTheme As New QDV.Theme("Office 2013 Red White", My.Resources.Office2013Red16x16)
    Public Shared ReadOnly Office2013RedLightGreyTheme As New QDV.Theme("Office 2013 Red LightGrey", My.Resources.Office2013Red16x16)
    Public Shared ReadOnly Office2013RedDarkGreyTheme As New QDV.Theme("Office 2013 Red DarkGrey", My.Resources.Office2013Red16x16)

#Region "PrintObjectHandling"
    ''' <summary>
    ''' Registers a worksheet-based print object under Name. If Name is already registered, the call
    ''' does nothing and the first registration is kept. The worksheet may be Nothing when
    ''' GetWorkSheetCallBack will supply it later, at preview or print time.
    ''' </summary>
    Public Sub AddPrintObject(ByVal Name As String, ByVal estimate As QDAPI.Estimate, Optional ByVal worksheet As IWorksheet = Nothing, Optional ByVal GetWorkSheetCallBack As GetWorkSheet = Nothing, Optional ByVal StorePageSettingsCallBack As StorePageSettings = Nothing, Optional ByVal GetPageSettingsCallBack As GetPageSettings = Nothing, Optional ByVal AllowPathInHeaders As Boolean = True, Optional ByVal AutoPreviewAllowedCallback As AutoPreviewAllowed = Nothing) Implements IMyWWMainform.AddPrintObject
        If Not PrintObjects.ContainsKey(Name) Then
            Dim obj As New PrintObject
            obj.Name = Name
            obj.WorkSheet = worksheet
            obj.GetWorksheetCallBack = GetWorkSheetCallBack
            obj.StorePageSettingsCallBack = StorePageSettingsCallBack
            obj.GetPageSettingsCallBack = GetPageSettingsCallBack
            obj.estimate = estimate
            obj.AllowPathInHeaders = AllowPathInHeaders
            obj.AutoPreviewAllowedCallback = AutoPreviewAllowedCallback
            ' AdaptViews rebuilds ComboBoxPrintWhat, so the new name shows up straight away.
            PrintObjects.Add(Name, obj)
            AdaptViews()
        End If
    End Sub
    ''' <summary>
    ''' Registers a print object backed only by a list of IPrintable. CreatePrintDocument gives
    ''' Printables priority over any worksheet.
    ''' </summary>
    Public Sub AddPrintablesObject(ByVal Name As String, ByVal Printables As List(Of IPrintable)) Implements IMyWWMainform.AddPrintablesObject
        If Not PrintObjects.ContainsKey(Name) Then
            Dim obj As New PrintObject
            obj.Name = Name
            obj.Printables = Printables
            PrintObjects.Add(Name, obj)
            AdaptViews()
        End If
    End Sub
    ''' <summary>
    ''' Registers a Gantt print object. Whenever Gantt is set, preview and printing take the Gantt
    ''' branch, and the settings label becomes visible.
    ''' </summary>
    Public Sub AddPrintGanttObject(ByVal Name As String, ByVal estimate As QDAPI.Estimate, ByVal Gantt As Gantt, Optional ByVal StorePageSettingsCallBack As StorePageSettings = Nothing, Optional ByVal GetPageSettingsCallBack As GetPageSettings = Nothing) Implements IMyWWMainform.AddPrintGanttObject
        If Not PrintObjects.ContainsKey(Name) Then
            Dim obj As New PrintObject
            obj.Name = Name
            obj.estimate = estimate
            obj.Gantt = Gantt
            obj.StorePageSettingsCallBack = StorePageSettingsCallBack
            obj.GetPageSettingsCallBack = GetPageSettingsCallBack
            ' Path in headers is always allowed for Gantt objects.
            obj.AllowPathInHeaders = True
            PrintObjects.Add(Name, obj)
            AdaptViews()
        End If
    End Sub
    ''' <summary>
    ''' Removes the entry by name only. A missing name is ignored, and the combo is rebuilt only
    ''' when something was removed.
    ''' </summary>
    Public Sub RemovePrintObject(ByVal Name As String, Optional ByVal worksheet As IWorksheet = Nothing) Implements IMyWWMainform.RemovePrintObject
        If PrintObjects.ContainsKey(Name) Then
            PrintObjects.Remove(Name)
            AdaptViews()
        End If
    End Sub

    Public Sub RemoveAllPrintObjects() Implements IMyWWMainform.RemoveAllPrintObjects
        PrintObjects.Clear()
        ' The document is cleared together with the objects, so the preview cannot keep showing
        ' pages of a removed object.
        PrintPreviewControl.Document = Nothing
        AdaptViews()
    End Sub
    
    ''' <summary>
    ''' A name that is not registered is still stored. AdaptViews selects it only once an object
    ''' with that name exists.
    ''' </summary>
    Public Sub SelectCurrentPrintObject(ByVal Name As String) Implements IMyWWMainform.SelectCurrentPrintObject
        CurrentPrintObject = Name
        AdaptViews()
    End Sub
    ''' <summary>
    ''' Rebuilds ComboBoxPrintWhat from the PrintObjects keys. It hides the preview when no object
    ''' is registered, and re-selects CurrentPrintObject when that name is still listed.
    ''' </summary>
    Private Sub AdaptViews()
        ComboBoxPrintWhat.Items.Clear()
        PrintPreviewControl.Visible = False
        If PrintObjects.Count > 0 Then
            ComboBoxPrintWhat.Items.AddRange(PrintObjects.Keys.ToArray())
            PrintPreviewControl.Visible = True
        End If
        ' An empty CurrentPrintObject, or one no longer listed, leaves the combo with no selection
        ' and lblGanttSettings in its previous state.
        If Not CurrentPrintObject = "" AndAlso ComboBoxPrintWhat.Items.Contains(CurrentPrintObject) Then
            ComboBoxPrintWhat.SelectedItem = CurrentPrintObject
            If PrintObjects.ContainsKey(CurrentPrintObject) Then
                If PrintObjects(CurrentPrintObject).Gantt IsNot Nothing Then
                    lblGanttSettings.Visible = True
                Else
                    lblGanttSettings.Visible = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the separator used to join several areas into one PrintArea string. If the culture's
    ''' list separator equals its decimal separator, for example both ",", the code falls back to
    ''' ";" so the joined area text stays unambiguous.
    ''' </summary>
    Public ReadOnly Property ListSeparator As String
        Get
            If My.Application.Culture.TextInfo.ListSeparator <> My.Application.Culture.NumberFormat.NumberDecimalSeparator Then
                Return My.Application.Culture.TextInfo.ListSeparator
            Else
                Return ";"
            End If

        End Get
    End Property


    ''' <summary>
    ''' Builds a preview or print document for a non-Gantt object and returns Nothing on any
    ''' failure. It also returns Nothing when an area has only hidden columns or only hidden rows.
    ''' Callers take Nothing to mean there is nothing to show or print.
    ''' </summary>
    Public Function CreatePrintDocument(ByVal Printobject As PrintObject) As MyWorkbookPrintDocument
        Dim pd As MyWorkbookPrintDocument = Nothing
        Try
            If Printobject.Printables IsNot Nothing Then
                pd = New MyWorkbookPrintDocument(Printobject.Printables)
            ElseIf Printobject.WorkSheet IsNot Nothing Then
                ' The user's PrintArea is kept here so it can be put back after the document is
                ' built, because the trimmed area below is set only for the moment of
                ' construction.
                Dim PrintarealOrg As String = Printobject.WorkSheet.PageSetup.PrintArea
                Dim range As IRange = Nothing
                If PrintarealOrg <> "" Then
                    ' Without a PrintArea, the used range of the sheet is printed instead.
                    range = Printobject.WorkSheet.Cells(PrintarealOrg)
                Else
                    range = Printobject.WorkSheet.UsedRange
                End If
                Dim Printarea As String = ""
                ' Each area of a multi-area range is trimmed on its own and appended to Printarea
                ' with ListSeparator between entries.
                For Each area As IRange In range.Areas
                    Dim left As Integer = area.Column
                    Dim top As Integer = area.Row
                    ' Find the Min right and bottom
                    Dim right As Integer = area.Column + area.ColumnCount - 1
                    ' Walks from the last column of the area towards the first, stopping at the
                    ' first visible column. The variable named left therefore ends as the
                    ' rightmost visible column. Example: columns 2 to 6 with 5 and 6 hidden gives
                    ' left = 4.
                    For left = right To area.Column Step -1
                        If Not Printobject.WorkSheet.Cells(0, left).EntireColumn.Hidden Then
                            Exit For
                        End If
                    Next
                    Dim bottom As Integer = area.Row + area.RowCount - 1
                    ' Same walk for rows. top ends as the lowest visible row; if every row is
                    ' hidden it ends one above area.Row.
                    For top = bottom To area.Row Step -1
                        If Not Printobject.WorkSheet.Cells(top, 0).EntireRow.Hidden Then
                            Exit For
                        End If
                    Next
                    ' A value below the area's start means the whole area is hidden in that
                    ' direction, and the method gives up with Nothing.
                    If left < area.Column Or top < area.Row Then
                        Return Nothing
                    End If
                    ' Cells(row1, col1, row2, col2) keeps the area's top-left corner and cuts its
                    ' bottom-right corner to the last visible row and column.
                    area = Printobject.WorkSheet.Cells(area.Row, area.Column, top, left)
                    If Printarea <> "" Then Printarea &= ListSeparator
                    ' The address is absolute A1 and includes the sheet name.
                    Printarea &= area.GetAddress(True, True, ReferenceStyle.A1, True, Nothing)
                Next area
                Printobject.WorkSheet.PageSetup.PrintArea = Printarea
                ' A Print_Titles name covering a single cell is deleted here for good. It is not
                ' restored with the print area.
                Dim titles As IName = Printobject.WorkSheet.Names("Print_Titles")
                If titles IsNot Nothing AndAlso titles.RefersToRange.CellCount = 1 Then
                    titles.Delete()
                End If
                ' The document is built while the trimmed PrintArea is active, and then the
                ' original area is put back on the next line.
                pd = New MyWorkbookPrintDocument(Printobject.WorkSheet, SpreadsheetGear.Printing.PrintWhat.ActiveArea)
                Printobject.WorkSheet.PageSetup.PrintArea = PrintarealOrg
            End If
            If pd IsNot Nothing Then
                ' The first document created adopts its own settings as the shared
                ' Printersettings, set to the chosen printer. Later documents receive that same
                ' object.
                If Printersettings IsNot Nothing Then
                    pd.PrinterSettings = Printersettings
                Else
                    Printersettings = pd.PrinterSettings
                    Printersettings.PrinterName = ComboPrinter.SelectedItem.ToString
                End If
                ' The print range is reset to all pages each time a document is created.
                Printersettings.PrintRange = PrintRange.AllPages
            End If
        Catch ex As Exception
            pd = Nothing
        End Try
        Return pd
    End Function
    ''' <summary>
    ''' Updates the Gantt label for the chosen object and hands off to PreviewHandling. Names not in
    ''' PrintObjects are ignored.
    ''' </summary>
    Private Sub ComboBoxPrintWhat_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxPrintWhat.SelectedValueChanged
        If ComboBoxPrintWhat.SelectedItem IsNot Nothing Then
            Dim printwhat As String = ComboBoxPrintWhat.SelectedItem.ToString()
            If PrintObjects.ContainsKey(printwhat) Then
                If PrintObjects(printwhat).Gantt IsNot Nothing Then
                    lblGanttSettings.Visible = True
                Else
                    lblGanttSettings.Visible = False
                End If
                PreviewHandling()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Acts only while the backstage is showing BackstageViewPage2; in every other state it cancels
    ''' any preview. Auto preview is allowed when the object is not on-demand and its
    ''' AutoPreviewAllowedCallback, if it has one, returns True.
    ''' </summary>
    Private Sub PreviewHandling()
        If SampleBackstageView.Visible And SampleBackstageView.CurrentPage Is BackstageViewPage2 Then
            If ComboBoxPrintWhat.SelectedItem IsNot Nothing Then
                Dim printwhat As String = ComboBoxPrintWhat.SelectedItem.ToString()
                If PrintObjects.ContainsKey(printwhat) Then
                    Dim Printobject As PrintObject = PrintObjects(printwhat)
                    Dim TooComplex As Boolean = Printobject.AutoPreviewAllowedCallback IsNot Nothing AndAlso Not Printobject.AutoPreviewAllowedCallback()
                    PrintPreviewControl.chkOnDemand.Enabled = Not TooComplex
                    Dim OnDemand As Boolean = Printobject.estimate IsNot Nothing AndAlso Printobject.estimate.PrintPreviewOnDemand
                    ' The on-demand box is ticked when the estimate asks for it or when the object
                    ' is too complex. A too-complex object also disables the box, so the user
                    ' cannot switch auto preview back on.
                    PrintPreviewControl.chkOnDemand.Checked = If(OnDemand, True, TooComplex)
                    PrintPreviewControl.btnPreview.Visible = If(OnDemand, True, TooComplex)
                    If Not OnDemand AndAlso Not TooComplex Then
                        ' This path returns early. The timer tick runs ConformGuiToSelectedView
                        ' itself once the document is ready.
                        PopulatePreviewWindow()
                        Exit Sub
                    Else
                        If Printobject.GetWorksheetCallBack IsNot Nothing Then
                            ' With auto preview off, the cached worksheet is dropped whenever the
                            ' callback can supply it again, so an on-demand preview fetches a
                            ' fresh sheet.
                            Printobject.WorkSheet = Nothing
                        End If
                    End If
                End If
                If Printersettings Is Nothing Then
                    ' Make sure the 'Printersettings' object exists
                    Dim myprintDocument As New PrintDocument
                    ' A throwaway PrintDocument provides default printer settings, so the Printer
                    ' Properties button has something to work on before any preview exists.
                    Printersettings = myprintDocument.PrinterSettings
                    Printersettings.PrinterName = ComboPrinter.SelectedItem.ToString
                    Printersettings.PrintRange = PrintRange.AllPages
                End If
                ConformGuiToSelectedView()
                ' The preview is left empty until the user asks for it.
                PrintPreviewControl.Document = Nothing
            End If
        Else
            CancelPreview()
        End If
    End Sub

    ''' <summary>
    ''' Debounces preview building. Each request schedules a single tick 100 ms later, and a request
    ''' made while a tick is still pending is absorbed by it, so fast changes to settings cause only
    ''' one rebuild.
    ''' </summary>
    Private Sub PopulatePreviewWindow()
        If DelayTimer Is Nothing Then
            ' The timer does not exist, so create it
            DelayTimer = New Timer
            AddHandler DelayTimer.Tick, AddressOf Delaytimer_Tick
            DelayTimer.Interval = 100
            DelayTimer.Start()
        Else
            If Not DelayTimer.Enabled Then ' If the timer is enabled, then the end user is busy changing settings
                ' The timer exists, so change the interval (to delay the timer)
                DelayTimer.Interval = 100
                DelayTimer.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' The tick disables its own timer first, which makes it one-shot until PopulatePreviewWindow
    ''' enables it again. With no printer selected it only warns and builds nothing.
    ''' </summary>
    Private Sub Delaytimer_Tick()
        DelayTimer.Enabled = False
        If ComboBoxPrintWhat.SelectedItem Is Nothing Then Exit Sub
        If ComboPrinter.SelectedItem Is Nothing Then
            QDAPI.Common.MsgBox(My.Resources.PleaseSelectPrinter, MsgBoxStyle.Exclamation, My.Resources.Warning, CType(0, MsgBoxResult))
            Exit Sub
        End If

        Dim printwhat As String = ComboBoxPrintWhat.SelectedItem.ToString()
        If PrintObjects.ContainsKey(printwhat) Then
            Try
                clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.PreparePrintWait, 100, True, False)
                Dim Printobject As PrintObject = PrintObjects(printwhat)
                '  Create the documentpage:
                Dim pdoc As PrintDocument = Nothing
                If Printobject.Gantt IsNot Nothing Then
                    ' Page settings are applied to the Gantt before its document is fetched, so
                    ' the preview shows the stored orientation, margins and paper.
                    Call ConfigureGanttPrintSettings(Printobject)
                    pdoc = Printobject.Gantt.Printing.PrintDocument
                    If pdoc IsNot Nothing Then
                        If Printersettings IsNot Nothing Then
                            ' Assigning the shared Printersettings makes the chosen printer and
                            ' range apply to the Gantt document as well.
                            pdoc.PrinterSettings = Printersettings ' dit is ZEER belangrijk, voor doorwerking van eigenschappen
                        Else
                            Printersettings = pdoc.PrinterSettings
                            Printersettings.PrinterName = ComboPrinter.SelectedItem.ToString
                        End If
                        Printersettings.PrintRange = PrintRange.AllPages
                    End If
                    Call ConformGuiToSelectedView()
                Else
                    If Printobject.GetWorksheetCallBack IsNot Nothing Then
                        ' Unlike printing, preview always asks the callback for a fresh worksheet,
                        ' even when one is cached, passing the object's current PageSettings.
                        Printobject.WorkSheet = Printobject.GetWorksheetCallBack(Printobject.Name, Printobject.PageSettings)
                    End If
                    If Printobject.Workbook IsNot Nothing Then
                        ' V657 vereist dat het voor actieve en internt opgeslagen blad worden doorgegeven
                        ' Daar Printobject.Worksheet nu van externe bron (v655) wordt aangeleverd, moet deze worden opgehaald (zie eerste statement v. Sub)
                        pdoc = Nothing
                    Else
                        ' When CreatePrintDocument returns Nothing, the preview is hidden below
                        ' rather than left showing stale pages.
                        pdoc = Me.CreatePrintDocument(Printobject)
                    End If
                    Call ConformGuiToSelectedView()
                End If
                PrintPreviewControl.Document = pdoc
                If pdoc Is Nothing Then
                    PrintPreviewControl.Visible = False
                Else
                    PrintPreviewControl.Visible = True
                End If
            Finally
                ' The waiting bar started above is stopped whether or not building the document
                ' threw.
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the stored page settings into the Gantt's print settings. It runs only when the
    ''' object has both a Gantt and a GetPageSettingsCallBack, and fetches PageSettings lazily on
    ''' first use.
    ''' </summary>
    Private Sub ConfigureGanttPrintSettings(ByVal PrintObject As PrintObject)
        If PrintObject.Gantt IsNot Nothing And PrintObject.GetPageSettingsCallBack IsNot Nothing Then
            If PrintObject.PageSettings Is Nothing Then PrintObject.PageSettings = PrintObject.GetPageSettingsCallBack(PrintObject.WorkSheet)
            Dim dps As System.Drawing.Printing.PageSettings = PrintObject.Gantt.Printing.PrintPageSettings
            dps.Landscape = PrintObject.PageSettings.Landscape
            dps.Margins.Left = PrintObject.PageSettings.LeftMargin
            dps.Margins.Right = PrintObject.PageSettings.RightMargin
            dps.Margins.Top = PrintObject.PageSettings.TopMargin
            dps.Margins.Bottom = PrintObject.PageSettings.BottomMargin
            ' PaperSizesReduced maps spreadsheet paper kinds to printing paper sizes. A kind with
            ' no entry leaves the Gantt's current paper size as it is.
            For Each PaperSize As SpreadsheetGear.PaperSize In PaperSizesReduced.Keys
                If PaperSize = PrintObject.PageSettings.PaperSize Then
                    dps.PaperSize = PaperSizesReduced(PaperSize)
                    Exit For
                End If
            Next
            dps = Nothing
            With PrintObject.Gantt.Printing
                .IncludeGrid = PrintObject.PageSettings.IncludeGrid
                .MultiPage = PrintObject.PageSettings.MultiPage
                .OverlappingPixels = PrintObject.PageSettings.OverlappingPixels
                ' The configured page settings also become the Gantt document's default page
                ' settings, so the document's pages use them.
                PrintObject.Gantt.Printing.PrintDocument.DefaultPageSettings = PrintObject.Gantt.Printing.PrintPageSettings
            End With
        End If
    End Sub

    ''' <summary>
    ''' Stops any rendering in progress and drops every worksheet that a callback can rebuild. The
    ''' next preview then fetches a fresh sheet instead of reusing one captured earlier.
    ''' </summary>
    Private Sub CancelPreview()
        PrintPreviewControl.PrintPreviewControl.Cancel()
        For Each obj As PrintObject In PrintObjects.Values
            If obj.WorkSheet IsNot Nothing AndAlso obj.GetWorksheetCallBack IsNot Nothing Then
                obj.WorkSheet = Nothing
            End If
        Next
    End Sub
    ''' <summary>
    ''' Makes the orientation and paper-size combos match the selected object, with index 1 meaning
    ''' landscape and 0 portrait. GuiUpdating stays set until the Finally block, including on the
    ''' early Exit Sub, so the orientation handler triggered here skips storing settings and
    ''' re-previewing. A selected print object is required.
    ''' </summary>
    Private Sub ConformGuiToSelectedView()
        GuiUpdating = True
        Try
            Dim printwhat As String = ComboBoxPrintWhat.SelectedItem.ToString()
            If PrintObjects.ContainsKey(printwhat) Then
                Dim Printobject As PrintObject = PrintObjects(printwhat)
                If Printobject.Gantt IsNot Nothing Then
                    ComboBoxOrientation.SelectedIndex = If(Printobject.Gantt.Printing.PrintPageSettings.Landscape, 1, 0)
                    For Each PaperSize As SpreadsheetGear.PaperSize In PaperSizesReduced.Keys
                        ' A paper size is selected only when the combo lists it. An unlisted size
                        ' leaves the previous selection in place.
                        If PaperSize = Printobject.Gantt.Printing.PrintPageSettings.PaperSize.Kind AndAlso ComboBoxPageSize.Items.Contains(PaperSize.ToString()) Then
                            ComboBoxPageSize.SelectedItem = PaperSize.ToString()
                        End If
                    Next
                    Exit Sub
                End If
                Dim ws As IWorksheet = Printobject.WorkSheet
                If ws IsNot Nothing Then
                    ComboBoxOrientation.SelectedIndex = If(ws.PageSetup.Orientation = PageOrientation.Landscape, 1, 0)
                    For Each PaperSize As SpreadsheetGear.PaperSize In PaperSizesReduced.Keys
                        If PaperSize = ws.PageSetup.PaperSize AndAlso ComboBoxPageSize.Items.Contains(PaperSize.ToString()) Then
                            ComboBoxPageSize.SelectedItem = PaperSize.ToString()
                        End If
                    Next

                End If
            End If
        Finally
            GuiUpdating = False
        End Try
    End Sub
    ''' <summary>
    ''' Applies the chosen orientation to the Gantt or the worksheet, by checking whether the item
    ''' text contains the landscape resource string. When the user made the change, rather than
    ''' ConformGuiToSelectedView, it also stores the new orientation through the callbacks and
    ''' restarts the preview.
    ''' </summary>
    Private Sub ComboBoxOrientation_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxOrientation.SelectedValueChanged
        If ComboBoxPrintWhat.SelectedItem Is Nothing Then Exit Sub
        Dim printwhat As String = ComboBoxPrintWhat.SelectedItem.ToString()
        If PrintObjects.ContainsKey(printwhat) Then
            Dim PrintObject As PrintObject = PrintObjects(printwhat)
            If PrintObject.Gantt IsNot Nothing Then
                ' The Gantt orientation is set even while GuiUpdating is on. At that time it
                ' equals the value just read from the Gantt, so nothing changes.
                PrintObject.Gantt.Printing.PrintPageSettings.Landscape = ComboBoxOrientation.SelectedItem.ToString.Contains(My.Resources.OrientationLandscape)
                If Not GuiUpdating Then
                    ' Clearing the document before PreviewHandling keeps the preview from showing
                    ' pages in the old orientation.
                    PrintPreviewControl.Document = Nothing
                    ' There is only one page setting object in case of gantt printing
                    If PrintObject.StorePageSettingsCallBack IsNot Nothing AndAlso PrintObject.GetPageSettingsCallBack IsNot Nothing Then
                        ' Settings are stored only when both callbacks exist. Otherwise the change
                        ' lives only in the Gantt's settings.
                        If PrintObject.PageSettings Is Nothing Then PrintObject.PageSettings = PrintObject.GetPageSettingsCallBack(PrintObject.WorkSheet)
                        PrintObject.PageSettings.Landscape = PrintObject.Gantt.Printing.PrintPageSettings.Landscape
                        PrintObject.StorePageSettingsCallBack(PrintObject.WorkSheet, PrintObject.PageSettings)
                    End If
                    PreviewHandling()
                End If
            ElseIf PrintObject.WorkSheet IsNot Nothing Then
                Dim PageSetup As IPageSetup = PrintObject.WorkSheet.PageSetup
                If ComboBoxOrientation.SelectedItem.ToString.Contains(My.Resources.OrientationLandscape) Then
                    ' The worksheet's PageSetup is changed directly, so the orientation holds for
                    ' documents built from this sheet until it is changed again.
                    PageSetup.Orientation = PageOrientation.Landscape
                Else
                    PageSetup.Orientation = PageOrientation.Portrait
                End If
                If Not GuiUpdating Then
                    If PrintObject.StorePageSettingsCallBack IsNot Nothing AndAlso PrintObject.GetPageSettingsCallBack IsNot Nothing Then
                        If PrintObject.PageSettings Is Nothing Then PrintObject.PageSettings = PrintObject.GetPageSettingsCallBack(PrintObject.WorkSheet)
                        PrintObject.PageSettings.Landscape = (PageSetup.Orientation = PageOrientation.Landscape)
                        PrintObject.StorePageSettingsCallBack(PrintObject.WorkSheet, PrintObject.PageSettings)
                    End If
                    PreviewHandling()
                End If
                PageSetup = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills ComboPrinter with the installed printers and preselects the system default. The
    ''' default's name comes from a new PrintDocument, which is then checked again through
    ''' IsDefaultPrinter. Any error is shown in a message box, and the list may be left partly
    ''' filled.
    ''' </summary>
    Private Sub LoadPrinters(ByVal installedPrinters As PrinterSettings.StringCollection)
        ComboPrinter.Items.Clear()
        Try
            Dim visualstyle As System.Windows.Forms.VisualStyles.VisualStyleState = Application.VisualStyleState
            Dim printDocument As New PrintDocument
            Dim defaultPrinter As String = printDocument.PrinterSettings.PrinterName ' Store the default printer
            ' The visual style state read before creating the PrintDocument is put back if it
            ' changed meanwhile.
            If Application.VisualStyleState <> visualstyle Then Application.VisualStyleState = visualstyle 'Restore the previous state
            Dim printer As String
            For Each printer In installedPrinters
                ComboPrinter.Items.Add(printer)
                If printer = defaultPrinter Then
                    If printDocument.PrinterSettings.IsDefaultPrinter Then ' Double check
                        ComboPrinter.SelectedItem = printer
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Prints the selected object to the chosen printer with the number of copies set in
    ''' NumericUpDownPrintCopies. Failures are reported in a message box, and the waiting bar is
    ''' always stopped.
    ''' </summary>
    Private Sub ButtonPrintout_Click(sender As Object, e As EventArgs) Handles ButtonPrintout.Click
        If ComboBoxPrintWhat.SelectedItem Is Nothing Then Exit Sub
        If ComboPrinter.SelectedItem Is Nothing Then
            QDAPI.Common.MsgBox(My.Resources.PleaseSelectPrinter, MsgBoxStyle.Exclamation, My.Resources.Warning, CType(0, MsgBoxResult))
            Exit Sub
        End If

        Dim printwhat As String = ComboBoxPrintWhat.SelectedItem.ToString()
        Dim PrintDocument As PrintDocument = Nothing
        If PrintObjects.ContainsKey(printwhat) Then
            Try
                clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.PreparePrintWait, 100, True, False)
                Dim Printobject As PrintObject = PrintObjects(printwhat)
                If Printobject.Gantt IsNot Nothing Then
                    ' AdaptGanttSettings sets the printer name on the Gantt document. If the
                    ' shared Printersettings already exists it is assigned next and takes its
                    ' place; otherwise the Gantt document's settings become the shared object.
                    AdaptGanttSettings(Printobject.Gantt)
                    PrintDocument = Printobject.Gantt.Printing.PrintDocument
                    If PrintDocument IsNot Nothing Then
                        If Printersettings IsNot Nothing Then
                            PrintDocument.PrinterSettings = Printersettings ' dit is ZEER belangrijk, voor doorwerking van eigenschappen
                        Else
                            Printersettings = PrintDocument.PrinterSettings
                            Printersettings.PrinterName = ComboPrinter.SelectedItem.ToString
                        End If
                        Printersettings.PrintRange = PrintRange.AllPages
                    End If
                Else
                    ' Unlike the preview, printing reuses a cached worksheet and calls the
                    ' callback only when none is cached.
                    If Printobject.WorkSheet Is Nothing AndAlso Printobject.GetWorksheetCallBack IsNot Nothing Then
                        Printobject.WorkSheet = Printobject.GetWorksheetCallBack(Printobject.Name, Printobject.PageSettings)
                    End If
                    If Printobject.WorkSheet IsNot Nothing Then
                        PrintDocument = Me.CreatePrintDocument(Printobject)
                    End If
                End If

                ' When there is nothing to print, the method returns quietly after moving focus
                ' away.
                If PrintDocument Is Nothing Then
                    Separator85.Focus()
                    Exit Sub
                End If

                ' Copies are set on the shared Printersettings, which CreatePrintDocument or the
                ' assignment above has attached to this document.
                Printersettings.Copies = CShort(NumericUpDownPrintCopies.Value)
                ' A plain StandardPrintController sends the pages without the status dialog that
                ' the default controller shows in an interactive session.
                PrintDocument.PrintController = New System.Drawing.Printing.StandardPrintController
                PrintDocument.Print()
            Catch ex As Exception
                QDAPI.Common.MsgBox(My.Resources.ErrorPrinting & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Finally
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
            End Try
            Separator85.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Only stores and returns _PrinterName. Preview and printing in this file take the printer
    ''' from ComboPrinter instead.
    ''' </summary>
    Public Property PrinterName As String Implements IMyWWMainform.PrinterName
        Get
            Return _PrinterName
        End Get
        Set(value As String)
            _PrinterName = value
        End Set
    End Property
    ''' <summary>
    ''' Does nothing until Printersettings exists, which happens once a preview has been prepared or
    ''' a document created. The dialog is opened from a 100 ms one-shot timer instead of directly
    ''' inside the click handler.
    ''' </summary>
    Private Sub PrinterProperties_Click(sender As Object, e As EventArgs) Handles PrinterProperties.Click
        If Printersettings Is Nothing Then Exit Sub
        If DelayTimerForPrinterProperties Is Nothing Then
            ' The timer does not exist, so create it
            DelayTimerForPrinterProperties = New Timer
            AddHandler DelayTimerForPrinterProperties.Tick, AddressOf DelayTimerForPrinterProperties_Tick
            DelayTimerForPrinterProperties.Interval = 100
            DelayTimerForPrinterProperties.Start()
        Else
            If Not DelayTimerForPrinterProperties.Enabled Then ' If the timer is enabled, then the end user is busy changing settings
                ' The timer exists, so change the interval (to delay the timer)
                DelayTimerForPrinterProperties.Interval = 100
                DelayTimerForPrinterProperties.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the native printer properties dialog for the shared Printersettings. The object's page
    ''' settings are pushed into the printer settings first, and they are read back and stored only
    ''' when the dialog returns True. With no page settings available, the user is asked to preview
    ''' first.
    ''' </summary>
    Private Sub DelayTimerForPrinterProperties_Tick()
        Try
            DelayTimerForPrinterProperties.Enabled = False
            If Printersettings Is Nothing Then Exit Sub
            Dim PrintPropertySheet As New PrintProperties
            Dim Ops As OurPageSettings = GetOurPageSettings()
            If Ops IsNot Nothing Then
                OurPageSettingsToPrintersettings(Ops)
                If PrintPropertySheet.OpenPrinterPropertiesDialog(Printersettings, Me.Handle) Then
                    PrinterSettingsToOurPageSettings(Ops)
                    StoreOurPageSettings(Ops)
                End If
            Else
                QDAPI.Common.MsgBox(My.Resources.PleasePreviewYourPage, MsgBoxStyle.Exclamation, My.Resources.PreviewYourPage, CType(0, MsgBoxResult))
            End If
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.ErrorPrinting & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
        End Try
    End Sub
    ''' <summary>
    ''' Points the Gantt document at the printer chosen in ComboPrinter and sets the Gantt's
    ''' ShowOptions to True.
    ''' </summary>
    Private Sub AdaptGanttSettings(ByVal Gantt As Gantt)
        Gantt.Printing.PrintDocument.PrinterSettings.PrinterName = ComboPrinter.SelectedItem.ToString()
        Gantt.Printing.ShowOptions = True
    End Sub
    ''' <summary>
    ''' Shows the Gantt print options dialog. When it returns True, the preview is cleared, and the
    ''' grid, multipage and overlap choices are copied into the object's PageSettings and stored
    ''' through the callbacks. The preview is then rebuilt.
    ''' </summary>
    Private Sub lblGanttSettings_Click(sender As Object, e As EventArgs) Handles lblGanttSettings.Click
        If ComboBoxPrintWhat.SelectedItem Is Nothing Then Exit Sub
        Dim printwhat As String = ComboBoxPrintWhat.SelectedItem.ToString()
        If PrintObjects.ContainsKey(printwhat) Then
            Dim Printobject As PrintObject = PrintObjects(printwhat)
            If Printobject.Gantt IsNot Nothing Then
                If Printobject.Gantt.Printing.ShowPrintOptionsDialog() AndAlso Not GuiUpdating Then
                    PrintPreviewControl.Document = Nothing
                    ' There is only one page setting object in case of gantt printing
                    If Printobject.StorePageSettingsCallBack IsNot Nothing AndAlso Printobject.GetPageSettingsCallBack IsNot Nothing Then
                        With Printobject.Gantt.Printing
                            If Printobject.PageSettings Is Nothing Then Printobject.PageSettings = Printobject.GetPageSettingsCallBack(Printobject.WorkSheet)
                            Printobject.PageSettings.IncludeGrid = .IncludeGrid
                            Printobject.PageSettings.MultiPage = .MultiPage
                            Printobject.PageSettings.OverlappingPixels = .OverlappingPixels
                            Printobject.StorePageSettingsCallBack(Printobject.WorkSheet, Printobject.PageSettings)
                        End With
                    End If
                    PreviewHandling()
                End If
            End If
        End If
    End Sub

#End Region

End Class
