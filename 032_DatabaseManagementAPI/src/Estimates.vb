' Estimates is a list of Estimate2 items that adds layer filtering, a reload from the DB_API
' object for a file name, and scans of existing estimate numbers for the highest numeric part.
' Refresh clears the list, refills it through FillEstimatesOld, links database rows to entries by
' Guid, then calls RefreshFFs to rebuild each entry's free-field list. GetRelativeToNumber and
' GetGreatestAbsolute read that file's DB_API settings and return the largest positive number
' found as a string, or "0". Each method catches any exception and passes it to MyError with
' False, so a failure ends the work early instead of reaching the caller.
Imports NLog
Imports MelneRia.Utility

Partial Public Class Estimates
    Inherits List(Of Estimate2)
    Private Shared logger As Logger = LogManager.GetCurrentClassLogger()
    ''' <summary>
    ''' Copies the references into a List(Of Object) in the same order; a Nothing argument makes the
    ''' For Each throw, which is caught, so an empty list comes back.
    ''' </summary>
    Public Shared Function ToObjectArray(lstEsts As List(Of Estimate2)) As List(Of Object)
        Dim ret As New List(Of Object)
        Try
            For Each est In lstEsts
                ret.Add(est)
            Next
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Wraps the same Estimate2 objects in a new Estimates, so changes to an item show through both
    ''' lists.
    ''' </summary>
    Public Shared Function ToEstimates(lstEsts As List(Of Estimate2)) As Estimates
        Dim ret As New Estimates
        Try
            For Each est In lstEsts
                ret.Add(est)
            Next
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' The query is deferred and runs inside AddRange; the result keeps list order and is empty
    ''' when no entry has that Layer.
    ''' </summary>
    Public Function GetEstimatesFromLayer(layer As Integer) As Estimates
        Dim ret As New Estimates
        Try
            Dim ests = From est In Me Where est.Layer = layer
            ret.AddRange(ests)
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Returns the other entries sharing est2's Guid; est2 itself is skipped by reference, but a
    ''' distinct object with the same Guid is still returned.
    ''' </summary>
    Public Function GetLayerEstimatesFromEstimate(est2 As Estimate2) As Estimates
        Dim ret As New Estimates
        Try
            For Each est In Me
                If est.Guid = est2.Guid Then
                    If est IsNot est2 Then
                        ret.Add(est)
                    End If
                End If
            Next
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Loads all free fields once, then gives each entry those whose Guid matches and whose
    ''' ParentGUID equals its Layer as text, e.g. Guid G on Layer 2 takes fields with Guid G and
    ''' ParentGUID "2". With layers True only entries above Layer 0 are updated and the rest keep
    ''' their old lists.
    ''' </summary>
    Public Sub RefreshFFs(filename As String, Optional layers As Boolean = False)
        Try
            Dim start As DateTime = DateTime.Now
            Dim lstFFs_All = DB_API.DB_APIShared(filename).GetFFs(0, layers)
            Dim endtime As DateTime = DateTime.Now
            Dim elapsedSpan As TimeSpan = endtime.Subtract(start)
            Console.WriteLine(elapsedSpan.TotalMilliseconds)
            Dim lstEsts As List(Of Estimate2) = Me.ToList
            If layers Then
                lstEsts = (From est As Estimate2 In Me Where est.Layer > 0).ToList
            End If
            For Each rEst In lstEsts.AsParallel
                ' ToList materializes the matches before the loop below removes them from
                ' lstFFs_All; removing while the query still enumerated that list would throw.
                Dim lstFFs_Est = (From ff In lstFFs_All.AsParallel Where ff.Guid = rEst.Guid AndAlso ff.ParentGUID = rEst.Layer.ToString).ToList
                rEst.LstFreeFields.Clear()
                rEst.LstFreeFields.AddRange(lstFFs_Est)
                For Each ff In lstFFs_Est
                    ' Matched fields leave the pool, so later entries scan fewer items and each
                    ' field lands in at most one list; if two entries share Guid and Layer, only
                    ' the one processed first receives them.
                    lstFFs_All.Remove(ff)
                Next
            Next
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub
    Public Sub Refresh(filename As String)
        Try
            Me.Clear()
            Dim setting As Settings = DB_API.DB_APIShared(filename).Setting
            Dim readingdepth As Integer = 0
            ' With time tracking off the reading depth passed to FillEstimatesOld stays 0.
            If setting.timeTrackingEnabled Then
                readingdepth = setting.readingDepth
            End If
            Dim start As DateTime = DateTime.Now
            Dim lstEsts1 As Estimates = DB_API.DB_APIShared(filename).FillEstimatesOld(readingdepth)
            Dim endtime As DateTime = DateTime.Now
            Dim elapsedSpan As TimeSpan = endtime.Subtract(start)
            Dim elapsedms = elapsedSpan.TotalMilliseconds
            Me.AddRange(lstEsts1)
            ' Only workbooks with a nonzero BelongsToID contribute rows; their LstDRows(False)
            ' results are flattened into one list.
            Dim lstDRws = (From w In DB_API.DB_APIShared(filename).LstWorkBooks.Values Where w.BelongsToID <> 0).SelectMany(Function(i) i.LstDRows(False)).ToList
            Dim lstDRws_all = lstDRws.ToList
            Dim lstEstsLayer0 = (From est1 In Me Where est1.Layer = 0).ToList
            Dim lstGuids = lstEstsLayer0.SelectMany(Function(est) est.lstDatabaseRowGUIDs).ToList
            ' Layer 0 entries list their row GUIDs directly; every row whose Guid is in that list
            ' is appended, so one row can join several entries.
            For Each est In lstEstsLayer0
                For Each row In lstDRws
                    If est.lstDatabaseRowGUIDs.Contains(row.Guid) Then
                        est.DatabaseRows.Add(row)
                    End If
                Next
            Next
            ' Entries above Layer 0 name their rows through the values of dictDatabaseRowValues;
            ' each value takes the first row with that Guid, and values with no row are skipped.
            Dim lstEstsLayer As List(Of Estimate2) = (From est1 In Me Where est1.Layer > 0).ToList
            For Each est In lstEstsLayer
                For Each kvp In est.dictDatabaseRowValues
                    Dim firstOrDefault = lstDRws_all.FirstOrDefault(Function(r2) r2.Guid = kvp.Value)
                    If firstOrDefault IsNot Nothing Then
                        est.DatabaseRows.Add(firstOrDefault)
                    End If
                Next
            Next
            Dim startff As DateTime = DateTime.Now
            ' Called with layers False, so every entry, Layer 0 included, gets its free fields
            ' rebuilt.
            RefreshFFs(filename)
            Dim endtimeff As DateTime = DateTime.Now
            Dim elapsedSpanff As TimeSpan = endtimeff.Subtract(startff)
            Dim elapsedmsff = elapsedSpanff.TotalMilliseconds
            Console.WriteLine(elapsedmsff)
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub
    Public Function GetRelativeToNumber(filename As String, estExclude As Estimate2, partCompare As String, currentLength As Integer) As String
        Try

            ' An estimate number is read as fixed-width segments (prefix, first next, second next,
            ' suffix) with the number placed by numberPosition 0 to 4, each present segment
            ' followed by the separator. A segment's width is its Long setting, or, when its
            ' option is -1 and fixed text exists, that text's length; width 0 means the segment is
            ' absent.
            Dim db_apiLocal As DB_API = DB_API.DB_APIShared(filename)
            Dim numberOption = db_apiLocal.number
            Dim position = db_apiLocal.numberPosition
            Dim numberLong = db_apiLocal.numberLong
            Dim prefixLong = db_apiLocal.prefixLong
            Dim nspace = 0
            Dim seperator = DB_API.DB_APIShared(filename).seperator
            If db_apiLocal.prefix = -1 AndAlso db_apiLocal.fixedPrefix.Length > 0 Then prefixLong = db_apiLocal.fixedPrefix.Length
            If prefixLong > 0 Then nspace += seperator.Length
            Dim firstNextLong = db_apiLocal.firstNextLong
            If db_apiLocal.firstNext = -1 AndAlso db_apiLocal.fixedNext.Length > 0 Then firstNextLong = db_apiLocal.fixedNext.Length
            If firstNextLong > 0 Then nspace += seperator.Length
            Dim secondNextLong = db_apiLocal.secondNextLong
            If db_apiLocal.secondNext = -1 AndAlso db_apiLocal.fixedSecondNext.Length > 0 Then secondNextLong = db_apiLocal.fixedSecondNext.Length
            If secondNextLong > 0 Then nspace += seperator.Length
            Dim suffixLong = db_apiLocal.suffixLong
            If db_apiLocal.suffix = -1 AndAlso db_apiLocal.fixedSuffix.Length > 0 Then suffixLong = db_apiLocal.fixedSuffix.Length
            If suffixLong > 0 Then nspace += seperator.Length
            Dim totalLength = prefixLong + firstNextLong + secondNextLong + suffixLong + numberLong + seperator.Length
            Dim lstNumbers As New List(Of Integer)
            For Each est In Me
                ' Candidates must be at least currentLength + numberLong characters long and
                ' contain partCompare somewhere.
                If est IsNot estExclude AndAlso est.EstimateNumber.Length > currentLength + numberLong - 1 AndAlso est.EstimateNumber.Contains(partCompare) Then
                    Dim strPrefix As String = ""
                    Dim strfirstnext As String = ""
                    Dim strsecondnext As String = ""
                    Dim strsuffix As String = ""
                    Dim strnum As String = ""
                    ' ipos walks the segments left to right; with prefix 3, firstNext 2, number 4,
                    ' separator "-" and position 2, "ABC-12-0042" gives "ABC" at 0, "12" at 4 and
                    ' "0042" at 7.
                    Dim ipos = 0
                    If position = 0 Then
                        If est.EstimateNumber.Length >= ipos + numberLong Then strnum = est.EstimateNumber.Substring(ipos, numberLong)
                        ipos += numberLong + seperator.Length
                    End If
                    If prefixLong > 0 Then
                        If est.EstimateNumber.Length >= ipos + prefixLong Then strPrefix = est.EstimateNumber.Substring(ipos, prefixLong)
                        ipos += prefixLong + seperator.Length
                    End If
                    If position = 1 Then
                        If est.EstimateNumber.Length >= ipos + numberLong Then strnum = est.EstimateNumber.Substring(ipos, numberLong)
                        ipos += numberLong + seperator.Length
                    End If
                    If firstNextLong > 0 Then
                        If est.EstimateNumber.Length >= ipos + firstNextLong Then strfirstnext = est.EstimateNumber.Substring(ipos, firstNextLong)
                        ipos += firstNextLong + seperator.Length
                    End If
                    If position = 2 Then
                        If est.EstimateNumber.Length >= ipos + numberLong Then strnum = est.EstimateNumber.Substring(ipos, numberLong)
                        ipos += numberLong + seperator.Length
                    End If
                    If secondNextLong > 0 Then
                        If est.EstimateNumber.Length >= ipos + secondNextLong Then strsecondnext = est.EstimateNumber.Substring(ipos, secondNextLong)
                        ipos += secondNextLong + seperator.Length
                    End If
                    If position = 3 Then
                        If est.EstimateNumber.Length >= ipos + numberLong Then strnum = est.EstimateNumber.Substring(ipos, numberLong)
                        ipos += numberLong + seperator.Length
                    End If
                    If suffixLong > 0 Then
                        If est.EstimateNumber.Length >= ipos + suffixLong Then strsuffix = est.EstimateNumber.Substring(ipos, suffixLong)
                        ipos += suffixLong + seperator.Length
                    End If
                    Dim bstartnext As Boolean = False
                    If position = 4 Then
                        If est.EstimateNumber.Length < ipos + numberLong Then
                            ' When the number does not fit at the computed offset, reading
                            ' restarts numberLong characters before the end, and that number is
                            ' then kept without the part match below.
                            ipos = est.EstimateNumber.Length - numberLong
                            bstartnext = True
                        End If
                        If est.EstimateNumber.Length >= ipos + numberLong Then strnum = est.EstimateNumber.Substring(ipos, numberLong)
                    End If
                    If bstartnext Then
                        Dim num As Integer = 0
                        If IsNumeric(strnum) AndAlso Int32.TryParse(strnum, num) AndAlso num > 0 Then
                            lstNumbers.Add(num)
                        End If
                    Else
                        Dim partMatch = ""
                        ' The option picks how many leading segments form the key compared with
                        ' partCompare; in the example above RelativeToNext1 gives "ABC-12". Any
                        ' other value leaves the key empty, so only an empty partCompare matches.
                        Select Case db_apiLocal.number
                            Case "RelativeToPrefix"
                                partMatch = strPrefix
                            Case "RelativeToNext1"
                                partMatch = strPrefix + seperator + strfirstnext
                            Case "RelativeToNext2"
                                partMatch = strPrefix + seperator + strfirstnext + seperator + strsecondnext
                            Case "RelativeToSuffix"
                                partMatch = strPrefix + seperator + strfirstnext + seperator + strsecondnext + seperator + strsuffix
                        End Select
                        If partCompare = partMatch Then
                            Dim num As Integer = 0
                            ' Text that does not parse, or parses to 0, such as "0000", is
                            ' ignored.
                            If IsNumeric(strnum) AndAlso Int32.TryParse(strnum, num) AndAlso num > 0 Then
                                lstNumbers.Add(num)
                            End If
                        End If
                    End If
                End If
            Next
            ' The maximum is returned without padding, so "0042" yields "42".
            If lstNumbers.Count > 0 Then
                Return lstNumbers.Max().ToString
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return "0"
    End Function
    ''' <summary>
    ''' Treats the text between the first firstPart.Length and last lastPart.Length characters as
    ''' the number; only those lengths are used, the part texts themselves are never compared.
    ''' </summary>
    Public Function GetGreatestAbsolute(filename As String, firstPart As String, lastPart As String, Optional estExclude As Estimate2 = Nothing) As String
        Try
            Dim seperator = DB_API.DB_APIShared(filename).seperator
            Dim lstNums As New List(Of Integer)
            For Each est In Me
                If est IsNot estExclude Then
                    Dim prevlen = firstPart.Length + lastPart.Length
                    ' The number must be longer than both parts together, so the middle has at
                    ' least one character.
                    If est.EstimateNumber.Length > prevlen Then
                        Dim middlelen As Integer = est.EstimateNumber.Length - firstPart.Length - lastPart.Length
                        ' Example: firstPart "AB-", lastPart "", separator "-" and number
                        ' "AB-00-17" give middle "00-17", then "0017" after separators are
                        ' removed, then 17.
                        Dim strMiddlePart = est.EstimateNumber.Substring(firstPart.Length, middlelen)
                        ' String.Replace throws on an empty old value, so an empty separator skips
                        ' the removal.
                        If seperator <> "" Then
                            strMiddlePart = strMiddlePart.Replace(seperator, "")
                        End If
                        If IsNumeric(strMiddlePart) Then
                            Dim num As Integer = 0
                            If Int32.TryParse(strMiddlePart, num) Then
                                If num > 0 Then
                                    lstNums.Add(num)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            If lstNums.Count > 0 Then
                Return lstNums.Max().ToString
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return "0"
    End Function

End Class
