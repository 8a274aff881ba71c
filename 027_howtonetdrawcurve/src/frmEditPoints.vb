' Dialog that lets the user edit up to 51 (x, y) pairs of a curve in a SpreadsheetGear grid and
' hands the result back through Canceled and MyReturnedValues. The constructor copies the caller's
' values so that MyReturnedValues already holds the input if the dialog is closed without OK. Load
' writes the valid pairs onto the sheet chosen by the curve type. OK reads them back, validates
' them, sorts them by the first column and, for curve types 0 and 1, clears Canceled. A pair of -1
' marks an unused row both on input and on output, and a one-shot timer moves focus to the grid
' once the form is up.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Shapes

Public Class frmEditPoints

    ''' <summary>
    ''' Starts True and is set False only at the end of a successful OK for curve type 0 or 1;
    ''' Cancel and closing the window leave it True.
    ''' </summary>
    Friend Canceled As Boolean = True
    ''' <summary>
    ''' 51 rows of (column 0, column 1) pairs; a successful OK leaves it packed from row 0 in
    ''' ascending column-0 order, with -1 in both columns of every row after the last point.
    ''' </summary>
    Friend MyReturnedValues(50, 1) As Double
    ''' <summary>
    ''' Load treats any value other than 1 and 2 like 0, while OK only handles 0 and 1.
    ''' </summary>
    Private MyCurveType As Integer = 0
    ''' <summary>
    ''' Assigned the caller's array itself, since arrays are reference types; this form only reads
    ''' it.
    ''' </summary>
    Private MyValues(50, 1) As Double


    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click

        ' Closes without touching Canceled, so it stays True and MyReturnedValues keeps the copied
        ' input.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Values must have at least 51 rows and 2 columns or the copy loop throws; CurveType selects
    ''' the sheet in Load and the validation rules in OK.
    ''' </summary>
    Sub New(ByVal Values(,) As Double, ByVal CurveType As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        MyCurveType = CurveType

        MyValues = Values

        ' Copying up front means a canceled dialog returns the input unchanged in
        ' MyReturnedValues.
        For i As Integer = 0 To 50

            MyReturnedValues(i, 0) = MyValues(i, 0)
            MyReturnedValues(i, 1) = MyValues(i, 1)

        Next

    End Sub


    Private Sub frmEditPoints_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The workbook set lock is held while cells are written so the view does not touch the
        ' workbook at the same time; ReleaseLock below must pair with this call.
        WorkbookView1.ActiveWorkbookSet.BackgroundCalculation = False
        WorkbookView1.ActiveWorkbookSet.GetLock()

        ' j is the zero-based worksheet row that receives the next pair: row 1, or row 2 on the
        ' relative sheet, matching the i + 1 and i + 2 offsets the OK handler reads from.
        Dim j As Integer = 1

        Select Case MyCurveType

            Case 1

                Me.Text = My.Resources.Resources.EditRelativePercent
                j = 2

                ' The workbook in the view must contain sheets named Points, % Relative and %
                ' Monthly; only the one for the current type is left visible.
                WorkbookView1.ActiveSheet = WorkbookView1.ActiveWorkbook.Sheets("% Relative")
                WorkbookView1.ActiveWorkbook.Sheets("% Relative").Visible = SheetVisibility.Visible
                WorkbookView1.ActiveWorkbook.Sheets("Points").Visible = SheetVisibility.Hidden
                WorkbookView1.ActiveWorkbook.Sheets("% Monthly").Visible = SheetVisibility.Hidden

            Case 2

                QDAPI.Common.MsgBox("Not Supported yet!", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))

                Me.Text = My.Resources.Resources.EditMonthlyPercent

                WorkbookView1.ActiveSheet = WorkbookView1.ActiveWorkbook.Sheets("% Monthly")
                WorkbookView1.ActiveWorkbook.Sheets("% Monthly").Visible = SheetVisibility.Visible
                WorkbookView1.ActiveWorkbook.Sheets("Points").Visible = SheetVisibility.Hidden
                WorkbookView1.ActiveWorkbook.Sheets("% Relative").Visible = SheetVisibility.Hidden

            Case Else ' degressif

                Me.Text = My.Resources.Resources.EditPoints
                j = 1

                WorkbookView1.ActiveSheet = WorkbookView1.ActiveWorkbook.Sheets("Points")
                WorkbookView1.ActiveWorkbook.Sheets("Points").Visible = SheetVisibility.Visible
                WorkbookView1.ActiveWorkbook.Sheets("% Relative").Visible = SheetVisibility.Hidden
                WorkbookView1.ActiveWorkbook.Sheets("% Monthly").Visible = SheetVisibility.Hidden

        End Select

        ' With the tabs and the other sheets hidden, the user cannot switch to a sheet the OK
        ' handler does not read.
        WorkbookView1.ActiveWorkbook.WindowInfo.DisplayWorkbookTabs = False

        For i As Integer = 0 To 50

            ' -1 in either column marks an unused row, and pairs outside 0 to 100 are skipped too;
            ' kept pairs go to consecutive rows, so gaps close up. For example, input rows 0 and 2
            ' holding (0, 10) and (100, 50), with row 1 at -1, land on sheet rows 1 and 2.
            If MyValues(i, 0) <> -1 And MyValues(i, 1) <> -1 Then

                If MyValues(i, 0) <= 100 And MyValues(i, 0) >= 0 And MyValues(i, 1) <= 100 And MyValues(i, 1) >= 0 Then

                    With WorkbookView1.ActiveWorksheet

                        .Cells(j, 0).Value = MyValues(i, 0)
                        .Cells(j, 1).Value = MyValues(i, 1)

                        j += 1

                    End With

                End If

            End If

        Next

        WorkbookView1.ActiveWorkbookSet.ReleaseLock()

        ' Focus is moved by Timer1 after Load has returned rather than here.
        Timer1.Enabled = True

    End Sub


    ''' <summary>
    ''' On any failed check the handler selects the offending cell, shows a message and exits,
    ''' leaving the form open and Canceled True so the user can correct the grid.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click

        If MyCurveType = 0 Then ' degressif

            Dim tmppoints As Integer = 0
            Dim tmpfirstpoint As Boolean = False
            Dim tmplastpoint As Boolean = False

            For i As Integer = 0 To 50

                ' Each row is reset to -1 before reading, so rows past the last accepted point end
                ' up marked unused; accepted points are packed from index 0 by tmppoints, which
                ' never runs ahead of i.
                MyReturnedValues(i, 0) = -1
                MyReturnedValues(i, 1) = -1

                ' A row is taken only when both cells hold a value; a row with one empty cell is
                ' ignored without a message.
                If Not IsNothing(WorkbookView1.ActiveWorksheet.Cells(i + 1, 0).Value) Then

                    If Not IsNothing(WorkbookView1.ActiveWorksheet.Cells(i + 1, 1).Value) Then

                        Dim myvalueA As Double = -1
                        ' The assignment converts the cell's Object value to Double; text that
                        ' cannot convert throws and is reported as a wrong value rather than as
                        ' out of range.
                        Try
                            myvalueA = WorkbookView1.ActiveWorksheet.Cells(i + 1, 0).Value
                            If myvalueA > 100 Or myvalueA < 0 Then
                                WorkbookView1.ActiveWorksheet.Range(i + 1, 0).Select()
                                QDAPI.Common.MsgBox(My.Resources.Resources.MustRange0100, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                                WorkbookView1.Focus()
                                Exit Sub
                            End If
                        Catch ex As Exception
                            WorkbookView1.ActiveWorksheet.Range(i + 1, 0).Select()
                            QDAPI.Common.MsgBox(My.Resources.Resources.WrongValueAt0, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                            WorkbookView1.Focus()
                            Exit Sub
                        End Try

                        Dim myvalueB As Double = -1
                        Try
                            myvalueB = WorkbookView1.ActiveWorksheet.Cells(i + 1, 1).Value
                            If myvalueB > 100 Or myvalueB < 0 Then
                                WorkbookView1.ActiveWorksheet.Range(i + 1, 1).Select()
                                QDAPI.Common.MsgBox(My.Resources.Resources.MustRange0100, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                                WorkbookView1.Focus()
                                Exit Sub
                            End If
                        Catch ex As Exception
                            WorkbookView1.ActiveWorksheet.Range(i + 1, 1).Select()
                            QDAPI.Common.MsgBox(My.Resources.Resources.WrongValueAt0, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                            WorkbookView1.Focus()
                            Exit Sub
                        End Try

                        If myvalueB > -1 And myvalueA > -1 Then

                            ' The curve must contain a column-0 value of 0 and one of 100;
                            ' duplicate x values are allowed and all are kept.
                            If myvalueA = 100 Then
                                tmplastpoint = True
                            End If

                            If myvalueA = 0 Then
                                tmpfirstpoint = True
                            End If

                            MyReturnedValues(tmppoints, 0) = myvalueA
                            MyReturnedValues(tmppoints, 1) = myvalueB

                            tmppoints += 1

                        End If

                    End If

                End If

            Next

            ' These checks run only after the whole grid has been read, so a bad cell anywhere is
            ' reported before a missing endpoint.
            If Not tmpfirstpoint Then

                QDAPI.Common.MsgBox(My.Resources.Resources.Point0NotDefined, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                WorkbookView1.Focus()
                Exit Sub

            End If

            If Not tmplastpoint Then

                QDAPI.Common.MsgBox(My.Resources.Resources.Point100NotDefined, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                WorkbookView1.Focus()
                Exit Sub

            End If

            'reorder points:
            For i As Integer = 0 To tmppoints - 2

                Dim tmppointA As Integer = tmppoints - 2

                ' Bubble sort on column 0 that swaps whole pairs: tmppoints - 1 passes, each
                ' comparing neighbours 0 to tmppoints - 2. Strict > keeps equal x values in entry
                ' order. For x values 100, 0, 50 the first pass gives 0, 50, 100. With one point
                ' neither loop runs.
                For i1 As Integer = 0 To tmppointA

                    If MyReturnedValues(i1, 0) > MyReturnedValues(i1 + 1, 0) Then

                        Dim myvalueA As Double = MyReturnedValues(i1, 0)
                        Dim myvalueB As Double = MyReturnedValues(i1, 1)

                        MyReturnedValues(i1, 0) = MyReturnedValues(i1 + 1, 0)
                        MyReturnedValues(i1, 1) = MyReturnedValues(i1 + 1, 1)

                        MyReturnedValues(i1 + 1, 0) = myvalueA
                        MyReturnedValues(i1 + 1, 1) = myvalueB

                    End If

                Next

            Next

            ' Reached only when every filled row passed validation and both endpoints exist.
            Me.Canceled = False

        Else

            If MyCurveType = 1 Then ' relative

                Dim tmppoints As Integer = 0
                Dim tmplastpoint As Boolean = False
                Dim tmpSum As Double = 0

                For i As Integer = 0 To 50

                    MyReturnedValues(i, 0) = -1
                    MyReturnedValues(i, 1) = -1

                    ' Relative curves read only 25 sheet rows, indexes 2 to 26; array rows 25 to
                    ' 50 are only reset to -1.
                    If i < 25 Then

                        If Not IsNothing(WorkbookView1.ActiveWorksheet.Cells(i + 2, 0).Value) Then

                            If Not IsNothing(WorkbookView1.ActiveWorksheet.Cells(i + 2, 1).Value) Then

                                Dim myvalueA As Double = -1
                                Try
                                    myvalueA = WorkbookView1.ActiveWorksheet.Cells(i + 2, 0).Value
                                    If myvalueA > 100 Or myvalueA < 0 Then
                                        WorkbookView1.ActiveWorksheet.Range(i + 2, 0).Select()
                                        QDAPI.Common.MsgBox(My.Resources.Resources.MustRange0100, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                                        WorkbookView1.Focus()
                                        Exit Sub
                                    End If
                                Catch ex As Exception
                                    WorkbookView1.ActiveWorksheet.Range(i + 2, 0).Select()
                                    QDAPI.Common.MsgBox(My.Resources.Resources.WrongValueAt0, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                                    WorkbookView1.Focus()
                                    Exit Sub
                                End Try

                                Dim myvalueB As Double = -1
                                Try
                                    myvalueB = WorkbookView1.ActiveWorksheet.Cells(i + 2, 1).Value
                                    If myvalueB > 100 Or myvalueB < 0 Then
                                        WorkbookView1.ActiveWorksheet.Range(i + 2, 1).Select()
                                        QDAPI.Common.MsgBox(My.Resources.Resources.MustRange0100, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                                        WorkbookView1.Focus()
                                        Exit Sub
                                    End If
                                Catch ex As Exception
                                    WorkbookView1.ActiveWorksheet.Range(i + 2, 1).Select()
                                    QDAPI.Common.MsgBox(My.Resources.Resources.WrongValueAt0, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                                    WorkbookView1.Focus()
                                    Exit Sub
                                End Try


                                If myvalueB > -1 And myvalueA > -1 Then ' amount can be 0

                                    ' The required endpoint here is a column-0 value of 0; unlike
                                    ' curve type 0, no point at 100 is required.
                                    If myvalueA = 0 Then
                                        tmplastpoint = True
                                    End If

                                    MyReturnedValues(tmppoints, 0) = myvalueA
                                    MyReturnedValues(tmppoints, 1) = myvalueB

                                    ' tmpSum totals column 1 of the accepted rows for the
                                    ' normalisation check below.
                                    tmpSum += myvalueB

                                    tmppoints += 1

                                End If

                            End If

                        End If

                    End If

                Next

                ' An all-zero column 1 cannot be rescaled, since the factor 1 / tmpSum would
                ' divide by zero.
                If tmpSum = 0 Then

                    QDAPI.Common.MsgBox(My.Resources.Resources.SumOfPercentIsNull, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    WorkbookView1.Focus()
                    Exit Sub

                Else

                    ' Column 1 must sum to 1, compared after rounding to 4 decimals so
                    ' floating-point error passes: 0.1 + 0.2 + 0.7 rounds to 1. On OK each
                    ' accepted value is scaled by 1 / tmpSum; for 0.2 and 0.3 the sum 0.5 gives a
                    ' factor of 2 and values 0.4 and 0.6.
                    If Math.Round(tmpSum, 4) <> 1 Then

                        Dim answer As MsgBoxResult =
                            QDAPI.Common.MsgBox(My.Resources.Resources.SumIsNot100 & vbCrLf & vbCrLf & My.Resources.Resources.WishToAdjustValues,
                                                MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, "", MsgBoxResult.Ok)

                        If answer = MsgBoxResult.Ok Then

                            Dim tmpCoeff As Double = 1 / tmpSum

                            For i As Integer = 0 To 50

                                If i < 25 Then

                                    ' Only packed rows have column 0 at or above 0, so rows reset
                                    ' to -1 are not scaled.
                                    If MyReturnedValues(i, 0) >= 0 Then
                                        MyReturnedValues(i, 1) = MyReturnedValues(i, 1) * tmpCoeff
                                    End If

                                End If
                            Next

                        Else

                            WorkbookView1.Focus()
                            Exit Sub

                        End If

                    End If

                End If


                ' This check follows the sum check, so when it fails the values may already be
                ' rescaled in MyReturnedValues while the dialog stays open with Canceled True.
                If Not tmplastpoint Then

                    QDAPI.Common.MsgBox(My.Resources.Resources.Point0NotDefined, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    WorkbookView1.Focus()
                    Exit Sub

                End If

                'reorder points:
                For i As Integer = 0 To tmppoints - 2

                    Dim tmppointA As Integer = tmppoints - 2

                    ' Same pair-swapping bubble sort as for curve type 0, ascending by column 0.
                    For i1 As Integer = 0 To tmppointA

                        If MyReturnedValues(i1, 0) > MyReturnedValues(i1 + 1, 0) Then

                            Dim myvalueA As Double = MyReturnedValues(i1, 0)
                            Dim myvalueB As Double = MyReturnedValues(i1, 1)

                            MyReturnedValues(i1, 0) = MyReturnedValues(i1 + 1, 0)
                            MyReturnedValues(i1, 1) = MyReturnedValues(i1 + 1, 1)

                            MyReturnedValues(i1 + 1, 0) = myvalueA
                            MyReturnedValues(i1 + 1, 1) = myvalueB

                        End If

                    Next

                Next

                Me.Canceled = False

            Else ' monthly


            End If

        End If

        ' Reached after a successful OK and also for curve types other than 0 and 1, where
        ' Canceled stays True.
        Me.Close()

    End Sub


    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Disabled first so the tick runs once; by then the form is shown and focusing the grid
        ' takes effect.
        Timer1.Enabled = False

        Me.WorkbookView1.Focus()

    End Sub

End Class
