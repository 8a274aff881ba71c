' Reads validation definitions from a worksheet into a dictionary keyed by name. Each PMValidation
' keeps a reference to its definition row and reads its result from the sheet each time Result is
' read.
Imports ProMoPlus.Common
Imports LorsaTro.Common

Public Class PMValidationsLoader
    ''' <summary>
    ''' Values 0 to 3 are used directly as zero-based column indexes.
    ''' </summary>
    Enum DefCol
        Name
        Result
        Type
        Message
    End Enum

    Public Shared Sub LoadValidations(ByVal validationsSheet As SpreadsheetGear.IWorksheet, ByVal validations As Dictionary(Of String, PMValidation), ByVal PMapp As PMApplication)
        Dim row As Integer = 2
        ' Rows are read from the third sheet row down until the first empty name cell.
        While Not validationsSheet.Cells(row, DefCol.Name).Value Is Nothing
            Dim name As String = CStr(validationsSheet.Cells(row, DefCol.Name).Value)
            Dim type As String = CStr(validationsSheet.Cells(row, DefCol.Type).Value)
            ' The localized message sits in column 3 plus the language number; an empty cell falls
            ' back to the Message column.
            Dim message As String = CStr(validationsSheet.Cells(row, 3 + PMDesc.GetLanguageNo).Value)
            If String.IsNullOrEmpty(message) Then message = CStr(validationsSheet.Cells(row, DefCol.Message).Value)

            If Not validations.ContainsKey(name) Then
                ' The A1-style row reference is one-based, so (row + 1) points to the same sheet
                ' row that Cells(row, ...) reads.
                validations.Add(name, New PMValidation(name, type, message, validationsSheet.Cells((row + 1) & ":" & (row + 1))))
            Else
                ' A duplicate name is reported and skipped, so the first definition is kept.
                PMapp.AddNotPassedValidation(New PMValidationDuplicatedValidation(validationsSheet.Name, name, row))
            End If
            row += 1
        End While
    End Sub

End Class

Public Class PMValidation

    Public Name As String
    Public Type As PMValidationType
    Public Message As String
    Private _defRow As SpreadsheetGear.IRange

    Public Sub New(ByVal name As String, ByVal type As String, ByVal message As String, ByVal defRow As SpreadsheetGear.IRange)
        Me.Name = name
        ' The sheet type is prefixed with "type_" to match the enum; unknown text falls back to
        ' type_Variable.
        Me.Type = String2Enum(GetType(PMValidationType), "type_" & type, PMValidationType.type_Variable)
        Me.Message = message
        _defRow = defRow
    End Sub


    Public ReadOnly Property Result() As Boolean
        Get
            ' Column 1 of the stored row is the Result column, read on every call with False as
            ' the fallback.
            Return String2Boolean(CStr(_defRow(0, 1).Value), False)
        End Get
    End Property
End Class
