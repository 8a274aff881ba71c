Namespace Quick_Devis.NET
''' ----------------------------------------------------------------------------------------------------
''' <summary>
''' Options that can be set by user when the Build COF Database Procedure is launched.
''' </summary>
''' ----------------------------------------------------------------------------------------------------
Friend Class BuildCOFDatabaseUserOptions
	''' <summary>
	''' Every flag starts as False, so all options are off until set.
	''' </summary>
	Public RecordBlankRows As Boolean
	Public RecordTitleRows As Boolean
	Public RecordOnlyArticlesNotComingFromDatabases As Boolean
	Public RecordOnlyArticlesHavingAcost As Boolean
	Public UpdateDbSource As Boolean
	Public CreateTreeStructure As Boolean
	Public LockSetInEstimate As Boolean
	Public WriteSellingPricesToSetHeaders As Boolean
	Public AppendArticlesToSets As Boolean
	Public OverwriteSetsDatabase As Boolean
	Public OverwriteCostsDatabase As Boolean
End Class
End Namespace
