' Holds the metadata of one table column: header text, formula, number format, colors and fonts,
' pick-list values and position. A column is filled from a QDAPI.ColumnVM either by the
' constructor or later by UpdateFromColumnVM. Properties that look up the owning workbook or
' sibling columns go through DB_API.DB_APIShared(filename) and Columns.LstColumns, so filename and
' BelongsToID must be set before those are read. The formula properties rewrite bracketed
' mnemonics such as [Qty] into spreadsheet column letters, which GetSpreadsheetLetters builds from
' zero-based positions. Most getters catch exceptions, pass them to MyError and return Nothing or
' False instead of throwing.
Imports QDAPI
Imports QDAPI.Common
Imports MelneRia.Utility
Imports System.Drawing
Imports System.Xml.Serialization
Imports NLog
Imports MelneRia

Public Class Column
    Private Shared logger As Logger = LogManager.GetCurrentClassLogger()

    Public Sub New()
    End Sub

    Sub New(filename As String)
        Me.filename = filename
    End Sub

    ''' <summary>
    ''' Copies the view model field by field. The header goes through the FirstHeader setter, so
    ''' whatever col.FirstHeader returns is stored as FirstHeaderAll. UpdateFromColumnVM copies
    ''' col.FirstHeaderAll instead.
    ''' </summary>
    Sub New(filename As String, col As QDAPI.ColumnVM)
        Me.filename = filename
        Me.RowID = col.RowID
        Me.BelongsToID = col.BelongsToID
        Me.DefaultValueNumericField = col.DefaultValueNumericField
        Me.DefaultValueTextField = col.DefaultValueTextField
        Me.FirstHeader = col.FirstHeader
        Me.FormattingAllowed = col.FormattingAllowed
        Me.Formula = col.Formula
        Me.IDToShow = col.IDToShow
        Me.IsFreeField = col.IsFreeField
        Me.IsIdentifier = col.IsIdentifier
        Me.IsVisible = col.IsVisible
        Me.ListBoxData = col.ListBoxData
        Me.Mnemonic = col.Mnemonic
        Me.Position = col.Position
        Me.ReadWrite = col.ReadWrite
        Me.UseWhatEnum = col.UseWhatEnum
        Me.WhichTotalEnum = col.WhichTotalEnum
        Me.ParentColumn = col.ParentColumn
    End Sub

    ''' <summary>
    ''' Key for DB_API.DB_APIShared and the Columns lookups. BelongsTo, the formula properties and
    ''' the filter properties all depend on it.
    ''' </summary>
    Public filename As String

    Public Property Mnemonic As String
        Get
            Return MnemonicValue
        End Get
        Set(value As String)
            MnemonicValue = value
        End Set
    End Property
    Private MnemonicValue As String

    Public ParentColumn As String = ""

    Friend Property Headers As Dictionary(Of Language, String)
        Get
            Return headersValue
        End Get
        Set(value As Dictionary(Of Language, String))
            headersValue = value
        End Set
    End Property
    Private headersValue As Dictionary(Of Language, String) = New Dictionary(Of Language, String)

    Public Property FirstHeader As String
        Get
            ' Reads FirstHeaderAll, which may hold several languages, and returns the part for the
            ' current user interface language. Because the setter writes the raw value, a value
            ' read back can differ from the value that was assigned.
            Try
                Dim commonSettings As QDVSettingsCommon = Common.SingleAPI().CommonSettings
                Return LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(FirstHeaderAll, commonSettings.UserInterfaceLanguageCode, False)
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
        Set(ByVal value As String)
            FirstHeaderAll = value
        End Set
    End Property

    Public FirstHeaderAll As String = ""

    Public Property PropertyName As String
        Get
            Return propertyNameValue
        End Get
        Set(value As String)
            propertyNameValue = value
        End Set
    End Property

    Private propertyNameValue As String

    Public RowID As Integer
    Public BelongsToID As Integer

    ''' <summary>
    ''' On first use, caches in info the first workbook whose BelongsToID matches this column's.
    ''' When no workbook matches, info stays Nothing and the search runs again on the next read. A
    ''' later change to BelongsToID does not refresh a cache that is already filled.
    ''' </summary>
    Public ReadOnly Property BelongsTo As String
        Get
            Try
                If info Is Nothing Then
                    info = DB_API.DB_APIShared(filename).LstWorkBooks.Values.FirstOrDefault(Function(i)
                        Return i.BelongsToID = BelongsToID
                    End Function)
                End If
                If info IsNot Nothing Then
                    Return info.BelongsTo
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Shared cache for BelongsTo and BelongsToAll. Whichever of the two is read first fills it for
    ''' both.
    ''' </summary>
    Private info As WorkbookInfo

    Public ReadOnly Property BelongsToAll As String
        Get
            Try
                If info Is Nothing Then
                    info = DB_API.DB_APIShared(filename).LstWorkBooks.Values.FirstOrDefault(Function(i)
                        Return i.BelongsToID = BelongsToID
                    End Function)
                End If
                If info IsNot Nothing Then
                    Return info.BelongsToAll
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HasSubTotalVariant As Boolean
        Get
            Try
                ' True when IDToShow is positive or the mnemonic contains either marker text. A
                ' Nothing Mnemonic throws inside the Try, so the property then yields False.
                Return IDToShow > 0 OrElse Mnemonic.Contains("EstimatedPriceCurrency") OrElse Mnemonic.Contains("Result")
            Catch ex As Exception
                MyError(ex)
            End Try
            Return False
        End Get
    End Property

    Public IsFreeField As Boolean = False
    Public IsIdentifier As Boolean = False
    Public IsVisible As Boolean = True
    Public IsFilterColumn As Boolean = False
    Public DoNotWordWrap As Boolean = True
    Public Formula As String = ""
    Public WhichTotalEnum As WhichTotal = WhichTotal.Nothingg

    Public ReadOnly Property ListBoxDataString As String
        Get
            Try
                Dim stlimited As String = ""
                ' Splits the pipe-delimited ListBoxData, drops empty entries and joins the items
                ' with the culture's list separator. Example: "a||b" with separator ";" builds
                ' ";a;b". An empty ListBoxData gives "".
                For Each item As String In ListBoxData.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                    stlimited &= My.Application.Culture.TextInfo.ListSeparator & item
                Next
                ' Removes the leading separator added by the loop. CChar keeps only the first
                ' character of the separator, so "a;b" is the result of the example above.
                stlimited = stlimited.TrimStart(CChar(My.Application.Culture.TextInfo.ListSeparator))
                Return stlimited
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ListBoxDataList As List(Of String)
        Get
            Try
                Dim listParts As New List(Of String)
                ' Same pipe split as ListBoxDataString, but returns the items as a list. Empty
                ' segments are dropped, so "a||b" gives two items.
                For Each item As String In ListBoxData.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                    listParts.Add(item)
                Next
                Return listParts
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
    End Property

    Public ListBoxData As String = ""
    Public DefaultValueTextField As String = ""
    Public DefaultValueNumericField As Object = 0
    Public UseWhatEnum As UseWhat = UseWhat.text

    ''' <summary>
    ''' -8000 marks an unset color. ColorBrush then falls back to white, and FontColorBrush falls
    ''' back to black.
    ''' </summary>
    Public colorValue As Integer = -8000 '-8000 = No Value
    Public fontcolorValue As Integer = -8000
    Public Bold As Boolean = False
    Public Italic As Boolean = False
    Public Underline As Boolean = False
    Public Strike As Boolean = False
    Public FontSize As Double = 9

    Public FontFamily As String = "Calibri"

    Public Property Color As Integer
        Get
            Return colorValue
        End Get
        Set(value As Integer)
            colorValue = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML; the ARGB integer in Color is what gets serialized. Each read builds a new
    ''' SolidBrush, which the caller owns. The setter stores the brush color as ARGB.
    ''' </summary>
    <XmlIgnore>
    Public Property ColorBrush As SolidBrush
        Get
            Try
                If Color = -8000 Then Return New SolidBrush(Drawing.Color.White)
                Return New SolidBrush(Drawing.Color.FromArgb(Color))
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
        Set(value As SolidBrush)
            Color = value.Color.ToArgb
        End Set
    End Property

    Public Property FontColor As Integer
        Get
            Return fontcolorValue
        End Get
        Set(value As Integer)
            fontcolorValue = value
        End Set
    End Property

    <XmlIgnore>
    Public Property FontColorBrush As SolidBrush
        Get
            Try
                If FontColor = -8000 Then Return New SolidBrush(Drawing.Color.Black)
                Return New SolidBrush(Drawing.Color.FromArgb(FontColor))
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
        Set(value As SolidBrush)
            FontColor = value.Color.ToArgb
        End Set
    End Property

    Public Property Position As Integer
        Get
            Return PositionValue
        End Get
        Set(value As Integer)
            PositionValue = value
        End Set
    End Property
    ''' <summary>
    ''' Zero-based index that ColumnLetter turns into letters: 0 gives "A", 26 gives "AA".
    ''' </summary>
    Public PositionValue As Integer

    Public Property FilterPosition As Integer
        Get
            Return FilterPositionValue
        End Get
        Set(value As Integer)
            FilterPositionValue = value
        End Set
    End Property
    Public FilterPositionValue As Integer


    Public ReadOnly Property PositionVisible As String
        Get
            Try
                ' Finds this column among the visible columns of its own BelongsToID list. IndexOf
                ' uses the Equals override, so the match is by RowID. A column that is not visible
                ' gives -1, and GetSpreadsheetLetters(-1) returns "".
                Return ColumnLetter(LstColumnsVisible.IndexOf(Me))
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property FormulaSmall As String
        Get
            Return GetSmallFormulaFromFormula(Formula, filename)
        End Get
    End Property

    ''' <summary>
    ''' Replaces each [Mnemonic] with the bare column letter of that column's Position, with no row
    ''' number. Example: "[Qty]*[Price]" with Qty at 2 and Price at 3 gives "C*D". If
    ''' GetEstimatedPriceCurrencyColumn returns Nothing, its member access throws and the property
    ''' returns Nothing.
    ''' </summary>
    Public ReadOnly Property FormulaReal As String
        Get
            Try
                Dim stFormula As String = Formula
                Dim estimatedPriceCurrency As Column = Columns.GetEstimatedPriceCurrencyColumn(filename)
                stFormula = stFormula.Replace("[" & estimatedPriceCurrency.Mnemonic & "]", ColumnLetter(estimatedPriceCurrency.Position))
                ' Scans the columns of list 0 for the file, whatever this column's BelongsToID is.
                For Each col As Column In Columns.LstColumns(0, filename)
                    stFormula = stFormula.Replace("[" & col.Mnemonic & "]", ColumnLetter(col.Position))
                Next
                Return stFormula
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
    End Property

    Public Width As Integer = 20
    Public FieldSize As Integer = 20
    Public numberFormatValue As String = ""

    Public Property NumberFormat As String
        Get
            Try
                ' A format containing "0" is returned converted to local separators, while the
                ' stored value stays unchanged.
                If numberFormatValue.Contains("0") Then
                    Return ToLocalNumberFormat(numberFormatValue)
                End If
                ' An empty format is replaced and saved here, so this getter changes state. Date
                ' columns get "m/d/yyyy h:mm"; all others get "general".
                If numberFormatValue = "" Then
                    If UseWhatEnum = UseWhat.datum Then
                        numberFormatValue = "m/d/yyyy h:mm"
                    Else
                        numberFormatValue = "general"
                    End If
                End If
                Return numberFormatValue
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
        Set(value As String)
            numberFormatValue = value
        End Set
    End Property

    ''' <summary>
    ''' First turns every "." into ",", then every "," into the current decimal separator. Example:
    ''' "#,##0.00" becomes "#,##0,00" when the separator is "," and "#.##0.00" when it is ".".
    ''' </summary>
    Public Shared Function ToLocalNumberFormat(format As String) As String
        Try
            format = format.Replace(".", ",")
            format = format.Replace(",", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
            Return format
        Catch ex As Exception
            MyError(ex)
        End Try
        Return Nothing
    End Function


    Public Property ReadWrite As Integer
        Get
            Return readWriteValue
        End Get
        Set(value As Integer)
            readWriteValue = value
        End Set
    End Property


    Public Property FormattingAllowed As Boolean
        Get
            Return formattingAllowedValue
        End Get
        Set(value As Boolean)
            formattingAllowedValue = value
        End Set
    End Property

    Public Property Alignment As Alignment
        Get
            Dim alignment1 As Alignment = alignmentValue
            ' An unset enum value of 0 is reported as Alignment.General.
            If alignment1 = 0 Then
                Return Alignment.General
            End If
            Return alignment1
        End Get
        Set(value As Alignment)
            alignmentValue = value
        End Set
    End Property

    Private alignmentValue As Alignment = Alignment.General
    Private tabpositionValue As Integer = -1
    Private formattingAllowedValue As Boolean = True
    Private readWriteValue As Integer = 0

    <XmlIgnore>
    Public ReadOnly Property SubColumnFilter As Column
        Get
            Try
                ' Searches every column of the file, not only this workbook's. It returns the
                ' first column whose mnemonic contains "sub totals" and whose localized header
                ' contains this column's localized header.
                Dim list = DB_API.DB_APIShared(filename).LstColumns.Where(Function(col) col.Mnemonic.Contains("sub totals") And col.FirstHeader.Contains(FirstHeader)).Select(Function(col) col)
                Dim i = list.Count
                Return list.FirstOrDefault
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property NormalColumnFilter As Column
        Get
            Try
                ' Searches this column's own BelongsToID list for the first column whose mnemonic
                ' contains this column's header, with "(With sub totals)" removed and the result
                ' trimmed.
                Dim list = LstColumns.Where(Function(col) col.Mnemonic.Contains(FirstHeader.Replace("(With sub totals)", "").Trim)).Select(Function(col) col)
                Dim mnemonicTrimmed = Mnemonic.Replace("(With sub totals)", "").Trim
                Dim i = list.Count
                Return list.FirstOrDefault
            Catch ex As Exception
                MyError(ex)
            End Try
            Return Nothing
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property LstColumns As Columns
        Get
            ' Column set for this column's BelongsToID and file. LstColumnsVisible and
            ' PositionVisible build on it.
            Return Columns.LstColumns(BelongsToID, filename)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property LstColumnsVisible As List(Of Column)
        Get
            Dim [list] As List(Of Column) = LstColumns.LstColumnsVisible
            Return [list]
        End Get
    End Property

    ''' <summary>
    ''' Works like FormulaReal but appends the row number to each letter. It then drops a leading
    ''' "=" and converts the formula to the current culture. Example: "=[Qty]*[Price]" for row 5
    ''' with Qty at 2 and Price at 3 gives "C5*D5" before the culture conversion.
    ''' </summary>
    Public Function GetFormulaReal(row As Integer) As String
        Try
            Dim stFormula As String = Formula
            Dim estimatedPriceCurrency As Column = Columns.GetEstimatedPriceCurrencyColumn(filename)
            stFormula = stFormula.Replace("[" & estimatedPriceCurrency.Mnemonic & "]", ColumnLetter(estimatedPriceCurrency.Position) & row)
            For Each col As Column In Columns.LstColumns(0, filename)
                stFormula = stFormula.Replace("[" & col.Mnemonic & "]", ColumnLetter(col.Position) & row)
            Next
            stFormula = stFormula.Trim
            ' After Trim the "=" is at index 0, so IndexOf returns 0 and Substring(1) removes just
            ' that character.
            If stFormula.StartsWith("=") Then
                Dim spaceIndex = stFormula.IndexOf("=")
                stFormula = stFormula.Substring(spaceIndex + 1)
            End If
            Return Common.FormatFormulaToCurrentCulture(stFormula)
        Catch ex As Exception
            MyError(ex)
        End Try
        Return Nothing
    End Function

    Private Shared Function ColumnLetter(kolom As Integer) As String
        Return GetSpreadsheetLetters(kolom)
    End Function

    ''' <summary>
    ''' Converts a zero-based index to bijective base-26 letters. Example: 27 becomes 28; (28-1) Mod
    ''' 26 = 1 gives "B"; then (28-1)\26 = 1 gives "A"; the loop ends at 0 with "AB". Any negative
    ''' input skips the loop and returns "".
    ''' </summary>
    Public Shared Function GetSpreadsheetLetters(iCol As Integer) As String
        Try
            iCol += 1
            Dim result As String = String.Empty
            While iCol > 0
                Dim remainder As Integer = (iCol - 1) Mod 26
                result = Convert.ToChar(65 + remainder).ToString() & result
                iCol = (iCol - remainder) \ 26
            End While
            Return result
        Catch ex As Exception
            MyError(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Shows the header in the current user interface language.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return FirstHeader
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Try
            ' Two Column objects are equal when their RowID values match, whatever their other
            ' fields hold. An object that is not a Column falls back to Object.Equals.
            If obj IsNot Nothing AndAlso TypeOf obj Is Column Then
                Dim col As Column = CType(obj, Column)
                If RowID = col.RowID Then
                    Return True
                Else
                    Dim stMnemonic = Mnemonic
                    Return False
                End If
            End If
            Return MyBase.Equals(obj)
        Catch ex As Exception
            MyError(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Refreshes this instance in place from the view model. Formatting fields such as colors and
    ''' fonts are not touched.
    ''' </summary>
    Public Sub UpdateFromColumnVM(col As QDAPI.ColumnVM)
        Me.RowID = col.RowID
        Me.BelongsToID = col.BelongsToID
        Me.DefaultValueNumericField = col.DefaultValueNumericField
        Me.DefaultValueTextField = col.DefaultValueTextField
        Me.FirstHeaderAll = col.FirstHeaderAll
        Me.FormattingAllowed = col.FormattingAllowed
        Me.Formula = col.Formula
        Me.IDToShow = col.IDToShow
        Me.IsFreeField = col.IsFreeField
        Me.IsIdentifier = col.IsIdentifier
        Me.IsVisible = col.IsVisible
        Me.ListBoxData = col.ListBoxData
        Me.Mnemonic = col.Mnemonic
        Me.Position = col.Position
        Me.ReadWrite = col.ReadWrite
        Me.ParentColumn = col.ParentColumn
        ' When the data type changes, NumberFormat is cleared so the next read picks the default
        ' for the new type, for example the date pattern.
        If col.UseWhatEnum <> Me.UseWhatEnum Then
            Me.UseWhatEnum = col.UseWhatEnum
            NumberFormat = ""
        End If
        Me.WhichTotalEnum = col.WhichTotalEnum
    End Sub

    ''' <summary>
    ''' Replaces each [Mnemonic] with the letter of that column's position among the visible
    ''' columns, over every column of the file. Example: Qty 1st visible and Price 3rd visible turn
    ''' "[Qty]*[Price]" into "A*C". A hidden column gives "", so its reference simply disappears.
    ''' </summary>
    Public Shared Function GetSmallFormulaFromFormula(formula1 As String, filename As String) As String
        Try
            Dim stFormula As String = formula1
            Dim estimatedPriceCurrency As Column = Columns.GetEstimatedPriceCurrencyColumn(filename)
            ' Unlike FormulaReal, a missing currency column is skipped here rather than ending in
            ' the catch.
            If estimatedPriceCurrency IsNot Nothing Then
                stFormula = stFormula.Replace("[" & estimatedPriceCurrency.Mnemonic & "]", estimatedPriceCurrency.PositionVisible)
            End If
            For Each col As Column In DB_API.DB_APIShared(filename).LstColumns
                stFormula = stFormula.Replace("[" & col.Mnemonic & "]", col.PositionVisible)
            Next
            Return stFormula
        Catch ex As Exception
            MyError(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' A positive value makes HasSubTotalVariant true.
    ''' </summary>
    Public IDToShow As Integer

End Class
