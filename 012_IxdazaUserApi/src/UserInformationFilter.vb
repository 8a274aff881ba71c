''' <summary>
''' Level filters, from all levels down to the current level with all its children.
''' </summary>
Public Enum UserInformationFilter
    AllLevels
    CurrentLevelOnly
    CurrentAndParentLevels
    CurrentAndAllChildLevels
End Enum
