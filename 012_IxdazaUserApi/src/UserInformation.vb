''' <summary>
''' Information about Users that could be useful
''' </summary>
Public Class UserInformation

    ''' <summary>
    ''' User Name 
    ''' </summary>
    Public Property UserName As String

    ''' <summary>
    ''' Not checked by this class. LastMergedAt and LastSharedAt hold Date.MinValue until they
    ''' are assigned.
    ''' </summary>
    Public Property SavingPath As String
    ''' <summary>
    ''' Date and time the User made the last Merge
    ''' </summary>
    Public Property LastMergedAt As Date

    ''' <summary>
    ''' Date and time the User made the last Share
    ''' </summary>
    Public Property LastSharedAt As Date

    ''' <summary>
    ''' User Protected Flag
    ''' </summary>
    Public Property IsProtectedByDefault As Boolean

End Class
