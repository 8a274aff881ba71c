' Extends IWbs with the column and row operations the micro language calls. Branch, quantity and
' visibility flags are Integers, and the two column-setting functions return an Integer status.
Imports Ixdaza.UserApi

Namespace MicroLanguageApi
    Public Interface IWbsForMicroLang
        Inherits IWbs

        ''' <summary>
        ''' GetAlsoChapters defaults to False and the result is a list of hex ID strings.
        ''' </summary>
        Function GetHexIDForScope(Scope As String, Optional GetAlsoChapters As Boolean = False) As List(Of String)
        Sub SetValueToWholeColumnForMicroLang(columnName As String, value As Object, Optional alsoBranches As Integer = 0)
        Function SetColumnCopyToQuantityFlagForMicroLang(ColumnID As String, CopyToQuantity As Integer, Optional ByVal ErrorMessage As String = "") As Integer
        Function SetColumnVisibleModeForMicroLang(ColumnID As String, VisibleInEstimate As Integer, VisibleInProgress As Integer, Optional ByVal ErrorMessage As String = "") As Integer
        Sub CopyWholeColumnValuesForMicroLanguage(SourceColumnName As String, TargetColumnName As String, Optional WriteToBranches As Integer = 0)
        ''' <summary>
        ''' Clears one row, identified by hex index and line number.
        ''' </summary>
        Sub ClearRowValues(HexIndex As String, LineNumber As Integer)
    End Interface
End Namespace
