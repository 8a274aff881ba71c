Imports System.IO
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Common

        Private Shared _WorkbookForSystemCurves As IWorkbook
        Private Shared _WorkbookForCustomCurves As IWorkbook

        ''' <summary>
        ''' The distribution curves of the system: the first sheet of SystemCurves.xlsx in the folder
        ''' of the program (without that file, a workbook holding the linear curve only). A1 the title,
        ''' row 3 the headings (the rows are used from the top: the editor takes the count of the used
        ''' rows for the first free one); from row 4 one curve per row: A mnemonic, B name, C "CURVE"/"LINE", D owner, E type
        ''' (TypeOfRepartitionCurve name), from column AK (36) the x/y pairs of its points, -1 after the last.
        ''' </summary>
        Public Shared Property WorkbookForSystemCurves As IWorkbook
            Get
                If _WorkbookForSystemCurves Is Nothing Then _WorkbookForSystemCurves = OpenCurvesWorkbook(Path.Combine(Path.GetDirectoryName(GetQdvApplicationExecutablePath()), "SystemCurves.xlsx"), True)
                Return _WorkbookForSystemCurves
            End Get
            Set(value As IWorkbook)
                _WorkbookForSystemCurves = value
            End Set
        End Property

        ''' <summary>The distribution curves of the user (CustomCurves.xlsx in the user folder), same layout.</summary>
        Public Shared Property WorkbookForCustomCurves As IWorkbook
            Get
                If _WorkbookForCustomCurves Is Nothing Then _WorkbookForCustomCurves = OpenCurvesWorkbook(Path.Combine(SingleAPI().GetUserPath(), "CustomCurves.xlsx"), False)
                Return _WorkbookForCustomCurves
            End Get
            Set(value As IWorkbook)
                _WorkbookForCustomCurves = value
            End Set
        End Property

        Private Shared Function OpenCurvesWorkbook(fileName As String, withLinearCurve As Boolean) As IWorkbook
            Try
                If File.Exists(fileName) Then Return Factory.GetWorkbook(fileName)
            Catch ex As Exception
                WriteToLog("Curves " & fileName & ": " & ex.Message)
            End Try
            Dim wb = Factory.GetWorkbook()
            Dim ws = wb.Worksheets(0)
            ws.Cells(0, 0).Value = "Distribution curves"
            ws.Cells(2, 0).Value = "Mnemonic"
            ws.Cells(2, 1).Value = "Name"
            ws.Cells(2, 2).Value = "Line"
            ws.Cells(2, 3).Value = "Owner"
            ws.Cells(2, 4).Value = "Type"
            If withLinearCurve Then
                ' The straight line from (0, 0) to (100, 100): the curve every estimate has.
                ws.Cells(3, 0).Value = "LINEAR"
                ws.Cells(3, 1).Value = "Linear"
                ws.Cells(3, 2).Value = "LINE"
                ws.Cells(3, 4).Value = "PointsCurve"
                ws.Cells(3, 36).Value = 0
                ws.Cells(3, 37).Value = 0
                ws.Cells(3, 38).Value = 100
                ws.Cells(3, 39).Value = 100
                ws.Cells(3, 40, 3, 145).Value = -1
            End If
            Return wb
        End Function

    End Class

    ''' <summary>
    ''' The distribution curves an estimate may spread amounts with (the planner, the cash flow):
    ''' the system curves (mnemonic "\NAME"), the user's or the estimate's own curves (blob
    ''' "#RepartitionCurves#"), and "\LINEAR".
    ''' </summary>
    Public Class clReadCurves

        ''' <summary>The kinds of curves (CurveMode); the lower-case names are those of the user API.</summary>
        Public Enum TypeOfRepartitionCurve
            Linear = 0
            [none] = 0
            GraphicCurve = 1
            PointsCurve = 2
            paints = 2
            MonthlyPercentRepartitionCurve = 3
            periods = 3
            PeaksCurve = 4
            pics = 4
            RelativePercentCurve = 5
            percentages = 5
        End Enum

        ''' <summary>The number of samples of the shape of a curve (its width in pixels when drawn).</summary>
        Public Const SamplesPerCurve As Integer = 550
        ''' <summary>The height of the drawing of a curve: a sample is 0..142.</summary>
        Public Const CurveHeight As Integer = 142

        ''' <summary>A curve as read from a curves workbook.</summary>
        Public Class CurveDefinition
            Public CurveMnemonic As String = ""
            Public CurveFullName As String = ""
            Public CurveMode As TypeOfRepartitionCurve = TypeOfRepartitionCurve.Linear
            ''' <summary>1 = drawn as a smooth curve, 0 = as lines.</summary>
            Public CurveType As Integer
            Public CurveOwner As String = ""
            ''' <summary>The shape: SamplesPerCurve heights (0..CurveHeight) from the start to the end of the period.</summary>
            Public CurveData As Double()
            ''' <summary>The points as defined (x, y), for the curves defined by points.</summary>
            Public CurveAsPoints As Double(,)
            ''' <summary>For the peaks: the text telling the period and its unit.</summary>
            Public CurveAddedText As String = ""
            ''' <summary>For the peaks: one peak every PeakPeriod units, starting after the first period when PeakStartAfterPeriod.</summary>
            Public PeakPeriod As Integer = 3
            Public PeakUnit As Ixdaza.CommonApi.PeakCurveUnit = Ixdaza.CommonApi.PeakCurveUnit.Monthly
            Public PeakStartAfterPeriod As Boolean
        End Class

        Private _Curves As New List(Of CurveDefinition)
        Private _Loaded As Boolean

        ''' <summary>The curves loaded (EnsureRepartitionCurvesAreLoaded loads them).</summary>
        Public ReadOnly Property DataCurve As CurveDefinition()
            Get
                Return _Curves.ToArray()
            End Get
        End Property

        ''' <summary>The curves must be read again (a curve was changed).</summary>
        Public Sub SetMustReload()
            _Loaded = False
        End Sub

        Public Sub EnsureRepartitionCurvesAreLoaded(ByVal Estimate As Estimate)
            If _Loaded Then Return
            Dim curves As New List(Of CurveDefinition)
            curves.Add(New CurveDefinition With {.CurveMnemonic = "\LINEAR", .CurveFullName = "Linear", .CurveMode = TypeOfRepartitionCurve.Linear,
                       .CurveData = Enumerable.Repeat(CDbl(CurveHeight \ 2), SamplesPerCurve).ToArray()})
            ReadCurves(Common.WorkbookForSystemCurves, "\", curves)
            Dim own As IWorkbook = Nothing
            If Estimate IsNot Nothing AndAlso Estimate.EstimateConnection IsNot Nothing Then
                Try
                    Dim blob = Estimate.GetBlobFromEnviron("#RepartitionCurves#", -1, False)
                    If blob IsNot Nothing Then own = Factory.GetWorkbookSet().Workbooks.OpenFromMemory(Estimate.MyAPI.InflateByteArray(blob))
                Catch ex As Exception
                    Common.WriteToLog("Curves of the estimate: " & ex.Message)
                End Try
            End If
            ReadCurves(If(own, Common.WorkbookForCustomCurves), "", curves)
            _Curves = curves
            _Loaded = True
        End Sub

        Private Shared Function NumberAt(ws As IWorksheet, row As Integer, col As Integer) As Double?
            Dim v = ws.Cells(row, col).Value
            If v Is Nothing OrElse Not IsNumeric(v) Then Return Nothing
            Return CDbl(v)
        End Function

        Private Shared Sub ReadCurves(wb As IWorkbook, prefix As String, curves As List(Of CurveDefinition))
            If wb Is Nothing Then Return
            Dim ws = wb.Worksheets(0)
            Dim last = Math.Min(999, ws.UsedRange.Row + ws.UsedRange.RowCount - 1)
            For row = 3 To last
                Dim mnemonic = ws.Cells(row, 0).Text.Trim()
                If mnemonic = "" Then Continue For
                If curves.Any(Function(x) x.CurveMnemonic.Equals(prefix & mnemonic, StringComparison.OrdinalIgnoreCase)) Then Continue For
                Dim c As New CurveDefinition With {.CurveMnemonic = prefix & mnemonic, .CurveFullName = ws.Cells(row, 1).Text,
                                                   .CurveType = If(ws.Cells(row, 2).Text = "LINE", 0, 1), .CurveOwner = ws.Cells(row, 3).Text}
                If c.CurveFullName = "" Then c.CurveFullName = mnemonic
                Dim points As New List(Of Double())
                For col = 36 To 144 Step 2
                    Dim x = NumberAt(ws, row, col)
                    Dim y = NumberAt(ws, row, col + 1)
                    ' The columns after the last pair hold -1.
                    If x.HasValue AndAlso x.Value >= 0 AndAlso If(y, 0) >= 0 Then points.Add({x.Value, If(y, 0)})
                Next
                ' The type is written by its name (the enum has other names for the same kinds).
                Dim mode As TypeOfRepartitionCurve
                If Not [Enum].TryParse(ws.Cells(row, 4).Text.Trim(), True, mode) Then mode = TypeOfRepartitionCurve.GraphicCurve
                Select Case mode
                    Case TypeOfRepartitionCurve.PointsCurve, TypeOfRepartitionCurve.RelativePercentCurve, TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve, TypeOfRepartitionCurve.PeaksCurve
                        c.CurveMode = mode
                    Case Else : c.CurveMode = TypeOfRepartitionCurve.GraphicCurve
                End Select
                If c.CurveMode = TypeOfRepartitionCurve.PeaksCurve Then
                    Dim period = NumberAt(ws, row, 36)
                    c.PeakPeriod = If(period.HasValue AndAlso period.Value >= 1 AndAlso period.Value <= 100, CInt(period.Value), 3)
                    Dim unit = NumberAt(ws, row, 38)
                    c.PeakUnit = If(unit.HasValue AndAlso unit.Value >= 0 AndAlso unit.Value <= 7, CType(CInt(unit.Value), Ixdaza.CommonApi.PeakCurveUnit), Ixdaza.CommonApi.PeakCurveUnit.Monthly)
                    c.PeakStartAfterPeriod = If(NumberAt(ws, row, 40), 0) > 0
                    c.CurveAddedText = c.PeakPeriod & " " & c.PeakUnit.ToString()
                    points = New List(Of Double()) From {New Double() {c.PeakPeriod, 0}, New Double() {CInt(c.PeakUnit), 0}, New Double() {If(c.PeakStartAfterPeriod, 1, 0), 0}}
                End If
                If points.Count > 0 Then
                    Dim arr(points.Count - 1, 1) As Double
                    For i = 0 To points.Count - 1
                        arr(i, 0) = points(i)(0)
                        arr(i, 1) = points(i)(1)
                    Next
                    c.CurveAsPoints = arr
                End If
                c.CurveData = Shape(c)
                curves.Add(c)
            Next
        End Sub

        ''' <summary>Linear interpolation through points sorted by x (flat beyond the ends).</summary>
        Private Shared Function Interpolate(pts As List(Of Double()), x As Double) As Double
            If pts.Count = 0 Then Return 0
            If x <= pts(0)(0) Then Return pts(0)(1)
            For i = 1 To pts.Count - 1
                If x <= pts(i)(0) Then
                    Dim x0 = pts(i - 1)(0), x1 = pts(i)(0)
                    If x1 = x0 Then Return pts(i)(1)
                    Return pts(i - 1)(1) + (pts(i)(1) - pts(i - 1)(1)) * (x - x0) / (x1 - x0)
                End If
            Next
            Return pts(pts.Count - 1)(1)
        End Function

        ''' <summary>The shape of a curve as SamplesPerCurve heights (the density of what it spreads along the period).</summary>
        Private Shared Function Shape(c As CurveDefinition) As Double()
            Dim data(SamplesPerCurve - 1) As Double
            Dim pts As New List(Of Double())
            If c.CurveAsPoints IsNot Nothing Then
                For i = 0 To c.CurveAsPoints.GetUpperBound(0)
                    pts.Add({c.CurveAsPoints(i, 0), c.CurveAsPoints(i, 1)})
                Next
            End If
            Select Case c.CurveMode
                Case TypeOfRepartitionCurve.GraphicCurve
                    ' Points in pixels: x 1..550, y 0..142 from the bottom.
                    pts = pts.Where(Function(p) p(0) > 0).OrderBy(Function(p) p(0)).ToList()
                    For i = 0 To SamplesPerCurve - 1
                        data(i) = Math.Max(0, Math.Min(CurveHeight, Interpolate(pts, i + 1)))
                    Next
                Case TypeOfRepartitionCurve.PointsCurve
                    ' Points in percent: at x% of the period, y% of the amount is spent (cumulated).
                    pts = pts.Where(Function(p) p(0) >= 0 AndAlso p(0) <= 100).OrderBy(Function(p) p(0)).ToList()
                    If pts.Count = 0 OrElse pts(0)(0) > 0 Then pts.Insert(0, {0, 0})
                    If pts(pts.Count - 1)(0) < 100 Then pts.Add({100, 100})
                    Dim cumulated(SamplesPerCurve) As Double
                    For i = 0 To SamplesPerCurve
                        cumulated(i) = Interpolate(pts, i * 100.0 / SamplesPerCurve)
                    Next
                    For i = 0 To SamplesPerCurve - 1
                        data(i) = Math.Max(0, cumulated(i + 1) - cumulated(i))
                    Next
                Case TypeOfRepartitionCurve.RelativePercentCurve
                    ' Points in percent of the period, y a relative weight.
                    pts = pts.OrderBy(Function(p) p(0)).ToList()
                    For i = 0 To SamplesPerCurve - 1
                        data(i) = Math.Max(0, Interpolate(pts, (i + 0.5) * 100.0 / SamplesPerCurve))
                    Next
                Case Else
                    For i = 0 To SamplesPerCurve - 1
                        data(i) = CurveHeight \ 2
                    Next
            End Select
            Dim max = data.Max()
            If max > 0 Then
                For i = 0 To SamplesPerCurve - 1
                    data(i) = data(i) * CurveHeight / max
                Next
            End If
            Return data
        End Function

        Public Function GetListOfRepartitionCurves(ByVal Estimate As Estimate) As CurveDefinition()
            EnsureRepartitionCurvesAreLoaded(Estimate)
            Return DataCurve
        End Function

        ''' <summary>The mnemonics of the curves ("\LINEAR" and the other system curves with their backslash).</summary>
        Public Function GetMnemonicsOfCurves(ByVal Estimate As Estimate) As List(Of String)
            EnsureRepartitionCurvesAreLoaded(Estimate)
            Return _Curves.Select(Function(c) c.CurveMnemonic).ToList()
        End Function

        Private Function FindCurve(mnemonic As String) As CurveDefinition
            Dim m = If(mnemonic, "").Trim()
            Return If(_Curves.FirstOrDefault(Function(c) String.Equals(c.CurveMnemonic, m, StringComparison.OrdinalIgnoreCase)),
                      _Curves.FirstOrDefault(Function(c) String.Equals(c.CurveMnemonic.TrimStart("\"c), m.TrimStart("\"c), StringComparison.OrdinalIgnoreCase)))
        End Function

        ''' <summary>
        ''' Spreads an amount over NbPeriods periods along a curve: the share of each period is the
        ''' part of the shape of the curve under it; the first and last periods (partly in the time
        ''' frame) are weighted by their factors. The values add up to the amount. DataRead tells
        ''' whether the curve was found (otherwise the amount is spread evenly).
        ''' </summary>
        Public Function FillPeriods(ByVal Estimate As Estimate, ByVal Amount As Double, ByVal CurveMnemonic As String, ByVal NbPeriods As Integer,
                                    ByVal FirstPeriodFactor As Double, ByVal LastPeriodFactor As Double, ByRef DataRead As Boolean,
                                    Optional ByVal Unit As Ixdaza.CommonApi.PeakCurveUnit = Ixdaza.CommonApi.PeakCurveUnit.Monthly) As Double()
            If NbPeriods < 1 Then NbPeriods = 1
            EnsureRepartitionCurvesAreLoaded(Estimate)
            Dim curve = FindCurve(CurveMnemonic)
            DataRead = curve IsNot Nothing
            Dim weights(NbPeriods - 1) As Double
            If curve Is Nothing OrElse curve.CurveMode = TypeOfRepartitionCurve.Linear Then
                For i = 0 To NbPeriods - 1
                    weights(i) = 1
                Next
            ElseIf curve.CurveMode = TypeOfRepartitionCurve.PeaksCurve Then
                ' A peak every PeakPeriod periods (the periods of the spreading are the unit asked).
                Dim every = Math.Max(1, curve.PeakPeriod)
                For i = 0 To NbPeriods - 1
                    Dim index = If(curve.PeakStartAfterPeriod, i + 1, i)
                    If index Mod every = 0 AndAlso (index > 0 OrElse Not curve.PeakStartAfterPeriod) Then weights(i) = 1
                Next
                If weights.Sum() = 0 Then weights(NbPeriods - 1) = 1
            ElseIf curve.CurveMode = TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve Then
                ' One value per period, in the order of the points.
                For i = 0 To NbPeriods - 1
                    If curve.CurveAsPoints IsNot Nothing AndAlso i <= curve.CurveAsPoints.GetUpperBound(0) Then weights(i) = Math.Max(0, curve.CurveAsPoints(i, 0))
                Next
            Else
                Dim data = curve.CurveData
                For i = 0 To NbPeriods - 1
                    Dim fromSample = CInt(Math.Floor(i * SamplesPerCurve / NbPeriods))
                    Dim toSample = CInt(Math.Floor((i + 1) * SamplesPerCurve / NbPeriods)) - 1
                    If toSample < fromSample Then toSample = fromSample
                    For s = fromSample To Math.Min(toSample, SamplesPerCurve - 1)
                        weights(i) += data(s)
                    Next
                Next
            End If
            weights(0) *= Math.Max(0, FirstPeriodFactor)
            If NbPeriods > 1 Then weights(NbPeriods - 1) *= Math.Max(0, LastPeriodFactor)
            Dim total = weights.Sum()
            Dim result(NbPeriods - 1) As Double
            If total <= 0 Then
                For i = 0 To NbPeriods - 1
                    result(i) = Amount / NbPeriods
                Next
            Else
                For i = 0 To NbPeriods - 1
                    result(i) = Amount * weights(i) / total
                Next
            End If
            Return result
        End Function

        ''' <summary>A small window showing a curve (Nothing when the curve is unknown).</summary>
        Public Function GetTinyImageForm(ByVal Estimate As Estimate, ByVal CurveMnemonic As String) As TinyCurve
            EnsureRepartitionCurvesAreLoaded(Estimate)
            Dim curve = FindCurve(CurveMnemonic)
            If curve Is Nothing Then Return Nothing
            Return New TinyCurve(curve)
        End Function

    End Class

    ''' <summary>A small borderless window with the drawing of a distribution curve.</summary>
    Public Class TinyCurve
        Inherits Form

        Public ReadOnly PictureBox1 As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            ClientSize = New Size(184, 48)
            Controls.Add(PictureBox1)
            PictureBox1.Image = New Bitmap(184, 48)
            ' The main window keeps the points of the curve selected in the planner (pts).
            Try
                Dim window As Object = If(Common.Mainform Is Nothing, Nothing, Common.Mainform.GuiInterface)
                If window IsNot Nothing Then Draw(CType(window.pts, Point()), CStr(window.typeofgraphic) = "CURVE")
            Catch
            End Try
        End Sub

        Public Sub New(ByVal Curve As clReadCurves.CurveDefinition)
            Me.New()
            Dim points As New List(Of Point)
            Dim j = 0
            For i = 0 To clReadCurves.SamplesPerCurve - 1 Step 3
                Dim y = CInt(Curve.CurveData(i) / 3.25) + 1
                points.Add(New Point(j, 47 - Math.Max(0, Math.Min(47, y))))
                j += 1
            Next
            Draw(points.ToArray(), Curve.CurveType = 1)
        End Sub

        Private Sub Draw(points As Point(), smooth As Boolean)
            If points Is Nothing OrElse points.Length < 2 Then Return
            Using g = Graphics.FromImage(PictureBox1.Image), pen As New Pen(Color.DarkBlue, 1.5F)
                g.Clear(Color.White)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                If smooth Then g.DrawCurve(pen, points) Else g.DrawLines(pen, points)
            End Using
        End Sub

        Public Overloads Sub Show(ByVal Owner As Control)
            MyBase.Show(If(Owner IsNot Nothing, Owner.FindForm(), Nothing))
        End Sub

    End Class

End Namespace
