''' <summary>
''' The views of the article and set managers. The first three are also the indexes of the window
''' settings kept per view (reduced, standard, editing). Several names used by the callers stand for
''' the same view; the other views are modes of the set manager.
''' </summary>
Public Enum ViewMode
    Reduced = 0
    ReducedView = 0
    Fixed_Certain_View = 0
    KeepArrowViewMode = 0
    Standard = 1
    StandardView = 1
    Standard_View = 1
    Normal = 1
    List = 1
    Editing = 2
    Edit = 2
    EditCells = 2
    EditMode = 2
    SetManagement = 2
    InlineEmbedded = 4
    DatabaseView = 5
    GroupsOfArticles = 6
    Links = 7
    KeepDepths = 8
    [Readonly] = 9
End Enum
