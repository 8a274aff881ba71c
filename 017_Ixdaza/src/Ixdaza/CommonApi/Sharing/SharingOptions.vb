Namespace Ixdaza.CommonApi.Sharing

    ''' <summary>What a child estimate receives of the tasks of its parent, and what it may change.</summary>
    Public Class TaskSharingOptions
        ''' <summary>The child sees the costs of the parent (otherwise only its own tasks' prices).</summary>
        Public Property Transparency As Boolean = True
        Public Property RegisterToProMoPlus As Boolean
        Public Property RemoveOtherOwnerTasks As Boolean
        Public Property GiveRightsToFullBranches As Boolean
        Public Property ExportAllOwners As Boolean
        Public Property FullDbOfEstimate As Boolean
        Public Property CanEditingDbOfEstimate As Boolean
        Public Property AllowCreatingSubtasks As Boolean
        Public Property AllowAllChangesInWbs As Boolean
        Public Property AllowEditQuantityInWbs As Boolean
        Public Property AllowForcedSellingPricesInWbs As Boolean
    End Class

    ''' <summary>What a child estimate receives of the planner of its parent.</summary>
    Public Class PlannerSharingOptions
        Public Property GanttTaskExport As GanttTaskExportType = GanttTaskExportType.CompleteGantt
        Public Property AllowPlannerEdit As Boolean
    End Class

    ''' <summary>How a child estimate is imported back into its parent when no one is asked (silent mode).</summary>
    Public Class ChildEstimateImportOptions
        Public Property ContinueOnCurrencyMismatchInNonTransparent As Boolean
        Public Property ImportFromGrandchild As Boolean
        Public Property ImportOutdatedChild As Boolean
        Public Property ImportChildNotRegisteredInProMo As Boolean
        Public Property ContinueOnSharedGuidNoLongerExists As Boolean
        Public Property ContinueOnSharedGuidOwnerChanged As Boolean
        Public Property ContinueIfNoTaskWithGuidInChild As Boolean
    End Class

End Namespace

Namespace QDAPI.Sharing

    ''' <summary>The outcome of creating one child estimate (ErrorID 0: created).</summary>
    Public Class CreateChildEstimateResult
        Public Property Owner As String = ""
        Public Property ErrorID As Integer
        Public Property Message As String = ""
        Public Property FileName As String = ""
    End Class

End Namespace
