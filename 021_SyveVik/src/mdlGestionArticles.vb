''' <summary>
''' State shared by the article manager windows and the ribbon handlers of this assembly.
''' </summary>
Public Module mdlGestionArticles

    ''' <summary>
    ''' The main window of the program: set by clArticleManagement.Initialize, clGUIHandler.Initialize
    ''' and each new frmArticleManager; it owns the article manager windows and holds the ribbon.
    ''' </summary>
    Friend Mainform As Elegant.Ui.MainForm

End Module
