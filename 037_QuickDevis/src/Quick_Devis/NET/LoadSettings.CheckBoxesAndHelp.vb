' Localizes and renames the overhead parts of an estimate workbook, and keeps the load-settings
' form's check boxes and warning icons consistent. LocalizeOverheadSheetNames first rewrites the
' time-unit and row-type labels stored in the QDV_Names sheet using the current resource culture,
' passing each rename to clOverhead. It then renames visible overhead sheets using the markers in
' cells IV2 and IV4 to IV6 and the overhead column definition map. Check-box handlers tie options
' together: the two layout boxes mirror each other, minutes contents requires the WBS option, and
' the two global-variable options exclude each other. Warning icons show localized messages and
' are switched on or off as a group.
Imports SpreadsheetGear
Imports QDAPI
Imports Elegant.Ui
Imports MelneRia
Imports System.Windows.Forms
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Partial Public Class LoadSettings
    Inherits System.Windows.Forms.Form

    Private OldSelectedItem As String = ""
    ''' <summary>
    ''' Holds seven panels, indices 0 to 6.
    ''' </summary>
    Private Panels(6) As Elegant.Ui.Panel
    Private AvoidMessageOnChange As Boolean = False
    Private StoredPassword As String = ""
    Private _fromNonTransparentChild As Boolean = False

    Private _LoadSettingsSucceeded As Boolean = False
    Private _ganttInSourceSelected As QDAPI.Estimate.EGantt = QDAPI.Estimate.EGantt.None

    ''' <summary>
    ''' Label changes are written to QDV_Names before any sheet is renamed, so the later renaming
    ''' works from the already localized names.
    ''' </summary>
    Private Sub LocalizeOverheadSheetNames(estimate As QDAPI.Estimate, workbook As IWorkbook)
        If workbook.Worksheets("QDV_Names") IsNot Nothing Then
            ' Rows 0 to 7 of column 3 (zero-based) match resource keys Overhead_Time_0 to
            ' Overhead_Time_7; for example, i = 2 compares row 2 with Overhead_Time_2.
            For i As Integer = 0 To 7
                ' The sheet is unprotected and protected again on every pass, so it stays
                ' protected between rows and after the loop.
                workbook.Worksheets("QDV_Names").Unprotect("")
                ' Renommer les onglets de temps et UO
                Dim oldName As String = workbook.Worksheets("QDV_Names").Cells(i, 3).Text

                Dim newName As String = My.Resources.ResourceManager.GetString("Overhead_Time_" & i, My.Resources.Culture)
                ' A row is changed only when its stored text differs, so running this again under
                ' the same culture changes nothing.
                If oldName <> newName Then
                    workbook.Worksheets("QDV_Names").Cells(i, 3).Value = newName
                    ' The cell already holds the new name when clOverhead receives both the old
                    ' and the new name.
                    clOverhead.ChangeTimeUnits(estimate, workbook, oldName, newName)
                End If
                workbook.Worksheets("QDV_Names").Protect("")
            Next
            For i As Integer = 0 To 2
                ' Renommer les listes de frais de structure (en temps ponctuel, durée et coût)
                workbook.Worksheets("QDV_Names").Unprotect("")
                ' Rows 10 to 12 hold the row-type labels, matched with keys Overhead_RowType_0 to
                ' Overhead_RowType_2.
                Dim oldName As String = workbook.Worksheets("QDV_Names").Cells(10 + i, 3).Text
                Dim newName As String = My.Resources.ResourceManager.GetString("Overhead_RowType_" & i, My.Resources.Culture)
                If oldName <> newName Then
                    workbook.Worksheets("QDV_Names").Cells(10 + i, 3).Value = newName
                    clOverhead.ChangeRowTypesForTimeFrames(estimate, workbook, oldName, newName)
                End If
                workbook.Worksheets("QDV_Names").Protect("")
            Next
        End If
        Dim smd = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Overhead, False)
        For Each workSheet As IWorksheet In workbook.Worksheets
            ' Hidden sheets are never renamed.
            If workSheet.Visible = SpreadsheetGear.SheetVisibility.Visible Then
                ' Cell IV2 marks the sheet's kind; sheets with any other value are left unchanged.
                Dim ViewKind = workSheet.Cells("IV2").Text
                Dim SheetNameKey As String
                Select Case ViewKind
                    Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW"
                        SheetNameKey = workSheet.Cells("IV4").Text
                        ' Without a key in IV4, the sheet cannot be matched to a definition and is
                        ' skipped.
                        If SheetNameKey = "" Then Continue For

                        ' Kind sheets are looked up under their key plus a suffix; for example,
                        ' IV4 = "Labor" looks up "Labor_KindID".
                        Dim KindKey As String = SheetNameKey & "_KindID"
                        If smd.ContainsKey(KindKey) Then
                            estimate.ChangeOverheadSheetName(workSheet, smd(KindKey).SetOfFieldNameL, False, SheetNameKey, True)
                        End If
                    Case "LIST BOX"
                        Dim SheetNameKey2 = workSheet.Cells("IV4").Text
                        ' List-box sheets use the IV4 key directly; a missing or unknown key
                        ' leaves the sheet name as it is.
                        If SheetNameKey2 <> "" AndAlso smd.ContainsKey(SheetNameKey2) Then
                            Dim newSheetName = smd(SheetNameKey2).ShownFieldNameL
                            ' On a une liste de choix. Redéfinit le nom du "keyKind" à afficher dans l'onglet en + du nom de la rubrique de 
                            ' base standard
                            If workSheet.Cells("IV5").Text <> "" Then
                                ' When IV5 is filled, the name becomes the shown label, an
                                ' underscore and the IV6 text; for example, "Supplier" and "A"
                                ' give "Supplier_A".
                                newSheetName = newSheetName & "_" & workSheet.Cells("IV6").Text
                                estimate.ChangeOverheadSheetName(workSheet, newSheetName)
                            Else
                                ' On a un champ standard. Utilise son libellé
                                estimate.ChangeOverheadSheetName(workSheet, newSheetName, False, SheetNameKey2, False)
                            End If
                        End If
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' The estimate is taken from the owning form before InitializeComponent runs, and the settings
    ''' file name is appended directly to the user profile path.
    ''' </summary>
    Public Sub New(frmestimate As frmEstimate, ByVal fromNonTransparentChild As Boolean)
        Me.frmestimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        InitializeComponent()
        LoadSettingsFilePath = estimate.MyAPI.GetUserProfilePath & "LoadSettings.xlsx"
        _fromNonTransparentChild = fromNonTransparentChild
    End Sub

    ''' <summary>
    ''' These two handlers keep both layout boxes in the same state whichever one the user clicks.
    ''' </summary>
    Private Sub MinutesColumnLayout_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinutesColumnLayout.CheckedChanged
        NomenclaturesColumnLayout.Checked = MinutesColumnLayout.Checked
    End Sub

    Private Sub NomenclaturesColumnLayout_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NomenclaturesColumnLayout.CheckedChanged
        MinutesColumnLayout.Checked = NomenclaturesColumnLayout.Checked
    End Sub

    ''' <summary>
    ''' Checking minutes contents forces the WBS option on. Together with the next handler, this
    ''' keeps minutes contents from being checked while WBS is unchecked.
    ''' </summary>
    Private Sub MinutesContents_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinutesContents.CheckedChanged
        If (MinutesContents.Checked) Then
            WBSTasksAndStructure.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Clearing WBS also clears minutes contents; checking WBS leaves minutes contents unchanged.
    ''' </summary>
    Private Sub WBSTasksAndStructure_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WBSTasksAndStructure.CheckedChanged
        If Not (WBSTasksAndStructure.Checked) Then
            MinutesContents.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' vbNewLine is passed as the format argument, so the resource text can place line breaks at
    ''' its placeholder.
    ''' </summary>
    Private Sub ClickHelpForSetOfFields(Sender As Object, e As System.EventArgs)
        MdlCommonQDV.MsgBox(String.Format(My.Resources.LoadingTableOfSetOfFieldsWithoutLoadingOverhead, vbNewLine), vbInformation Or vbDefaultButton2, My.Resources.General_Warning)
    End Sub

    Private Sub ClickHelpForUserSheets(ByVal Sender As Object, ByVal e As EventArgs)
        MdlCommonQDV.MsgBox(My.Resources.ImportingUserSheets, vbInformation Or vbDefaultButton2, My.Resources.General_Warning)
    End Sub
    Private Sub ImgWarningAllViews1_Click(sender As Object, e As EventArgs) Handles ImgWarningAllViews1.Click
        MdlCommonQDV.MsgBox(String.Format(My.Resources.ThisWillLoadAllColumnDefinitions, vbNewLine), vbInformation Or vbDefaultButton2,
            My.Resources.General_Warning)
    End Sub

    Private Sub ImgWarningAllViews2_Click(sender As Object, e As EventArgs) Handles ImgWarningAllViews2.Click
        MdlCommonQDV.MsgBox(String.Format(My.Resources.ThisWillLoadAllColumnDefinitions, vbNewLine), vbInformation Or vbDefaultButton2,
                            My.Resources.General_Warning)
    End Sub

    Private Sub ImgWarningAllViews3_Click(sender As Object, e As EventArgs) Handles ImgWarningAllViews3.Click
        MdlCommonQDV.MsgBox(String.Format(My.Resources.LoadingContentsOfWBSWillReplaceEveryTask, vbNewLine), vbInformation Or vbDefaultButton2, My.Resources.General_Warning)
    End Sub

    Private Sub ImgWarningAllViews4_Click(sender As Object, e As EventArgs) Handles ImgWarningAllViews4.Click
        MdlCommonQDV.MsgBox(String.Format(My.Resources.LoadingTableOfCurrenciesWithoutLoadingOverhead, vbNewLine), vbInformation Or vbDefaultButton2, My.Resources.General_Warning)
    End Sub

    Private Sub ImgWarningAllViews5_Click(sender As Object, e As EventArgs) Handles ImgWarningAllViews5.Click
        MdlCommonQDV.MsgBox(String.Format(My.Resources.LoadingContentsOfMinutesLoadsAlsoContentsOfWBS, vbNewLine), vbInformation Or vbDefaultButton2, My.Resources.General_Warning)
    End Sub

    ''' <summary>
    ''' All five icons change together. When switched off, each shows the disabled image and no
    ''' longer responds to clicks.
    ''' </summary>
    Private Sub ImgWarningAllViewsEnabled(ByVal Variable As Boolean)

        If Variable Then
            ImgWarningAllViews1.Enabled = True
            ImgWarningAllViews2.Enabled = True
            ImgWarningAllViews3.Enabled = True
            ImgWarningAllViews4.Enabled = True
            ImgWarningAllViews5.Enabled = True
            ImgWarningAllViews1.Image = My.Resources.WarningEnabled
            ImgWarningAllViews2.Image = My.Resources.WarningEnabled
            ImgWarningAllViews3.Image = My.Resources.WarningEnabled
            ImgWarningAllViews4.Image = My.Resources.WarningEnabled
            ImgWarningAllViews5.Image = My.Resources.WarningEnabled
        Else
            ImgWarningAllViews1.Image = My.Resources.WarningDesabled
            ImgWarningAllViews2.Image = My.Resources.WarningDesabled
            ImgWarningAllViews3.Image = My.Resources.WarningDesabled
            ImgWarningAllViews4.Image = My.Resources.WarningDesabled
            ImgWarningAllViews5.Image = My.Resources.WarningDesabled
            ImgWarningAllViews1.Enabled = False
            ImgWarningAllViews2.Enabled = False
            ImgWarningAllViews3.Enabled = False
            ImgWarningAllViews4.Enabled = False
            ImgWarningAllViews5.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Marking the event handled stops the help request from going on to parent controls after the
    ''' Load_Settings topic opens.
    ''' </summary>
    Private Sub frmLoadSettings_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "Load_Settings")
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' Checking either global-variable option clears the other, but clearing one never checks the
    ''' other, so both may be unchecked.
    ''' </summary>
    Private Sub MiscellaneousGlobalVariables_CheckedChanged(sender As Object, e As EventArgs) Handles MiscellaneousGlobalVariables.CheckedChanged
        If MiscellaneousGlobalVariables.Checked Then MiscellaneousGlobalVarsKeep.Checked = False
    End Sub

    Private Sub MiscellaneousGlobalVarsKeep_CheckedChanged(sender As Object, e As EventArgs) Handles MiscellaneousGlobalVarsKeep.CheckedChanged
        If MiscellaneousGlobalVarsKeep.Checked Then MiscellaneousGlobalVariables.Checked = False
    End Sub

End Class
End Namespace
