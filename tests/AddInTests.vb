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

    <Fact>
    Public Sub TheRibbonMakesTheSelectedSheetThePricingTarget()
        Dim excel As New Excel.Application()
        Dim book = excel.Workbooks.Add()
        Dim addIn As New ZenreNex.ThisAddIn(excel)
        Dim ribbon = addIn.GetRibbons().Single()
        addIn.OnStartup()
        ribbon.OnLoad()
        Try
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
        Finally
            addIn.OnShutdown()
            addIn.Dispose()
        End Try
    End Sub

End Class
