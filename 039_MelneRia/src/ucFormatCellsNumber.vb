' Lets the user choose a number format code by category or type one, and previews it by writing
' the sample formula and the code into a scratch cell and reading the text the cell displays.
' Initialize must run first: it stores the sample formula, creates the scratch cell and fills the
' category list. Callers set NumberFormatType before NumberFormat, so the category's codes are
' listed when the code is matched against them. The shared _filling flag marks changes made by
' code: while it is set, list and text events do not overwrite the typed code, do not mark the
' format as defined and do not redraw the sample. Clearing NumberFormatDefined empties the page,
' and any edit of the code by the user sets it again.
Imports SpreadsheetGear

''' <summary>
''' The Number page of the Format Cells dialog: a category, the format codes offered for it, and the
''' code itself, which can be typed. The sample shows the first selected cell in the chosen format.
''' </summary>
Public Class ucFormatCellsNumber

    Private _sampleFormula As String
    Private _formatCell As SpreadsheetGear.IRange
    Private _numberFormatDefined As Boolean
    Private _filling As Boolean

    ''' <summary>
    ''' The category list is filled only while it is empty, so a second call just replaces the
    ''' sample formula and the scratch cell.
    ''' </summary>
    Public Overloads Sub Initialize(sampleFormula As String)
        Me.gbSample.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_NUMBER_SAMPLE
        Me.lblType.Text = My.Resources.FormatCellsDialogRes.FORMATCELLS_NUMBER_TYPE
        Me._sampleFormula = sampleFormula
        ' Scratch cell in a private workbook of the current culture, so samples follow the user's
        ' locale.
        Me._formatCell = SpreadsheetGear.Factory.GetWorkbook(System.Globalization.CultureInfo.CurrentCulture).Worksheets(0).Range("A1")
        If lstCategory.Items.Count = 0 Then
            ' Enum values are added as items, so the getter can cast SelectedItem straight back
            ' and the setter can select an item by its value.
            For Each t As NumberFormatType In [Enum].GetValues(GetType(NumberFormatType))
                If t <> NumberFormatType.None Then lstCategory.Items.Add(t)
            Next
        End If
        ShowSampleValue()
    End Sub

    Public Property NumberFormatDefined As Boolean
        Get
            Return Me._numberFormatDefined
        End Get
        Set(value As Boolean)
            Me._numberFormatDefined = value
            ' _filling keeps the text change from reaching txtFormat_TextChanged, which would set
            ' the flag straight back to True.
            If Not value Then
                _filling = True
                ' Index -1 makes the category handler return at once, so no codes are listed
                ' again.
                Me.lstCategory.SelectedIndex = -1
                Me.lstFormats.Items.Clear()
                Me.txtFormat.Text = String.Empty
                Me.lblSample.Text = String.Empty
                _filling = False
            End If
        End Set
    End Property

    Public Property NumberFormatType As NumberFormatType
        Get
            ' Nothing is selected after NumberFormatDefined is cleared, and None is returned in
            ' that case.
            If lstCategory.SelectedItem Is Nothing Then Return NumberFormatType.None
            Return CType(lstCategory.SelectedItem, NumberFormatType)
        End Get
        Set(value As NumberFormatType)
            lstCategory.SelectedItem = value
        End Set
    End Property

    Public Property NumberFormat As String
        Get
            Return txtFormat.Text
        End Get
        Set(value As String)
            _filling = True
            ' Nothing is stored as an empty string, so the getter never returns Nothing.
            txtFormat.Text = If(value, "")
            ' The code is marked in the list when the category offers it.
            lstFormats.SelectedItem = Nothing
            ' The comparison is exact and case-sensitive, and the last match wins. With the Number
            ' category, "0.00" marks index 1, while "0.000" leaves no item marked.
            For i As Integer = 0 To lstFormats.Items.Count - 1
                If CStr(lstFormats.Items(i)) = txtFormat.Text Then lstFormats.SelectedIndex = i
            Next
            _filling = False
            ' The text change was muted by _filling, so the sample is redrawn here.
            ShowSampleValue()
        End Set
    End Property

    ''' <summary>
    ''' A code the spreadsheet does not accept is refused with a message and the page stays open.
    ''' </summary>
    Public Function ValidateFormat() As Boolean
        ' When no format is defined there is nothing to check, and the page is accepted.
        If Not _numberFormatDefined Then Return True
        Try
            ' A blank code is sent to the same refusal path as a code the spreadsheet rejects.
            If txtFormat.Text.Trim = "" Then Throw New ArgumentException(txtFormat.Text)
            ' Trial rendering of 1234.5 in the scratch cell; any exception the spreadsheet throws
            ' counts as a refusal.
            _GetCellText("1234.5", txtFormat.Text)
            Return True
        Catch ex As Exception
            Elegant.Ui.MessageBox.Show(My.Resources.InvalidNumberFormat, "", Elegant.Ui.MessageBoxButtons.OK, Elegant.Ui.MessageBoxIcon.Exclamation)
            txtFormat.Focus()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The format codes offered for a category; currencies use the symbol of the current culture.
    ''' </summary>
    Private Shared Function FormatsOf(category As NumberFormatType) As String()
        ' The symbol is placed inside double quotes, so the code shows it as literal text. For a
        ' symbol "€" the first code becomes #,##0.00 "€".
        Dim symbol As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        Select Case category
            Case NumberFormatType.General
                Return {"General"}
            Case NumberFormatType.Number
                Return {"0", "0.00", "#,##0", "#,##0.00", "#,##0.00;[Red]-#,##0.00"}
            Case NumberFormatType.Currency
                Return {"#,##0.00 """ & symbol & """", """" & symbol & """ #,##0.00", "#,##0.00 """ & symbol & """;[Red]-#,##0.00 """ & symbol & """"}
            Case NumberFormatType.Date
                Return {"dd/mm/yyyy", "d-mmm-yy", "d mmmm yyyy", "yyyy-mm-dd", "mm/dd/yyyy"}
            Case NumberFormatType.Time
                Return {"hh:mm", "hh:mm:ss", "h:mm AM/PM", "[h]:mm"}
            Case NumberFormatType.DateTime
                Return {"dd/mm/yyyy hh:mm", "yyyy-mm-dd hh:mm:ss"}
            Case NumberFormatType.Percent
                Return {"0%", "0.00%"}
            Case NumberFormatType.Fraction
                Return {"# ?/?", "# ??/??", "# ?/4", "# ?/100"}
            Case NumberFormatType.Scientific
                Return {"0.00E+00", "##0.0E+0"}
            Case NumberFormatType.Text
                Return {"@"}
        End Select
        ' None gives an empty list, so the category handler selects no code.
        Return New String() {}
    End Function

    Private Sub lstCategory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstCategory.SelectedIndexChanged
        If lstCategory.SelectedIndex = -1 Then Return
        ' The caller's flag is saved and restored so this handler can run inside a filling setter
        ' without ending the filling early.
        Dim keepFiling As Boolean = _filling
        _filling = True
        lstFormats.Items.Clear()
        lstFormats.Items.AddRange(FormatsOf(CType(lstCategory.SelectedItem, NumberFormatType)))
        _filling = keepFiling
        ' Choosing a category by hand takes its first code; a category set with the range's own
        ' code keeps that code (NumberFormat is set after NumberFormatType).
        If Not _filling AndAlso lstFormats.Items.Count > 0 Then
            lstFormats.SelectedIndex = 0
        End If
    End Sub

    Private Sub lstFormats_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFormats.SelectedIndexChanged
        ' Skips selections made by code and the deselection caused by Items.Clear.
        If _filling OrElse lstFormats.SelectedIndex = -1 Then Return
        txtFormat.Text = CStr(lstFormats.SelectedItem)
    End Sub

    Private Sub txtFormat_TextChanged(sender As Object, e As EventArgs) Handles txtFormat.TextChanged
        If _filling Then Return
        Me._numberFormatDefined = True
        ShowSampleValue()
    End Sub

    Private Sub ShowSampleValue()
        ' The sample needs the scratch cell, a formula and a code; if any is missing, it is left
        ' blank.
        If Me._formatCell Is Nothing OrElse String.IsNullOrEmpty(Me._sampleFormula) OrElse txtFormat.Text = "" Then
            Me.lblSample.Text = String.Empty
            Return
        End If
        Try
            ' A code the spreadsheet rejects only blanks the sample here; the message is shown by
            ' ValidateFormat.
            Me.lblSample.Text = Me._GetCellText(Me._sampleFormula, txtFormat.Text)
        Catch ex As Exception
            Me.lblSample.Text = String.Empty
        End Try
    End Sub

    Private Function _GetCellText(cellFormula As String, cellFormat As String) As String
        If String.IsNullOrEmpty(cellFormula) Then Return String.Empty
        ' The cell is created on demand, so ValidateFormat also works when Initialize has not run.
        If Me._formatCell Is Nothing Then
            Me._formatCell = SpreadsheetGear.Factory.GetWorkbook(System.Globalization.CultureInfo.CurrentCulture).Worksheets(0).Range("A1")
        End If
        Me._formatCell.NumberFormat = cellFormat
        Me._formatCell.Formula = cellFormula
        ' Text is the value as the cell displays it under the code just set.
        Return Me._formatCell.Text
    End Function

End Class
