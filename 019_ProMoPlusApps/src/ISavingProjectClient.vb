''' <summary>
''' Implementers receive exceptions from the project-saving steps; only the before-saving failure
''' method returns a Boolean, deciding whether to continue.
''' </summary>
Public Interface ISavingProjectClient

  Function ContinueOnBeforeSavingProjectFailure(ex As Exception) As Boolean
  Sub AfterSavingProjectFailureInfo(ex As Exception)
  Sub GetProjectDocumentsFailureInfo(ex As Exception)
  Sub UpdatePMProjectAfterSavingProjectFailedInfo(ex As Exception)

End Interface
