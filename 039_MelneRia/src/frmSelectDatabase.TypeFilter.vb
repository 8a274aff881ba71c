Imports LorsaTro.Common

Partial Public Class frmSelectDatabase
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the type filter of the database list. The values are those isArticleDatabaseFiltered
    ''' and isSetDatabaseFiltered test (ESelectedDatabaseType: 0 all, 1 articles, 2 sets); a dialog
    ''' restricted to one kind offers only that kind.
    ''' </summary>
    Private Sub LoadDatabaseTypes()
        cmbTypes.Items.Clear()
        Select Case _allowedDatabaseTypes
            Case EAllowedDatabaseTypes.Articles
                cmbTypes.Items.Add(New StringIntegerPair(My.Resources.SelectDatabase_Filter_AllArticles, ESelectedDatabaseType.AllArticles))
            Case EAllowedDatabaseTypes.Groups
                cmbTypes.Items.Add(New StringIntegerPair(My.Resources.SelectDatabase_Filter_AllSets, ESelectedDatabaseType.AllSets))
            Case Else
                cmbTypes.Items.Add(New StringIntegerPair(My.Resources.General_All, ESelectedDatabaseType.All))
                cmbTypes.Items.Add(New StringIntegerPair(My.Resources.SelectDatabase_Filter_AllArticles, ESelectedDatabaseType.AllArticles))
                cmbTypes.Items.Add(New StringIntegerPair(My.Resources.SelectDatabase_Filter_AllSets, ESelectedDatabaseType.AllSets))
        End Select
        cmbTypes.SelectedIndex = 0
    End Sub

End Class
