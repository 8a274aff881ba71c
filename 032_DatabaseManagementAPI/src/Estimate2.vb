' Holds one estimate and its layered versions. Every Estimate2 that shares a Guid belongs to one
' group, in which Layer 0 is the top entry and higher layers are older copies. Callers read and
' write values by column: the RowIDs handled in GetFieldValue and SetFieldValue map to built-in
' properties, and every other column goes to a free field or to a linked DatabaseRow. Layer
' lookups query DB_API.DB_APIShared(filename).LstEstimates, so the filename must be set and the
' estimate must be in that list for them to find anything. Most members hand exceptions to
' Utility.MyError and then fall back to Nothing, False, 0 or an empty list.
Imports QDAPI
Imports NLog
Imports System.Linq
Imports MelneRia

Public Class Estimate2
    Implements IDatabaseRow
    Implements IComparable

    Private Shared logger As Logger = LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' Sets only the filename, which is the key used for every shared-database lookup in this
    ''' class; all other fields keep their declared defaults.
    ''' </summary>
    Public Sub New(filename As String)
        Me.filename = filename
    End Sub

    Public Sub New(rowIDValue As Integer,
                   guidValue As String,
                   estimateNumberValue As String,
                   estimatedPriceCurrencyValue As String,
                   titleValue As String,
                   commentValue As String,
                   fullPathValue As String,
                   layerNumber As Integer,
                   estimatedPriceValue As Double,
                   priceValue As Double,
                   stateValue As Integer,
                   boundDateTimeValue As Double,
                   postponedDateTimeValue As Double,
                   filename As String)

        ' layerNumber goes to the auto-property Layer and priceValue to Price, which have no
        ' separate backing fields.
        Me.rowIDValue = rowIDValue
        Me.estimateNumberValue = estimateNumberValue
        Me.estimatedPriceCurrencyValue = estimatedPriceCurrencyValue
        Me.titleValue = titleValue
        Me.commentValue = commentValue
        Me.fullPathValue = fullPathValue
        Me.Layer = layerNumber
        Me.estimatedPriceValue = estimatedPriceValue
        Me.Price = priceValue
        Me.stateValue = stateValue
        Me.boundDateTimeValue = boundDateTimeValue
        Me.postponedDateTimeValue = postponedDateTimeValue
        Me.guidValue = guidValue
        Me.filename = filename
    End Sub

    Dim rowIDValue As Integer
    Dim guidValue As String
    Dim expandedValue As Boolean = False
    Dim projectKindsIDValue As Integer = 0
    Dim costAccountantIDValue As Integer = 0
    Dim projectManagerIDValue As Integer = 0
    Dim contactCustomerIDValue As Integer = 0
    Dim estimateNumberValue As String = ""
    Dim estimatedPriceCurrencyValue As String = ""
    Dim titleValue As String = ""
    Dim commentValue As String = ""
    Dim fullPathValue As String = ""
    Dim layerValue As String = ""
    Dim estimatedPriceValue As Double
    Dim stateValue As Integer
    Dim boundDateTimeValue As Double
    Dim postponedDateTimeValue As Double
    ''' <summary>
    ''' Kept in step with DatabaseRows by SetFreeFieldValue and RemoveDatabaseRow, which add or
    ''' remove a row's Guid at the same time as the row itself.
    ''' </summary>
    Public lstDatabaseRowGUIDs As New List(Of String)

    Public dictDatabaseRowValues As New Dictionary(Of Integer, String) 'Contains RowID and datarows

    Private lstDatabaseRows As New List(Of DatabaseRow)

    Private lstFreeFieldsValue As New List(Of FreeField)
    Private filename As String


    Dim dictFF As New Dictionary(Of Column, Object)

    Public Property BelongsToID As Integer = 0 Implements IDatabaseRow.BelongsToID

    Public Property RowID As Integer
        Get
            Return rowIDValue
        End Get
        Set(value As Integer)
            rowIDValue = value
        End Set
    End Property

    Public Property Guid As String Implements IDatabaseRow.Guid
        Get
            Return guidValue
        End Get
        Set(value As String)
            guidValue = value
        End Set
    End Property

    Public Property GUIDParent As String Implements IDatabaseRow.GUIDParent
        Get
            Return parentGUIDValue
        End Get
        Set(value As String)
            parentGUIDValue = value
        End Set
    End Property
    Private parentGUIDValue As String

    Public Property Expanded As Boolean
        Get
            Return expandedValue
        End Get
        Set(value As Boolean)
            expandedValue = value
        End Set
    End Property

    ''' <summary>
    ''' A RowID of 0 is what marks this estimate as new; nothing else is checked.
    ''' </summary>
    Public ReadOnly Property IsNew As Boolean Implements IDatabaseRow.IsNew
        Get
            Return rowIDValue = 0
        End Get
    End Property

    Public Property LstFreeFields As List(Of FreeField) Implements IDatabaseRow.LstFreeFields
        Get
            Return lstFreeFieldsValue
        End Get
        Set(value As List(Of FreeField))
            lstFreeFieldsValue = value
        End Set
    End Property

    ''' <summary>
    ''' -1 means "not yet computed"; the LayerCount getter fills it in on first read, and the setter
    ''' or Copy can override it.
    ''' </summary>
    Dim layerCountField As Integer = -1

    Public Property LayerCount As Integer
        Get
            ' Example: a top estimate whose group holds layers 0, 1 and 2 sees two other entries,
            ' so LayerCount is 3. A non-top layer asks its top entry instead, so every member of
            ' the group gets the same count. The result is cached and not recomputed if layers are
            ' added later.
            If layerCountField = -1 Then
                If Layer = 0 Then
                    layerCountField = LstOldEstimateLayers.Count + 1
                Else
                    layerCountField = EstimateTop.LstOldEstimateLayers.Count + 1
                End If
            End If


            Return layerCountField
        End Get
        Set(value As Integer)
            layerCountField = value
        End Set
    End Property

    Public ReadOnly Property LstOldEstimateLayers As List(Of Estimate2)
        Get
            Dim lstEstimateLayers As New List(Of Estimate2)

            Try
                ' Picks every estimate in the shared list with the same Guid except this instance.
                ' They are sorted by Layer ascending and then reversed, so the highest layer comes
                ' first: from layer 0 with siblings 1 and 2, the result is [2, 1]. On an exception
                ' the empty list created above is returned.
                lstEstimateLayers = (From est As Estimate2 In DB_API.DB_APIShared(filename).LstEstimates
                                     Where est.Guid = Guid AndAlso Not est Is Me
                                     Order By est.Layer
                                     Select est).Reverse.ToList

            Catch ex As Exception
                Utility.MyError(ex)
            End Try

            Return lstEstimateLayers
        End Get
    End Property

    Public Property DatabaseRows As List(Of DatabaseRow)
        Get
            Return lstDatabaseRows
        End Get
        Set(value As List(Of DatabaseRow))
            lstDatabaseRows = value
        End Set
    End Property

    Public Property EstimateNumber As String
        Get
            Return estimateNumberValue
        End Get
        Set(value As String)
            estimateNumberValue = value
        End Set
    End Property

    Public Property Currency As String
        Get
            ' Assigning to the property name inside Get sets the return value. An empty or Nothing
            ' backing field therefore reads as "EUR" without the field being changed.
            If estimatedPriceCurrencyValue = "" Then
                Currency = "EUR"
            Else
                Currency = estimatedPriceCurrencyValue
            End If
        End Get
        Set(value As String)
            Me.estimatedPriceCurrencyValue = value
        End Set
    End Property

    Public Property Title As String
        Get
            Return titleValue
        End Get
        Set(value As String)
            titleValue = value
        End Set
    End Property

    Public Property Comment As String
        Get
            Return commentValue
        End Get
        Set(value As String)
            commentValue = value
        End Set
    End Property

    Public Property FullPath As String
        Get
            Return fullPathValue
        End Get
        Set(value As String)
            fullPathValue = value
        End Set
    End Property

    Public ReadOnly Property IsTop As Boolean
        Get
            ' Top status depends only on Layer being 0, not on the contents of the shared list.
            Return Layer = 0
        End Get
    End Property
    Public ReadOnly Property HasChildren As Boolean
        Get
            Return LstOldEstimateLayers.Count > 0
        End Get
    End Property

    Public Property Layer As Integer

    Dim topGuidValue As String = ""
    Dim wNumberValue As Integer

    Public ReadOnly Property LayerColumn As String
        Get
            Try
                Dim lay As String = ""
                ' The top entry passes LayerCount - 1 and other layers pass Layer - 1. With three
                ' layers, the top passes 2 and layer 1 passes 0.
                If Layer = 0 Then
                    lay = Common.GetColumnAsLetters(LayerCount - 1)
                Else
                    lay = Common.GetColumnAsLetters(Layer - 1)
                End If
                Return lay
            Catch ex As Exception
                Utility.MyError(ex)
            End Try

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property EstimateTop As Estimate2
        Get
            Try
                ' Returns the first layer-0 estimate sharing this Guid, which can be this instance
                ' itself. It is Nothing if no such entry is in the shared list.
                Return (From e In DB_API.DB_APIShared(filename).LstEstimates
                        Where e.Guid = Guid AndAlso e.Layer = 0).FirstOrDefault
            Catch ex As Exception
                Utility.MyError(ex)
            End Try

            Return Nothing
        End Get
    End Property

    Public Property EstimatedPrice As Double
        Get
            Return Me.estimatedPriceValue
        End Get
        Set(value As Double)
            Me.estimatedPriceValue = value
        End Set
    End Property

    Public Property BoundDateTime As Double
        Get
            Return boundDateTimeValue
        End Get
        Set(value As Double)
            boundDateTimeValue = value
        End Set
    End Property

    Public Property PostponedDateTime As Double
        Get
            Return postponedDateTimeValue
        End Get
        Set(value As Double)
            postponedDateTimeValue = value
        End Set
    End Property

    Public Property WSNumber As Integer
        Get
            Return wNumberValue
        End Get
        Set(value As Integer)
            wNumberValue = value
        End Set
    End Property

    ''' <summary>
    ''' Always reports False for estimates.
    ''' </summary>
    Public ReadOnly Property IsUsed As Boolean Implements IDatabaseRow.IsUsed
        Get
            Return False
        End Get
    End Property

    Public Property Price As Double

    ''' <summary>
    ''' Always Nothing for this row type.
    ''' </summary>
    Public ReadOnly Property Estimates As Estimates Implements IDatabaseRow.Estimates
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Me.estimateNumberValue & " " & Me.Title
    End Function

    Public Function GetFreeFieldValue(col As Column, Optional dateAsObject As Boolean = False) As Object
        Try
            ' Columns with IDToShow > 0 are link columns: their value is the text of the attached
            ' DatabaseRow whose BelongsToID equals IDToShow, or Nothing if none is attached.
            If col.IDToShow > 0 Then
                Dim drow = Me.DatabaseRows.FirstOrDefault(Function(r) r.BelongsToID = col.IDToShow)
                If drow IsNot Nothing Then Return drow.ToString
                Return Nothing
            Else

                ' Only free fields for this column (matched on rowIDInNames), this estimate's Guid
                ' and belongsToID 0 count. If several match, the first one wins.
                Dim lstFFValues = (From ff As FreeField In LstFreeFields
                                   Where ff.rowIDInNames = col.RowID And ff.Guid = Me.Guid And ff.belongsToID = 0
                                  ).ToList

                If lstFFValues.Count > 0 Then

                    Dim ff = lstFFValues.First

                    If ff.Column.ListBoxData = "" Then

                        ' Date columns store a number in data. A value above 0 is returned as a
                        ' Double. Otherwise the caller gets Date.MinValue when dateAsObject is
                        ' set, else 0 (including when data does not parse).
                        If ff.UseWhatC = Database_Management_API.UseWhat.datum Then
                            Dim dv As Double
                            Double.TryParse(Convert.ToString(ff.data), dv)
                            If dv > 0 Then
                                Return dv
                            Else

                                If dateAsObject Then
                                    Return Date.MinValue
                                Else
                                    Return dv
                                End If
                            End If
                        ElseIf ff.UseWhatC = Database_Management_API.UseWhat.Content Then
                            ' Content columns only hand back data that is already a Double; any
                            ' other stored type reads as 0.0.
                            If TypeOf ff.data Is Double Then
                                Return ff.data
                            Else
                                Return 0.0
                            End If
                        Else
                            Return ff.data
                        End If
                    Else
                        ' For list-box columns, missing data (or a free field whose runtime type
                        ' name contains "Object") falls back to the column's default text when
                        ' ListBoxDataList contains it. Otherwise it falls back to the first
                        ' non-empty comma-separated entry, trimmed. Example: ListBoxData "A, B"
                        ' with a default of "C" not in the list gives "A".
                        If ff.data Is Nothing OrElse ff.GetType.Name.Contains("Object") Then
                            If ff.Column.ListBoxDataList.Contains(ff.Column.DefaultValueTextField) Then
                                Return ff.Column.DefaultValueTextField
                            Else
                                Return ff.Column.ListBoxData.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries).First.Trim
                            End If
                        ElseIf ff.data.ToString <> "" Then
                            Return ff.data
                        Else
                            ' An empty stored string gets the same fallback as missing data.
                            If ff.Column.ListBoxDataList.Contains(ff.Column.DefaultValueTextField) Then
                                Return ff.Column.DefaultValueTextField
                            Else
                                Return ff.Column.ListBoxData.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries).First.Trim
                            End If
                        End If
                    End If
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            Utility.MyError(ex)
        End Try
        Return Nothing
    End Function

    Public Function GetFieldValue(column2 As Column, Optional dateAsObject As Boolean = False) As Object Implements IDatabaseRow.GetFieldValue
        Try
            ' RowIDs 1 and 3 to 9 are served from the estimate's own properties; any other RowID,
            ' 2 included, goes to the free-field lookup.
            Select Case column2.RowID
                Case 1
                    ' A date of 0 means unset, so it is returned as Nothing rather than as a zero
                    ' date.
                    If Me.BoundDateTime = 0 Then
                        Return Nothing
                    End If
                    Return Me.BoundDateTime
                Case 3
                    Return Me.EstimateNumber
                Case 4
                    Return Me.Title
                Case 5
                    If Me.PostponedDateTime = 0 Then
                        Return Nothing
                    End If
                    Return Me.PostponedDateTime
                Case 6
                    Return Me.EstimatedPrice
                Case 7
                    Return Me.Price
                Case 8
                    If Me.Currency = "" Then
                        Return "EUR"
                    End If
                    Return Me.Currency
                Case 9
                    Return Me.FullPath
                Case Else
                    Return Me.GetFreeFieldValue(column2, dateAsObject)

            End Select
        Catch ex As Exception
            Utility.MyError(ex)
        End Try

        Return Nothing
    End Function

    Public Function GetEstimateFromLayer(layerNumber As Integer) As Estimate2
        Try
            ' Delegates to the list extensions: first the group belonging to this estimate, then
            ' the entries on the given layer. Returns the first match or Nothing.
            Return DB_API.DB_APIShared(filename).LstEstimates.GetLayerEstimatesFromEstimate(Me).GetEstimatesFromLayer(layerNumber).FirstOrDefault
        Catch ex As Exception
            Utility.MyError(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True only when the stored value actually changed, so callers can use the result to
    ''' decide whether anything needs saving.
    ''' </summary>
    Public Function SetFieldValue(col As Column, valNew As Object) As Boolean Implements IDatabaseRow.SetFieldValue
        Try
            ' Builds one trace line with the column, ids and new value; the value is appended only
            ' when it is not Nothing.
            Dim strTest = "col: " & col.FirstHeader & "  colId: " & col.RowID & "  belId: " & Me.BelongsToID & "  rowid " & RowID & "  valNew: "
            If valNew IsNot Nothing Then
                strTest &= valNew.ToString
            End If
            logger.Trace(strTest)
            Select Case col.RowID
                Case 1

                    ' Date columns accept only a Double; any other type, or Nothing, leaves the
                    ' value unchanged and returns False.
                    If valNew IsNot Nothing Then
                        If TypeOf valNew Is Double Then
                            If Me.BoundDateTime <> valNew Then
                                Me.BoundDateTime = valNew
                                Return True
                            End If
                        End If
                    End If

                Case 3
                    ' For the text columns, a Nothing value throws inside ToString. That exception
                    ' reaches the outer handler, which logs it and returns False.
                    If Me.EstimateNumber <> valNew.ToString Then
                        Me.EstimateNumber = valNew.ToString
                        Return True
                    End If
                Case 4

                    If Me.Title <> valNew.ToString Then
                        Me.Title = valNew.ToString
                        Return True
                    End If


                Case 5

                    If valNew IsNot Nothing Then
                        If TypeOf valNew Is Double Then
                            If Me.PostponedDateTime <> valNew Then
                                Me.PostponedDateTime = valNew
                                Return True
                            End If
                        End If
                    End If

                Case 6

                    Try
                        Dim dbl = Convert.ToDouble(valNew)
                        If Me.EstimatedPrice <> dbl Then
                            Me.EstimatedPrice = dbl
                            Return True
                        End If
                    Catch ex As Exception
                        Return False
                    End Try


                Case 7


                    Try
                        Dim dbl = Convert.ToDouble(valNew)
                        If Me.Price <> dbl Then
                            Me.Price = dbl
                            Return True
                        End If
                    Catch ex As Exception
                        Return False
                    End Try
                Case 8

                    ' Because the Currency getter reads "EUR" for an empty field, setting "" while
                    ' the field is empty compares "EUR" with "" and still stores "" and returns
                    ' True.
                    If Me.Currency <> valNew.ToString Then
                        Me.Currency = valNew.ToString
                        Return True
                    End If

                Case 9

                    If Me.FullPath <> valNew.ToString Then
                        Me.FullPath = valNew.ToString
                        Return True
                    End If
                Case Else
                    ' Every column not handled above, including link columns, is routed to the
                    ' free-field logic.
                    Return SetFreeFieldValue(col, valNew)
            End Select
        Catch ex As Exception
            Utility.MyError(ex)
        End Try

        Return False
    End Function

    Private Function SetFreeFieldValue(col As Column, valNew As Object) As Boolean
        Dim blnUpdate = False

        Try
            ' Only columns with BelongsToID 0 are handled; for any other column nothing changes
            ' and False is returned.
            If col.BelongsToID = 0 Then

                If col.IDToShow > 0 Then

                    Dim drow = Me.DatabaseRows.FirstOrDefault(Function(r) r.BelongsToID = col.IDToShow)
                    ' The candidate rows come from the workbook entry whose BelongsToID matches
                    ' the column's IDToShow. The new row is the one whose text equals valNew.
                    Dim estlistrowAsWidth = (From wInfo In DB_API.DB_APIShared(filename).LstWorkBooks.Values Where wInfo.BelongsToID = col.IDToShow).FirstOrDefault

                    Dim dr = estlistrowAsWidth.LstDRows(False).FirstOrDefault(Function(r) r.ToString = valNew)
                    ' Swaps the link: the old row is dropped when it differs from the match, and
                    ' the match is added when one exists. If valNew matches no row, the old link
                    ' is simply removed. Both the row list and the Guid list change together.
                    If drow IsNot Nothing AndAlso drow IsNot dr Then
                        lstDatabaseRowGUIDs.Remove(drow.Guid)
                        DatabaseRows.Remove(drow)
                        blnUpdate = True
                    End If
                    If dr IsNot Nothing AndAlso drow IsNot dr Then
                        lstDatabaseRowGUIDs.Add(dr.Guid)
                        DatabaseRows.Add(dr)
                        blnUpdate = True
                    End If
                Else

                    Dim lstFFValues = (From ff As FreeField In LstFreeFields
                                       Where ff.rowIDInNames = col.RowID And ff.Guid = Me.Guid And ff.belongsToID = 0
                                       Select ff).ToList

                    If lstFFValues.Count > 0 Then

                        Dim ff = lstFFValues.First

                        If valNew IsNot Nothing Then
                            ' A DateTime always counts as a change. Other values count only when
                            ' their text differs from the stored data's text, or when the free
                            ' field is still new.
                            If TypeOf valNew Is DateTime OrElse Convert.ToString(ff.data) <> valNew.ToString OrElse ff.IsNew Then

                                If TypeOf valNew Is DateTime Then
                                    ' Dates are stored as a Julian day number in round-trip ("R")
                                    ' text form, which keeps the full Double precision.
                                    valNew = Common.JulianDayFromDateTime(valNew, 0).ToString("R")
                                End If

                                ff.data = valNew

                                ' An empty string is replaced by the column's default text if it
                                ' has one, else by its numeric default if that is nonzero;
                                ' otherwise the empty string stays.
                                If valNew.ToString = "" Then
                                    If ff.Column.DefaultValueTextField IsNot Nothing AndAlso ff.Column.DefaultValueTextField <> "" Then
                                        ff.data = ff.Column.DefaultValueTextField
                                    ElseIf ff.Column.DefaultValueNumericField IsNot Nothing AndAlso ff.Column.DefaultValueNumericField <> 0 Then
                                        ff.data = ff.Column.DefaultValueNumericField
                                    End If
                                End If
                                blnUpdate = True
                            End If
                        Else

                            If valNew Is Nothing Then
                                ' Passing Nothing for an existing free field deletes it from the
                                ' shared database and from this estimate's list.
                                DB_API.DB_APIShared(filename).Delete(ff, Nothing, False)
                                LstFreeFields.Remove(ff)
                                blnUpdate = True
                            End If
                        End If
                    Else

                        ' There is no free field to remove, so a Nothing value means no change.
                        If valNew Is Nothing Then
                            Return False
                        End If
                        Dim ffNew As New FreeField(filename)

                        ffNew.Guid = Me.guidValue
                        If col.UseWhatEnum = UseWhat.datum Then
                            If TypeOf valNew Is DateTime Then
                                valNew = Common.JulianDayFromDateTime(valNew, 0).ToString("R")
                            End If
                        ElseIf col.UseWhatEnum = UseWhat.Content Then
                            Try
                                Dim dv As Double = 0
                                ' For Content columns, text that parses as a number is stored as a
                                ' Double, which is the form GetFreeFieldValue expects for this
                                ' kind.
                                If Not TypeOf valNew Is Double AndAlso Double.TryParse(valNew, dv) Then
                                    valNew = dv
                                End If
                            Catch ex As Exception
                                Utility.MyError(ex)
                            End Try

                        End If
                        ffNew.data = valNew
                        ffNew.rowIDInNames = col.RowID
                        ffNew.belongsToID = 0
                        ' The new free field takes this estimate's Layer, as text, as its
                        ' ParentGUID. It is only added to LstFreeFields here.
                        ffNew.ParentGUID = Layer.ToString

                        LstFreeFields.Add(ffNew)

                        blnUpdate = True
                    End If
                End If
            End If

        Catch ex As Exception
            Utility.MyError(ex)
        End Try

        Return blnUpdate
    End Function


    ''' <summary>
    ''' Copies the visible values and the Guid, so the copy joins the same layer group, and sets
    ''' LayerCount one higher than the source. Layer, RowID, free fields and linked rows are not
    ''' copied.
    ''' </summary>
    Public Sub Copy(estOld As Estimate2)
        Me.EstimateNumber = estOld.EstimateNumber
        Me.Title = estOld.Title
        Me.EstimatedPrice = estOld.EstimatedPrice
        Me.Price = estOld.Price
        Me.Currency = estOld.Currency
        Me.BoundDateTime = estOld.BoundDateTime
        Me.Comment = estOld.Comment
        Me.FullPath = estOld.FullPath
        Me.LayerCount = estOld.LayerCount + 1
        Me.PostponedDateTime = estOld.PostponedDateTime
        Me.Guid = estOld.Guid
    End Sub

    ''' <summary>
    ''' Removes the Guid and the matching row from both collections; an unknown Guid leaves both
    ''' unchanged.
    ''' </summary>
    Public Sub RemoveDatabaseRow(rowGuid As String)
        Try
            Me.lstDatabaseRowGUIDs.Remove(rowGuid)
            Dim d = Me.DatabaseRows.FirstOrDefault(Function(r) r.Guid = rowGuid)
            If d IsNot Nothing Then
                Me.DatabaseRows.Remove(d)
            End If
        Catch ex As Exception
            Utility.MyError(ex)
        End Try
    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Try
            ' Orders by Layer ascending. Anything that is not an Estimate2 compares as equal (0).
            Dim other = TryCast(obj, Estimate2)
            If other Is Nothing Then
                Return 0
            End If
            Return Me.Layer.CompareTo(other.Layer)
        Catch ex As Exception
            Utility.MyError(ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Returns the first linked row attached for the given IDToShow, or Nothing; this is the same
    ''' match the link-column code uses.
    ''' </summary>
    Public Function DatabaseRow(IDToShow As Integer) As DatabaseRow
        Try
            Return DatabaseRows.FirstOrDefault(Function(r) r.BelongsToID = IDToShow)
        Catch ex As Exception
            Utility.MyError(ex)
        End Try

        Return Nothing
    End Function
End Class
