' Command launcher whose methods each build one of the special range commands and run it through
' the inherited ExecuteExcelCommand. Each command gets the ISpecialCommands given at construction.
' After its base operation succeeds, each command's Execute calls back into that host for
' follow-up work such as reformatting total rows, adapting spacing, or refilling column headers.
' The Boolean each method returns is whatever ExecuteExcelCommand returns. A new command object is
' created for every call.
Imports Quick_Devis.NET

Imports SpreadsheetGear
Imports SpreadsheetGear.Commands
Imports MelneRia

Namespace Quick_Devis.NET
Public Class clCommandLauncherSpecial
    Inherits clCommandLauncher
    Private ISpecial As ISpecialCommands

    ''' <summary>
    ''' clundo goes to the base launcher. The same ISpecial instance is handed to every command this
    ''' launcher creates.
    ''' </summary>
    Public Sub New(ByVal clundo As clUndoBase2, ISpecial As ISpecialCommands)
        MyBase.New(clundo)
        Me.ISpecial = ISpecial
    End Sub

    Public Function ExcelRowHeightSpecial(ByVal range As IRange, ByVal height As Double) As Boolean
        ' The command widens range to whole rows, so passing only cell B5 changes the height of
        ' row 5.
        Dim it As CommandRange = New MyRowHeightCommandSpecial(range, height, ISpecial)
        Return ExecuteExcelCommand(it)
    End Function

    Public Function ExcelAutoFitRowHeightSpecial(ByVal range As IRange) As Boolean
        ' Autofit also works on entire rows and hides rows 1 to 10 after a successful fit.
        Dim it As CommandRange = New MyAutofitRowHeightCommandSpecial(range, ISpecial)
        Return ExecuteExcelCommand(it)
    End Function

    Public Function ExcelFormatCellsSpecial(ByVal range As IRange, FormatCellsData As MelneRia.FormatCellsData) As Boolean
        ' FormatCellsSpecial on the host runs only if the base format succeeds.
        Dim it As CommandRange = New MyFormatcellsSpecial(range, FormatCellsData, ISpecial)
        Return ExecuteExcelCommand(it)
    End Function

    Public Function ExcelFontSpecial(ByVal selection As IRange, ByVal tag As String, ByVal checked As Boolean) As Boolean
        ' The font, name, size and colour methods all end by reformatting total rows on success.
        Dim it As CommandRange = New MyFontCommandSpecial(selection, tag, checked, ISpecial)
        Return ExecuteExcelCommand(it)
    End Function

    Public Function ExcelFontNameSpecial(ByVal selection As IRange, ByVal FontName As String) As Boolean
        Dim it As CommandRange = New MyFontNameCommandSpecial(selection, FontName, ISpecial)
        Return ExecuteExcelCommand(it)
    End Function

    Public Function ExcelFontSizeSpecial(ByVal selection As IRange, ByVal FontSize As Double) As Boolean
        Dim it As CommandRange = New MyFontSizeCommandSpecial(selection, FontSize, ISpecial)
        Return ExecuteExcelCommand(it)
    End Function

    Public Function ExcelForecolorSpecial(ByVal selection As IRange, ByVal Color As SpreadsheetGear.Drawing.Color) As Boolean
        Dim it As CommandRange = New MyForecolorCommandSpecial(selection, Color, ISpecial)
        Return ExecuteExcelCommand(it)
    End Function

    Public Function ExcelInsertSpecial(ByVal range As IRange, ByVal ColumnID As String) As Boolean
        ' ColumnID reaches the host only when range covers entire columns. For other ranges it is
        ' ignored.
        Dim ic As CommandRange = New MyInsertCommandSpecial(range, ColumnID, ISpecial)
        Return ExecuteExcelCommand(ic)
    End Function

    Public Function ExcelInsertSpecialMergedCells(ByVal range As IRange, ByVal ColumnID As String) As Boolean
        ' Same as ExcelInsertSpecial but built on the merged-cells insert base command.
        Dim ic As CommandRange = New MyInsertCommandSpecialMergedCells(range, ColumnID, ISpecial)
        Return ExecuteExcelCommand(ic)
    End Function

    Public Function ExcelDeleteSpecial(ByVal range As IRange) As Boolean
        ' For whole-column ranges the header is unmerged before the delete, and tables and headers
        ' are refilled after a successful one.
        Dim dc As CommandRange = New MyDeleteCommandSpecial(range, ISpecial)
        Return ExecuteExcelCommand(dc)
    End Function

    Public Function ExcelDeleteSpecialMergedCells(ByVal range As IRange) As Boolean
        ' Same column handling as ExcelDeleteSpecial, using the merged-cells delete base command.
        Dim dc As CommandRange = New MyDeleteCommandSpecialMergedCells(range, ISpecial)
        Return ExecuteExcelCommand(dc)
    End Function
End Class
End Namespace
