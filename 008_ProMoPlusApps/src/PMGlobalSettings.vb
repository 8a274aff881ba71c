''' <summary>
''' Settings of ProMo+ shared by every user of the machine (kept in the registry by
''' PMApplication.GetPMGlobalSettings / SavePMGlobalSettings): whether the applications' data are
''' kept in a master profile directory instead of each user's application data.
''' </summary>
Public Class PMGlobalSettings
    Public Property UseMasterProfile As Boolean
    Public Property MasterProfileDirectory As String = ""
End Class
