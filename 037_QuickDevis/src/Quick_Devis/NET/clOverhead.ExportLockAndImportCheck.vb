' Switches the protection of every sheet in the workbook shown in wbView between an export state
' and an editing state, and checks a workbook being imported as overhead before it is accepted.
' LockOnExport treats user sheets and other sheets differently: user sheets carry one password and
' other sheets a separate fixed one, and the second password is swapped in or out depending on the
' direction. CheckImportedOverhead looks for external links and duplicate sheets, enforces the
' license limits on user sheets, and can pull in the native sheets from the overhead.xls file next
' to the application. It then requires the template and native sheets to be present and finishes
' by conforming the estimate to the imported sheets.
#Region " Imports "

Imports WSGEAR = SpreadsheetGear

#End Region

Namespace Quick_Devis.NET
Partial Public Class clOverhead


#Region " Variables Members "

#End Region


#Region " events management"

    ''' <summary>
    ''' Locks wbView when locked is true
    ''' </summary>
    ''' <param name="locked"></param>
    ''' <param name="CheckPasswords"></param>
    ''' <remarks></remarks>
    Private Function LockOnExport(ByVal locked As Boolean, ByVal CheckPasswords As Boolean) As Boolean

        ' Columns are toggled before any protection changes when locking, and only after
        ' protection is restored when unlocking (see the end of the method).
        If locked AndAlso ExportInEditingMode Then ShowHideInUserColumns(True, False)

        ' The previous ActionBusy value is kept so the Finally block restores it, rather than
        ' forcing it to False, when this runs inside another busy action.
        Dim currState As Boolean = ActionBusy
        ActionBusy = True
        Try

            For Each sht As WSGEAR.IWorksheet In wbView.ActiveWorkbook.Worksheets
                ' User sheets and all other sheets use different passwords, so each branch must
                ' pair its Protect and Unprotect calls with the matching password.
                If IsUserSheet(sht) Then
                    If locked Then
                        ' In the locked state user sheets are left unprotected with headings
                        ' shown, while every other sheet is protected with the system password
                        ' further down.
                        sht.Unprotect("")
                        sht.WindowInfo.DisplayHeadings = True
                    Else
                        ' With CheckPasswords, a protected user sheet that refuses the user-sheet
                        ' password aborts the whole call with False before any sheet is
                        ' reprotected.
                        If CheckPasswords Then
                            Try
                                If sht.ProtectContents Then sht.Unprotect("")
                            Catch ex As Exception
                                MsgBox(String.Format(My.Resources.ProtectedWithInvalidPassword2, sht.Name), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                                Return False
                            End Try
                        End If
                        ' Reprotecting with the user-sheet password lets these sheets be edited
                        ' and unprotected again with the same password.
                        sht.Protect("")
                        Dim showheader As Boolean = False
                        ' Headings are shown only when the sheet-level name System_ShowHeader
                        ' exists and refers exactly to =1; a missing name or any other value hides
                        ' them.
                        If sht.Names.Item("System_ShowHeader") IsNot Nothing Then showheader = (If(sht.Names.Item("System_ShowHeader").RefersTo = "=1", 1, 0) = 1)
                        sht.WindowInfo.DisplayHeadings = showheader
                        wbView.AdaptThumbNails()
                    End If
                Else
                    If locked Then
                        ' Locking non-user sheets with the system password means the unlock path
                        ' below can only reopen sheets that were locked this way.
                        sht.Protect("RentavanQDV7123456")
                        sht.WindowInfo.DisplayHeadings = True
                    Else
                        If CheckPasswords Then
                            Try
                                ' When checking, a non-user sheet must already be protected and
                                ' must accept the system password; either failure shows a message
                                ' and returns False.
                                If Not sht.ProtectContents Then
                                    MsgBox(String.Format(My.Resources.WorksheetNotProtected, sht.Name), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                                    Return False
                                End If
                                sht.Unprotect("RentavanQDV7123456")
                            Catch ex As Exception
                                MsgBox(String.Format(My.Resources.ProtectedWithInvalidPassword, sht.Name), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                                Return False
                            End Try
                        End If
                        ' Without checking, the system password is removed only if the sheet is
                        ' protected, so an already-unprotected sheet does not raise here.
                        If sht.ProtectContents Then
                            sht.Unprotect("RentavanQDV7123456")
                        End If
                        ' After unlocking, non-user sheets end up protected with the user-sheet
                        ' password and with headings hidden, the same state as user sheets with
                        ' headings off.
                        sht.Protect("")
                        sht.WindowInfo.DisplayHeadings = False
                        wbView.AdaptThumbNails()
                    End If
                End If
            Next

            'special for EstimateData because sqliteconnection is blocked if sheet is disabled or not
            If TabNameSummary <> "" Then
                ' The summary sheet is unprotected and reprotected with the password that matches
                ' the current direction, so cells O3 and Q3 can have their Locked flag set to the
                ' value of locked.
                wbView.ActiveWorkbook.Worksheets.Item(TabNameSummary).Unprotect(If(locked, "RentavanQDV7123456", ""))
                wbView.ActiveWorkbook.Worksheets.Item(TabNameSummary).Cells.Item("O3").Locked = locked
                wbView.ActiveWorkbook.Worksheets.Item(TabNameSummary).Cells.Item("Q3").Locked = locked
                wbView.ActiveWorkbook.Worksheets.Item(TabNameSummary).Protect(If(locked, "RentavanQDV7123456", ""))
            End If

        Finally
            ' Early returns inside the loop still pass through here, so ActionBusy is restored on
            ' every exit from the Try block.
            ActionBusy = currState
        End Try

        ' Only the unlock path reaches this call; the matching call for locking is made before the
        ' loop.
        If locked = False Then ShowHideInUserColumns(False, False)

        Return True
    End Function

    ''' <summary>
    ''' Checks all the overhead sheets that are going to be imported
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckImportedOverhead(ByVal workbook As WSGEAR.IWorkbook, ByVal filename As String) As Boolean

        'check external references 
        For Each sheet As WSGEAR.IWorksheet In workbook.Worksheets
            ' Only the first formula containing a bracket is found on each sheet; it counts as an
            ' external link only if the formula also starts with =' and contains a sheet
            ' separator.
            Dim rng As WSGEAR.IRange = sheet.Cells.Find("\[", Nothing, WSGEAR.FindLookIn.Formulas, WSGEAR.LookAt.Part, WSGEAR.SearchOrder.ByColumns, WSGEAR.SearchDirection.Next, False)
            If rng IsNot Nothing AndAlso rng.Formula.StartsWith("='") AndAlso rng.Formula.Contains("!") Then
                ' The No button is the default, so dismissing the question rejects the import; Yes
                ' keeps checking the remaining sheets.
                If MsgBox(String.Format(My.Resources.ExternalLinks, filename, vbCrLf), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.General_Question, MsgBoxResult.No) = MsgBoxResult.No Then Return False
            End If
        Next

        'for export check if native sheets
        Dim CountUserSheets As Integer
        ' The three lists map a sheet type key to the first sheet name seen with it, so a second
        ' sheet with the same key can be reported alongside the first one.
        Dim NativeSheets As New SortedList(Of String, String)
        Dim TemplateSheets As New SortedList(Of String, String)
        Dim NativeRowStructureSheets As New SortedList(Of String, String)
        For Each sheet As WSGEAR.IWorksheet In workbook.Worksheets
            If IsUserSheet(sheet) Then
                CountUserSheets += 1
            End If
            ' Cell IV3 marks the sheet category and IV2 its type key; for example two sheets with
            ' IV3 TEMPLATE and IV2 MATERIAL make the second one fail, naming both sheets.
            If sheet.Cells.Item("IV3").Text = "TEMPLATE" Then
                If TemplateSheets.ContainsKey(sheet.Cells.Item("IV2").Text) Then
                    MsgBox(String.Format(My.Resources.Overhead_Msg_WorksheetIsDuplicate, sheet.Name, TemplateSheets.Item(sheet.Cells.Item("IV2").Text)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                    Return False
                Else
                    TemplateSheets.Add(sheet.Cells.Item("IV2").Text, sheet.Name)
                End If
            ElseIf sheet.Cells.Item("IV3").Text = "NATIVE" Then 'LoV and Filters have same type!!
                ' Sheets of type CASHDATA are left out of the native duplicate check, so several
                ' of them may be present.
                If sheet.Cells.Item("IV2").Text <> "CASHDATA" Then
                    If NativeSheets.ContainsKey(sheet.Cells.Item("IV2").Text) Then
                        MsgBox(String.Format(My.Resources.Overhead_Msg_WorksheetIsDuplicate, sheet.Name, NativeSheets.Item(sheet.Cells.Item("IV2").Text)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                        Return False
                    Else
                        NativeSheets.Add(sheet.Cells.Item("IV2").Text, sheet.Name)
                    End If
                End If
            Else
                ' Row-structure sheets are keyed by IV4 rather than IV2, and only when IV5 is
                ' empty, so sheets of the same type with different IV4 values do not clash.
                Select Case sheet.Cells.Item("IV2").Text 'RowStructure sheets need to be checked per type otherwise double names within them are not allowed
                    Case "MATERIAL", "WORKFORCE", "LIST BOX", "TIMEFRAMEM", "TIMEFRAMEW"
                        If sheet.Cells.Item("IV5").Text = "" Then
                            If NativeRowStructureSheets.ContainsKey(sheet.Cells.Item("IV4").Text) Then
                                MsgBox(String.Format(My.Resources.Overhead_Msg_WorksheetIsDuplicate, sheet.Name, NativeRowStructureSheets.Item(sheet.Cells.Item("IV4").Text)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                                Return False
                            Else
                                NativeRowStructureSheets.Add(sheet.Cells.Item("IV4").Text, sheet.Name)
                            End If
                        End If
                End Select
            End If
        Next

        ' Both the demo and the light license versions allow at most one user sheet and differ
        ' only in the message shown; other versions have no limit here.
        Select Case estimate.MyAPI.Mainform.Version
            Case LorsaTro.Common.LicenseVersion.QDV7Versions.QDV7BasicDemo
                If CountUserSheets > 1 Then
                    MsgBox(String.Format(My.Resources.FreeUserSheetsNotAllowed, estimate.MyAPI.Mainform.Version), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                    Return False
                End If
            Case LorsaTro.Common.LicenseVersion.QDV7Versions.QDV7Light
                If CountUserSheets > 1 Then
                    MsgBox(String.Format(My.Resources.Only1UserSheetAllowed, estimate.MyAPI.Mainform.Version), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                    Return False
                End If
        End Select

        Dim addNativeSheets As Boolean = False
        ' Equal counts mean every sheet in the imported workbook is a user sheet, for example 3 of
        ' 3, so no native sheets came with it and the user is offered to add them.
        If CountUserSheets = workbook.Worksheets.Count Then
            If MsgBox(String.Format(My.Resources.AddNativeSheets, vbCrLf), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                ' The reference workbook is opened in the same workbook set as the import so its
                ' sheets can be copied straight into it.
                Dim wb As WSGEAR.IWorkbook = workbook.WorkbookSet.Workbooks.Open(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\overhead.xls") 'to copy into current
                ' The cash data sheet is removed from the reference copy before the name check and
                ' the copy, so it is never added to the import.
                wb.Worksheets.Item("Cash data").Delete()

                'check duplicates
                Dim doublings As String = ""
                ' Any sheet name already present in the import blocks the whole addition, because
                ' copied sheets are renamed to their original names.
                For Each sheet As WSGEAR.IWorksheet In wb.Worksheets
                    If workbook.Worksheets(sheet.Name) IsNot Nothing Then
                        doublings = doublings & vbCrLf & sheet.Name
                    End If
                Next
                If doublings <> "" Then
                    doublings &= vbCrLf & vbCrLf
                    MsgBox(String.Format(My.Resources.WorkbookContainsNativeSheetNames, doublings), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    wb.Close()
                    Return False
                End If

                addNativeSheets = True
                ' Copies are inserted before the import's original first sheet, so every sheet in
                ' front of shactive afterwards is a copied native sheet.
                Dim shactive As WSGEAR.IWorksheet = workbook.Worksheets(0)
                For Each sheet As WSGEAR.IWorksheet In wb.Worksheets
                    Dim newsheet As WSGEAR.IWorksheet = CType(sheet.CopyBefore(shactive), WSGEAR.IWorksheet)
                    newsheet.Name = sheet.Name
                Next
                ' Stopping at shactive restricts the formula repair to the copied sheets and
                ' leaves the user sheets untouched.
                For Each sheet As WSGEAR.IWorksheet In workbook.Worksheets
                    If sheet Is shactive Then Exit For
                    sheet.Unprotect("")
                    Dim rng As WSGEAR.IRange = Nothing
                    Do
                        ' Copying leaves formulas pointing back into overhead.xls; each hit is
                        ' overwritten with the formula from the same cell of the source sheet, and
                        ' the search repeats until no hit remains.
                        rng = sheet.UsedRange.Find("[overhead.xls]", Nothing, WSGEAR.FindLookIn.Formulas, WSGEAR.LookAt.Part, WSGEAR.SearchOrder.ByColumns, WSGEAR.SearchDirection.Next, False)
                        If rng Is Nothing Then Exit Do
                        rng.Formula = wb.Worksheets(sheet.Name).Cells(rng.Address).Formula
                    Loop
                    sheet.Protect("")
                Next
                wb.Close()
            Else
                Return False
            End If
        End If

        If addNativeSheets Then
            ' Resetting Initialized makes Initialize rebuild the native sheets that were just
            ' copied in, which is why the template and native checks below are skipped in this
            ' case.
            Initialized = False 'enforces new onload to reconstruct native sheets, this is an exceptional case
            Initialize(False)
        Else

            'check template sheets
            If TemplateSheets.ContainsKey("MATERIAL") = False Then
                ' Each missing template type stops the import with the name of the hidden template
                ' sheet expected for it.
                MsgBox(String.Format(My.Resources.Overhead_Msg_HiddenWorksheetIsMissing, "Material_Template"), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If TemplateSheets.ContainsKey("WORKFORCE") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_HiddenWorksheetIsMissing, "Workforce_Template"), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If TemplateSheets.ContainsKey("TIMEFRAMEM") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_HiddenWorksheetIsMissing, "TimeframeM_Template"), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If TemplateSheets.ContainsKey("TIMEFRAMEW") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_HiddenWorksheetIsMissing, "TimeframeW_Template"), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If TemplateSheets.ContainsKey("LIST BOX") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_HiddenWorksheetIsMissing, "Listbox_Template"), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If

            'check native sheets
            If NativeSheets.ContainsKey("SUMMARY") = False Then
                ' Native sheets are required by their IV2 key; the message shows the localized tab
                ' name passed through MelneRia.Utility.SheetName.
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_Summary)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If NativeSheets.ContainsKey("CURRENCIES") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_Currencies)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If NativeSheets.ContainsKey("FAMILIES") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_Families)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If NativeSheets.ContainsKey("PLANNER") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_Planner)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If NativeSheets.ContainsKey("MANUFACTURERS") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_Manufacturers)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If NativeSheets.ContainsKey("SUPPLIERS") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_Suppliers)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If NativeSheets.ContainsKey("USER DEFINED FIELDS") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_UserDefinedFields)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            If NativeSheets.ContainsKey("CUSTOM COLUMNS") = False Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_CustomColumns)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If
            ' The WBS sheet is required only when the estimate keeps its WBS in the overhead.
            If NativeSheets.ContainsKey("WBS") = False AndAlso estimate.WBSInOverhead Then
                MsgBox(String.Format(My.Resources.Overhead_Msg_NativeWorksheetIsMissing, MelneRia.Utility.SheetName(My.Resources.Overhead_Tab_WBS)), MsgBoxStyle.Exclamation, My.Resources.General_Error)
                Return False
            End If

        End If

        ' This runs only after every check has passed or the native sheets were added and the
        ' overhead reinitialized.
        estimate.ConformOverheadSheetsToEstimate()

        ' Names are deduplicated last, once the sheets have been conformed to the estimate.
        estimate.RemoveDoubleNamesInOverhead()

        Return True
    End Function

#End Region

End Class
End Namespace
