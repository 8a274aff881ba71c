' Handles the summary form's interface: closing, printing, previewing and exporting the
' SpreadsheetGear workbook, localizing its named header cells, and filling an owner filter from
' the estimate's SQLite UserNames table. Load sets up the workbook view, runs Localize,
' initializes the estimate and presses the white colour button, then sets Initialized. After that,
' changing the owner filter re-runs Adapt with the stored summary type. Colour buttons act as a
' one-choice group, and each colour change also calls Adapt(StoredType). Cell editing is
' cancelled, and closing clears the form reference held by frmEstimate.
Imports System.Data.SQLite
Imports SpreadsheetGear

Namespace Quick_Devis.NET

Partial Public Class frmSummary
    Inherits System.Windows.Forms.Form

    Public Enum type
        EntireEstimate
        Branch
        Minute
        Selection
        GanttTask
    End Enum

    Public Enum TimeFrameSheet
        NotDefined
        TotalTime
        TotalCostForMaterial
        TotalCostForWorkForce
        TotalCost
        TotalQuantity
    End Enum



    Private Sub btnClose1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose1.Click
        Me.Close()
    End Sub

    Private Sub btnPrint1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint1.Click
        WorkbookView1.Print(True)
    End Sub

    Private Sub btnPrintPreview1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintPreview1.Click
        WorkbookView1.PrintPreview()
    End Sub

    Private Sub btnExport1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport1.Click
        Try
            ' The workbook is saved under a temporary xlsx name and then opened with the shell's
            ' default handler for that file type; any exception is passed to MyError.
            Dim NewFileName As String = estimate.MyAPI.GetQdvTempFileName("xlsx", "XLStats_", False)
            WorkbookView1.ActiveWorkbook.SaveAs(NewFileName, FileFormat.OpenXMLWorkbook)
            Process.Start(NewFileName)
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    Private Sub Localize()
        Me.Text = My.Resources.ContextMenu_Summary

        With Me.WorkbookView1.ActiveWorkbook
            ' Each entry is a workbook defined name, and assigning RefersTo swaps in the localized
            ' label text; the two amount headers insert the estimate's default currency into their
            ' format strings.
            .Names("Description").RefersTo = My.Resources.General_Description
            .Names("Amount_in_USD").RefersTo = String.Format(My.Resources.Summary_AmountInCurrency, estimate.GetDefaultCurrency)
            .Names("Cumulative_quantities").RefersTo = My.Resources.Summary_CumulativeQuantities
            .Names("Total_cost_in_USD").RefersTo = String.Format(My.Resources.Summary_TotalCostInCurrency, estimate.GetDefaultCurrency)
            .Names("Time_in_the_mentioned_unit").RefersTo = My.Resources.Summary_TimeInMentionedUnit
            .Names("Used_unit").RefersTo = My.Resources.Summary_UsedUnit
            .Names("Time_in_hours").RefersTo = My.Resources.Summary_TimeInHours
            .Names("Custom_Columns__part_of_cost").RefersTo = My.Resources.Summary_CustomColumnsCost
            .Names("Other_Custom_Columns").RefersTo = My.Resources.Summary_OtherCustomColumns
            .Names("Totals_custom_columns").RefersTo = My.Resources.Summary_TotalCustomColumns
            .Names("Value").RefersTo = My.Resources.General_Value
        End With

        btnWhite.Tag = "White"
        btnBlue.Tag = "Blue"
        btnRed.Tag = "Red"
        btnPurple.Tag = "Purple"
        btnPink.Tag = "Pink"
        btnOrange.Tag = "Orange"
        btnYellow.Tag = "Yellow"
        btnGreen.Tag = "Green"

        btnWhite.ScreenTip.Text = My.Resources.General_AllRows
        btnBlue.ScreenTip.Text = My.Resources.Minutes_Color_Blue
        btnRed.ScreenTip.Text = My.Resources.Minutes_Color_Red
        btnPurple.ScreenTip.Text = My.Resources.Minutes_Color_Purple
        btnPink.ScreenTip.Text = My.Resources.Minutes_Color_Pink
        btnOrange.ScreenTip.Text = My.Resources.Minutes_Color_Orange
        btnYellow.ScreenTip.Text = My.Resources.Minutes_Color_Yellow
        btnGreen.ScreenTip.Text = My.Resources.Minutes_Color_Green

        Dim UserList As New List(Of String)

        ' Returns every user name that starts with the current user path, except the path itself,
        ' sorted by name.
        Dim Cmd As New SQLiteCommand("Select UserName from UserNames Where UserName like @UserPath || '%' AND Username <> @UserPath ORDER BY UserName", estimate.EstimateConnection)
        Cmd.Parameters.AddWithValue("@UserPath", estimate.UserPath)
        Dim Adapter = New SQLiteDataAdapter(Cmd)
        Dim Dt As New DataTable
        Adapter.Fill(Dt)
        Adapter.Dispose()
        Cmd.Dispose()
        Dim myUserpath As String = estimate.UserPath
        ' With a non-empty path, the list starts with the path itself, followed by the path with
        ' "*" appended.
        If Not myUserpath = "" Then
            UserList.Add(myUserpath)
            UserList.Add(myUserpath & "*")
        End If

        For Each UserDtr As DataRow In Dt.Rows
            Dim NewUsername As String = UserDtr.Item(0).ToString
            ' Keeps only names exactly one level below the user path: the text after the path,
            ' with trailing backslashes trimmed, must hold no backslash. For example, with path
            ' "A\", the name "A\B\" is kept as "A\B\*", while "A\B\C\" is dropped because "B\C"
            ' contains "\".
            If Not NewUsername.Substring(estimate.UserPath.Length).TrimEnd(CChar("\")).Contains("\") Then
                UserList.Add(NewUsername & "*")
            End If
        Next

        cmbusers.Items.Clear()
        cmbusers.Items.Add(My.Resources.AllOwners)
        cmbusers.Items.AddRange(UserList.ToArray)
        ' Index 0 is the all-owners entry. Load calls Localize before it sets Initialized, so the
        ' SelectedIndexChanged raised here does not run Adapt.
        cmbusers.SelectedIndex = 0 'Show All
    End Sub

    Private Sub frmSummary_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the form reference held by frmEstimate when this form closes.
        frmEstimate.frmSum = Nothing
    End Sub

    Private Sub frmSummary_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WorkbookView1.BackgroundCalculation = False
        WorkbookView1.ContextMenuStrip = Nothing
        WorkbookView1.ActiveWorkbook.Worksheets(0).Unprotect("")
        WorkbookView1.ActiveWorkbookSet.ReferenceStyle = ReferenceStyle.R1C1
        Localize()
        estimate.Initialize(
                            False)
        ' Pressing white raises PressedChanged, and that handler does not check Initialized, so
        ' Adapt(StoredType) runs once here with all rows.
        btnWhite.Pressed = True
        Initialized = True
    End Sub

    Private Sub ClearAllColors()
        btnWhite.Pressed = False
        btnBlue.Pressed = False
        btnRed.Pressed = False
        btnPurple.Pressed = False
        btnPink.Pressed = False
        btnOrange.Pressed = False
        btnYellow.Pressed = False
        btnGreen.Pressed = False
    End Sub

    Private Sub btnColor_PressedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles btnWhite.PressedChanged, btnBlue.PressedChanged, btnRed.PressedChanged, btnPurple.PressedChanged, btnPink.PressedChanged, btnOrange.PressedChanged, btnYellow.PressedChanged, btnGreen.PressedChanged
        ' Static re-entry guard. ClearAllColors and the Pressed assignment raise PressedChanged on
        ' the other buttons, and those nested calls exit at once. The flag is reset before Adapt,
        ' so one user click runs Adapt once, and clicking the pressed button leaves it pressed.
        Static ei As Boolean = False
        If ei Then
            Exit Sub
        Else
            ei = True
            Dim newColorButton As Elegant.Ui.ToggleButton = CType(sender, Elegant.Ui.ToggleButton)
            ClearAllColors()
            newColorButton.Pressed = True
            Me.ColorButton = newColorButton
            ei = False
            Adapt(StoredType)
        End If

    End Sub

    Private Sub cmbusers_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbusers.SelectedIndexChanged
        ' Ignored until Load has finished, so filling the combo box does not trigger a rebuild.
        If Initialized Then Adapt(StoredType)

    End Sub

    Private Sub WorkbookView1_CellBeginEdit(sender As Object, e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles WorkbookView1.CellBeginEdit
        ' Every edit is cancelled, which keeps the summary sheet read-only for the user.
        e.Cancel = True
    End Sub

    Private Sub frmSummary_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        MelneRia.clHelp.GetHelp(Me, "Summary", "")
        hlpevent.Handled = True
    End Sub
End Class

End Namespace
