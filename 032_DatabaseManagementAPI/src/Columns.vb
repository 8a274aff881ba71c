' Column lists for a data source identified by a file name are kept in a List(Of Column) that
' remembers that name. Shared members read the full column list for a given file from
' DB_API.DB_APIShared, filter it by filter flag or by owner ID, and sort by Position. Instance
' members filter the list itself, find a column by mnemonic, first header or RowID, and compute
' the next free position. Each filtered result is a new Columns built with the same file name, so
' it can be filtered again. Every member catches exceptions, passes them to MyError and returns
' Nothing (0 for the position helper).
Imports MelneRia

Public Class Columns
    Inherits System.Collections.Generic.List(Of Column)

    ''' <summary>
    ''' Passed to every Columns that the instance filters build, so derived lists stay bound to the
    ''' same file.
    ''' </summary>
    Private filename As String
    Shared logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()

    Public Sub New(filename As String)
        Me.filename = filename
    End Sub

    Public Shared ReadOnly Property LstColumnsFilters(filename As String) As Columns
        Get
            Try

                Dim lst As New Columns(filename)
                ' Takes filter columns from every owner ID, not one estimate, and sorts them
                ' ascending by Position.
                For Each col In DB_API.DB_APIShared(filename).LstColumns.Where(Function(c) c.IsFilterColumn).OrderBy(Function(c) c.Position).Select(Function(c) c)
                    lst.Add(col)
                Next
                Return lst

            Catch ex As Exception
                MyError(ex, False)
            End Try

            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Returns the list of normal columns for an estimate
    ''' </summary>
    ''' <param name="belongsID"></param>
    ''' <returns></returns>
    Public Shared Function LstColumns(belongsID As Integer, filename As String) As Columns


        Try
            Dim lstEL As New Columns(filename)
            ' Only columns whose BelongsToID equals belongsID are kept, sorted by Position, then
            ' copied into a Columns bound to filename so the instance filters below can run on the
            ' result.
            Dim ll As List(Of Column) = DB_API.DB_APIShared(filename).LstColumns.Where(Function(col) col.BelongsToID = belongsID).OrderBy(Function(col) col.Position).Select(Function(col) col).ToList
            lstEL.AddRange(ll)
            Return lstEL

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the list of normal columns for an estimate
    ''' </summary>
    ''' <param name="belongsID"></param>
    ''' <returns></returns>
    Public Shared Function LstColumnsNormalList(belongsID As Integer, filename As String) As List(Of Column)


        Try
            ' Same selection as LstColumns but left in stored order and returned as a plain List,
            ' so it carries no file name and lacks the Columns helpers.
            Return DB_API.DB_APIShared(filename).LstColumns.Where(Function(col) col.BelongsToID = belongsID).Select(Function(col) col).ToList

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the list of native columns (do not confuse with normal columns)
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property LstColumnsNative As Columns
        Get
            Try
                Dim lst As New Columns(filename)
                ' Native means not a free field; columns whose Mnemonic is "None" are dropped here
                ' and in the free and visible lists.
                For Each col In Me.Where(Function(c) Not c.IsFreeField AndAlso c.Mnemonic <> "None").OrderBy(Function(c) c.Position).Select(Function(c) c)
                    lst.Add(col)
                Next
                Return lst
            Catch ex As Exception
                MyError(ex, False)
            End Try

            Return Nothing

        End Get
    End Property

    Public ReadOnly Property LstColumnsFree As Columns
        Get
            Try
                Dim lst As New Columns(filename)
                ' Counterpart of LstColumnsNative: free fields only, still without "None"
                ' mnemonics and ordered by Position.
                For Each col In Me.Where(Function(c) c.IsFreeField And c.Mnemonic <> "None").OrderBy(Function(c) c.Position).Select(Function(c) c)
                    lst.Add(col)
                Next
                Return lst
            Catch ex As Exception
                MyError(ex, False)
            End Try

            Return Nothing

        End Get
    End Property

    Public ReadOnly Property LstColumnsVisible As Columns
        Get
            Try

                Dim lst As New Columns(filename)
                For Each col In Me.Where(Function(c) c.IsVisible AndAlso c.Mnemonic <> "None").OrderBy(Function(c) c.Position).Select(Function(c) c)
                    lst.Add(col)
                Next
                Return lst

            Catch ex As Exception
                MyError(ex, False)
            End Try

            Return Nothing

        End Get
    End Property

    Public ReadOnly Property LstColumnsInVisible As Columns
        Get
            Try

                Dim lst As New Columns(filename)
                ' Unlike the visible list, hidden columns keep "None" mnemonics and stay in list
                ' order rather than being sorted by Position.
                For Each col In Me.Where(Function(c) Not c.IsVisible).Select(Function(c) c)
                    lst.Add(col)
                Next
                Return lst

            Catch ex As Exception
                MyError(ex, False)
            End Try

            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' An empty list gives 2, and so does a list whose highest Position is 0; otherwise it is one
    ''' past the maximum, e.g. positions 2, 5 and 3 give 6. A failure gives 0.
    ''' </summary>
    Public Function GetNewLatestColumnPosition() As Integer
        Try
            If Me.Count = 0 Then
                Return 2
            End If
            Dim maxpos = Me.Max(Function(w) w.Position)

            If maxpos = 0 Then
                Return 2
            End If

            Return maxpos + 1

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return 0

    End Function

    Public Shared Function GetPriceColumn(filename As String) As Column
        Try

            ' Each of these shared lookups scans the owner-0 list, sorted by Position, and returns
            ' the first column with the given RowID (7 here), or Nothing when none matches.
            For Each col In LstColumns(0, filename)

                If col.RowID = 7 Then
                    Return col
                End If

            Next

        Catch ex As Exception
            MyError(ex, False)
        End Try


        Return Nothing

    End Function

    Public Shared Function GetEstimateNrColumn(filename As String) As Column
        Try

            ' Same scan as GetPriceColumn, matching RowID 3.
            For Each col In LstColumns(0, filename)

                If col.RowID = 3 Then
                    Return col
                End If

            Next

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    Public Shared Function GetEstimateNameColumn(filename As String) As Column
        Try

            ' Same scan, matching RowID 4.
            For Each col In LstColumns(0, filename)

                If col.RowID = 4 Then
                    Return col
                End If

            Next

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    Public Shared Function GetEstimatePriceColumn(filename As String) As Column
        Try

            ' Same scan, matching RowID 6.
            For Each col In LstColumns(0, filename)

                If col.RowID = 6 Then
                    Return col
                End If

            Next

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    Public Shared Function GetBoundDateTimeColumn(filename As String) As Column
        Try

            ' Same scan, matching RowID 1.
            For Each col In LstColumns(0, filename)

                If col.RowID = 1 Then
                    Return col
                End If

            Next

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    Public Shared Function GetEstimatedPriceCurrencyColumn(filename As String) As Column
        Try

            ' Same scan, matching RowID 8.
            For Each col In LstColumns(0, filename)

                If col.RowID = 8 Then
                    Return col
                End If

            Next

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns column by his disigned (row) name
    ''' </summary>
    ''' <param name="colMnemonic"></param>
    ''' <returns></returns>
    Public Function GetColumn(colMnemonic As String) As Column
        Try
            ' If several columns share the mnemonic, the first one in list order is returned; no
            ' match gives Nothing.
            Return Me.Where(Function(col2) col2.Mnemonic = colMnemonic).Select(Function(col2) col2).FirstOrDefault

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    Public Function GetColumnFromFirstHeader(firstHeader As String) As Column
        Try
            ' Exact match on FirstHeader; the first match in list order wins, and no match gives
            ' Nothing.
            Return Me.Where(Function(col2) col2.FirstHeader = firstHeader).Select(Function(col2) col2).FirstOrDefault

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

    Public Function GetColumn(coLRow As Integer) As Column
        Try
            ' Searches only this instance's columns, unlike the shared RowID lookups, which always
            ' reload the owner-0 list for a file.
            Return Me.Where(Function(col2) col2.RowID = coLRow).Select(Function(col2) col2).FirstOrDefault

        Catch ex As Exception
            MyError(ex, False)
        End Try

        Return Nothing

    End Function

End Class
