' Drives the add-in through its ribbon in a running Excel application, the way a user would, and
' checks what each command leaves behind in sheets, stored parameters, forms or the ribbon.
' LoadedRibbon builds the Excel application and add-in once and keeps them in shared fields, so
' every test works in the same Excel and ribbon and only adds a fresh workbook of its own.
' Controls are looked up by name with RibbonControl and clicked. Dialogs a click opens are handled
' by a callback given to EstimateWindowTests.AnswerDialogsSoon, which is started before the click
' and stopped after it. Texts gathers a form's visible wording for the assertions.
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Excel add-in (035 ZenreNex) loaded as Excel loads it (as stubs/Office/Host does for the README's example): its
''' ThisAddIn is created with the application, its ribbon asked for, Startup and the ribbon's Load raised; the user's
''' clicks then run the ribbon's own handlers. Commands that need the estimate interface stop at its licence check.
''' </summary>
Public Class AddInTests

    ''' <summary>
    ''' Walks every tab, then each of its groups, then each group's items, and returns the first
    ''' control with that name. Menu entries are not reached here; tests get them through the menu's
    ''' own Items. First throws when no control matches, so a renamed control fails the test at this
    ''' lookup.
    ''' </summary>
    Friend Shared Function RibbonControl(ribbon As RibbonBase, name As String) As RibbonControl
        Return ribbon.Tabs.SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Items).First(Function(c) c.Name = name)
    End Function

    ''' <summary>
    ''' Shared by every test in the class: one Excel application and one ribbon for the whole run.
    ''' </summary>
    Private Shared _excel As Excel.Application, _ribbon As RibbonBase

    ''' <summary>The ribbon of the add-in loaded into Excel: once, as Excel loads it (its Globals take one add-in).</summary>
    Friend Shared Function LoadedRibbon(ByRef excel As Excel.Application) As RibbonBase
        ' Only the first call builds anything. Later calls return the same Excel and ribbon, so
        ' workbooks and forms left by one test are still there in the next.
        If _ribbon Is Nothing Then
            _excel = New Excel.Application()
            Dim addIn As New ZenreNex.ThisAddIn(_excel)
            ' The add-in must give exactly one ribbon; Single throws otherwise.
            _ribbon = addIn.GetRibbons().Single()
            ' Startup runs after the ribbon has been asked for, and the ribbon's Load runs last.
            addIn.OnStartup()
            _ribbon.OnLoad()
        End If
        ' The cached application goes back through the ByRef argument even when nothing was built.
        excel = _excel
        Return _ribbon
    End Function

    <Fact>
    Public Sub TheRibbonMakesTheSelectedSheetThePricingTarget()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        ' Pricing is clicked before the task pane; the assertion then expects a visible form
        ' titled "Pricing tool".
        CType(RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        CType(RibbonControl(ribbon, "btnTASKPANE"), RibbonButton).PerformClick()
        Assert.Contains(Application.OpenForms.Cast(Of Form)(), Function(f) f.Visible AndAlso f.Text = "Pricing tool")

        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Range("B3:E12").Select()
        ' "Define target": its first item makes the sheet of the selection the customer mapping (target) sheet
        Dim menu = CType(RibbonControl(ribbon, "mnuTARGETDEFINE"), RibbonMenu)
        ' The menu's items are loaded before the first one is indexed and clicked.
        menu.PerformItemsLoading()
        CType(menu.Items(0), RibbonButton).PerformClick()

        Assert.Equal(ZenreNex.Global.gvCUSTOMER_MAPPING, sheet.Name)
        ' The stored starting position is the sheet name plus "!$A$1", for example "Sheet1!$A$1",
        ' even though B3:E12 was selected.
        Assert.Equal(sheet.Name & "!$A$1", ZenreNex.Global.ParameterGetAsString(ZenreNex.Global.QDVXLS_ParamCustomerStartingPosition))
    End Sub

    <Fact>
    Public Sub TheStylesGalleryDrawsTheWorkbooksStylesAndGivesThePickedOneToTheSelection()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        ' Excel's Color is red + green*256 + blue*65536, so &HCCFFFF means red FF, green FF, blue
        ' CC.
        book.Styles.Add("Total").Interior.Color = &HCCFFFF
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Range("B2:C3").Select()
        ' the gallery opened (its items drawn from the styles), its second item picked
        Dim gallery = CType(RibbonControl(ribbon, "galSTYLES"), RibbonGallery)
        ' Index 1 is the second item, which is "Total" after "Normal".
        gallery.PerformClick(1)

        Assert.Equal({"Normal", "Total"}, gallery.Items.Select(Function(i) CStr(i.Tag)))
        ' GDI+ ARGB puts red in the high byte, so the same colour reads &HFFFFCC once the alpha
        ' byte is masked off with &HFFFFFF.
        Assert.Equal(&HFFFFCC, CType(gallery.Items(1).Image, Drawing.Bitmap).GetPixel(160, 40).ToArgb() And &HFFFFFF)
        Assert.Equal("Total", excel.Selection.Style.Name)
    End Sub

    <Fact>
    Public Sub AFinalColumnIsChosenOnTheImportOfTheLinkedEstimateThenItIsUnlinked()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        ' An empty file is enough for the link; its path is typed into the file dialog that the
        ' link click opens.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "estimate.qdv")
        IO.File.WriteAllText(file, "")
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f) EstimateWindowTests.TypeFileName(f, file))
        CType(RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        CType(RibbonControl(ribbon, "btnLINKESTIMATE"), RibbonButton).PerformClick()
        t.Stop()
        ' what "Choose import" (behind the licence check) keeps: the columns of each basket and the number of values
        ZenreNex.Global.ParameterSet(ZenreNex.Global.QDVXLS_ParamQDVImportColumns, "{""WBS"":[""QTY"",""UNIT""]}")
        ' One value per row, so the wizard's grid is expected to have a single VALUE#1 column.
        ZenreNex.Global.ParameterSet(ZenreNex.Global.QDVXLS_ParamQDVNbValues, 1)
        Dim sheet As Excel.Worksheet = book.Worksheets(ZenreNex.Global.gvCUSTOMER_MAPPING)
        ' A row counts for the wizard when it has "T" in A. E feeds DESCRIPTION and F feeds
        ' VALUE#1, giving "Earthworks" and "12".
        sheet.Range("A1").Value = "T" : sheet.Range("E1").Value = "Earthworks" : sheet.Range("F1").Value = "12"
        sheet.Activate()

        Dim grid As DataGridView = Nothing, question As New List(Of String)
        t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                           ' The grid is captured from inside the dialog
                                                                           ' callback; it is read only after the watcher has
                                                                           ' stopped.
                                                                           grid = f.Controls.Find("dgMODEL", True).OfType(Of DataGridView).FirstOrDefault()
                                                                           Return False
                                                                       End Function)
        CType(RibbonControl(ribbon, "btnFINALCOLUMN"), RibbonButton).PerformClick()
        t.Stop()
        Assert.Equal({"Earthworks", "12"}, {grid.Rows(0).Cells("DESCRIPTION").Value, grid.Rows(0).Cells("VALUE#1").Value})

        ' Unlink asks first; the user agrees
        t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                           ' The confirmation's texts are collected before OK
                                                                           ' is set on it, so the assertion can check the
                                                                           ' question that was asked.
                                                                           question.AddRange(Texts(f))
                                                                           f.DialogResult = DialogResult.OK
                                                                           Return True
                                                                       End Function)
        CType(RibbonControl(ribbon, "btnUNLINK"), RibbonButton).PerformClick()
        t.Stop()
        Assert.Contains("Are you sure you want to unlink the estimate?", question)
        ' Once unlinked, linking is offered again.
        Assert.True(RibbonControl(ribbon, "btnLINKESTIMATE").Enabled)
    End Sub

    <Fact>
    Public Sub TheFinalColumnWizardListsEveryTypedRowOfTheCustomerMapping()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        CType(RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        ZenreNex.Global.ParameterSet(ZenreNex.Global.QDVXLS_ParamQDVImportColumns, "{""WBS"":[""QTY""]}")
        ZenreNex.Global.ParameterSet(ZenreNex.Global.QDVXLS_ParamQDVNbValues, 1)
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Name = ZenreNex.Global.gvCUSTOMER_MAPPING
        ' Sixty typed rows; the assertion reads index 59, so the wizard must list rows past any
        ' smaller page of rows.
        For row = 1 To 60
            sheet.Range("A" & row).Value = "T" : sheet.Range("E" & row).Value = "Line " & row
        Next
        sheet.Activate()

        Dim grid As DataGridView = Nothing
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                               grid = f.Controls.Find("dgMODEL", True).OfType(Of DataGridView).FirstOrDefault()
                                                                               Return False
                                                                           End Function)
        CType(RibbonControl(ribbon, "btnFINALCOLUMN"), RibbonButton).PerformClick()
        t.Stop()
        Assert.Equal("Line 60", grid.Rows(59).Cells("DESCRIPTION").Value)
    End Sub

    <Fact>
    Public Sub UnlinkingTheEstimateGivesExcelItsAlertsBack()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        excel.Workbooks.Add()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "estimate.qdv")
        IO.File.WriteAllText(file, "")
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f) EstimateWindowTests.TypeFileName(f, file))
        CType(RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        CType(RibbonControl(ribbon, "btnLINKESTIMATE"), RibbonButton).PerformClick()
        t.Stop()
        ' Alerts are switched on before unlinking; unlinking must leave them on.
        excel.DisplayAlerts = True

        t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                           f.DialogResult = DialogResult.OK
                                                                           Return True
                                                                       End Function)
        CType(RibbonControl(ribbon, "btnUNLINK"), RibbonButton).PerformClick()
        t.Stop()
        Assert.True(excel.DisplayAlerts)
    End Sub

    <Fact>
    Public Sub EstimateToCustomerAsksBeforeUsingAMappingSheetHoldingOneNumber()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        CType(RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Name = "MAPPING#1"
        ' A sheet named like a mapping whose only content is a number in A1.
        sheet.Range("A1").Value = 5

        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        CType(RibbonControl(ribbon, "btnQVV2CUST"), RibbonButton).PerformClick()
        t.Stop()
        ' The click must raise exactly one dialog before going on.
        Assert.Equal(1, shown.Count)
    End Sub

    <Fact>
    Public Sub TheRepartitionParametersAreSavedWhileNoColumnIsChosen()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        excel.Workbooks.Add()
        CType(RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        ' Re-evaluated on each call. Because the ribbon is shared, the pane may already be showing
        ' from an earlier test, and in that case it is not clicked open again.
        Dim shownPane = Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Pricing tool")
        If shownPane() Is Nothing Then CType(RibbonControl(ribbon, "btnTASKPANE"), RibbonButton).PerformClick()
        Dim pane = shownPane()
        Dim tabs = pane.Controls.Find("tabControl1", True).OfType(Of TabControl).Single()
        tabs.SelectedTab = tabs.TabPages.Cast(Of TabPage).Single(Function(p) p.Name = "tabREPARTPARAM")

        CType(pane.Controls.Find("btnREPARTPARAMSAVE", True).Single(), Button).PerformClick()
        CType(RibbonControl(ribbon, "btnTASKPANE"), RibbonButton).PerformClick()
        Dim saved = ZenreNex.Global.ParameterGetAsString(ZenreNex.Global.Repart_RepartParameter)
        ' With no column chosen, ComboChoice must be saved as an empty string, never as JSON null.
        Assert.Contains("""ComboChoice"":""""", saved)
        Assert.DoesNotContain("""ComboChoice"":null", saved)
    End Sub

    <Fact>
    Public Sub DispatchingATotalOverItsChildrenKeepsTheTotalWhenAChildIsASubtotal()
        Dim excel As Excel.Application = Nothing
        ' Only the loading matters here; the dispatch is called directly rather than through a
        ' ribbon control.
        LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Name = "MAPPING#1"
        ZenreNex.Global.ParameterSet(ZenreNex.Global.QDVXLS_ParamQDVC2CustomerInputRange, "$E$2:$E$7", 0)
        ' depths in B; E2 totals the depth-1 rows, E4 (depth 1) totals its own depth-2 rows
        sheet.Range("B2:B7").Value = New Object(,) {{0}, {1}, {1}, {2}, {2}, {1}}
        sheet.Range("E3:E7").Value = New Object(,) {{20}, {"=SUMIF(B5:B6,2,E5:E6)"}, {1}, {1}, {4}}
        ' E4 = E5+E6 = 2, so E2 = E3+E4+E7 = 20+2+4 = 26.
        sheet.Range("E2").Formula = "=SUMIF(B3:B7,1,E3:E7)"

        ' E2 is the total that DispatchValue spreads.
        excel.RightClick(sheet.Range("E2"))
        ZenreNex.PricingManagement.DispatchValue()

        ' The total stays 26 and each depth-1 child gets 26/3 ≈ 8.667. That includes E4, whose own
        ' depth-2 rows are subtotalled by its formula, and E2 still sums to 3 × 26/3 = 26.
        Assert.Equal(26.0, CDbl(sheet.Range("E2").Value2), 6)
        Assert.Equal(26.0 / 3, CDbl(sheet.Range("E4").Value2), 6)
    End Sub

    <Fact>
    Public Sub PercentValueOnACopiedMappingSheetSaysToSelectAMapping()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        ' The name is what Excel gives a copy of MAPPING#1; the percent command must refuse it
        ' with a message.
        sheet.Name = "MAPPING#1 (2)"
        sheet.Activate()

        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                           shown.AddRange(Texts(f))
                                                                           Return False
                                                                       End Function)
        CType(RibbonControl(ribbon, "btnPERCENTVALUE"), RibbonButton).PerformClick()
        t.Stop()
        Assert.Contains("You must generate or select a resulting mapping to continue.", shown)
    End Sub

    <Fact>
    Public Sub RefreshingATargetWithoutZonesGuessesItsItemAndDescriptionColumns()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        CType(RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        ' item, level (to be computed), description, value
        sheet.Range("A1:D3").Value = New Object(,) {{"1", Nothing, "Earthworks", 10}, {"1.1", Nothing, "Trench digging", 4}, {"1.2", Nothing, "Backfilling", 6}}
        sheet.Range("A1:D3").Select()
        Dim menu = CType(RibbonControl(ribbon, "mnuTARGETDEFINE"), RibbonMenu)
        menu.PerformItemsLoading()
        CType(menu.Items(0), RibbonButton).PerformClick()
        ' An empty origins object leaves the target with no zones, so the refresh has to guess the
        ' columns.
        ZenreNex.Global.ParameterSet(ZenreNex.Global.QDVXLS_ParamCustomerOrigins, "{}")

        CType(RibbonControl(ribbon, "btnCUSTREARRANGE"), RibbonButton).PerformClick()

        ' Guessed positions are zero-based: item in A → 0, level in B → 1, description in C → 2.
        Assert.Equal({0, 1, 2}, {ZenreNex.Global.QDVXLS_ParamCustomerPosItem, ZenreNex.Global.QDVXLS_ParamCustomerPosLevel, ZenreNex.Global.QDVXLS_ParamCustomerPosDescription}.Select(Function(p) CInt(ZenreNex.Global.ParameterGet(p))))
    End Sub

    Private Shared Function Texts(c As Control) As IEnumerable(Of String)
        ' Pre-order: the control's own text first, then each child's texts in Controls order, down
        ' through every level.
        Return {c.Text}.Concat(c.Controls.Cast(Of Control).SelectMany(AddressOf Texts))
    End Function

End Class
