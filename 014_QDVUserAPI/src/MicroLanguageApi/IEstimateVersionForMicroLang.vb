' Extends IEstimateVersion with the members the micro language calls, including micro-language
' views of the WBS and the global variables. No parameter here is Boolean: flags such as
' ForceComputeAll, PreserveSets, VisibleInEstimate and WithMessage are Integers.
' ComputeAllForMicroLang defaults both of its flags to 0.
Imports Ixdaza.UserApi

Namespace MicroLanguageApi
    Public Interface IEstimateVersionForMicroLang
        Inherits IEstimateVersion

        ReadOnly Property WbsForMicroLang As IWbsForMicroLang
        ReadOnly Property GlobalVariablesForMicroLang As IGlobalVariablesForMicroLang

        Sub ComputeAllForMicroLang(Optional ForceComputeAll As Integer = 0, Optional ForceSynchroManagement As Integer = 0)
        Sub ComputeCostsOnlyForMicroLang()
        Sub ForceSellingPricesForMicroLang(mustForceWhat As Integer)
        Sub SetUseTargetValue(UseTargetValue As Integer)
        Sub RemoveAllLinks(CopyContentsToLinkedTasks As Integer)
        Function GetMinuteRowsCount(HexID As String) As Integer
        Function PreLoadAllMinutesForBranch(branchHexID As String) As Boolean

        Sub MakeGroupsSetsFromMicroLanguage(PreserveSets As Integer)
        Sub RemoveAllRowsHavingNoSellingPriceForMicroLanguage()
        Sub SetMinuteColumnFormulaForMicroLanguage(ColumnID As String, Formula As String)
        Sub SetMinuteColumnVisibleModeForMicroLanguage(ColumnID As String, VisibleInEstimate As Integer, VisibleInProgress As Integer)
        ''' <summary>
        ''' The defaults differ: RemoveDbOfEstimateAfterward is 0 while WithMessage is 1.
        ''' </summary>
        Sub RemoveAllLinksToDbOfEstimateForMicroLanguage(Optional RemoveDbOfEstimateAfterward As Integer = 0, Optional WithMessage As Integer = 1)
        Function IsProgressAsInteger() As Integer
        ''' <summary>
        ''' Returns Object, so the caller receives the field value without conversion to text.
        ''' </summary>
        Function GetMinuteFieldValue(HexID As String, LineNr As Integer, ColumnName As String) As Object
    End Interface
End Namespace
