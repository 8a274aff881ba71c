' An obsolete nested CallingContext inside QDVAPIFunctions adds nothing to the global
' QDVUserAPI.CallingContext but a constructor hidden from editor browsing.
Imports Ixdaza.UserApi

<Obsolete("Removed.")>
Partial Public Class QDVAPIFunctions
    Implements ILegacyQDVAPIFunctions
    Implements IActiveDirectoryManager

    ''' <summary>User-visible operation context.</summary>
    <Obsolete("Use Qdv.UserApi.ICallingContext instead.")>
    Partial Public Class CallingContext
        Inherits Global.QDVUserAPI.CallingContext
        ''' <inheritdoc />
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Sub New(ByVal qdvManager As QdvManager)
            ' All setup is left to the base constructor, which receives the same manager
            ' unchanged.
            MyBase.New(qdvManager)
        End Sub
    End Class

End Class
