Imports System.Data
Imports System.Globalization
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "Kinds of the sets and lists of the overhead (pick lists of the minutes and the BoQ)"

        ' The kinds of a set of fields are the items of its sheet in the overhead (column A the kind,
        ' column B its full name; the first item row is the kind of the rows without kind). A list
        ' field (ColumnDefiner.ListBox 2 to 5) has a "LIST BOX" sheet whose IV4 is the column ID.
        ' Without a sheet the kinds come from the tables Material/Workforce (loaded from the
        ' overhead) or, for a list, from the ListBoxData of the column (entries separated by ";").

        ''' <summary>Set after the overhead was saved: the kinds and currencies used by the minutes are to be checked again.</summary>
        Public Property MustCheckKindsAndCurrencies As Boolean

        ''' <summary>
        ''' The kinds of a material set (or planner set) as the pick lists of the minutes show them:
        ''' the IDs (AllKinds), "ID - name" (KindAndName, MaterialKindsHidden) or "name - ID"
        ''' (NameAndKind, MaterialsDefinedAsResources). A new list each call.
        ''' </summary>
        Public Function GetMaterialKinds(SetOfFields As String, Optional Mode As EKinds = EKinds.AllKinds) As List(Of String)
            Return FormatKinds(KindsOfSetOfFields(SetOfFields, "Material", "MaterialKindID", "FullNameMT"), Mode)
        End Function

        ''' <summary>The kinds of a workforce set (or planner set), formatted as GetMaterialKinds does.</summary>
        Public Function GetWorkforceKinds(SetOfFields As String, Optional Mode As EKinds = EKinds.AllKinds) As List(Of String)
            Return FormatKinds(KindsOfSetOfFields(SetOfFields, "Workforce", "TimeKindID", "FullNameWF"), Mode)
        End Function

        ''' <summary>
        ''' The entries of the list of a list field (its LIST BOX sheet, else its ListBoxData),
        ''' formatted as GetMaterialKinds does (the list types 3/4/5 show "ID - name", "name - ID"
        ''' and the name).
        ''' </summary>
        Public Function GetListBoxKinds(ColumnId As String, Optional Mode As EKinds = EKinds.AllKinds) As List(Of String)
            Dim entries As New List(Of KeyValuePair(Of String, String))
            Dim sheet = ListBoxSheetOf(GetOverheadWorkbook(), ColumnId)
            If sheet IsNot Nothing Then
                entries = KindsOfSheet(sheet)
            Else
                Dim data As String = ""
                Try
                    Dim definition = GetColumnDefinition(ColumnId)
                    If definition IsNot Nothing Then data = If(definition.ListBoxData, "")
                Catch ex As Exception When TypeOf ex Is QDAPIException OrElse TypeOf ex Is ArgumentException
                    data = ""
                End Try
                For Each entry In data.Split({";"c, "|"c, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                    If entry.Trim() <> "" Then entries.Add(New KeyValuePair(Of String, String)(entry.Trim(), ""))
                Next
            End If
            Return FormatKinds(entries, Mode)
        End Function

        ''' <summary>The LIST BOX sheet of a list field (Nothing when the overhead has none).</summary>
        Friend Shared Function ListBoxSheetOf(workbook As IWorkbook, columnId As String) As IWorksheet
            For Each sheet In NativeSheetsOf(workbook, "LIST BOX")
                If String.Equals(SheetSetOfFieldsOf(sheet), columnId, StringComparison.OrdinalIgnoreCase) Then Return sheet
            Next
            Return Nothing
        End Function

        ''' <summary>The kinds (ID, full name) of a set of fields: from its overhead sheet, else from the kinds table.</summary>
        Private Function KindsOfSetOfFields(setOfFields As String, table As String, idColumn As String, nameColumn As String) As List(Of KeyValuePair(Of String, String))
            Dim sheet = SheetOfSetOfFields(GetOverheadWorkbook(), setOfFields)
            If sheet IsNot Nothing AndAlso SheetKindOf(sheet) <> "LIST BOX" Then Return KindsOfSheet(sheet)
            Dim result As New List(Of KeyValuePair(Of String, String))
            For Each row As DataRow In GetDataTable("SELECT " & idColumn & " AS ID, " & nameColumn & " AS Name FROM " & table & " WHERE SetOfFields = @Set ORDER BY RowID",
                                                    P("@Set", setOfFields)).Rows
                result.Add(New KeyValuePair(Of String, String)(CStr(row("ID")), CStr(row("Name"))))
            Next
            Return result
        End Function

        ''' <summary>The items of a native sheet: (column A, column B) of its item rows; the blank first item gives ("", "").</summary>
        Friend Shared Function KindsOfSheet(sheet As IWorksheet) As List(Of KeyValuePair(Of String, String))
            Dim result As New List(Of KeyValuePair(Of String, String))
            For r As Integer = FirstItemRow To FirstItemRow + ItemRowCount(sheet) - 1
                Dim id As String = sheet.Cells(r, 0).Text.Trim()
                If id = "" AndAlso r <> FirstItemRow Then Continue For
                If result.Any(Function(k) String.Equals(k.Key, id, StringComparison.OrdinalIgnoreCase)) Then Continue For
                result.Add(New KeyValuePair(Of String, String)(id, sheet.Cells(r, 1).Text.Trim()))
            Next
            Return result
        End Function

        Private Shared Function FormatKinds(kinds As List(Of KeyValuePair(Of String, String)), mode As EKinds) As List(Of String)
            Dim result As New List(Of String)
            For Each kind In kinds
                Dim text As String
                Select Case mode
                    Case EKinds.KindAndName, EKinds.MaterialKindsHidden, EKinds.WorkforceKindsHidden
                        text = If(kind.Key = "", "", kind.Key & If(kind.Value = "", "", " - " & kind.Value))
                    Case EKinds.NameAndKind, EKinds.MaterialsDefinedAsResources, EKinds.WorkforcesDefinedAsResources
                        text = If(kind.Key = "", "", If(kind.Value = "", "", kind.Value & " - ") & kind.Key)
                    Case Else
                        text = kind.Key
                End Select
                If Not result.Contains(text) Then result.Add(text)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Gives the items of a native sheet nested with outlines (a row followed by deeper rows is
        ''' their parent) the sums of their children in the columns the estimate fills (the totals
        ''' of the kinds), and makes the totals of the sheet count the top rows only (a parent
        ''' already holds its children). Rows without children keep their values.
        ''' </summary>
        Public Sub ImplementFormulasForNestedOutlines(Sheet As IWorksheet)
            If Sheet Is Nothing Then Return
            Dim count As Integer = ItemRowCount(Sheet)
            If count < 2 Then Return
            Dim levels As New List(Of Integer)
            For r As Integer = FirstItemRow To FirstItemRow + count - 1
                levels.Add(Sheet.Cells(r, 0).EntireRow.OutlineLevel)
            Next
            Dim topLevel As Integer = levels.Min()
            If levels.All(Function(l) l = topLevel) Then Return
            Dim filled As Integer() = KindTotalColumns(SheetKindOf(Sheet))
            Dim wasProtected As Boolean = Sheet.ProtectContents
            If wasProtected Then Sheet.Unprotect("")
            For i As Integer = 0 To count - 1
                ' The direct children of row i: the following deeper rows one level below it.
                Dim children As New List(Of Integer)
                For j As Integer = i + 1 To count - 1
                    If levels(j) <= levels(i) Then Exit For
                    If levels(j) = levels(i) + 1 OrElse Not children.Any() Then children.Add(j)
                Next
                If children.Count = 0 Then Continue For
                For Each column In filled
                    Dim letters = Common.GetColumnAsLetters(column)
                    Sheet.Cells(FirstItemRow + i, column).Formula = "=SUM(" & String.Join(",", children.Select(Function(c) letters & (FirstItemRow + c + 1).ToString(CultureInfo.InvariantCulture))) & ")"
                Next
            Next
            ' The totals: the SUM over the item rows becomes the sum of the top rows.
            Dim totalRow As Integer = FirstItemRow + count + 1
            Dim firstExcel As String = (FirstItemRow + 1).ToString(CultureInfo.InvariantCulture)
            Dim lastExcel As String = (FirstItemRow + count).ToString(CultureInfo.InvariantCulture)
            Dim tops = Enumerable.Range(0, count).Where(Function(i) levels(i) = topLevel).ToList()
            For column As Integer = 0 To GetLastColumn(Sheet)
                Dim letters = Common.GetColumnAsLetters(column)
                Dim formula As String = Sheet.Cells(totalRow, column).Formula
                If String.Equals(formula, "=SUM(" & letters & firstExcel & ":" & letters & lastExcel & ")", StringComparison.OrdinalIgnoreCase) Then
                    Sheet.Cells(totalRow, column).Formula = "=SUM(" & String.Join(",", tops.Select(Function(t) letters & (FirstItemRow + t + 1).ToString(CultureInfo.InvariantCulture))) & ")"
                End If
            Next
            If wasProtected Then Sheet.Protect("")
        End Sub

        ''' <summary>The columns of a native sheet the estimate writes the totals of the kinds into (see WriteTotalsIntoOverhead).</summary>
        Friend Shared Function KindTotalColumns(kind As String) As Integer()
            Select Case kind
                Case "MATERIAL", "TIMEFRAMEM", "TIMEFRAMEW" : Return {2}
                Case "WORKFORCE" : Return {7}
                Case Else : Return {}
            End Select
        End Function

#End Region

    End Class

End Namespace
