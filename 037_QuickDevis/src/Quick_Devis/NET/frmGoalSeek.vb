Imports SpreadsheetGear
Imports My

Namespace Quick_Devis.NET
''' <summary>
''' Dialog that changes one cell until a formula cell reaches a typed value. Addresses without a
''' sheet name are looked up on the sheet of the range passed to the constructor.
''' </summary>
Public Class frmGoalSeek
    ''' <summary>
    ''' Must not be Nothing: Load and every address lookup dereference it.
    ''' </summary>
    Private ActiveRange As IRange = Nothing

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Label6.Text = ""
        Label7.Text = ""
        Label7.ForeColor = Color.Black
        Dim DecimalSeparator As String = My.Application.Culture.NumberFormat.NumberDecimalSeparator


        'Are cells and values OK?
        '========================
        Dim TargetVal As Double = 0
        Try
            ' Both comma and period become the culture's decimal separator, so "12,5" and "12.5"
            ' give the same number.
            TargetVal = CDbl(TextBox2.Text.Trim.Replace(",", DecimalSeparator).Replace(".", DecimalSeparator)) 'Les valeurs retournées par le GoalSeek utilisent le séparateur décimal
        Catch ex As Exception
            Label7.Text = Resources.TargetValMustBeANumber
            Label7.ForeColor = Color.Red
            TextBox2.Focus()
            Exit Sub
        End Try


        'Is the target cell valid?
        Dim sourceAddress As String = TextBox1.Text.Trim
        Dim TargetRange As IRange = Nothing
        ' With no "!", the address is read on the sheet of ActiveRange.
        If InStr(sourceAddress, "!") = 0 Then 'Le textbox ne contient pas de "!" --> la feuille est celle de PVE
            Try
                TargetRange = ActiveRange.Worksheet.Range(sourceAddress)
            Catch ex As Exception
                Label7.Text = Resources.TargetValMustBeAValidCell
                Label7.ForeColor = Color.Red
                TextBox1.Focus()
                Exit Sub
            End Try
        Else 'on a un nom de feuille en argument donc on va vérifier si cette feuille existe bien 
            Dim ActiveSheet As IWorksheet = Nothing
            ' The text is split at the first "!": "Sheet2!B4" gives sheet "Sheet2" and address
            ' "B4". The sheet is matched ignoring case and surrounding spaces, and the first match
            ' wins.
            Dim sheetName As String = Strings.Left(sourceAddress, InStr(sourceAddress, "!") - 1).Trim
            sourceAddress = Mid(sourceAddress, InStr(sourceAddress, "!") + 1).Trim
            For Each sheet As IWorksheet In ActiveRange.Worksheet.Workbook.Sheets
                If sheet.Name.ToLower.Trim = sheetName.ToLower Then
                    ActiveSheet = sheet
                    Exit For
                End If
            Next

            If Not IsNothing(ActiveSheet) Then 'la feuille existe
                Try
                    TargetRange = ActiveSheet.Range(sourceAddress)
                Catch ex As Exception
                    Label7.Text = Resources.TargetValMustBeAValidCell
                    Label7.ForeColor = Color.Red
                    TextBox1.Focus()
                    Exit Sub
                End Try
            Else
                Label7.Text = Resources.SheetNameIsNotValid
                Label7.ForeColor = Color.Red
                TextBox1.Focus()
                Exit Sub
            End If

        End If

        ' An address that returns Nothing without throwing is rejected the same way as one that
        ' throws.
        If IsNothing(TargetRange) Then
            Label7.Text = Resources.TargetValMustBeAValidCell
            Label7.ForeColor = Color.Red
            TextBox1.Focus()
            Exit Sub
        End If

        'Target cell must be only 1
        If TargetRange.RowCount <> 1 Or TargetRange.ColumnCount <> 1 Then
            Label7.Text = Resources.TargetMustBeOneCellOnly
            Label7.ForeColor = Color.Red
            TextBox1.Focus()
            Exit Sub
        End If

        'Target cell must be a formula
        If Not TargetRange.HasFormula Then
            Label7.Text = Resources.TargetMustContainAFormula
            Label7.ForeColor = Color.Red
            TextBox1.Focus()
            Exit Sub
        End If


        'Is the other cell (changing cell) valid?
        sourceAddress = TextBox3.Text.Trim
        Dim ChangingRange As IRange = Nothing
        If InStr(sourceAddress, "!") = 0 Then 'Le textbox ne contient pas de "!" --> la feuille est celle de PVE
            Try
                ChangingRange = ActiveRange.Worksheet.Range(sourceAddress)
            Catch ex As Exception
                Label7.Text = Resources.TargetValMustBeAValidCell
                Label7.ForeColor = Color.Red
                TextBox3.Focus()
                Exit Sub
            End Try
        Else 'on a un nom de feuille en argument donc on va vérifier si cette feuille existe bien 
            Dim ActiveSheet As IWorksheet = Nothing
            Dim sheetName As String = Strings.Left(sourceAddress, InStr(sourceAddress, "!") - 1).Trim
            sourceAddress = Mid(sourceAddress, InStr(sourceAddress, "!") + 1).Trim
            For Each sheet As IWorksheet In ActiveRange.Worksheet.Workbook.Sheets
                If sheet.Name.ToLower.Trim = sheetName.ToLower Then
                    ActiveSheet = sheet
                    Exit For
                End If
            Next

            If Not IsNothing(ActiveSheet) Then 'la feuille existe
                Try
                    ChangingRange = ActiveSheet.Range(sourceAddress)
                Catch ex As Exception
                    Label7.Text = Resources.TargetValMustBeAValidCell
                    Label7.ForeColor = Color.Red
                    TextBox3.Focus()
                    Exit Sub
                End Try
            Else
                Label7.Text = Resources.SheetNameIsNotValid
                Label7.ForeColor = Color.Red
                TextBox3.Focus()
                Exit Sub
            End If
        End If

        If IsNothing(ChangingRange) Then
            Label7.Text = Resources.ChangingCellMustBeAValidCell
            Label7.ForeColor = Color.Red
            TextBox3.Focus()
            Exit Sub
        End If 'Changing cell cannot be more than one cell
        If ChangingRange.RowCount <> 1 Or ChangingRange.ColumnCount <> 1 Then
            Label7.Text = Resources.ChangingMustBeOneCellOnly
            Label7.ForeColor = Color.Red
            TextBox3.Focus()
            Exit Sub
        End If

        'Do goal seek
        'The Target Cell (TargetRange) must be a formula
        Dim Reached As Boolean = False
        ' Any exception from GoalSeek is reported with the locked-cell message.
        Try
            Reached = TargetRange.GoalSeek(TargetVal, ChangingRange)
        Catch ex As Exception
            Label7.Text = Resources.TargetCellIsLocked
            Label7.ForeColor = Color.Red
            TextBox1.Focus()
            Exit Sub
        End Try
        '------------------Retourner les valeurs résultantes de GoalSeek:
        Try
            ' Value is Nothing for an empty cell, so ToString throws and the displayed Text is
            ' shown instead.
            Label6.Text = TargetRange.Value.ToString
        Catch ex As Exception
            Label6.Text = TargetRange.Text
        End Try
        If Reached Then
            Label7.Text = Resources.GoalReached
            Label7.ForeColor = Color.Green
        Else
            ' Black rather than red, because the search ran without error.
            Label7.Text = Resources.CannotReachGoal
            Label7.ForeColor = Color.Black

        End If

    End Sub

    Private Sub GoalSeek_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Fills the target box with the address of the range passed in.
        TextBox1.Text = ActiveRange.Address
        Label6.Text = ""
        Label7.Text = ""
    End Sub

    Public Sub New(ByRef MyRange As IRange)
        InitializeComponent()   ' Obligatoire pour Windows Form
        ' Set right after InitializeComponent, so it is in place before Load reads it.
        ActiveRange = MyRange
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dispose()
    End Sub
End Class
End Namespace
