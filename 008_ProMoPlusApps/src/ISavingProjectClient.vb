Public Interface ISavingProjectClient
    ''' <summary>
    ''' Only this member returns a value; the three failure subs below only receive the exception.
    ''' </summary>
    Function ContinueOnBeforeSavingProjectFailure(ex As Exception) As Boolean 'Modifie a RFC 1000693
    'Début modifie RFC 1000604
    Sub AfterSavingProjectFailureInfo(ex As Exception)
    Sub GetProjectDocumentsFailureInfo(ex As Exception)
    Sub UpdatePMProjectAfterSavingProjectFailedInfo(ex As Exception)
    'Fin modifie RFC 1000604
End Interface
