' Classifies a column descriptor into a ColumnCategory, with one overload for QDAPI.ColumnDefiner
' and one for Database_Management_API.Column. The first checks ReservedForSystem, then decides by
' source table when SetOfFieldNameL("") is non-empty, and otherwise counts only kind and overhead
' columns as Custom. The second decides by IsFreeField alone.
Imports Ixdaza.UserApi
Friend Class ColumnHelper

    Public Shared Function GetColumnCategoryFromDescriptor(ByVal columnDescriptor As QDAPI.ColumnDefiner) As ColumnCategory
        ' This is checked first, so a reserved column is System whatever its table or field-set
        ' name.
        If columnDescriptor.ReservedForSystem Then
            Return ColumnCategory.System
        End If
        If columnDescriptor.SetOfFieldNameL("") <> "" Then ''System can be reserved same as the temp
            Select Case columnDescriptor.FromWhichTable
                Case QDAPI.FromWhichTableEnum.BoQTemp, QDAPI.FromWhichTableEnum.BoQDoor
                    Return ColumnCategory.BoQ
                Case QDAPI.FromWhichTableEnum.WfMmGroups, QDAPI.FromWhichTableEnum.SummGroupDefinition, QDAPI.FromWhichTableEnum.ResourceDefinition
                    Return ColumnCategory.BuildingBlock
                Case QDAPI.FromWhichTableEnum.WBS_BoD, QDAPI.FromWhichTableEnum.Milestones
                    Return ColumnCategory.Timeframe
                Case Else
                    ' Tables not listed above fall back on the name: MATERIAL gives BoQ, WORKFORCE
                    ' gives BuildingBlock, and any other non-empty name gives Wbs.
                    Select Case columnDescriptor.SetOfFieldNameL("")
                        Case "MATERIAL"
                            Return ColumnCategory.BoQ
                        Case "WORKFORCE"
                            Return ColumnCategory.BuildingBlock
                        Case Else
                            Return ColumnCategory.Wbs
                    End Select
            End Select
        Else
            ' This rule applies only when the field-set name is empty. An Overhead column with a
            ' name goes through the name rules above instead.
            If columnDescriptor.FromWhichTable = QDAPI.FromWhichTableEnum.ActivityKind OrElse
                    columnDescriptor.FromWhichTable = QDAPI.FromWhichTableEnum.PrimalKind OrElse
                   (columnDescriptor.FromWhichTable = QDAPI.FromWhichTableEnum.Overhead AndAlso
                   columnDescriptor.ColumnId <> "WBS_MergingDate") Then 'field WBS_MergingDate is from Overhead table but it is an internal system field
                Return ColumnCategory.Custom
            Else
                Return ColumnCategory.System
            End If
        End If
    End Function

    Public Shared Function GetColumnCategoryFromDescriptor( _
            ByVal columnDescriptor As Database_Management_API.Column) As ColumnCategory

        If columnDescriptor.IsFreeField Then
            Return ColumnCategory.Custom
        End If
        Return ColumnCategory.System
    End Function

End Class
