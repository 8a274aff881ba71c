''' <summary>
''' Client contract with one Boolean query, CanAddPMMenuSheetPrompt, for implementers to answer.
''' </summary>
Public Interface IRepairTemplateClient
    Function CanAddPMMenuSheetPrompt() As Boolean
End Interface
