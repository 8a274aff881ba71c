Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Excel add-in (035 ZenreNex) loaded as Excel loads it (as stubs/Office/Host does for the README's example): its
''' ThisAddIn is created with the application, its ribbon asked for, Startup and the ribbon's Load raised; the user's
''' clicks then run the ribbon's own handlers. Commands that need the estimate interface stop at its licence check.
''' </summary>
Public Class AddInTests

    Friend Shared Function RibbonControl(ribbon As RibbonBase, name As String) As RibbonControl
        Return ribbon.Tabs.SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Items).First(Function(c) c.Name = name)
    End Function

    Private Shared _excel As Excel.Application, _ribbon As RibbonBase

    ''' <summary>The ribbon of the add-in loaded into Excel: once, as Excel loads it (its Globals take one add-in).</summary>
    Friend Shared Function LoadedRibbon(ByRef excel As Excel.Application) As RibbonBase
        If _ribbon Is Nothing Then
            _excel = New Excel.Application()
            Dim addIn As New ZenreNex.ThisAddIn(_excel)
            _ribbon = addIn.GetRibbons().Single()
            addIn.OnStartup()
            _ribbon.OnLoad()
        End If
        excel = _excel
        Return _ribbon
    End Function

    <Fact>
    Public Sub TheRibbonMakesTheSelectedSheetThePricingTarget()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        CType(RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        CType(RibbonControl(ribbon, "btnTASKPANE"), RibbonButton).PerformClick()
        Assert.Contains(Application.OpenForms.Cast(Of Form)(), Function(f) f.Visible AndAlso f.Text = "Pricing tool")

        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Range("B3:E12").Select()
        ' "Define target": its first item makes the sheet of the selection the customer mapping (target) sheet
        Dim menu = CType(RibbonControl(ribbon, "mnuTARGETDEFINE"), RibbonMenu)
        menu.PerformItemsLoading()
        CType(menu.Items(0), RibbonButton).PerformClick()

        Assert.Equal(ZenreNex.Global.gvCUSTOMER_MAPPING, sheet.Name)
        Assert.Equal(sheet.Name & "!$A$1", ZenreNex.Global.ParameterGetAsString(ZenreNex.Global.QDVXLS_ParamCustomerStartingPosition))
    End Sub

    <Fact>
    Public Sub TheStylesGalleryDrawsTheWorkbooksStylesAndGivesThePickedOneToTheSelection()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        book.Styles.Add("Total").Interior.Color = &HCCFFFF
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Range("B2:C3").Select()
        ' the gallery opened (its items drawn from the styles), its second item picked
        Dim gallery = CType(RibbonControl(ribbon, "galSTYLES"), RibbonGallery)
        gallery.PerformClick(1)

        Assert.Equal({"Normal", "Total"}, gallery.Items.Select(Function(i) CStr(i.Tag)))
        Assert.Equal(&HFFFFCC, CType(gallery.Items(1).Image, Drawing.Bitmap).GetPixel(160, 40).ToArgb() And &HFFFFFF)
        Assert.Equal("Total", excel.Selection.Style.Name)
    End Sub

End Class
