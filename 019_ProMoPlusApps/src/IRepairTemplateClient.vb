''' <summary>
''' Implementers return a Boolean telling whether a PM menu sheet prompt can be added.
''' </summary>
Public Interface IRepairTemplateClient
  Function CanAddPMMenuSheetPrompt() As Boolean
End Interface
