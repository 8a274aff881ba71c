' Handles the print panel's page setup, paper sizes and the version and progress badges on the
' ribbon. The item chosen in ComboBoxPrintWhat is the key into PrintObjects, and each print object
' is handled either as a Gantt chart or as a worksheet. GetOurPageSettings reads settings from the
' print object's cache or its callback. PageSetup_Click edits them through the Gantt's own dialog
' or frmPageSettings, and StoreOurPageSettings writes them back, then refreshes the GUI and the
' preview. PaperSizesReduced maps SpreadsheetGear paper sizes to printing paper sizes and is
' rebuilt by InitPaperSizes for each printer; the page-size combo lists its keys by name and is
' matched back to them by that name.
Imports Elegant.Ui.MainForm
Imports System.Drawing.Printing
Imports SpreadsheetGear
Imports System.ComponentModel

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements Elegant.Ui.QDV.IProgressStatus
    Implements QDAPI.ImacrosMDIMenus
    Implements QDAPI.IGuiInterface
    Implements LorsaTro.Common.IMyWWMainform

    'Of Printobjects Key is the name not the caption 

#Region "GUI Event Handling of Ribbon Bar"

    ''' <summary>
    ''' When GetOurPageSettings returns Nothing, the user is asked to preview first. That happens
    ''' when nothing is selected, the key is unknown, or the object has no cached settings and no
    ''' usable callback. A Gantt object copies orientation, paper kind and the four margins out of
    ''' its own setup dialog. A worksheet object edits the settings in frmPageSettings and stores
    ''' that same object only when the dialog returns OK.
    ''' </summary>
    Private Sub PageSetup_Click(sender As System.Object, e As System.EventArgs) Handles PageSetup.Click
        Dim OurPageSettings As QDV.OurPageSettings = GetOurPageSettings()
        If OurPageSettings IsNot Nothing Then
            '----- PageSettings available it is a Sheet
            If Me.ComboBoxPrintWhat.SelectedItem IsNot Nothing Then
                Dim strPrintWhat As String = Me.ComboBoxPrintWhat.SelectedItem.ToString()
                If Me.PrintObjects.ContainsKey(strPrintWhat) Then
                    Dim PrintObj As PrintObject = Me.PrintObjects(strPrintWhat)
                    If PrintObj.Gantt IsNot Nothing Then
                        PrintObj.Gantt.Printing.PrintPageSetup()
                        ' Drops the current preview document so an outdated render is not kept.
                        ' StoreOurPageSettings rebuilds the preview through PreviewHandling only
                        ' if the object has a store callback.
                        PrintPreviewControl.Document = Nothing
                        With PrintObj.Gantt.Printing.PrintPageSettings
                            OurPageSettings.Landscape = .Landscape
                            OurPageSettings.PaperSize = .PaperSize.Kind
                            OurPageSettings.LeftMargin = .Margins.Left
                            OurPageSettings.RightMargin = .Margins.Right
                            OurPageSettings.TopMargin = .Margins.Top
                            OurPageSettings.BottomMargin = .Margins.Bottom
                        End With
                        StoreOurPageSettings(OurPageSettings)
                    ElseIf PrintObj.WorkSheet IsNot Nothing Then
                        ' The last argument is the negation of AllowPathInHeaders, so the dialog
                        ' receives True when paths are not allowed in headers.
                        Using ofrmPageSettings As New Elegant.Ui.frmPageSettings(OurPageSettings, PaperSizesReduced, Not PrintObj.AllowPathInHeaders)
                            If ofrmPageSettings.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                StoreOurPageSettings(OurPageSettings)
                            End If
                        End Using
                    End If
                End If
            End If
        Else
            QDAPI.Common.MsgBox(My.Resources.PleasePreviewYourPage, MsgBoxStyle.Exclamation, My.Resources.PreviewYourPage, CType(0, MsgBoxResult))
        End If
    End Sub
    ''' <summary>
    ''' Resolves page settings in a fixed order. The cached PageSettings on the print object comes
    ''' first. For a Gantt, AdaptGanttSettings runs and then the get callback is asked. For a
    ''' worksheet, the callback is asked only when both the sheet and the callback exist. Every
    ''' other case falls through to Nothing, which callers treat as "no settings available".
    ''' </summary>
    Private Function GetOurPageSettings() As Elegant.Ui.QDV.OurPageSettings
        If Me.ComboBoxPrintWhat.SelectedItem IsNot Nothing Then
            Dim strPrintWhat As String = Me.ComboBoxPrintWhat.SelectedItem.ToString()
            If Me.PrintObjects.ContainsKey(strPrintWhat) Then
                Dim PrintObj As PrintObject = Me.PrintObjects(strPrintWhat)
                If PrintObj.PageSettings IsNot Nothing Then
                    Return PrintObj.PageSettings
                ElseIf PrintObj.Gantt IsNot Nothing Then
                    AdaptGanttSettings(PrintObj.Gantt)
                    If PrintObj.GetPageSettingsCallBack IsNot Nothing Then
                        Return PrintObj.GetPageSettingsCallBack(PrintObj.WorkSheet)
                    End If
                ElseIf PrintObj.WorkSheet IsNot Nothing AndAlso PrintObj.GetPageSettingsCallBack IsNot Nothing Then
                    Return PrintObj.GetPageSettingsCallBack(PrintObj.WorkSheet)
                End If
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Always caches the settings on the print object first, so the next GetOurPageSettings returns
    ''' this object without calling any callback.
    ''' </summary>
    Private Sub StoreOurPageSettings(PageSettings As Elegant.Ui.QDV.OurPageSettings)
        If Me.ComboBoxPrintWhat.SelectedItem IsNot Nothing Then
            Dim strPrintWhat As String = Me.ComboBoxPrintWhat.SelectedItem.ToString()
            If Me.PrintObjects.ContainsKey(strPrintWhat) Then
                Dim PrintObj As PrintObject = Me.PrintObjects(strPrintWhat)
                PrintObj.PageSettings = PageSettings
                ' For a Gantt, persisting, GUI conformance and preview refresh happen only when a
                ' store callback exists. Otherwise the settings are only cached.
                If PrintObj.Gantt IsNot Nothing Then
                    PrintPreviewControl.Document = Nothing
                    If PrintObj.StorePageSettingsCallBack IsNot Nothing Then
                        Dim PrintPageSetting As System.Drawing.Printing.PageSettings = PrintObj.Gantt.Printing.PrintPageSettings
                        PrintObj.StorePageSettingsCallBack(PrintObj.WorkSheet, PageSettings)
                        ConformGuiToSelectedView()
                        PreviewHandling()
                    End If
                ElseIf PrintObj.WorkSheet IsNot Nothing Then
                    ' Without a store callback, a worksheet gets the settings applied directly
                    ' through SetPageSettings with an empty second argument. The GUI and preview
                    ' are refreshed in either case.
                    If PrintObj.StorePageSettingsCallBack IsNot Nothing Then
                        PrintObj.StorePageSettingsCallBack(PrintObj.WorkSheet, PageSettings)
                    Else
                        PageSettings.SetPageSettings(PrintObj.WorkSheet, "")
                    End If
                    ConformGuiToSelectedView()
                    PreviewHandling()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the copy count and orientation into the shared Printersettings. Convert.ToInt16
    ''' throws an OverflowException above 32767 copies. The paper size is found by scanning
    ''' PaperSizesReduced for the matching key; when no key matches, the printer's current paper
    ''' size is left as it was.
    ''' </summary>
    Private Sub OurPageSettingsToPrintersettings(PageSettings As Elegant.Ui.QDV.OurPageSettings)
        Me.Printersettings.Copies = System.Convert.ToInt16(Me.NumericUpDownPrintCopies.Value)
        Me.Printersettings.DefaultPageSettings.Landscape = PageSettings.Landscape
        For Each ppPaperSize As SpreadsheetGear.PaperSize In Me.PaperSizesReduced.Keys
            If ppPaperSize = PageSettings.PaperSize Then
                Me.Printersettings.DefaultPageSettings.PaperSize = PaperSizesReduced(ppPaperSize)
            End If
        Next ppPaperSize
    End Sub

    ''' <summary>
    ''' Reverse of OurPageSettingsToPrintersettings. It matches printer paper to the reduced list by
    ''' PaperKind rather than by name. Copies and orientation are always taken over. A warning
    ''' appears only when the printer's paper kind is absent from the list, and then
    ''' PageSettings.PaperSize keeps its old value.
    ''' </summary>
    Private Sub PrinterSettingsToOurPageSettings(ByVal PageSettings As Elegant.Ui.QDV.OurPageSettings)
        Me.NumericUpDownPrintCopies.Value = Me.Printersettings.Copies
        PageSettings.Landscape = Me.Printersettings.DefaultPageSettings.Landscape
        Dim bFound As Boolean = False
        For Each ppPaperSize As SpreadsheetGear.PaperSize In Me.PaperSizesReduced.Keys
            If Me.PaperSizesReduced(ppPaperSize).Kind = Me.Printersettings.DefaultPageSettings.PaperSize.Kind Then
                PageSettings.PaperSize = Me.Printersettings.DefaultPageSettings.PaperSize.Kind
                bFound = True
            End If
        Next
        If bFound = False Then
            QDAPI.Common.MsgBox(My.Resources.SelectedPaperSize, MsgBoxStyle.Exclamation, My.Resources.WarningX, CType(0, MsgBoxResult))
        End If

    End Sub

    Private Sub InitPaperSizes(installedPrinters As System.Drawing.Printing.PrinterSettings.StringCollection)
        '----- Intialisation of Set of Paper Sizes to show in the Looup list box
        '----- New default Style not existing on Win Server 2008 R2, to load this panel use This type of coding:
        '----- Otherwise the cached value stays and always loads the old design
        Dim VisualStyleState As System.Windows.Forms.VisualStyles.VisualStyleState = Application.VisualStyleState
        Try
            Dim defaultPaperKind As SpreadsheetGear.PaperSize
            Dim selectedPaperSize As String
            Dim printer As String
            '----- Look if The Selected Printer Exists in The Installed Printers
            If IsNothing(Me.ComboPrinter.SelectedItem) Then
                Exit Sub
            End If

            ' An empty printer name, or one not found among the installed printers, leaves the
            ' page-size combo and PaperSizesReduced unchanged.
            If Me.ComboPrinter.SelectedItem.ToString <> "" Then
                For Each printer In installedPrinters
                    If (Me.ComboPrinter.SelectedItem.ToString() = printer) Then
                        ' Captured before Items.Clear, which discards the current selection, so
                        ' the same size name can be reselected on the new printer.
                        selectedPaperSize = ""
                        If Me.ComboBoxPageSize.SelectedItem IsNot Nothing Then
                            selectedPaperSize = Me.ComboBoxPageSize.SelectedItem.ToString()
                        End If
                        '----- Get our papersizes from our centralized printer capabilities cache (to avoid calling several times API very slow):
                        Me.PaperSizesReduced = LorsaTro.Common.PrinterCache.GetPaperSizesReduced(printer)
                        '----- Add the paper sizes to the combobox:
                        Me.ComboBoxPageSize.Items.Clear()
                        For Each ppPaperSize As SpreadsheetGear.PaperSize In Me.PaperSizesReduced.Keys
                            Me.ComboBoxPageSize.Items.Add(ppPaperSize.ToString())
                        Next
                        Dim bFound As Boolean = False
                        ' A matching name is reselected and the method leaves at once, so the
                        ' printer-default fallback below runs only when no name matched. For
                        ' example, if A4 was selected and the new printer offers A4, A4 stays. If
                        ' it lacks A4, the printer's default kind is selected, provided that kind
                        ' is in the reduced list; otherwise nothing is selected.
                        For Each ppPaperSize As SpreadsheetGear.PaperSize In Me.PaperSizesReduced.Keys
                            If ppPaperSize.ToString() = selectedPaperSize Then
                                Me.ComboBoxPageSize.SelectedItem = selectedPaperSize
                                bFound = True
                                Exit Sub
                            End If
                        Next
                        If Not bFound Then
                            '----- Check if the default paper size is on the lookup list of paper sizes:
                            defaultPaperKind = LorsaTro.Common.PrinterCache.GetDefaultPaperKind(printer)
                            If Me.PaperSizesReduced.ContainsKey(defaultPaperKind) Then
                                Me.ComboBoxPageSize.SelectedItem = defaultPaperKind.ToString()
                            End If
                        End If
                        Exit Sub
                    End If
                Next
            End If
        Catch ex As Exception
            ' The message carries the exception text followed by its stack trace, and the method
            ' then continues to Finally.
            QDAPI.Common.MsgBox("Error in InitPaperSizes: " + ex.Message + ex.StackTrace, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
        Finally
            ' Restores the visual style state saved on entry, on every exit path, including the
            ' early Exit Sub returns and exceptions.
            If System.Windows.Forms.Application.VisualStyleState <> VisualStyleState Then
                System.Windows.Forms.Application.VisualStyleState = VisualStyleState
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies the newly chosen page size to the selected print object. While GuiUpdating is set,
    ''' only the paper size itself is changed, with no persisting or preview refresh, so
    ''' programmatic combo changes do not store settings. Both branches fill PrintObj.PageSettings
    ''' from the get callback only when it is still empty. After that, only the paper size is
    ''' overwritten before the store callback runs, so the other fields keep the callback's values.
    ''' </summary>
    Private Sub ComboBoxPageSize_SelectedValueChanged(sender As System.Object, e As System.EventArgs) Handles ComboBoxPageSize.SelectedValueChanged
        If Me.ComboBoxPrintWhat.SelectedItem Is Nothing Then Exit Sub
        Dim selectedObject As String = Me.ComboBoxPrintWhat.SelectedItem.ToString()
        If Not Me.PrintObjects.ContainsKey(selectedObject) Then Exit Sub
        Dim PrintObj As PrintObject = Me.PrintObjects(selectedObject)
        ' The Gantt path matches the combo text against key names and hands the mapped printing
        ' PaperSize to the Gantt. The value stored back is that size's Kind.
        If PrintObj.Gantt IsNot Nothing Then
            '----- Use Gantt Manager
            For Each paperSize As SpreadsheetGear.PaperSize In Me.PaperSizesReduced.Keys
                If paperSize.ToString() = Me.ComboBoxPageSize.SelectedItem.ToString() Then
                    PrintObj.Gantt.Printing.PrintPageSettings.PaperSize = PaperSizesReduced(paperSize)
                    If Not GuiUpdating Then
                        PrintPreviewControl.Document = Nothing
                        If PrintObj.StorePageSettingsCallBack IsNot Nothing AndAlso PrintObj.GetPageSettingsCallBack IsNot Nothing Then
                            If PrintObj.PageSettings Is Nothing Then
                                PrintObj.PageSettings = PrintObj.GetPageSettingsCallBack(PrintObj.WorkSheet)
                            End If
                            PrintObj.PageSettings.PaperSize = PrintObj.Gantt.Printing.PrintPageSettings.PaperSize.Kind
                            PrintObj.StorePageSettingsCallBack(PrintObj.WorkSheet, PrintObj.PageSettings)
                        End If
                        PreviewHandling()
                    End If
                End If
            Next
        ElseIf PrintObj.WorkSheet IsNot Nothing Then
            ' The worksheet path writes the SpreadsheetGear paper size straight into the sheet's
            ' PageSetup.
            Dim PageSetup As SpreadsheetGear.IPageSetup = PrintObj.WorkSheet.PageSetup
            Dim Found As Boolean = False
            For Each Papersize As SpreadsheetGear.PaperSize In Me.PaperSizesReduced.Keys
                If Papersize.ToString() = Me.ComboBoxPageSize.SelectedItem.ToString() Then
                    PageSetup.PaperSize = Papersize
                    Found = True
                End If
            Next
            ' If the combo text matches no key, the sheet's paper size is set to the enum's zero
            ' value instead of keeping the previous size.
            If Not Found Then PageSetup.PaperSize = CType(0, SpreadsheetGear.PaperSize)
            If Not GuiUpdating Then
                ' The GUI is conformed before the settings are persisted and the preview is
                ' regenerated.
                ConformGuiToSelectedView()
                If PrintObj.StorePageSettingsCallBack IsNot Nothing AndAlso PrintObj.GetPageSettingsCallBack IsNot Nothing Then
                    If PrintObj.PageSettings Is Nothing Then
                        PrintObj.PageSettings = PrintObj.GetPageSettingsCallBack(PrintObj.WorkSheet)
                    End If
                    PrintObj.PageSettings.PaperSize = PageSetup.PaperSize
                    PrintObj.StorePageSettingsCallBack(PrintObj.WorkSheet, PrintObj.PageSettings)
                End If
                PreviewHandling()
            End If
            PageSetup = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Printersettings can still be Nothing before the first preview; GetPrintPreviewDocument
    ''' creates it from a Gantt document. In that case only the paper list is rebuilt for the new
    ''' printer.
    ''' </summary>
    Private Sub ComboPrinter_SelectedValueChanged(sender As System.Object, e As System.EventArgs) Handles ComboPrinter.SelectedValueChanged
        If Me.Printersettings IsNot Nothing Then
            Me.Printersettings.PrinterName = Me.ComboPrinter.SelectedItem.ToString()
        End If
        InitPaperSizes(_installedPrinters)
    End Sub

    ''' <summary>
    ''' Clearing first keeps repeated calls from duplicating entries. Index 0 is always portrait and
    ''' index 1 landscape.
    ''' </summary>
    Public Sub CompleteListPrintMenu() Implements QDAPI.ImacrosMDIMenus.CompleteListPrintMenu
        '----- Called by the QDASelection Manager when a ListPrintObject or TableManager Is Created
        Me.ComboBoxOrientation.Items.Clear()
        Me.ComboBoxOrientation.Items.AddRange(New Object() {My.Resources.OrientationPortrait,
                                             My.Resources.OrientationLandscape})
    End Sub

    ''' <summary>
    ''' Builds the document shown in the print preview. The waiting bar started here is stopped in
    ''' Finally on every exit, including the early Return Nothing for an unknown key.
    ''' </summary>
    Friend Function GetPrintPreviewDocument() As System.Drawing.Printing.PrintDocument
#Region "Regenerate the Print Preview"
        Try
            QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.PreparePrintWait, 100, True, False)
            Dim selectedObject As String = Me.ComboBoxPrintWhat.SelectedItem.ToString()
            If Not Me.PrintObjects.ContainsKey(selectedObject) Then
                Return Nothing
            End If
            Dim PrintObj As PrintObject = Me.PrintObjects(selectedObject)
            Dim printdocument1 As System.Drawing.Printing.PrintDocument = Nothing
            If PrintObj.Gantt IsNot Nothing Then
                ConfigureGanttPrintSettings(PrintObj)
                printdocument1 = PrintObj.Gantt.Printing.PrintDocument
                If printdocument1 IsNot Nothing Then
                    ' The first Gantt preview adopts the document's printer settings as the form's
                    ' Printersettings and names the selected printer. Later previews impose the
                    ' form's settings on the document, so printer and copy choices carry over
                    ' between print objects.
                    If Printersettings IsNot Nothing Then
                        printdocument1.PrinterSettings = Printersettings
                    Else
                        Printersettings = printdocument1.PrinterSettings
                        Printersettings.PrinterName = Me.ComboPrinter.SelectedItem.ToString()
                    End If
                    ' The range is reset to all pages on every regeneration, so a range picked
                    ' earlier does not carry into the next preview.
                    Printersettings.PrintRange = PrintRange.AllPages
                End If
                ConformGuiToSelectedView()
            Else
                ' Non-Gantt objects get a fresh worksheet from the callback, passing the object's
                ' name and cached page settings. A print object that holds a Workbook yields
                ' Nothing; otherwise CreatePrintDocument builds the document.
                If PrintObj.GetWorksheetCallBack IsNot Nothing Then
                    PrintObj.WorkSheet = PrintObj.GetWorksheetCallBack(PrintObj.Name, PrintObj.PageSettings)
                End If
                If PrintObj.Workbook IsNot Nothing Then
                    printdocument1 = Nothing
                Else
                    printdocument1 = CreatePrintDocument(PrintObj)
                End If
                ConformGuiToSelectedView()
            End If
            Return printdocument1
#End Region
        Finally
            QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
        End Try

    End Function
    ''' <summary>
    ''' The on-demand flag is written to the estimate only when the on-demand checkbox is enabled.
    ''' Turning on-demand off regenerates the preview immediately. Turning it on leaves the current
    ''' preview untouched.
    ''' </summary>
    Friend Sub PrintPreviewOnDemand(OnDemand As Boolean)
        Dim selectedObject As String = Me.ComboBoxPrintWhat.SelectedItem.ToString()
        If Not Me.PrintObjects.ContainsKey(selectedObject) Then
            Exit Sub
        End If
        Dim PrintObj As PrintObject = Me.PrintObjects(selectedObject)
        If PrintObj.estimate IsNot Nothing AndAlso PrintPreviewControl.chkOnDemand.Enabled Then
            PrintObj.estimate.PrintPreviewOnDemand = OnDemand
        End If
        If Not OnDemand Then
            PreviewHandling()
        End If
    End Sub

#End Region

#Region "Properties"

#End Region

#Region "Background Worker"
    Private WithEvents bgworker As System.ComponentModel.BackgroundWorker


#End Region
    Public Property Version As LorsaTro.Common.LicenseVersion.QDV7Versions Implements LorsaTro.Common.IMyWWMainform.Version
        Get
            Return _Version
        End Get
        Set(value As LorsaTro.Common.LicenseVersion.QDV7Versions)
            _Version = value
        End Set
    End Property

    Public ReadOnly Property IsActive As Boolean Implements QDAPI.ImacrosMDIMenus.IsActive
        Get
            Return _IsActive
        End Get
    End Property


    Private WithEvents _SlaveAPP As System.Diagnostics.Process
    ''' <summary>
    ''' Holds whatever object the caller assigns, untyped, and returns it unchanged.
    ''' </summary>
    Public Property MacroEditorConnector As Object Implements QDAPI.IGuiInterface.MacroEditorConnector
        Get
            Return _MacroEditorConnector
        End Get
        Set(value As Object)
            _MacroEditorConnector = value
        End Set
    End Property

#Region "Publicly callable sub and functions"

    ''' <summary>
    ''' The unlock toggle is hidden and disabled only when the create-for-parent button is enabled
    ''' and Transparency is False. Every other combination shows and enables it. Because And does
    ''' not short-circuit, both operands are evaluated.
    ''' </summary>
    Public Sub UpdateTglUnlockForParent(Transparency As Boolean) Implements QDAPI.ImacrosMDIMenus.UpdateTglUnlockForParent
        If Me.ButtonCreateFileForParent.Enabled = True And Transparency = False Then
            TglUnlockFileForParent.Visible = False
            ToggleUnlockFileForParent.Enabled = False
        Else
            TglUnlockFileForParent.Visible = True
            ToggleUnlockFileForParent.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Shows up to two letter badges and two digit badges. BtnVersion always takes the last
    ''' character of letter, and Btn2Version takes the first when the string is longer than one. For
    ''' "AB", BtnVersion shows B and Btn2Version shows A; for "ABC" the middle C is not shown.
    ''' Progress works the same way with digits: 47 shows 7 and 4, 123 shows 3 and 1, and 0 hides
    ''' both.
    ''' </summary>
    Public Sub UpdateBtnVersion(letter As String, Progress As Integer, Optional Freeze As Boolean = False) Implements QDAPI.ImacrosMDIMenus.UpdateBtnVersion
        BtnFreeze.Visible = Freeze
        If letter = "" Then
            Me.BtnVersion.Visible = False
            Me.Btn2Version.Visible = False
        Else
            Me.BtnVersion.Visible = True
            Me.Btn2Version.Visible = False
            Me.BtnVersion.DefaultSmallImage = ReturnIcon(Microsoft.VisualBasic.Right(letter, 1))
            If Microsoft.VisualBasic.Len(letter) > 1 Then
                Me.Btn2Version.Visible = True
                Me.Btn2Version.DefaultSmallImage = ReturnIcon(Microsoft.VisualBasic.Left(letter, 1))
            End If
        End If
        If Progress = 0 Then
            Me.btnProgress.Visible = False
            Me.btn2Progress.Visible = False
        Else
            Me.btnProgress.Visible = True
            Me.btn2Progress.Visible = False

            Me.btnProgress.DefaultSmallImage = ReturnIconNumber(CInt(Microsoft.VisualBasic.Right(Progress.ToString, 1)))
            If Progress > 9 Then
                Me.btn2Progress.Visible = True
                Me.btn2Progress.DefaultSmallImage = ReturnIconNumber(CInt(Microsoft.VisualBasic.Left(Progress.ToString, 1)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares against uppercase A to Z exactly. Anything else, such as a lowercase letter, a
    ''' digit or an empty string, falls back to the A icon set at the start. At most one of the
    ''' independent tests can match.
    ''' </summary>
    Public Function ReturnIcon(Letter As String) As Image
        Dim icon As Image = My.Resources.Letter_A_violet_icon
        If Letter = "A" Then
            icon = My.Resources.Letter_A_violet_icon
        End If
        If Letter = "B" Then icon = My.Resources.Letter_B_violet_icon
        If Letter = "C" Then icon = My.Resources.Letter_C_violet_icon
        If Letter = "D" Then icon = My.Resources.Letter_D_violet_icon
        If Letter = "E" Then icon = My.Resources.Letter_E_violet_icon
        If Letter = "F" Then icon = My.Resources.Letter_F_violet_icon
        If Letter = "G" Then icon = My.Resources.Letter_G_violet_icon
        If Letter = "H" Then icon = My.Resources.Letter_H_violet_icon
        If Letter = "I" Then icon = My.Resources.Letter_I_violet_icon
        If Letter = "J" Then icon = My.Resources.Letter_J_violet_icon
        If Letter = "K" Then icon = My.Resources.Letter_K_violet_icon
        If Letter = "L" Then icon = My.Resources.Letter_L_violet_icon
        If Letter = "M" Then icon = My.Resources.Letter_M_violet_icon
        If Letter = "N" Then icon = My.Resources.Letter_N_violet_icon
        If Letter = "O" Then icon = My.Resources.Letter_O_violet_icon
        If Letter = "P" Then icon = My.Resources.Letter_P_violet_icon
        If Letter = "Q" Then icon = My.Resources.Letter_Q_violet_icon
        If Letter = "R" Then icon = My.Resources.Letter_R_violet_icon
        If Letter = "S" Then icon = My.Resources.Letter_S_violet_icon
        If Letter = "T" Then icon = My.Resources.Letter_T_violet_icon
        If Letter = "U" Then icon = My.Resources.Letter_U_violet_icon
        If Letter = "V" Then icon = My.Resources.Letter_V_violet_icon
        If Letter = "W" Then icon = My.Resources.Letter_W_violet_icon
        If Letter = "X" Then icon = My.Resources.Letter_X_violet_icon
        If Letter = "Y" Then icon = My.Resources.Letter_Y_violet_icon
        If Letter = "Z" Then icon = My.Resources.Letter_Z_violet_icon
        Return icon

    End Function
    ''' <summary>
    ''' Maps 0 through 9 to their digit images. Any other number falls back to the letter A icon.
    ''' </summary>
    Public Function ReturnIconNumber(Number As Integer) As Image
        Dim icon As Image = My.Resources.Letter_A_violet_icon
        If Number = 0 Then
            icon = My.Resources._0_16x16
        End If
        If Number = 1 Then
            icon = My.Resources._1_16x16
        End If
        If Number = 2 Then
            icon = My.Resources._2_16x16
        End If
        If Number = 3 Then
            icon = My.Resources._3_16x16
        End If
        If Number = 4 Then
            icon = My.Resources._4_16x16
        End If
        If Number = 5 Then
            icon = My.Resources._5_16x16
        End If
        If Number = 6 Then
            icon = My.Resources._6_16x16
        End If
        If Number = 7 Then
            icon = My.Resources._7_16x16
        End If
        If Number = 8 Then
            icon = My.Resources._8_16x16
        End If
        If Number = 9 Then
            icon = My.Resources._9_16x16
        End If
        Return icon

    End Function

#End Region


End Class
