' Filters the estimates of one database file by per-column conditions and returns them sorted,
' with subtotal rows between the groups, and also converts a filter to and from XML. The default
' indexer first runs ApplyFilter, which fills a buffer from layer 0. It then runs Sort, which
' groups that buffer by the primary and secondary subtotal columns and orders each group through
' GetSortedList. Which columns act as subtotal or ordering columns is decided from ColumnFilters,
' by flags and by the Ordering text. Both result lists are instance state shared by these steps,
' so filtering must run before sorting, and every read rebuilds both lists.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows.Forms

Public Class Filter
    Private Shared logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()
    Private nameValue As String = ""
    Private versionResultValue As String
    Private custBeginsWithValue As Object = ""
    Private estBeginsWithValue As Object = ""
    Private currencyValue As String
    Private buildFromValue As Date
    Private buildToValue As Date
    Private limitFromValue As Date
    Private limitToValue As Date
    Private colPrimCommonNameValue As String
    Private colSecCommonNameValue As String
    Public filename As String
    Private filterCountValue As Integer = 0
    ''' <summary>
    ''' Working buffer: ApplyFilter fills it with the matching estimates, then Sort reuses it to
    ''' hold the estimates of the group being collected until that group is flushed.
    ''' </summary>
    Private lstResultEsts As New List(Of Estimate2)
    ''' <summary>
    ''' Output returned by the indexer, holding Estimate2 rows and SubTotal rows in display order;
    ''' it is cleared and refilled on every read, so a caller keeping the reference sees it change.
    ''' </summary>
    Private lstResultWithTotals As New List(Of Object)
    Public RowID As Integer
    ''' <summary>
    ''' Conditions applied by ApplyFilter; the same list also marks which columns drive subtotals
    ''' and ordering.
    ''' </summary>
    Private columnFiltersValue As New List(Of ColumnFilter)

    ''' <summary>
    ''' Parameterless constructor needed by XmlSerializer in GetValue and GetFilterFromValue;
    ''' filename stays unset here, yet ApplyFilter and Sort need it to look up the database.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(filename As String)
        Me.filename = filename
    End Sub

    Public Property Name As String
        Get
            Return Me.nameValue
        End Get
        Set(ByVal value As String)
            Me.nameValue = value
        End Set
    End Property

    Public Property ColumnFilters As List(Of ColumnFilter)
        Get
            Return columnFiltersValue
        End Get
        Set(ByVal value As List(Of ColumnFilter))
            columnFiltersValue = value
        End Set
    End Property

    <XmlIgnore>
    Public ReadOnly Property ColPrimSub As ColumnFilter
        Get
            Try
                ' Takes the first filter flagged for primary subtotals, and any further flagged
                ' ones are ignored. An exception, such as a Nothing ColumnFilters list, is
                ' reported and gives Nothing.
                Dim filter As ColumnFilter = Me.ColumnFilters.FirstOrDefault(Function(colF2 As ColumnFilter) colF2.UsePrimSubTotals)
                If (filter IsNot Nothing) Then
                    Return filter
                End If
            Catch ex As Exception
                MelneRia.Utility.MyError(ex, False)
            End Try
            Return Nothing
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property ColSecSub As ColumnFilter
        Get
            Try
                Dim filter As ColumnFilter = Me.ColumnFilters.FirstOrDefault(Function(colF2 As ColumnFilter) colF2.UseSecSubTotals)
                If (filter IsNot Nothing) Then
                    Return filter
                End If
            Catch ex As Exception
                MelneRia.Utility.MyError(ex, False)
            End Try
            Return Nothing
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property ColPrimOrder As ColumnFilter
        Get
            Try
                ' The ordering role is found by comparing Ordering to a resource string, so it
                ' depends on that exact text.
                Dim filter As ColumnFilter = Me.ColumnFilters.FirstOrDefault(Function(colF2 As ColumnFilter) colF2.Ordering = My.Resources.Filter_PrimarySorting)
                If (filter IsNot Nothing) Then
                    Return filter
                End If
            Catch ex As Exception
                MelneRia.Utility.MyError(ex, False)
            End Try
            Return Nothing
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property ColSecOrder As ColumnFilter
        Get
            Try
                Dim filter As ColumnFilter = Me.ColumnFilters.FirstOrDefault(Function(colF2 As ColumnFilter) colF2.Ordering = My.Resources.Filter_SecondarySorting)
                If (filter IsNot Nothing) Then
                    Return filter
                End If
            Catch ex As Exception
                MelneRia.Utility.MyError(ex, False)
            End Try
            Return Nothing
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsBothSub As Boolean
        Get
            Return (Me.ColPrimSub IsNot Nothing AndAlso Me.ColSecSub IsNot Nothing)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsPrimSub As Boolean
        Get
            Return (Me.ColPrimSub IsNot Nothing)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsSecSub As Boolean
        Get
            Return (Me.ColSecSub IsNot Nothing)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsBothSubEqual As Boolean
        Get
            ' True when one ColumnFilter carries both subtotal flags, and also when neither is
            ' set, since Nothing Is Nothing holds; Sort only reads it after checking that at least
            ' one is set.
            Return (Me.ColSecSub Is Me.ColPrimSub)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsBothOrder As Boolean
        Get
            Return (Me.ColPrimOrder IsNot Nothing AndAlso Me.ColSecOrder IsNot Nothing)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsPrimOrder As Boolean
        Get
            Return (Me.ColPrimOrder IsNot Nothing)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsSecOrder As Boolean
        Get
            Return (Me.ColSecOrder IsNot Nothing)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property IsBothOrderEqual As Boolean
        Get
            ' Like IsBothSubEqual, also True when no ordering filter exists at all.
            Return (Me.ColSecOrder Is Me.ColPrimOrder)
        End Get
    End Property

    Private Sub ApplyFilter()
        Try
            Me.lstResultEsts.Clear()
            ' Only layer 0 estimates are tested; each starts as a match and is dropped once any
            ' condition fails, so the conditions combine with AND.
            For Each est As Estimate2 In DB_API.DB_APIShared(Me.filename).LstEstimates.GetEstimatesFromLayer(0)
                Dim AllFiltersTrue As Boolean = True
                For Each filt As ColumnFilter In Me.ColumnFilters
                    Dim value As Object
                    If (Not filt.Col.IsFreeField) Then
                        value = est.GetFieldValue(filt.Col, False)
                    Else
                        value = est.GetFreeFieldValue(filt.Col, False)
                    End If

                    ' A non-Nothing text pattern takes precedence: the column type is then ignored
                    ' and the value is matched as lower-case text.
                    If (filt.Filter1 IsNot Nothing) Then
                        Dim v As String = ""
                        If (value IsNot Nothing) Then
                            v = value.ToString().ToLower()
                        End If
                        ' Matching ignores case; the pattern is trimmed but the value is not, and
                        ' a pattern that is empty after trimming imposes no condition.
                        Dim s As String = filt.Filter1.ToLower().Trim()
                        If (s <> "") Then
                            ' Stars count only at the ends, and every star is removed before
                            ' comparing. Example: "*ab" keeps "crab", "ab*" keeps "abc", and
                            ' "*ab*" keeps any value containing "ab", since its three tests
                            ' together amount to Contains. A Nothing value is compared as an empty
                            ' string, so only a pattern made of stars alone lets it pass.
                            If (s.StartsWith("*") OrElse s.EndsWith("*")) Then
                                If ((s.StartsWith("*") AndAlso v.EndsWith(s.Replace("*", ""))) OrElse
                                    (s.EndsWith("*") AndAlso v.StartsWith(s.Replace("*", ""))) OrElse
                                    (s.StartsWith("*") AndAlso s.EndsWith("*") AndAlso v.Contains(s.Replace("*", "")))) Then
                                Else
                                    AllFiltersTrue = False
                                End If
                            Else
                                ' Without an edge star the pattern is a plain substring test, and
                                ' a star inside it is compared literally.
                                If (Not v.Contains(s)) Then
                                    AllFiltersTrue = False
                                End If
                            End If
                        End If
                    ElseIf (filt.Col.UseWhatEnum = UseWhat.number) Then
                        ' Missing bounds become open ends: Nothing converts to 0 and is then
                        ' widened to Double.MinValue, and a bound that fails to convert is handled
                        ' the same way. A bound that really is 0 stays 0, because FilterFrom is
                        ' then not Nothing.
                        Dim fromValue As Double = 0.0
                        Try
                            fromValue = filt.FilterFrom
                            If (fromValue = 0 AndAlso filt.FilterFrom Is Nothing) Then
                                fromValue = Double.MinValue
                            End If
                        Catch ex As Exception
                            fromValue = Double.MinValue
                        End Try
                        Dim toValue As Double = 0.0
                        Try
                            toValue = filt.FilterTo
                            If (toValue = 0 AndAlso filt.FilterTo Is Nothing) Then
                                toValue = Double.MaxValue
                            End If
                        Catch ex As Exception
                            toValue = Double.MaxValue
                        End Try
                        ' A Nothing value, or one that cannot convert, counts as 0. With bounds 5
                        ' to 10 it is dropped, and with bounds -1 to 1 it is kept.
                        Dim numericValue As Double = 0.0
                        Try
                            If (value IsNot Nothing) Then
                                numericValue = value
                            End If
                        Catch ex As Exception
                        End Try
                        ' Both bounds are inclusive.
                        If (Not (numericValue >= fromValue And numericValue <= toValue)) Then
                            AllFiltersTrue = False
                        End If
                    ElseIf (filt.Col.UseWhatEnum = UseWhat.datum) Then
                        ' Absent or unconvertible bounds fall back to the years 1000 and 3000,
                        ' which act as open ends.
                        Dim v_min As DateTime = New DateTime(1000, 1, 1)
                        Try
                            If (filt.FilterFrom IsNot Nothing) Then
                                v_min = Convert.ToDateTime(filt.FilterFrom)
                            End If
                        Catch ex As Exception
                        End Try
                        Dim v_max As DateTime = New DateTime(3000, 1, 1)
                        Try
                            If (filt.FilterTo IsNot Nothing) Then
                                v_max = Convert.ToDateTime(filt.FilterTo)
                            End If
                        Catch ex As Exception
                        End Try
                        ' The value is converted with DateTimeFromJulianDay. If that fails it
                        ' counts as 1 January 2000, which passes unless a bound excludes that
                        ' date.
                        Dim dt_value As DateTime = New DateTime(2000, 1, 1)
                        Try
                            dt_value = QDAPI.Common.DateTimeFromJulianDay(value, 0)
                        Catch ex As Exception
                        End Try
                        If Not (dt_value >= v_min And dt_value <= v_max) Then
                            AllFiltersTrue = False
                        End If
                    End If
                Next filt
                If (AllFiltersTrue) Then
                    Me.lstResultEsts.Add(est)
                End If
            Next est
        Catch ex As Exception
            ' An exception stops filtering and leaves the buffer holding only the estimates
            ' accepted so far.
            MelneRia.Utility.MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the old-layer rows shown under an expanded estimate when time tracking is on, capped
    ''' by readingDepth: depth 3 with 5 old layers gives 3, and a collapsed estimate gives 0. Sort
    ''' adds this to the primary group's Rows.
    ''' </summary>
    Private Function ShownOldLayers(loopEst As Estimate2, settings As Settings) As Integer
        If (loopEst.Expanded AndAlso settings.timeTrackingEnabled = True) Then
            Return Math.Min(settings.readingDepth, loopEst.LstOldEstimateLayers.Count)
        End If
        Return 0
    End Function

    Private Sub Sort(ByVal col As Column, ByVal sortOrder As Boolean)
        Try
            Dim result As Object = Nothing
            ' Orders by the subtotal keys so that equal keys form contiguous runs; the walk below
            ' finds the end of a group by a change of key, which only works on this ordering.
            If (Me.IsSecSub AndAlso Me.IsPrimSub) Then
                result = (From el As Estimate2 In lstResultEsts.ToList()
                          Order By el.GetFieldValue(Me.ColPrimSub.Col, False),
                          el.GetFieldValue(Me.ColSecSub.Col, False))
            ElseIf (Me.IsSecSub) Then
                result = (From el As Estimate2 In lstResultEsts.ToList()
                          Order By el.GetFieldValue(Me.ColSecSub.Col, False))
            ElseIf (Me.IsPrimSub) Then
                result = (From el As Estimate2 In lstResultEsts.ToList()
                          Order By el.GetFieldValue(Me.ColPrimSub.Col, False))
            Else
                result = lstResultEsts.ToList()
            End If

            Me.lstResultEsts.Clear()
            Me.lstResultWithTotals.Clear()
            ' State for the grouping walk: the sort strings carry the key of the group being
            ' closed into its SubTotal, the compare strings hold the previous estimate's keys, and
            ' the counters hold the rows of the open groups.
            Dim sortStringSecSub As String = ""
            Dim sortStringPrimSub As String = ""
            Dim lineInPrimSubGroup As Integer = 0
            Dim lineInSecSubGroup As Integer = 0
            Dim compareStringSecSub As String = ""
            Dim compareStringPrimSub As String = ""
            Dim settings As Settings = DB_API.DB_APIShared(filename).Setting
            If (Me.ColSecSub IsNot Nothing OrElse Me.ColPrimSub IsNot Nothing) Then
                Dim secTotal As New SubTotal
                Dim primTotal As New SubTotal
                For Each est As Estimate2 In result
                    ' Closes a secondary group when its key changes and it holds rows. The
                    ' buffered estimates are appended in display order, then a SubTotal whose Rows
                    ' is their count, and the primary counter gains one for that subtotal row.
                    ' This is skipped when both roles share one column, since the primary total
                    ' alone covers it.
                    If ((Me.ColSecSub IsNot Nothing AndAlso est.GetFieldValue(Me.ColSecSub.Col) <> compareStringSecSub) And lineInSecSubGroup > 0 AndAlso Not Me.IsBothSubEqual) Then
                        For Each est2 As Object In Me.GetSortedList(Me.lstResultEsts, col, sortOrder)
                            Me.lstResultWithTotals.Add(est2)
                        Next est2
                        Me.lstResultEsts.Clear()
                        secTotal = New SubTotal With {.Rows = lineInSecSubGroup}
                        secTotal.SortingName = sortStringSecSub
                        Me.lstResultWithTotals.Add(secTotal)
                        lineInSecSubGroup = 0
                        lineInPrimSubGroup += 1
                    End If

                    Dim sortValue As Object = Nothing
                    If (Me.ColPrimSub IsNot Nothing) Then
                        sortValue = est.GetFieldValue(Me.ColPrimSub.Col)
                    End If
                    If (sortValue Is Nothing) Then
                        sortValue = ""
                    End If
                    ' The primary key changed, so the open primary group is closed; a Nothing key
                    ' is compared as an empty string.
                    If (sortValue.ToString() <> compareStringPrimSub And lineInPrimSubGroup > 0) Then
                        If (Not Me.ColSecSub Is Nothing) Then
                            ' If the last item is a secondary SubTotal, the secondary group was
                            ' just closed above. Otherwise, as when prim A/sec X is followed by
                            ' prim B/sec X, the secondary key did not change, and the secondary
                            ' group is closed here before the primary total.
                            If (Me.lstResultWithTotals.Count = 0 OrElse Not TypeOf Me.lstResultWithTotals.LastOrDefault Is SubTotal OrElse DirectCast(Me.lstResultWithTotals.LastOrDefault, SubTotal).IsPrim) Then
                                If (Not Me.IsBothSubEqual) Then
                                    For Each est2 As Object In Me.GetSortedList(Me.lstResultEsts, col, sortOrder)
                                        Me.lstResultWithTotals.Add(est2)
                                    Next est2
                                    Me.lstResultEsts.Clear()
                                    secTotal = New SubTotal With {.Rows = lineInSecSubGroup}
                                    secTotal.SortingName = sortStringSecSub
                                    Me.lstResultWithTotals.Add(secTotal)
                                    lineInSecSubGroup = 0
                                    lineInPrimSubGroup += 1
                                End If
                            End If
                        End If
                        ' Appends any estimates still buffered, adding their visible old layers to
                        ' the primary Rows, then the primary SubTotal; after a secondary close the
                        ' buffer is already empty.
                        For Each el As Object In Me.GetSortedList(Me.lstResultEsts, col, sortOrder)
                            lineInPrimSubGroup += ShownOldLayers(el, settings)
                            Me.lstResultWithTotals.Add(el)
                        Next el
                        Me.lstResultEsts.Clear()
                        primTotal = New SubTotal With {.IsPrim = True, .Rows = lineInPrimSubGroup}
                        primTotal.SortingName = sortStringPrimSub
                        Me.lstResultWithTotals.Add(primTotal)
                        lineInPrimSubGroup = 0
                    End If
                    ' When only a secondary subtotal column exists, the primary key stays empty,
                    ' so no primary total appears until the end, where a single one covers
                    ' everything.
                    sortStringPrimSub = If(Me.ColPrimSub IsNot Nothing, est.GetFieldValue(Me.ColPrimSub.Col), "")
                    If (Me.IsSecSub) Then
                        sortStringSecSub = est.GetFieldValue(Me.ColSecSub.Col)
                        compareStringSecSub = sortStringSecSub
                    End If
                    compareStringPrimSub = sortStringPrimSub
                    lineInPrimSubGroup += 1
                    lineInSecSubGroup += 1
                    Me.lstResultEsts.Add(est)
                Next est

                ' Final secondary close. It runs only if some row or subtotal has already been
                ' written, so when no group was closed during the walk, no secondary total is
                ' added here.
                If (Me.ColSecSub IsNot Nothing And Me.lstResultWithTotals.Count > 0 AndAlso Not Me.IsBothSubEqual) Then
                    For Each est2 As Object In Me.GetSortedList(Me.lstResultEsts, col, sortOrder)
                        Me.lstResultWithTotals.Add(est2)
                    Next est2
                    Me.lstResultEsts.Clear()
                    secTotal = New SubTotal With {.Rows = lineInSecSubGroup}
                    secTotal.SortingName = sortStringSecSub
                    Me.lstResultWithTotals.Add(secTotal)
                    lineInPrimSubGroup += 1
                End If
                ' Final primary close; an empty filter result still yields one primary SubTotal
                ' with Rows 0.
                For Each est As Object In Me.GetSortedList(Me.lstResultEsts, col, sortOrder)
                    lineInPrimSubGroup += ShownOldLayers(est, settings)
                    Me.lstResultWithTotals.Add(est)
                Next est
                Me.lstResultEsts.Clear()
                primTotal = New SubTotal With {.IsPrim = True, .Rows = lineInPrimSubGroup}
                primTotal.SortingName = sortStringPrimSub
                Me.lstResultWithTotals.Add(primTotal)
            Else
                Me.lstResultWithTotals.Clear()
                ' Without subtotal columns the output is just the filtered estimates ordered by
                ' GetSortedList.
                Me.lstResultWithTotals.AddRange(Me.GetSortedList(result, col, sortOrder))
            End If
        Catch ex As Exception
            ' On error the output keeps whatever was written before the exception.
            MelneRia.Utility.MyError(ex, False)
        End Try
    End Sub

    <XmlIgnore>
    Default Public ReadOnly Property FilteredSortedEstimates(ByVal col As Column, ByVal sortOrder As Boolean) As List(Of Object)
        Get
            Try
                ' Filtering must come first, because Sort reads the buffer that ApplyFilter fills.
                ' The list returned is the field itself, rebuilt on every read.
                Me.ApplyFilter()
                Me.Sort(col, sortOrder)
                Me.filterCountValue = Me.lstResultWithTotals.Count
            Catch ex As Exception
                MelneRia.Utility.MyError(ex, False)
            End Try
            Return Me.lstResultWithTotals
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    Public Function IsNothing(datetime As Date) As Boolean
        Try
            ' A date counts as empty if it equals Date.MinValue or has a time of exactly 10:10:10,
            ' whatever the day.
            If datetime = Date.MinValue Or (datetime.Hour = 10 And datetime.Minute = 10 And datetime.Second = 10) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)
        End Try
        Return True
    End Function

    Private Function GetSortedList(lstResultEsts As List(Of Estimate2), ByVal col As Column, ByVal sortOrder As Boolean)
        Dim lstReturnSegmentEsts As New List(Of Estimate2)
        Dim est As Estimate2
        Try
            ' An explicit column takes precedence over the ordering filters. It sorts ascending,
            ' and sortOrder True reverses the result to descending, which also reverses the order
            ' of ties; the ordering filters only sort ascending.
            If (col IsNot Nothing) Then
                Dim result = From el As Estimate2 In lstResultEsts Order By el.GetFieldValue(col)
                For Each est In result
                    lstReturnSegmentEsts.Add(est)
                Next
                If (sortOrder) Then
                    lstReturnSegmentEsts.Reverse()
                End If
            ElseIf (Me.IsSecOrder AndAlso Me.IsPrimOrder) Then
                lstReturnSegmentEsts = (From el As Estimate2 In lstResultEsts Order By el.GetFieldValue(Me.ColPrimOrder.Col), el.GetFieldValue(Me.ColSecOrder.Col)).ToList()
            ElseIf (Me.IsPrimOrder) Then
                lstReturnSegmentEsts = (From el As Estimate2 In lstResultEsts Order By el.GetFieldValue(Me.ColPrimOrder.Col)).ToList()
            ElseIf (Me.IsSecOrder) Then
                lstReturnSegmentEsts = (From el As Estimate2 In lstResultEsts Order By el.GetFieldValue(Me.ColSecOrder.Col)).ToList()
            Else
                ' With no column and no ordering filter, the input order is kept in a copy. The
                ' function has no declared type, so it returns Object, and on error the partly
                ' built list is returned.
                lstReturnSegmentEsts = lstResultEsts.ToList()
            End If
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)
        End Try
        Return lstReturnSegmentEsts
    End Function

    Function GetValue() As String
        Dim xmlString As String = ""
        Try
            ' XmlSerializer writes the public read/write members, here Name, ColumnFilters,
            ' filename and RowID, while the XmlIgnore marks keep the computed properties out. On
            ' failure an empty string is returned.
            Dim ser As New XmlSerializer(New Database_Management_API.Filter().GetType())
            Dim writer As New StringWriter()
            ser.Serialize(writer, Me)
            xmlString = writer.ToString()
            writer.Close()
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)
        End Try
        Return xmlString
    End Function

    Shared Function GetFilterFromValue(ByVal value As String, filename As String) As Filter
        Dim tmpFilter As Filter
        Try
            Dim ser As New XmlSerializer(New Database_Management_API.Filter().GetType())
            ' Deserialize returns Object, which is assigned through late binding; if it throws,
            ' tmpFilter stays Nothing and Nothing is returned after the message box.
            tmpFilter = ser.Deserialize(New System.IO.StringReader(value))
            ' Checks each stored column against the current columns of the given file by RowID: a
            ' match gets the current FirstHeaderAll, and a column no longer present loses its
            ' condition. Looping over a ToList copy allows Remove inside the loop. The filename
            ' argument only drives this lookup; the filter's own filename comes from the XML.
            Dim cols As Columns = Columns.LstColumns(0, filename)
            For Each colF As ColumnFilter In tmpFilter.ColumnFilters.ToList()
                Dim col As Column = cols.FirstOrDefault(Function(c3 As Column) c3.RowID = colF.Col.RowID)
                If (col IsNot Nothing) Then
                    colF.Col.FirstHeaderAll = col.FirstHeaderAll
                Else
                    tmpFilter.ColumnFilters.Remove(colF)
                End If
            Next colF
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)
            MessageBox.Show("Error converting Filter from file to object.")
        End Try
        Return tmpFilter
    End Function
End Class
