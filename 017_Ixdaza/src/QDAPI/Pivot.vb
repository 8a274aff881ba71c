Imports System.Runtime.Serialization
Imports System.Data
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace QDAPI

    ''' <summary>
    ''' A template of a pivot report over the minutes of one or several estimates: the fields it
    ''' shows (and how), the estimate it was made from, the layouts of the grids. Kept in a file
    ''' (binary serialisation).
    ''' </summary>
    <Serializable>
    Public Class PivotTemplate

        ''' <summary>A field of the minutes in the template.</summary>
        <Serializable>
        Public Class FieldInfo
            ''' <summary>The mnemonic (ColumnID) of the field.</summary>
            Public FieldName As String = ""
            ''' <summary>The name shown (every language, "default{FR}texte").</summary>
            Public ShownName As String = ""
            Public SetOfFieldName As String = ""
            Public Selected As Boolean
            Public Sum As Boolean
            Public Min As Boolean
            Public Max As Boolean
            Public Avg As Boolean
            Public Cnt As Boolean
            ''' <summary>A numeric field that adds up (costs, quantities, times).</summary>
            Public IsSum As Boolean
            ''' <summary>A field of a list or the kind of a set.</summary>
            Public IsListOrKindId As Boolean
            Public FieldFormat As Ixdaza.CommonApi.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldString
            Public NumberFormat As String = ""
            Public HAlign As Ixdaza.CommonApi.ColumnHalign = Ixdaza.CommonApi.ColumnHalign.General
            Public BackColor As Color = Color.Empty
            Public PositionOfField As Integer
            Public Currency As String = ""
            ''' <summary>An amount of money (costs, prices): its name shows the currency.</summary>
            <OptionalField> Public IsCurrencyField As Boolean
            Public TimeUnit As String = ""
            Public Period As EPeriod = EPeriod.Month

            ''' <summary>The name shown, with the currency of money fields, without "/".</summary>
            Public Function ShownNameCurNoSlash(ByVal MyAPI As Common) As String
                Dim language = LocaliseUserSettingsAPI.CurrentLanguage
                Dim name = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(ShownName, language)
                If name = "" Then name = FieldName
                Dim setName = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(SetOfFieldName, language)
                If setName <> "" Then name = setName & " " & name
                If Currency <> "" AndAlso IsCurrencyField Then name &= " (" & Currency & ")"
                Return name.Replace("/", " ").Replace("  ", " ").Trim()
            End Function

            Public Function get_ShownNameCurNoSlash(ByVal MyAPI As Common) As String
                Return ShownNameCurNoSlash(MyAPI)
            End Function
        End Class

        ''' <summary>The fields by mnemonic.</summary>
        Public SelectedFields As New Dictionary(Of String, FieldInfo)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>The estimate the template was made from (full path).</summary>
        Public MasterEstimate As String = ""
        ''' <summary>The rows of the overhead minute are included.</summary>
        Public IncludeOverhead As Boolean
        ''' <summary>The layouts of the pivot grid and of the data grid (Nothing = default).</summary>
        Public PivotLayout As MemoryStream
        Public DataLayout As MemoryStream

        Public Sub Save(ByVal FileName As String)
            Dim dir = Path.GetDirectoryName(Path.GetFullPath(FileName))
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Using fs As New FileStream(FileName, FileMode.Create, FileAccess.Write)
                Dim formatter As New BinaryFormatter
                formatter.Serialize(fs, Me)
            End Using
        End Sub

        ''' <summary>A template read from its file (an empty template when the file does not exist).</summary>
        Public Shared Function Load_template(ByVal FileName As String) As PivotTemplate
            If String.IsNullOrEmpty(FileName) OrElse Not File.Exists(FileName) Then Return New PivotTemplate
            Using fs As New FileStream(FileName, FileMode.Open, FileAccess.Read)
                Dim formatter As New BinaryFormatter
                Return CType(formatter.Deserialize(fs), PivotTemplate)
            End Using
        End Function

        ''' <summary>The field information of a field definition.</summary>
        Friend Shared Function FieldInfoOf(ByVal cd As ColumnDefiner, ByVal currency As String) As FieldInfo
            Dim fi As New FieldInfo With {.FieldName = cd.ColumnId, .ShownName = cd.ShownFieldName, .SetOfFieldName = cd.SetOfFieldName,
                                          .FieldFormat = cd.FieldFormat, .NumberFormat = cd.NumberFormat, .BackColor = cd.BackColor,
                                          .PositionOfField = cd.PositionOfField, .Currency = currency, .TimeUnit = cd.UnitOfTheList, .Period = cd.Period}
            Dim align As Ixdaza.CommonApi.ColumnHalign
            If [Enum].TryParse(cd.HAlign.ToString(), align) Then fi.HAlign = align
            fi.IsCurrencyField = cd.IsCurrencyField
            fi.IsSum = cd.NeedsSum OrElse cd.SumType = ColumnDefiner.ESumType.cumulativeSum OrElse cd.SumType = ColumnDefiner.ESumType.Sum
            fi.IsListOrKindId = cd.ListBox <> 0 OrElse cd.HardColumnName.EndsWith("KindID", StringComparison.OrdinalIgnoreCase)
            fi.Sum = fi.IsSum
            Return fi
        End Function

        ''' <summary>True for a field that a pivot can show (not a document, not a system key).</summary>
        Friend Shared Function IsPivotField(ByVal cd As ColumnDefiner) As Boolean
            If cd Is Nothing OrElse cd.ColumnId = "" Then Return False
            Select Case cd.FieldFormat
                Case Ixdaza.CommonApi.FieldFormat.FldLongBinary, Ixdaza.CommonApi.FieldFormat.EmbeddedWord
                    Return False
            End Select
            If cd.FromWhichTable = FromWhichTableEnum.DataMinutesPLDetail Then Return False
            Return Not cd.ReservedForSystem OrElse cd.ColumnId = "Quantity"
        End Function

        ''' <summary>
        ''' Brings the fields in line with those of the estimate: a field the estimate has and the
        ''' template has not is added (not selected; selected when SelectNewFields), a field the
        ''' estimate no longer has is dropped; the choices of the user on the others are kept, their
        ''' formats follow the estimate.
        ''' </summary>
        Public Sub SynchronizeWithEstimate(ByVal Estimate As Estimate, ByVal SelectNewFields As Boolean)
            If Estimate Is Nothing Then Return
            Dim currency As String = ""
            Try
                currency = Estimate.GetMasterCurrency()
            Catch
            End Try
            Dim fields = Estimate.GetColumnDefinitionMap(Estimate.View.AllColumns, False, "")
            Dim kept As New Dictionary(Of String, FieldInfo)(StringComparer.OrdinalIgnoreCase)
            For Each cd In fields.Values
                If Not IsPivotField(cd) Then Continue For
                Dim fresh = FieldInfoOf(cd, currency)
                Dim existing As FieldInfo = Nothing
                If SelectedFields.TryGetValue(cd.ColumnId, existing) Then
                    fresh.Selected = existing.Selected
                    fresh.Sum = existing.Sum
                    fresh.Min = existing.Min
                    fresh.Max = existing.Max
                    fresh.Avg = existing.Avg
                    fresh.Cnt = existing.Cnt
                    If existing.NumberFormat <> "" Then fresh.NumberFormat = existing.NumberFormat
                    If existing.BackColor <> Color.Empty Then fresh.BackColor = existing.BackColor
                Else
                    fresh.Selected = SelectNewFields
                End If
                kept(cd.ColumnId) = fresh
            Next
            SelectedFields = kept
            If MasterEstimate = "" Then MasterEstimate = Estimate.FullPathOnDisk
        End Sub

    End Class

    Partial Public Class Common

        ''' <summary>The index of the overhead minute (its rows are left out unless asked for).</summary>
        Public Const OverheadMinuteIndex As String = "ZZZZZZZZZZZZZZZZZZZZZZZZ"

        ''' <summary>
        ''' The rows of the minutes of estimates as a table for a pivot: one row per row of the
        ''' minutes of every task (of the estimate given, or of each estimate file of the list), with
        ''' the columns EstimateFile, WBS_Item, LineNumber, BoQHexIndex and one column per selected
        ''' field of the template (named by its mnemonic; numbers as Double, dates as Julian days).
        ''' The rows of the overhead minute (BoQHexIndex ZZZ...) come when the template includes it.
        ''' Progress is raised per estimate.
        ''' </summary>
        Public Function GetDataFromEstimates(ByVal EstimateFiles As List(Of String), ByVal Template As PivotTemplate, ByVal Estimate As Estimate, ByVal WithHeaderRows As Boolean,
                                             Optional ByVal Reserved1 As Object = Nothing, Optional ByVal Reserved2 As Object = Nothing, Optional ByVal Reserved3 As Object = Nothing,
                                             Optional ByVal Reserved4 As Object = Nothing, Optional ByVal Reserved5 As Object = Nothing, Optional ByVal Reserved6 As Object = Nothing) As DataTable
            If Template Is Nothing Then Return Nothing
            Dim fields = Template.SelectedFields.Values.Where(Function(f) f.Selected).OrderBy(Function(f) f.PositionOfField).ToList()
            Dim dt As New DataTable("Minutes")
            dt.Columns.Add("EstimateFile", GetType(String))
            dt.Columns.Add("WBS_Item", GetType(String))
            dt.Columns.Add("LineNumber", GetType(Integer))
            dt.Columns.Add("BoQHexIndex", GetType(String))
            For Each f In fields
                If dt.Columns.Contains(f.FieldName) Then Continue For
                Dim numeric = Not Estimate.IsTextFieldFormat(CInt(f.FieldFormat)) OrElse Estimate.IsDateFieldFormat(CInt(f.FieldFormat))
                dt.Columns.Add(f.FieldName, If(numeric, GetType(Double), GetType(String)))
            Next
            Dim sources As New List(Of String)
            If EstimateFiles Is Nothing OrElse EstimateFiles.Count = 0 Then
                If Estimate Is Nothing Then Return dt
                sources.Add(Nothing)
            Else
                sources.AddRange(EstimateFiles)
            End If
            For Each file In sources
                Dim es As Estimate = Estimate
                Dim opened As Boolean = False
                Try
                    If file IsNot Nothing Then
                        RaiseProgress(Estimate.ProgressEvents.LoadingData, file)
                        es = OpenEstimate(file, True, "")
                        opened = True
                    End If
                    AppendMinuteRows(dt, es, fields, If(file, es.FullPathOnDisk), Template.IncludeOverhead, WithHeaderRows)
                Finally
                    If opened AndAlso es IsNot Nothing Then es.CloseEstimate()
                End Try
            Next
            Return dt
        End Function

        Private Shared Sub AppendMinuteRows(dt As DataTable, es As Estimate, fields As List(Of PivotTemplate.FieldInfo), fileName As String, includeOverhead As Boolean, withHeaderRows As Boolean)
            Dim names = fields.Select(Function(f) f.FieldName).ToList()
            Dim labels As New Dictionary(Of String, String)
            Dim roots As New List(Of String)
            For Each row As DataRow In es.GetDataTable("SELECT BoQHexIndex, BoQLabel FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0",
                                                       Estimate.P("@Version", es.ProgressStatement)).Rows
                Dim hex = CStr(row(0))
                labels(hex) = If(IsDBNull(row(1)), "", CStr(row(1)))
                Dim root = hex.Substring(0, Math.Min(3, hex.Length)).PadRight(24, "0"c)
                If hex.Length = 24 AndAlso Not roots.Contains(root) Then roots.Add(root)
            Next
            Dim parts As New List(Of Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object))))
            For Each root In roots
                parts.Add(es.GetRowInfoWithRawData(root, names, withHeaderRows))
            Next
            If includeOverhead Then parts.Add(es.GetRowInfoWithRawData(OverheadMinuteIndex, names, withHeaderRows))
            For Each part In parts
                For Each task In part
                    Dim label As String = ""
                    labels.TryGetValue(task.Key, label)
                    For Each line In task.Value
                        Dim r = dt.NewRow()
                        r("EstimateFile") = fileName
                        r("WBS_Item") = If(label, "")
                        r("LineNumber") = line.Key
                        r("BoQHexIndex") = task.Key
                        For Each f In fields
                            Dim value As Object = Nothing
                            If Not line.Value.TryGetValue(f.FieldName, value) OrElse value Is Nothing OrElse IsDBNull(value) Then Continue For
                            If dt.Columns(f.FieldName).DataType Is GetType(Double) Then
                                If TypeOf value Is Date Then
                                    r(f.FieldName) = JulianDayFromDateTime(CDate(value))
                                ElseIf IsNumeric(value) Then
                                    r(f.FieldName) = CDbl(value)
                                End If
                            Else
                                r(f.FieldName) = CStr(value)
                            End If
                        Next
                        dt.Rows.Add(r)
                    Next
                Next
            Next
        End Sub

    End Class

End Namespace
