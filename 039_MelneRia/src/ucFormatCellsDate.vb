' Lets the user choose a date format from a list and previews it against a sample formula.
' Initialize must run first: it stores the formula, creates a one-cell scratch workbook in the
' current culture and fills the list. Each list entry shows a fixed sample date in its native
' format but carries an Excel format string, which is what NumberFormat reads and writes. Changing
' the selection marks the format as defined and renders the sample formula through the scratch
' cell.
Imports SpreadsheetGear

Public Class ucFormatCellsDate
    ''' <summary>
    ''' Each item displays itself through ToString, so the list shows the sample date in the native
    ''' format, while NumberFormat works only with the Excel string.
    ''' </summary>
    Private Structure DateFormat

        Public DateFormatNative As String
        Public DateFormatExcel As String
        Public Shared DateSample As New DateTime(2001, 3, 14, 13, 30, 55)

        Public Sub New(dateFormatNative As String, dateFormatExcel As String)
            Me.DateFormatNative = dateFormatNative
            Me.DateFormatExcel = dateFormatExcel
        End Sub

        Public Overrides Function ToString() As String
            Return DateSample.ToString(DateFormatNative)
        End Function

    End Structure

    Private _sampleFormula As String
    Private _formatCell As SpreadsheetGear.IRange
    Private _numberFormatDefined As Boolean

    Public Overloads Sub Initialize(sampleFormula As String)
        Me.Size = New Size(444, 364)
        Me.gbSample.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_NUMBER_SAMPLE
        Me.lblCategory.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_NUMBER_TYPE
        Me._sampleFormula = sampleFormula
        ' This scratch cell acts as the preview renderer: _GetCellText sets its format and
        ' formula, then reads back its displayed text.
        Me._formatCell = SpreadsheetGear.Factory.GetWorkbook(System.Globalization.CultureInfo.CurrentCulture).Worksheets(0).Range("A1")
        LoadDateFormats()
    End Sub

    Public Property NumberFormatDefined As Boolean
        Get
            Return Me._numberFormatDefined
        End Get
        Set(value As Boolean)
            Me._numberFormatDefined = value
            If Not value Then
                Me.lstNumberDateType.SelectedIndex = -1
                Me.lblSample.Text = String.Empty
            End If
        End Set
    End Property

    Private Sub LoadDateFormats()
        Try
            Dim dateTimeFormatsNative = QDAPI.clGlobalization.GetDateTimeFormatsNative()
            Me.lstNumberDateType.BeginUpdate()
            For Each o In QDAPI.clGlobalization.GetDateTimeFormatsForExcel()
                ' The native format is looked up with the same key as the Excel format, so both
                ' halves of an entry describe the same layout.
                Me.lstNumberDateType.Items.Add(New DateFormat(dateTimeFormatsNative(o.Key), o.Value))
            Next
            ' Selecting the first entry raises SelectedIndexChanged, which marks a format as
            ' defined and fills the preview.
            Me.lstNumberDateType.SelectedIndex = 0
        Finally
            Me.lstNumberDateType.EndUpdate()
        End Try
    End Sub

    Public Property NumberFormat As String
        Set(value As String)
            ' Clearing first means a value with no match leaves nothing selected and a blank
            ' sample. A match reselects, and the change handler sets the flag back to True.
            Me.NumberFormatDefined = False
            For i = 0 To Me.lstNumberDateType.Items.Count - 1
                Dim datFormat As DateFormat = CType(Me.lstNumberDateType.Items(i), DateFormat)
                If datFormat.DateFormatExcel.ToLower() = value.ToLower Then
                    Me.lstNumberDateType.SelectedIndex = i
                    Return
                End If
            Next
        End Set
        Get
            Return CType(Me.lstNumberDateType.SelectedItem, DateFormat).DateFormatExcel
        End Get
    End Property

    Private Sub lstNumberDateType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstNumberDateType.SelectedIndexChanged
        Try

            ' An index of -1 comes from clearing through NumberFormatDefined, so the flag stays
            ' False.
            If lstNumberDateType.SelectedIndex = -1 Then Return
            Me._numberFormatDefined = True
            showSampleValue()
        Catch ex As Exception
            Elegant.Ui.MessageBox.Show(ex.Message, "", Elegant.Ui.MessageBoxButtons.OK, Elegant.Ui.MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub ShowSampleValue()
        ' Without a sample formula, the preview label is left as it is.
        If Not String.IsNullOrEmpty(Me._sampleFormula) Then
            Try
                Me.lblSample.Text = Me._GetCellText(Me._sampleFormula, Me.NumberFormat)
            Catch ex As Exception
                Me.lblSample.Text = String.Empty
            End Try
        End If
    End Sub

    Private Function _GetCellText(cellFormula As String, cellFormat As String) As String
        If String.IsNullOrEmpty(cellFormula) Then Return String.Empty
        ' The scratch cell keeps the last format and formula between calls; each call overwrites
        ' both.
        Me._formatCell.NumberFormat = cellFormat
        Me._formatCell.Formula = cellFormula
        Return Me._formatCell.Text
    End Function

End Class
