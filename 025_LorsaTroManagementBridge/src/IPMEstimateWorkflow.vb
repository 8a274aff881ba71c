''' <summary>
''' Declares the contract for child estimates created under a parent estimate and issued to either a
''' user or a group. It also covers tracking their calculated and locked flags, merging or deleting
''' them by ID, and looking them up singly or by parent, with a read-only IsEnabled flag.
''' </summary>
Public Interface IPMEstimateWorkflow
    Function CreateChildEstimate(parentID As Guid, estimatePath As String, issuedFor As String, issuedForGroup As Boolean) As PMEstimate
    Sub MergeEstimate(estimateID As Guid)
    Sub SetEstimateStatus(estimateID As Guid, isCalculated As Boolean)
    Sub SetLockedStatus(estimateID As Guid, isLocked As Boolean)
    Sub DeleteChildEstimate(estimateID As Guid)
    Function UserExists(userName As String) As Boolean
    Function GroupExists(groupName As String) As Boolean
    Function GetChildEstimates(parentID As Guid) As List(Of PMEstimate)
    Function GetEstimate(estimateID As Guid) As PMEstimate

    ReadOnly Property IsEnabled As Boolean
End Interface
