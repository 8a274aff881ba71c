Namespace QDAPI

    ' The members of the API that create and open estimate files (the work is done by Estimate).
    Partial Public Class Common

        ''' <summary>Creates a new, empty estimate file (with the root task and the system rows).</summary>
        Public Sub CreateEstimate(FileName As String, Optional Overwrite As Boolean = False)
            Estimate.CreateEstimateFile(FileName, Overwrite)
            ' The default fields of a new estimate.
            Dim defaults = DefaultColumnDefinitions()
            If defaults IsNot Nothing Then
                Dim es = Estimate.OpenEstimateFile(Me, FileName, 1, False, 0, "")
                Try
                    es.BeginTransaction("CreateEstimate")
                    es.WriteColumnDefinitions(defaults)
                    es.CommitTransaction()
                    es.SaveEstimate(FileName, True)
                Finally
                    es.CloseEstimate()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Opens an estimate. Mode 0 takes the working copy left in the cache, mode 1 the file on disk,
        ''' mode 2 the file on disk unless the cache holds a more recent copy (error 30031).
        ''' RecordEstimate puts it in the list of the opened estimates (a second opening gives error 30095).
        ''' </summary>
        Public Function OpenEstimate(FileName As String, Mode As Integer, RecordEstimate As Boolean, Optional ProgressStatement As Integer = 0,
                                     Optional Password As String = "", Optional UserName As String = "", Optional Silent As Boolean = False) As Estimate
            Return Estimate.OpenEstimateFile(Me, FileName, Mode, RecordEstimate, ProgressStatement, Password)
        End Function

        ''' <summary>Opens a working copy of an estimate for reading its content (it is not recorded as opened).</summary>
        Public Function OpenEstimate(FileName As String, ForReading As Boolean, Optional Password As String = "") As Estimate
            Return Estimate.OpenEstimateFile(Me, FileName, 1, False, 0, Password)
        End Function

        ''' <summary>Opens a working copy of an estimate with the API of this process.</summary>
        Public Shared Function OpenEstimate(FileName As String) As Estimate
            Return Estimate.OpenEstimateFile(SingleAPI(), FileName, 1, False, 0, "")
        End Function

        ''' <summary>The estimates now opened (recorded).</summary>
        Public Function GetAllOpenedEstimates() As List(Of Estimate)
            SyncLock Estimate.RecordedEstimates
                Return New List(Of Estimate)(Estimate.RecordedEstimates)
            End SyncLock
        End Function


        ''' <summary>
        ''' The default fields of a new estimate: Common.DefaultColumnsSettings (read by name, so that
        ''' this file does not depend on where that list is declared). Nothing when there is none.
        ''' </summary>
        Friend Shared Function DefaultColumnDefinitions() As ColumnDefiner()
            Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.FlattenHierarchy
            Dim member As Object = Nothing
            Dim p = GetType(Common).GetProperty("DefaultColumnsSettings", Flags)
            If p IsNot Nothing Then
                member = p.GetValue(Nothing, Nothing)
            Else
                Dim f = GetType(Common).GetField("DefaultColumnsSettings", Flags)
                If f IsNot Nothing Then member = f.GetValue(Nothing)
            End If
            If member Is Nothing Then Return Nothing
            Return CType(member, IEnumerable(Of ColumnDefiner)).Select(Function(d) d.Clone()).ToArray()
        End Function

    End Class

End Namespace
