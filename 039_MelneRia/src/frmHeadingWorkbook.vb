Imports System.IO
Imports SpreadsheetGear

''' <summary>
''' The variables workbook of a WBS item (branch heading or task). Its cells compute values; every
''' name of the workbook starting with WBV_ and referring to one cell writes a WBS variable of the
''' item, which then shows, in the variables list, the cell writing it. The global variables of
''' the estimate are names of the workbook, so its formulas can use them. The workbook can also be
''' edited in Excel and read back (ReimportFromExcel).
''' </summary>
Public Class frmHeadingWorkbook

    Private Const VariablePrefix As String = "WBV_"

    Private estimate As QDAPI.Estimate
    Private hexID As String
    Private mainForm As Elegant.Ui.MainForm

    ''' <summary>
    ''' True once OK has written the workbook and its variables.
    ''' </summary>
    Public changesMade As Boolean = False

    Public Sub New(estimate As QDAPI.Estimate, treeViewWBS As TreeView, imageListForTree As ImageList, hexID As String, mainForm As Elegant.Ui.MainForm)
        InitializeComponent()
        Me.estimate = estimate
        Me.hexID = hexID
        Me.mainForm = mainForm
        Me.Text = My.Resources.BoQXLS_VariablesWorkbook
        btnOK.Text = My.Resources.BUTTON_OK
        btnCancel.Text = My.Resources.BUTTON_CANCEL

        ' The tree of the WBS shows which item the workbook belongs to.
        If treeViewWBS IsNot Nothing Then
            tvWBS.ImageList = imageListForTree
            For Each node As TreeNode In treeViewWBS.Nodes
                tvWBS.Nodes.Add(CType(node.Clone(), TreeNode))
            Next
            Dim item As TreeNode = FindNode(tvWBS.Nodes)
            If item IsNot Nothing Then
                tvWBS.SelectedNode = item
                item.EnsureVisible()
                lblItem.Text = item.FullPath
            End If
        End If

        Dim blob As Byte() = estimate.GetWBSVariablesWorkbook(hexID)
        Dim book As IWorkbook
        If blob Is Nothing OrElse blob.Length = 0 Then
            book = Factory.GetWorkbook(System.Globalization.CultureInfo.CurrentCulture)
        Else
            book = Factory.GetWorkbookSet(System.Globalization.CultureInfo.CurrentCulture).Workbooks.OpenFromMemory(blob)
        End If
        ShowWorkbook(book)
    End Sub

    ''' <summary>
    ''' The node of the item: its Name, Tag or text holds the hex index of the item.
    ''' </summary>
    Private Function FindNode(nodes As TreeNodeCollection) As TreeNode
        For Each node As TreeNode In nodes
            If node.Name = hexID OrElse CStr(If(node.Tag, "")) = hexID Then Return node
            Dim found As TreeNode = FindNode(node.Nodes)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Sub ShowWorkbook(book As IWorkbook)
        estimate.FillWorkBookWithGlobalVariables(book)
        wbView.ActiveWorkbook = book
    End Sub

    ''' <summary>
    ''' Reads back the workbook edited in Excel.
    ''' </summary>
    Public Sub ReimportFromExcel(fileName As String)
        If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then Exit Sub
        Dim book As IWorkbook = Factory.GetWorkbookSet(System.Globalization.CultureInfo.CurrentCulture).Workbooks.OpenFromMemory(File.ReadAllBytes(fileName))
        ShowWorkbook(book)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            Dim book As IWorkbook = wbView.ActiveWorkbook
            book.WorkbookSet.Calculate()
            Dim workbookGuid As String = estimate.GetGuidFromHexIndex(hexID)

            ' The variables this workbook wrote before and no longer writes are removed.
            Dim written As New List(Of String)
            For Each name As IName In book.Names
                If Not name.Name.StartsWith(VariablePrefix, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim cell As IRange = name.RefersToRange
                If cell Is Nothing OrElse cell.CellCount <> 1 Then Continue For
                Dim variable As New QDAPI.Estimate.WBSVarInfo With {.VarName = name.Name, .HexIDItBelongs = hexID,
                    .addressWrittingIt = cell.Worksheet.Name & "!" & cell.Address, .gUIDOFWorkbookWrittingIt = workbookGuid}
                Select Case cell.ValueType
                    Case SpreadsheetGear.ValueType.Number
                        If cell.NumberFormatType = NumberFormatType.Date OrElse cell.NumberFormatType = NumberFormatType.DateTime Then
                            variable.VarType = QDAPI.Estimate.EGlobalVarType.Date
                            variable.Value = DateTime.FromOADate(CDbl(cell.Value))
                        Else
                            variable.VarType = QDAPI.Estimate.EGlobalVarType.Double
                            variable.Value = CDbl(cell.Value)
                        End If
                    Case Else
                        variable.VarType = QDAPI.Estimate.EGlobalVarType.Text
                        variable.Value = cell.Text
                End Select
                estimate.WriteWBSVariableToBranchOrTask(variable, hexID)
                written.Add(name.Name)
            Next
            For Each old In estimate.GetWBSVariablesForBranchOrTask(hexID, True, -1, True).Values
                If old.gUIDOFWorkbookWrittingIt = workbookGuid AndAlso Not written.Contains(old.VarName, StringComparer.OrdinalIgnoreCase) Then
                    estimate.RemoveWBSVariableFromBranchOrTask(old.VarName, hexID)
                End If
            Next

            ' The names of the global variables are put back on every opening, so they are not stored.
            For Each globalName In estimate.GetGlobalVariables(-1).Keys
                Dim name As IName = book.Names(globalName)
                If name IsNot Nothing Then name.Delete()
            Next
            estimate.SetWBSVariablesWorkbook(hexID, If(written.Count = 0 AndAlso IsEmpty(book), Nothing, book.SaveToMemory(FileFormat.OpenXMLWorkbook)))
            estimate.CheckmustHandleWorkbookWrittingToWBSVariables()
            changesMade = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Shared Function IsEmpty(book As IWorkbook) As Boolean
        For Each sheet As IWorksheet In book.Worksheets
            If sheet.UsedRange.CellCount > 1 OrElse sheet.UsedRange.Text <> "" Then Return False
        Next
        Return True
    End Function

End Class
