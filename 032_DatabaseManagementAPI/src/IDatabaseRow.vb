''' <summary>
''' Represent every row api (table records) . Some properties return Nothing in base rows
''' </summary>
''' <remarks></remarks>
Public Interface IDatabaseRow


    Property BelongsToID As Integer
    Property Guid As String
    Property GUIDParent As String
    ReadOnly Property IsNew As Boolean

    ''' <summary>
    ''' Every implementing row class must match this signature, including the optional default.
    ''' </summary>
    Function GetFieldValue(col As Column, Optional dateAsObject As Boolean = False) As Object
    Function SetFieldValue(col As Column, valToSave As Object) As Boolean
    ReadOnly Property IsUsed As Boolean
    Property LstFreeFields As List(Of FreeField) ' only valid for lines
    ReadOnly Property Estimates As Estimates



End Interface
