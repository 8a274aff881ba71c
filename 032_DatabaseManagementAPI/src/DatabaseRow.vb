' Represents one database row as a list of per-column FreeField cells, and derives its identity,
' parent link, used state and display text from those cells or from its own stored fields. Child,
' estimate and replacement lookups go through the shared DB_API instance keyed by the filename
' given to the constructor, so a row only finds its relatives when built with the filename of its
' own database. GetFieldValue and SetFieldValue read and edit the cell that matches a column's
' RowID, and Save hands the whole row back to the shared instance for persisting. Most members
' catch exceptions and return Nothing, which a Boolean caller receives as False.
Imports System.Runtime.CompilerServices
Imports LorsaTro
Imports LorsaTroAPI.QDAPI

Public Class DatabaseRow
    Implements IDatabaseRow
    Implements IComparable

    Private belongsToIDValue As Integer
    Private guidValue As String
    Private guidParentValue As String
    Private estimateGuidValue As String
    ''' <summary>
    ''' Stays -1 until a child workbook is linked; while it is -1, Childs returns an empty list
    ''' without touching the database.
    ''' </summary>
    Public childBelongsToID As Integer = -1
    Public WSRowNr As Integer = -1
    ''' <summary>
    ''' Used by ToString as the display text only when the row has no cells.
    ''' </summary>
    Public Value As String = ""
    ''' <summary>
    ''' Every cell in this list is kept on the row's Guid and parent GUID by the two property
    ''' setters below.
    ''' </summary>
    Private lstFreeFieldsValue As New List(Of FreeField)
    ''' <summary>
    ''' Key into DB_API.DB_APIShared for every lookup and for Save and Delete.
    ''' </summary>
    Private filename As String
    Private _setValue As Object

    Public Sub New(filename As String)
        Me.filename = filename
    End Sub

    Public Property Guid As String Implements IDatabaseRow.Guid
        Get
            Try
                ' A stored Guid wins; otherwise the first cell's Guid is cached, so later edits to
                ' that cell's Guid do not change this value. With no stored value and no cells the
                ' result is Nothing.
                If Me.guidValue IsNot Nothing Then
                    Return Me.guidValue

                ElseIf LstFreeFields.Count > 0 Then
                    Me.guidValue = (From ff In LstFreeFields).First.Guid
                    Return Me.guidValue
                End If
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
        Set(value As String)
            ' Keeps every existing cell on the same Guid; cells created later by SetFieldValue
            ' copy it too.
            Me.guidValue = value
            For Each ff In LstFreeFields
                ff.Guid = value
            Next
        End Set
    End Property

    Public Property GUIDParent As String Implements IDatabaseRow.GUIDParent
        Get
            Try
                ' Unlike Guid, the first cell's parent GUID is read on each call and not cached.
                ' With no cells the result is String.Empty, which makes IsParent True.
                If Me.guidParentValue IsNot Nothing Then
                    Return Me.guidParentValue
                ElseIf LstFreeFields.Count > 0 Then
                    Return (From ff In LstFreeFields).First.ParentGUID
                Else
                    Return String.Empty
                End If
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
        Set(value As String)
            ' Propagates the parent link to every cell, as the Guid setter does.
            Me.guidParentValue = value
            For Each ff In LstFreeFields
                ff.ParentGUID = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' BelongsToID for Worbook A1 (sheet itself) and if this Databaserow is a Child then the BelongsToID for Workbook WSRowNr A1 (Source Sheet Row Parent) (WSRowNr is the Aequivalent Charge Position ID in the source Sheet (Arbeitsplan)
    ''' </summary>
    Public Property BelongsToID As Integer Implements IDatabaseRow.BelongsToID
        Get
            Return belongsToIDValue
        End Get
        Set(value As Integer)
            belongsToIDValue = value
        End Set
    End Property

    ''' <summary>
    ''' Childs.Count > 0 == Parent
    ''' </summary>
    Public ReadOnly Property Childs As List(Of IDatabaseRow)
        Get
            Try
                ' The workbook collection is asked for the children of childBelongsToID that match
                ' this row's Guid; a new list is built on each access, so adding to it changes
                ' nothing in the database.
                If Me.childBelongsToID = -1 Then
                    Return New List(Of IDatabaseRow)
                Else
                    Return (From row In DB_API.DB_APIShared(Me.filename).LstWorkBooks.Childs(Me.childBelongsToID, Me.Guid) Select row).ToList
                End If
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property UsedChilds As List(Of IDatabaseRow)
        Get
            Try
                Dim retLst As New List(Of IDatabaseRow)
                ' Child rows always get an empty list here, even if they are used.
                If IsParent Then
                    retLst.AddRange((From child In Me.Childs Where child.IsUsed Select child).ToList)
                End If
                Return retLst
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' All Estimates that contains this Databaserow
    ''' </summary>
    Public ReadOnly Property Estimates As Estimates Implements IDatabaseRow.Estimates
        Get
            Try
                Dim ret As New Estimates
                ' Scans every estimate in the shared instance and keeps those whose row list
                ' contains this row.
                ret.AddRange((From est In DB_API.DB_APIShared(Me.filename).LstEstimates Where est.DatabaseRows.Contains(Me) Select est).ToList)
                Return ret
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property IsNew As Boolean Implements IDatabaseRow.IsNew
        Get
            Try
                ' If a DBRow was directly changed by user in sheet = Neu aufgenommen (then IsNew = True)
                If LstFreeFields.Count > 0 Then _
                    Return (From ff In LstFreeFields).First.IsNew
                Return True
            Catch ex As Exception
            End Try
            Return False
        End Get
    End Property

    Public ReadOnly Property IsParent As Boolean
        Get
            ' VB string comparison treats Nothing as equal to "", so a Nothing parent GUID also
            ' marks a parent.
            Return GUIDParent = ""
        End Get
    End Property

    ''' <summary>
    ''' Parent or Child is used in any Estimate
    ''' </summary>
    Public ReadOnly Property IsUsed As Boolean Implements IDatabaseRow.IsUsed
        Get
            Try
                ' Same scan as Estimates, but reduced to a count. On an exception, Nothing becomes
                ' False.
                Return (From est In DB_API.DB_APIShared(Me.filename).LstEstimates Where est.DatabaseRows.Contains(Me) Select est).Count > 0
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HasChildsUsed As Boolean
        Get
            Try
                If IsParent Then
                    ' Any one used child is enough; non-parents are never reported as having used
                    ' children.
                    Return (From rowChild In Me.Childs Where rowChild.IsUsed Select rowChild).Count > 0
                Else
                    Return False
                End If
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Parent (LstSBFreeFields = Cells in SourceSheet datarow) OR Child (LstSBFreeFields = Cells in Sheet datarow) representation is same like a Sheet datarow
    ''' </summary>
    Public Property LstFreeFields As List(Of FreeField) Implements IDatabaseRow.LstFreeFields
        Get
            Return lstFreeFieldsValue
        End Get
        Set(value As List(Of FreeField))
            lstFreeFieldsValue = value
        End Set
    End Property

    ''' <summary>
    ''' All DatabaseRows of Workbook 'Sheet Nr.' with BelongsToID
    ''' </summary>
    Public Function GetReplacements(withoutMain As Boolean) As List(Of IDatabaseRow)
        Try
            Dim retLst As New List(Of IDatabaseRow)
            ' Takes the first workbook whose BelongsToID matches this row and copies its rows via
            ' LstDRows(False). If no workbook matches, FirstOrDefault gives Nothing, the access
            ' throws, and the function returns Nothing.
            retLst.AddRange(DB_API.DB_APIShared(Me.filename).LstWorkBooks.Values.FirstOrDefault(Function(i) i.BelongsToID = Me.BelongsToID).LstDRows(False))

            ' Removes this row from the copy, so the result holds only the other rows of that
            ' workbook.
            retLst.Remove(Me)
            Return retLst
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Try
            ' Rows sort by their display text from ToString. A Nothing argument throws, and the
            ' function then returns 0.
            Return ToString.CompareTo(obj.ToString)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function GetFieldValue(col As Column, Optional dateAsObject As Boolean = False) As Object Implements IDatabaseRow.GetFieldValue
        Try
            ' Only cells carrying this row's Guid count, so cells with a Nothing Guid or a foreign
            ' Guid are ignored even when the RowID matches.
            Dim ffsV = From ff In Me.LstFreeFields Where ff.rowIDInNames = col.RowID AndAlso ff.Guid IsNot Nothing AndAlso ff.Guid = Me.Guid Select ff
            If ffsV.Count > 0 Then
                Dim retff As FreeField = ffsV.First
                ' Columns without list data return the raw value, except that date cells hold a
                ' Julian day number.
                If col.ListBoxData = "" Then
                    If retff.UseWhatC = UseWhat.datum Then
                        Dim jd As Double
                        Double.TryParse(Convert.ToString(retff.data), jd)
                        ' For example, data "2451545" parses to 2451545 and is returned as that
                        ' Double, or converted to a DateTime when dateAsObject is set. Zero or
                        ' unparsable data returns DateTime.MinValue only when dateAsObject is set,
                        ' and the raw data otherwise.
                        If jd > 0 Then
                            If dateAsObject Then
                                Return QDAPI.Common.DateTimeFromJulianDay(jd, 0)
                            Else
                                Return jd
                            End If

                        Else
                            If dateAsObject Then
                                Return DateTime.MinValue
                            End If
                        End If
                    End If
                    Return retff.data
                Else
                    If retff.data Is Nothing Then
                        ' An empty list cell falls back to the first option of the cell column's
                        ' pipe-separated ListBoxData, trimmed; "a | b" yields "a".
                        Return retff.Column.ListBoxData.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries).First.Trim
                    ElseIf retff.data.ToString = "" Then
                        Return retff.Column.ListBoxData.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries).First.Trim
                    Else
                        Return retff.data
                    End If
                End If
            Else

                ' The column has no cell for this row.
                Return Nothing
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Set a FieldValue for a cell
    ''' </summary>
    ''' <param name="col">Column as Cell is mix of Column X and Row ID (After Changes in Sheet (by User) or PasteData from Clipboard)</param>
    ''' <returns>True if there are changes between cell and original</returns>
    Public Function SetFieldValue(col As Column, valNew As Object) As Boolean Implements IDatabaseRow.SetFieldValue
        Dim retff As FreeField = Nothing
        Try
            ' The match here is on RowID alone, not on Guid as in GetFieldValue.
            retff = (From f In LstFreeFields Where f.rowIDInNames = col.RowID).FirstOrDefault
            ' Clearing a cell that does not exist is not a change.
            If valNew Is Nothing Then
                If IsNothing(retff) Then
                    Return False
                End If
                If retff.data = valNew Then
                    Return False
                End If
            End If
        Catch ex As Exception
            Dim Text As String = col.FirstHeader
            If Not IsNothing(valNew) Then
                Text &= valNew.ToString
            End If
        End Try

        Try
            If retff Is Nothing Then
                ' A new list cell is created only for a nonzero Double; 0.0 or the string "x"
                ' returns False and adds no cell.
                If col.UseWhatEnum = UseWhat.list AndAlso ((TypeOf valNew Is Double AndAlso valNew = 0) OrElse Not TypeOf valNew Is Double) Then
                    Return False
                End If
                retff = New FreeField(filename)
                ' Text columns store non-strings as text, so 5 is stored as "5".
                If col.UseWhatEnum = UseWhat.text AndAlso Not TypeOf valNew Is String Then
                    retff.data = valNew.ToString
                Else
                    retff.data = valNew
                End If
                retff.rowIDInNames = col.RowID
                ' The new cell takes the row's identity so that GetFieldValue can find it by Guid.
                retff.Guid = Me.Guid
                retff.ParentGUID = Me.GUIDParent
                retff.belongsToID = Me.BelongsToID
                LstFreeFields.Add(retff)
                Return True
            ElseIf valNew Is Nothing Then
                ' Clearing an existing cell deletes it from the database at once, not on Save, and
                ' then drops it from the list.
                DB_API.DB_APIShared(filename).Delete(retff, Nothing, False)
                LstFreeFields.Remove(retff)
                Return True
            Else
                ' Old and new values are compared as strings, so an existing 5 and a new "5" count
                ' as no change.
                If Convert.ToString(retff.data) = valNew.ToString Then
                    Return False
                Else
                    ' Existing list cells accept only Double values; anything else is rejected
                    ' without a change.
                    If col.UseWhatEnum = UseWhat.list AndAlso Not TypeOf valNew Is Double Then
                        Return False
                    Else
                        retff.data = valNew
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Dim Text As String = col.FirstHeader
            If Not IsNothing(valNew) Then
                Text &= valNew.ToString
            End If
        End Try
        ' Reached only after an exception in the block above.
        Return False
    End Function

    Public Overrides Function ToString() As String
        Try
            If LstFreeFields.Count > 0 Then
                With LstFreeFields
                    ' Identifier columns are joined in Position order with single spaces; a text
                    ' "AB" at position 1 and a number 12 at position 2 give "AB 12".
                    Dim ffs = From ff In .Where(Function(ff) ff.Column IsNot Nothing AndAlso ff.Column.IsIdentifier)
                    If ffs.Count > 0 Then
                        Dim retStr As String = ""

                        For Each ff In From c In ffs Order By c.Column.Position
                            If ff.UseWhatC = UseWhat.text Then
                                If retStr = "" Then
                                    retStr = ff.TextValue
                                Else
                                    retStr &= " " & ff.TextValue
                                End If
                            Else
                                If retStr = "" Then
                                    retStr = ff.NumericValue
                                Else
                                    retStr &= " " & ff.NumericValue
                                End If
                            End If
                        Next
                        Return retStr
                    Else
                        ' Without identifier columns, the first non-empty value among cells that
                        ' have a column is used, in list order. If all are empty, the last value
                        ' read is returned.
                        Dim ffLst = .Where(Function(ff) ff.Column IsNot Nothing).ToList
                        If ffLst.Count > 0 Then
                            Dim retVal = ""
                            For Each ff In ffLst
                                If ff.UseWhatC = UseWhat.text Then
                                    retVal = ff.TextValue
                                Else
                                    retVal = ff.NumericValue.ToString
                                End If

                                If retVal <> "" Then
                                    Return retVal
                                End If

                            Next
                            Return retVal
                        Else
                            Return ""
                        End If
                    End If
                End With
            Else
                ' Rows with no cells show their Value, or "nodata" when Value is empty.
                If Me.Value = "" Then
                    Return "nodata"
                Else
                    Return Value
                End If
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public ReadOnly Property ToString2 As String
        Get
            Try
                ' Prefixes the display text with the name that Settings returns for BelongsToID.
                Return Settings.GetBelongsToFromID(Me.BelongsToID, Me.filename) & " " & Me.ToString
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Saves changes in DB
    ''' </summary>
    Public Sub Save(Optional throwOnError As Boolean = False)
        ' All persisting is delegated to the shared instance; throwOnError is passed through to it
        ' unchanged.
        DB_API.DB_APIShared(filename).SaveDatabaseRow(Me, Nothing, throwOnError)
    End Sub

End Class
