' Tests the user macro API against a real estimate opened through QDAPI, with no estimate window
' behind it. OpenEstimateWithATask builds an estimate holding one task "Walls" with two minute
' rows. It hangs an EstimateWindowStandIn proxy on the estimate as its window interface, so that
' WBS reads go to a workbook the proxy paints and EditBoQ writes come back to the estimate. It
' then returns the macro owner the tests drive. RunMacro writes macro source to disk and compiles
' and runs it through that owner, while a timer closes and records each form that opens. Each test
' must call OpenEstimateWithATask first, because it fills folder, task and es through ByRef, and
' each test ends by closing its estimate.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Text
Imports QDAPI
Imports QDVUserAPI

''' <summary>
''' Every test opens its own estimate and macro owner, so no estimate state is shared between tests;
''' only the forms left open and Common's silent message stack are process-wide.
''' </summary>
Public Class UserApiMacroTests

    ''' <summary>
    ''' Stands in for the estimate window (037 frmEstimate, not built yet) where the user API meets it,
    ''' Estimate._InterfaceFrmEstimate: it paints the WBS workbook the user API reads (the task at
    ''' PosOnScreen in row PosOnScreen + 1; condensed columns 0-3 item, description, unit, quantity,
    ''' 220 hex index, 221 task flag, 222 level, 226/228 its rows in the expanded sheet; expanded field
    ''' values at their ColumnPosition) and hands the cells a macro edits (EditBoQ) back to the estimate.
    ''' Every other window member answers its default.
    ''' </summary>
    Private Class EstimateWindowStandIn
        Inherits RealProxy

        ''' <summary>
        ''' The estimate whose tasks Paint draws and whose task info EditBoQ writes back.
        ''' </summary>
        Private ReadOnly es As Estimate
        ''' <summary>
        ''' Maps a 0-based row of the condensed sheet to the hex index of the task shown there. A
        ''' chapter's total row is also mapped to that chapter's hex index, so an edit on either row
        ''' reaches the same task.
        ''' </summary>
        Private ReadOnly hexOfRow As New Dictionary(Of Integer, String)
        ''' <summary>
        ''' Maps an expanded-sheet column to the mnemonic of the WBS field at that ColumnPosition.
        ''' If two fields share a position, the one read last wins.
        ''' </summary>
        Private ReadOnly fieldOfColumn As New Dictionary(Of Integer, String)

        ''' <summary>
        ''' RealProxy is built for the IMacrosFrmEstimate interface, so its transparent proxy can be
        ''' cast to that interface in Open. Only Open creates an instance.
        ''' </summary>
        Private Sub New(es As Estimate)
            MyBase.New(GetType(IMacrosFrmEstimate))
            Me.es = es
        End Sub

        ''' <summary>
        ''' Call this only after the estimate's tasks are written: Paint reads them once here and
        ''' again only after each EditBoQ.
        ''' </summary>
        Friend Shared Sub Open(es As Estimate)
            Dim window As New EstimateWindowStandIn(es)
            es._InterfaceFrmEstimate = DirectCast(window.GetTransparentProxy(), IMacrosFrmEstimate)
            window.Paint()
        End Sub

        ''' <summary>
        ''' Every call made through the transparent proxy arrives here as a message, whatever member
        ''' of the window interface was called.
        ''' </summary>
        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim callMessage = DirectCast(msg, IMethodCallMessage)
            ' EditBoQ's arguments arrive in the order row, column, value.
            If callMessage.MethodName = "EditBoQ" Then EditBoQ(CInt(callMessage.Args(0)), CInt(callMessage.Args(1)), CStr(callMessage.Args(2)))
            Dim returnType = DirectCast(callMessage.MethodBase, MethodInfo).ReturnType
            ' A value-type return gets its default (0 for Integer, False for Boolean) and a
            ' reference type gets Nothing. System.Void is itself a value type that
            ' Activator.CreateInstance cannot build, so it is excluded and yields Nothing.
            Dim result = If(returnType.IsValueType AndAlso returnType IsNot GetType(Void), Activator.CreateInstance(returnType), Nothing)
            Return New ReturnMessage(result, Nothing, 0, callMessage.LogicalCallContext, callMessage)
        End Function

        ''' <summary>
        ''' Builds or refreshes the condensed sheet (index 0) and the expanded sheet (index 1) from
        ''' the estimate's task info. Old cells and old hexOfRow entries are overwritten, not
        ''' cleared first.
        ''' </summary>
        Private Sub Paint()
            If es.GetWBSWorkbook(0) Is Nothing Then
                ' a new estimate holds no WBS workbook until its window builds one: the condensed and the expanded sheet
                Dim blank = SpreadsheetGear.Factory.GetWorkbook()
                ' A factory workbook may start with a single sheet; a second is added so that
                ' index 1 exists.
                If blank.Worksheets.Count < 2 Then blank.Worksheets.Add()
                es.SetWBSWorkbook(blank)
            End If
            Dim wb = es.GetWBSWorkbook(0)
            Dim condensed = wb.Worksheets(0), expanded = wb.Worksheets(1)
            For Each field In es.WbsFieldsRepository.GetAllFields()
                fieldOfColumn(field.Formatting.ColumnPosition) = field.Mnemonic
            Next
            ' Tasks whose PosOnScreen is below 1 are not painted, since each task's row is derived
            ' from that position.
            Dim tasks As New List(Of Estimate.TaskInfo)
            For Each hexIndex As String In es.GetWBSGUIDsAndHexIndexes().Keys
                Dim info As New Estimate.TaskInfo
                es.GetTaskInfo(hexIndex, info)
                info.HexIndex = hexIndex
                If info.PosOnScreen >= 1 Then tasks.Add(info)
            Next
            ' Chapter total rows are laid out from tasks.Count + 10 downward. With two painted
            ' tasks the first chapter's total row is index 12, and its column 228 holds 13.
            Dim totalRow = tasks.Count + 10
            For Each info In tasks
                ' A task at PosOnScreen 4 lands in row index 5, and column 226 then holds 6.
                Dim row = info.PosOnScreen + 1, level = CommonFunctions.GetLevel(info.HexIndex)
                ' Each level takes three characters of the hex index. A level-2 task is a chapter
                ' when some painted level-3 task begins with its first six characters.
                Dim isChapter = tasks.Any(Function(o) CommonFunctions.GetLevel(o.HexIndex) = level + 1 AndAlso o.HexIndex.StartsWith(info.HexIndex.Substring(0, 3 * level)))
                hexOfRow(row) = info.HexIndex
                CType(condensed, SpreadsheetGear.Advanced.Cells.IValues).SetText(row, 220, info.HexIndex)
                ' Column 221 holds 1 for a task with no painted subtask and 0 for a chapter.
                condensed.Cells(row, 221).Value = If(isChapter, 0, 1)
                condensed.Cells(row, 222).Value = level
                condensed.Cells(row, 226).Value = row + 1
                ' the native columns item, description, unit, quantity
                condensed.Cells(row, 0).Value = info.Label
                condensed.Cells(row, 1).Value = info.Description
                condensed.Cells(row, 2).Value = info.Unit
                condensed.Cells(row, 3).Value = info.Quantity
                If isChapter Then
                    ' Like 226, column 228 holds a row number one above the 0-based index that
                    ' hexOfRow records for the same row.
                    condensed.Cells(row, 228).Value = totalRow + 1
                    hexOfRow(totalRow) = info.HexIndex
                    totalRow += 1
                End If
                ' Only description, unit and quantity are copied into the expanded sheet; the
                ' cells of every other field stay as they were.
                For Each column In fieldOfColumn
                    Select Case column.Value
                        Case "WBS_Description" : expanded.Cells(row, column.Key).Value = info.Description
                        Case "WBS_Unit" : expanded.Cells(row, column.Key).Value = info.Unit
                        Case "WBS_Quantity" : expanded.Cells(row, column.Key).Value = info.Quantity
                    End Select
                Next
            Next
        End Sub

        ''' <summary>
        ''' Turns a macro's cell edit into a task change. A row that holds no painted task, a column
        ''' that holds no field, or any field other than the three handled is silently ignored.
        ''' </summary>
        Private Sub EditBoQ(row As Integer, column As Integer, value As String)
            Dim hexIndex As String = Nothing, field As String = Nothing
            If Not hexOfRow.TryGetValue(row, hexIndex) OrElse Not fieldOfColumn.TryGetValue(column, field) Then Return
            Dim info As New Estimate.TaskInfo
            es.GetTaskInfo(hexIndex, info)
            Select Case field
                Case "WBS_Description" : info.Description = value
                Case "WBS_Unit" : info.Unit = value
                ' Val reads the leading number: "12.5" gives 12.5, "3 m" gives 3, and text with no
                ' leading number gives 0.
                Case "WBS_Quantity" : info.Quantity = Val(value)
                Case Else : Return
            End Select
            es.WriteTaskInfo(info, hexIndex)
            ' Repainting after the write lets a macro that reads the same cell next see the value
            ' it just wrote.
            Paint()
        End Sub
    End Class

    ''' <summary>
    ''' Refuses every licence check by throwing, so a test can tell that the user API calls the
    ''' licence manager it was built with.
    ''' </summary>
    Private Class RefusingLicenseManager
        Implements ILicenseManager
        Public Sub CheckLicense() Implements ILicenseManager.CheckLicense
            Throw New UnauthorizedAccessException("no licence")
        End Sub
    End Class

    ''' <summary>An estimate with one task "Walls" holding two minute rows, open in its window, and its macro owner as the program makes it.</summary>
    Private Shared Function OpenEstimateWithATask(ByRef folder As String, ByRef task As String, ByRef es As Estimate) As IMacroOwner
        Dim api = QdapiTests.NewApi(folder)
        Dim file = Path.Combine(folder, "macros.qdv")
        api.CreateEstimate(file, True)
        es = api.OpenEstimate(file, 1, True)
        ' The returned hex index is kept in task; the mini-macro tests use its first three
        ' characters as the scope they run over.
        task = es.CreateNewSubTask(Estimate.RootTaskIndex)
        Dim info As New Estimate.TaskInfo
        es.GetTaskInfo(task, info)
        info.Description = "Walls" : info.Quantity = 5 : info.Unit = "m2"
        es.WriteTaskInfo(info, task)
        ' Adds two minute rows, numbered 1 and 2, which are filled next. Row 1 is "Cable 3x2.5" at
        ' 12.5 and row 2 is "Socket" at 3; later tests assert on these values.
        es.InsertRowsIntoDetail(task, 1, 2)
        es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}, {"Quantity", 12.5}}, task, 1)
        es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Socket"}, {"Quantity", 3}}, task, 2)
        ' Installed after the task and rows exist, so the painted WBS sheet already shows "Walls".
        EstimateWindowStandIn.Open(es)
        ' Built with no licence manager, which is why RunMacro's runs show the no-licence notice.
        Return MacroOwnerExtensionMethods.GetMacroOwner(UserApiObjectFactory.CreateQdvEstimate(es, Nothing))
    End Function

    ''' <summary>Compiles and runs a macro as the program does (no licence: the notice is shown first). True when an error was met.</summary>
    Private Shared Function RunMacro(owner As IMacroOwner, folder As String, fileName As String, language As String, code As String, shownForms As List(Of String)) As Boolean
        ' "MacroVB.vb" gives folder\macros\MacroVB. The DLL goes to folder\MacroVB.dll, which is
        ' the path AMacroReportsItsProgressToItsOwner runs again.
        Dim macroFolder = Path.Combine(folder, "macros", Path.GetFileNameWithoutExtension(fileName))
        Directory.CreateDirectory(macroFolder)
        Dim file = Path.Combine(macroFolder, fileName)
        IO.File.WriteAllText(file, code)
        ' A Windows Forms timer ticks only while messages are pumped on this thread, for example
        ' inside a modal dialog's loop. Every 300 ms it closes each open form and records its full
        ' type name, which the first test counts.
        Dim closer As New Timer With {.Interval = 300}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        shownForms.Add(f.GetType().FullName)
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        ' a quit an earlier window left queued (the main window exits without a licence) would end the notice's modal loop at once
        Application.DoEvents()
        Dim messages As String() = Nothing, errors As CodeDom.Compiler.CompilerErrorCollection = Nothing, errorMet As Boolean
        owner.CompileAndRunNormalMacro(Path.GetFileNameWithoutExtension(fileName), macroFolder, {file}, "M_" & Path.GetFileNameWithoutExtension(fileName), language, messages, False,
                                       Path.Combine(folder, Path.ChangeExtension(fileName, ".dll")), False, Nothing, Ixdaza.DynamicCompilation.CompileOptions.Normal, errors, errorMet)
        ' Stopped here so the timer cannot close forms in later tests.
        closer.Stop()
        Return errorMet
    End Function

    ''' <summary>
    ''' Reads the description back through the estimate itself, not through the user API, so a test
    ''' checks what actually reached the estimate.
    ''' </summary>
    Private Shared Function Description(es As Estimate, task As String) As String
        Dim info As New Estimate.TaskInfo
        es.GetTaskInfo(task, info)
        Return info.Description
    End Function

    <Fact>
    Public Sub AUserMacroInVbAndCsReadsATaskAndWritesAField()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        Dim shown As New List(Of String)
        Assert.False(RunMacro(owner, folder, "MacroVB.vb", "VB.NET",
"Imports Ixdaza.UserApi
Namespace QDV_Macro
Public Class Startup
    Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)
        Dim t As ITask = Es.CurrentVersion.Wbs.Root.SubTasks(0)
        t.SetFieldValue(""WBS_Description"", CStr(t.GetFieldValue(""WBS_Description"", PositionInWbsBranch.Auto)) & "" / VB"")
    End Sub
End Class
End Namespace
", shown))
        ' The VB macro appended its suffix to the stored description.
        Assert.Equal("Walls / VB", Description(es, task))
        Assert.False(RunMacro(owner, folder, "MacroCS.cs", "C#",
"using Ixdaza.UserApi;
namespace QDV_Macro {
public class Startup {
    public static void EntryMethod(Ixdaza.UserApi.IEstimate es, Ixdaza.UserApi.ICallingContext context) {
        ITask t = es.CurrentVersion.Wbs.Root.SubTasks[0];
        t.SetFieldValue(""WBS_Description"", (string)t.GetFieldValue(""WBS_Description"", PositionInWbsBranch.Auto) + "" / C#"");
    }
}
}
", shown))
        ' Both macros ran in turn on the same task, so the C# macro appended to the VB result.
        Assert.Equal("Walls / VB / C#", Description(es, task))
        ' without a licence each macro first shows the no-licence notice
        Assert.Equal(2, shown.Where(Function(name) name = GetType(NoLicense).FullName).Count())
        ' a host's licence manager stays in force on the user API
        Dim refused = DirectCast(UserApiObjectFactory.CreateQdvEstimate(es, New RefusingLicenseManager()), Ixdaza.UserApi.IEstimate)
        ' The licence manager's exception reaches the caller unchanged.
        Assert.Throws(Of UnauthorizedAccessException)(Sub() refused.CurrentVersion.Overhead.GetCellValueFromWorkbook("SUMMARY", 0, 0))
        es.CloseEstimate()
    End Sub

    ''' <summary>A macro whose name holds a "/" is converted for an older estimate file version and kept under its name.</summary>
    <Fact>
    Public Sub AMacroNamedWithASlashIsConvertedForAnOlderFileVersion()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        ' the macro's package holds its code file
        Dim code = Path.Combine(folder, "costs")
        Directory.CreateDirectory(code)
        ' The code file is the minimal VB namespace body, enough for the package to hold a code
        ' file.
        IO.File.WriteAllText(Path.Combine(code, "Costs.vb"), "Namespace QDV_Macro" & vbCrLf & "End Namespace" & vbCrLf)
        ' written for proxy version 3
        IO.File.WriteAllText(Path.Combine(code, "Costs.properties.xml"), "<NewDataSet><MacroData><StartupClass>Startup</StartupClass><MacroVersionNumber>3</MacroVersionNumber></MacroData></NewDataSet>")
        Dim zip = Path.Combine(folder, "costs.zip")
        ' Zips the code folder into the single package file that SaveMacro takes.
        owner.QdvApi.StretchDirectory(code, zip)
        owner.SaveMacro("#NORMAL#COSTS", zip, "Labour/Material")
        ' 286D is a Decimal literal for the target estimate file version.
        owner.ConvertAllMacrosToEstimateFileVersion(286D)
        Assert.Equal("Labour/Material", owner.GetAllMacros()("#NORMAL#COSTS"))
        ' file version 286 goes with proxy version 1
        Using converted = Ixdaza.Macro.QdvMacro.CreateFromMacroContainer("Labour/Material", "#NORMAL#COSTS", owner, 3)
            Assert.Equal(1, converted.MacroVersion)
        End Using
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AMinuteReadThroughTheUserApiSeesTheWritesMadeThroughIt()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        OpenEstimateWithATask(folder, task, es)
        Dim minute = DirectCast(UserApiObjectFactory.CreateQdvEstimate(es, Nothing), Ixdaza.UserApi.IEstimate).CurrentVersion.Wbs.Root.SubTasks(0).Minute
        ' Row 1 is the cable row written at 12.5 by OpenEstimateWithATask.
        Assert.Equal(12.5, CDbl(minute.GetFieldValue(1, "Quantity")))
        minute.SetFieldValue(1, "Quantity", 20.0)
        Assert.Equal(20.0, CDbl(minute.GetFieldValue(1, "Quantity")))
        ' the first value written back is a change too
        minute.SetFieldValue(1, "Quantity", 12.5)
        Dim row1 As New Dictionary(Of String, Object)
        es.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row1)
        ' The estimate, read directly, holds 12.5 again, so writing the original value back was
        ' not skipped.
        Assert.Equal(12.5, CDbl(row1("Quantity")))
        Dim rowsBefore = minute.GetRowsCount()
        ' One row inserted at position 2 raises the count by exactly one.
        minute.InsertRows(2)
        Assert.Equal(rowsBefore + 1, minute.GetRowsCount())
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub TheCurrenciesSheetIsFoundApartFromTheSummarySheet()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        Dim overhead = SpreadsheetGear.Factory.GetWorkbook()
        While overhead.Worksheets.Count < 2
            overhead.Worksheets.Add()
        End While
        ' Each sheet is marked by its text in IV2. The Currencies sheet must be found by that mark
        ' while the SUMMARY sheet comes first.
        overhead.Worksheets(0).Cells("IV2").Value = "SUMMARY"
        overhead.Worksheets(1).Cells("IV2").Value = "CURRENCIES"
        Dim sheets = owner.GetContextForUserMacros("", False, False).IxdazaManager.WorksheetManager
        ' The very same worksheet object is expected, not a copy of it.
        Assert.Same(overhead.Worksheets(1), sheets.GetNativeWorksheet(overhead, Ixdaza.UserApi.NativeSheetType.Currencies))
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AMinuteFieldIsReadWhenAnEarlierFieldIsLeftUnread()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        OpenEstimateWithATask(folder, task, es)
        Dim userEstimate = DirectCast(UserApiObjectFactory.CreateQdvEstimate(es, Nothing), Ixdaza.UserApi.IEstimate)
        ' Reference is excluded from reading; the fields after it must still be read from the
        ' right columns.
        userEstimate.MinutesColumnMappings.First(Function(m) m.Mnemonic = "Reference").IncludedForReading = False
        Dim minute = userEstimate.CurrentVersion.Wbs.Root.SubTasks(0).Minute
        ' Row 2 is the Socket row, with quantity 3.
        Assert.Equal("Socket", CStr(minute.GetFieldValue(2, "Description")))
        Assert.Equal(3.0, CDbl(minute.GetFieldValue(2, "Quantity")))
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AMinutesFieldSetToIntegerThroughTheUserApiReadsBackAsInteger()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        OpenEstimateWithATask(folder, task, es)
        ' The field is added through the user API's minutes field manager, and its column type is
        ' then set and read back through the same object.
        Dim field = DirectCast(UserApiObjectFactory.CreateQdvEstimate(es, Nothing), Ixdaza.UserApi.IEstimate).GetMinutesFieldManager().AddField("COUNTED", "Counted")
        field.ColumnType = Ixdaza.CommonApi.FieldColumnType.Integer
        Assert.Equal(Ixdaza.CommonApi.FieldColumnType.Integer, field.ColumnType)
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub ATaskKeepsItsWorkbookAndItsDocumentApart()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        OpenEstimateWithATask(folder, task, es)
        Dim t = DirectCast(UserApiObjectFactory.CreateQdvEstimate(es, Nothing), Ixdaza.UserApi.IEstimate).CurrentVersion.Wbs.Root.SubTasks(0)
        t.StoreBlob("_WorkBook", New Byte() {1, 2, 3})
        t.StoreBlob("_Document", New Byte() {4, 5})
        ' Each key returns its own bytes, so the two blobs are stored separately.
        Assert.Equal(New Byte() {1, 2, 3}, t.GetBlob("_WorkBook"))
        Assert.Equal(New Byte() {4, 5}, t.GetBlob("_Document"))
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub ThePlannerOfAnEarlierVersionIsGivenReadOnly()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        OpenEstimateWithATask(folder, task, es)
        ' as a legacy macro asks for the planner of version 1
        Dim userEstimate = DirectCast(UserApiObjectFactory.CreateQdvEstimate(es, Nothing), QDVEstimate)
        ' Built directly for version 1. Any change, such as EmptyGantt, must fail with the
        ' GanttIsReadOnly id.
        Dim gantt As Ixdaza.UserApi.IGantt = New QDVGantt(userEstimate, 1)
        Assert.Equal(Ixdaza.UserApi.ErrorIDs.GanttIsReadOnly, Assert.Throws(Of Ixdaza.UserApi.IxdazaApiException)(Sub() gantt.EmptyGantt(False)).Id)
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AMacroWhoseFolderHoldsAFileAddedTwiceRuns()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        ' the macro's export names the two copies of a file added twice "name;1" and "name;2"
        Dim macroFolder = Path.Combine(folder, "macros", "MacroTwice")
        Directory.CreateDirectory(macroFolder)
        ' RunMacro later writes MacroTwice.vb into this same folder, because the folder name comes
        ' from the file name without its extension.
        IO.File.WriteAllText(Path.Combine(macroFolder, "Notes.txt;1"), "notes")
        IO.File.WriteAllText(Path.Combine(macroFolder, "Notes.txt;2"), "notes")
        Assert.False(RunMacro(owner, folder, "MacroTwice.vb", "VB.NET",
"Imports Ixdaza.UserApi
Namespace QDV_Macro
Public Class Startup
    Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)
        Es.CurrentVersion.Wbs.Root.SubTasks(0).SetFieldValue(""WBS_Description"", ""Walls twice"")
    End Sub
End Class
End Namespace
", New List(Of String)))
        Assert.Equal("Walls twice", Description(es, task))
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AMacroReportsItsProgressToItsOwner()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        ' EntryMethod is Shared but raises the event through an instance, which the constructor
        ' stores in current. The run succeeding shows that the runner created a Startup before
        ' calling EntryMethod.
        Assert.False(RunMacro(owner, folder, "MacroTick.vb", "VB.NET",
"Namespace QDV_Macro
Public Class Startup
    Public Event Tick(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)
    Private Shared current As Startup
    Public Sub New()
        current = Me
    End Sub
    Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)
        current.Report()
    End Sub
    Private Sub Report()
        RaiseEvent Tick(1, 2, False)
    End Sub
End Class
End Namespace
", New List(Of String)))
        ' the compiled macro run again as the program runs it, its progress listened to
        Dim ticks As New List(Of Decimal)
        ' The handler's signature matches the macro's Tick event, including the ByRef exit flag.
        AddHandler owner.ExecutionProgressTick, Sub(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean) ticks.Add(currentTick)
        ' Runs the DLL that RunMacro compiled to folder\MacroTick.dll, without compiling again.
        owner.RunCompiledNormalMacro(Path.Combine(folder, "MacroTick.dll"), Nothing, owner.GetContextForUserMacros("", False, False), False, False)
        ' The single tick carries the macro's current value 1; the maximum 2 is not recorded.
        Assert.Equal(New Decimal() {1D}, ticks)
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AMiniMacroIsPreprocessedAndRuns()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        ' as the mini-macro editor (033 EditorMini) builds and runs it
        Dim fields = owner.GetMiniMacrosFieldsList()
        Dim globals = owner.GetGlobalVariablesList()
        Dim declaration As String = Nothing, ending As String = Nothing
        owner.GetMiniMacroDeclarationAndEndCode(declaration, ending, False, fields, globals)
        Dim before As New StringBuilder(declaration & vbCrLf), after As New StringBuilder(ending & vbCrLf)
        Dim code As New StringBuilder("If Minutes.[Description] = ""Cable 3x2.5"" Then" & vbCrLf & "    Minutes.[Quantity] = 20" & vbCrLf & "End If" & vbCrLf)
        ' Passed as StringBuilders, so code, before and after may each be rewritten in place
        ' before the conversion.
        owner.SpeedUpMiniMacroCode(code, before, after)
        Dim vbCode = owner.MiniMacroProcessor.ConvertMiniMacroCodeToVB(code.ToString(), fields, globals)
        ' "CANCEL" is the result that marks a failed conversion.
        Assert.NotEqual("CANCEL", vbCode)
        ' The bracketed field syntax must be gone from the converted VB.
        Assert.DoesNotContain("Minutes.[Quantity]", vbCode)
        Dim messages As String() = Nothing, errors As CodeDom.Compiler.CompilerErrorCollection = Nothing, errorMet As Boolean
        ' The scope is the first three characters of the task's hex index, and the code is the
        ' declaration, the converted body and the ending joined together.
        owner.CompileAndRunMiniMacro("Mini", task.Substring(0, 3), before.ToString() & vbCode & vbCrLf & after.ToString(), "MINI1", messages, False, False, "", False, "", errors, errorMet)
        Assert.False(errorMet)
        Dim row1 As New Dictionary(Of String, Object), row2 As New Dictionary(Of String, Object)
        es.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row1)
        es.GetRowInfo(task, 2, Estimate.GetRowInfoMode.Normal, row2)
        ' Only row 1 has the description "Cable 3x2.5", so only it changes from 12.5 to 20, while
        ' row 2 keeps 3.
        Assert.Equal(20.0, CDbl(row1("Quantity")))
        Assert.Equal(3.0, CDbl(row2("Quantity")))
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AMiniMacroReadsAGlobalVariableInAnExpression()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        ' GLV_Rate is 4, so the mini-macro sets Quantity to 4 * 2 = 8.
        es.WriteGlobalVariable("GLV_Rate", Estimate.EGlobalVarType.Double, 4, Estimate.EGlobalVarAccess.ReadWrite)
        Dim fields = owner.GetMiniMacrosFieldsList()
        Dim globals = owner.GetGlobalVariablesList()
        Dim declaration As String = Nothing, ending As String = Nothing
        owner.GetMiniMacroDeclarationAndEndCode(declaration, ending, False, fields, globals)
        Dim before As New StringBuilder(declaration & vbCrLf), after As New StringBuilder(ending & vbCrLf)
        Dim code As New StringBuilder("Minutes.[Quantity] = GlobalVariables.[GLV_Rate]*2" & vbCrLf)
        owner.SpeedUpMiniMacroCode(code, before, after)
        Dim vbCode = owner.MiniMacroProcessor.ConvertMiniMacroCodeToVB(code.ToString(), fields, globals)
        Dim messages As String() = Nothing, errors As CodeDom.Compiler.CompilerErrorCollection = Nothing, errorMet As Boolean
        owner.CompileAndRunMiniMacro("Mini", task.Substring(0, 3), before.ToString() & vbCode & vbCrLf & after.ToString(), "MINI1", messages, False, False, "", False, "", errors, errorMet)
        Assert.False(errorMet)
        Dim row1 As New Dictionary(Of String, Object)
        es.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row1)
        ' Row 1 took 4 * 2 = 8 in place of its 12.5.
        Assert.Equal(8.0, CDbl(row1("Quantity")))
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AMiniMacroWithoutGlobalVariablesRunsOverTheEmptyDatabaseOfTheEstimate()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        Dim fields = owner.GetMiniMacrosFieldsList()
        ' An empty dictionary, so the declaration and the conversion see no global variables at
        ' all.
        Dim globals As New Dictionary(Of String, GlobalVariableInfo)
        Dim declaration As String = Nothing, ending As String = Nothing
        owner.GetMiniMacroDeclarationAndEndCode(declaration, ending, False, fields, globals)
        Dim before As New StringBuilder(declaration & vbCrLf), after As New StringBuilder(ending & vbCrLf)
        Dim code As New StringBuilder("Minutes.[Quantity] = 20" & vbCrLf)
        owner.SpeedUpMiniMacroCode(code, before, after)
        Dim vbCode = owner.MiniMacroProcessor.ConvertMiniMacroCodeToVB(code.ToString(), fields, globals)
        Dim messages As String() = Nothing, errors As CodeDom.Compiler.CompilerErrorCollection = Nothing, errorMet As Boolean
        ' the scope and the database of the estimate, which holds no rows
        owner.CompileAndRunMiniMacro("Mini", task.Substring(0, 3), before.ToString() & vbCode & vbCrLf & after.ToString(), "MINI1", messages, True, False, "", False, "", errors, errorMet)
        Assert.False(errorMet)
        ' The run left no messages: messages stays Nothing.
        Assert.Null(messages)
        Dim row1 As New Dictionary(Of String, Object)
        es.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row1)
        Assert.Equal(20.0, CDbl(row1("Quantity")))
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub TheMiniMacroTranslationLeavesTheTextOfStringsAsTyped()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        ' as the mini-macro editor (033 EditorMini) shows the stored English code
        Dim code = "Display_Message(""walls else if floors"")" & vbCrLf & "Minutes.[Description] = ""cables and sockets"""
        ' "EN" to English must return the code unchanged, including words such as "else if" and
        ' "and" inside string literals.
        Assert.Equal(code, owner.MiniMacroProcessor.TranslateCodeFromEN(code, "EN"))
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AForbiddenCallIsRefused()
        Dim folder As String = Nothing, task As String = Nothing, es As Estimate = Nothing
        Dim owner = OpenEstimateWithATask(folder, task, es)
        ' Emptied first, so the check below sees only the messages of this run.
        Common.EmptySilentMessageStack()
        Assert.True(RunMacro(owner, folder, "MacroBad.vb", "VB.NET",
"Namespace QDV_Macro
Public Class Startup
    Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)
        Es.CurrentVersion.Wbs.Root.SubTasks(0).SetFieldValue(""WBS_Description"", ""changed"")
        Run_Macro(""Other"")
    End Sub
End Class
End Namespace
", New List(Of String)))
        Assert.Contains(Common.GetSilentMessageStack(), Function(m) m.Contains("Run_Macro"))
        ' The description is unchanged even though the macro sets it before calling Run_Macro.
        Assert.Equal("Walls", Description(es, task))
        ' also in a mini-macro
        Dim messages As String() = Nothing, errors As CodeDom.Compiler.CompilerErrorCollection = Nothing, errorMet As Boolean
        ' The mini-macro is just the forbidden call, with no declaration or ending around it;
        ' errorMet must still come back True.
        owner.CompileAndRunMiniMacro("MiniBad", task.Substring(0, 3), "Run_Macro(""Other"")", "MINI2", messages, False, False, "", False, "", errors, errorMet)
        Assert.True(errorMet)
        es.CloseEstimate()
    End Sub

End Class
