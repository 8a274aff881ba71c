''' <summary>
''' Empty classes with no members; each is marked obsolete, so references compile with warnings.
''' </summary>
<System.Obsolete()>
Public Class QDVCell

End Class

<System.Obsolete()>
Public Class QDVWBSColumn

End Class

<System.Obsolete()>
Public Class QDVMinute

End Class

<System.Obsolete()>
Public Class QDVTaskLine

End Class

<System.Obsolete("Use Qdv.UserApi.IUserFieldList instead.")>
Public Class UserFieldList

End Class
