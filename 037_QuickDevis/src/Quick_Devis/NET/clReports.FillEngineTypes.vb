Option Explicit On
Imports Microsoft.Office.Interop
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public MustInherit Class clReports
    Inherits clReportsBase
    Implements ISpecialCommands

#Region "Fill Engine"

    ''' <summary>
    ''' Values are set explicitly and skip 4 and 5, so renumbering a member changes the integer it
    ''' casts to.
    ''' </summary>
    Protected Enum TypeOfRange
        CellInBoQ = 1
        CellInSpacingRow = 2
        MultipleCells = 3
        CellInAFormulaCellTitleSheet = 4
        CellPosTitleSheet = 5
        Columns = 6
        Sheet = 7
        HeaderSheet = 8
    End Enum

    ''' <summary>
    ''' Members take implicit values 0 to 8 in declared order, so inserting one shifts every later
    ''' value.
    ''' </summary>
    Public Enum EFillState
        Idle            ' Not initialized.
        LoadWBS         ' We have to check the validity of the WBS columns
        Initialized     ' We have initialized the settings
        FillingNormal   ' We are wizarding the Normal columns
        FillingOptions  ' We are wizarding the Options columns
        FillingBottom   ' We are wizarding the Bottom Control Area
        Repaginating    ' We are managing the pagesplits and the collapsing.
        RePainting      ' We are checking the appearance of the grid.
        Ready           ' We are idle.
    End Enum

    ''' <summary>
    ''' This is a value type: assigning it to a local or passing it ByVal copies it, and changes to
    ''' the copy leave the original untouched.
    ''' </summary>
    Public Structure FillEngine
        Public State As EFillState
        Public OldFillState As EFillState
        Public StartRepaginateRow As Integer
        Public CurrentRepaginateRow As Integer
        Public MinimumRow As Integer
        Public RepaintRow As Integer
        Public BottomMustBeReplaced As Boolean
        Public ScrollTo As Integer
        Public MustFreezePanes As Boolean
    End Structure

    Protected Structure FillVariablesBase
        Public CurrentRowInexpanded As Integer
        Public InsertionPoint As Integer
        Public ExpectedRows As Integer
    End Structure

    Protected Enum Rowtype
        Header
        BranchFirstRow
        BranchOtherRow
        MinuteFirstRow
        MinuteOtherRow
        TotalRow
        GrandTotalRow
        SpacingRow
        DetailRow
        DetailTotalRow
        CoCTotalRow
        TotalBeforeCoeffRow
        CoeffRow
        CocTotalRowBeforeCoeff
        CocCoeffRow
        CoCFamilyHeader
        BranchFirstRowCollapsed
        BranchTotalRow
        BranchTotalFirstRowCollapsed
        BranchMinuteTotalFirstRowCollapsed
        MinuteTotalFirstRowCollapsed
        GroupTotalFirstRowCollapsed
        AddonGroupTotalFirstRowCollapsed
        FooterMinuteTotalRowCollapsed
        LastRow
        GroupLastRow
    End Enum

#End Region

#Region "Base column methods"

    Friend Enum ValidRangeType
        All
        AllExceptFreeArea
        NormalRowsAndSubTotals
    End Enum

#End Region


End Class
End Namespace
