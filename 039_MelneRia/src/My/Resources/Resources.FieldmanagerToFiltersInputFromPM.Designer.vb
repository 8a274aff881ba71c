Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property Fieldmanager_CommentsProgressLevel() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsProgressLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsQDVAllowEntry() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsQDVAllowEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsReplacement() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsReplacement", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsReplaceWhenUpdating() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsReplaceWhenUpdating", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsSharedField() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsSharedField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsShowDefaultValue() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsShowDefaultValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsShowInGroupRows() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsShowInGroupRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsShowInTotalRows() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsShowInTotalRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsShownFieldName() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsShownFieldName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsTakeHostingRow() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsTakeHostingRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsUniqueField() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsUniqueField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsVisible() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsVisible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsVisibleInCore() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsVisibleInCore", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsVisibleInDatabaseOfEstimate() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsVisibleInDatabaseOfEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsVisibleInEstimate() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsVisibleInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsVisibleInOverheadMinute() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsVisibleInOverheadMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsVisibleInProgress() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsVisibleInProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_ControlSelectFieldType() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_ControlSelectFieldType", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_FieldEditing() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_FieldEditing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeDate() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeDouble() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeDouble", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeExcel() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeInteger() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeInteger", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeList() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeList_KindName() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList_KindName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeList_NameKind() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList_NameKind", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeList_NameOnly() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList_NameOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeList_TreeStructure() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList_TreeStructure", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeOther() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeOther", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeText() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeText", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_FieldTypeWord() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_GroupFormula() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_GroupNothing() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupNothing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_GroupShowAndEditValue() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupShowAndEditValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_GroupShowValue() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupShowValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_GroupSpecialFormula() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupSpecialFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_GroupSum() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupSum", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_IsPartOfCost() As String
            Get
                Return ResourceManager.GetString("FieldManager_IsPartOfCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_IsPartOfNothing() As String
            Get
                Return ResourceManager.GetString("FieldManager_IsPartOfNothing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_IsPartOfSelling() As String
            Get
                Return ResourceManager.GetString("FieldManager_IsPartOfSelling", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_AdaptFormula() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_AdaptFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameDouble() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameDouble", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameDouble2() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameDouble2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameDouble3() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameDouble3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameEmpty() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameEmpty", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameInvalidChars() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameInvalidChars", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameInvalidChars1() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameInvalidChars1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameInvalidChars2() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameInvalidChars2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameInvalidChars3() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameInvalidChars3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameToLong() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameToLong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameToLong1() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameToLong1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameToLong2() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameToLong2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldNameToLong3() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldNameToLong3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldsAdd() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldsAdd", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldsChange() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldsChange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_FieldsDelete() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_FieldsDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_InvalidReference() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_InvalidReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_Max5SharedLists() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_Max5SharedLists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_MnemonicBlanc() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicBlanc", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_MnemonicDouble() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicDouble", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_MnemonicFromWBS() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicFromWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_MnemonicIsKeyword() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicIsKeyword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_MnemonicLength() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicLength", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_MnemonicNotAlphaNumeric() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicNotAlphaNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_MnemonicReserved() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicReserved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_MnemonicStartsWithNumber() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicStartsWithNumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_Only1SharedList() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_Only1SharedList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_ProgressFieldDouble() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_ProgressFieldDouble", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_ReplacementFieldDouble() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_ReplacementFieldDouble", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_RowDelete() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_RowDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_SetOfFieldsAdd() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_SetOfFieldsAdd", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_SetOfFieldsChange() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_SetOfFieldsChange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_SetOfFieldsDelete() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_SetOfFieldsDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_Msg_WrongEntry() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_WrongEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_Position() As String
            Get
                Return ResourceManager.GetString("FieldManager_Position", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_Supplier() As String
            Get
                Return ResourceManager.GetString("FieldManager_Supplier", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TabFieldsFromSet() As String
            Get
                Return ResourceManager.GetString("FieldManager_TabFieldsFromSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TabFreeFields() As String
            Get
                Return ResourceManager.GetString("FieldManager_TabFreeFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TabMTSetOfFields() As String
            Get
                Return ResourceManager.GetString("FieldManager_TabMTSetOfFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TabNativeFields() As String
            Get
                Return ResourceManager.GetString("FieldManager_TabNativeFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TabPlannerFields() As String
            Get
                Return ResourceManager.GetString("FieldManager_TabPlannerFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TabWFSetOfFields() As String
            Get
                Return ResourceManager.GetString("FieldManager_TabWFSetOfFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesAllowance() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesAllowance", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesAllowed() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesAllowEntry() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesAllowEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesAllowFormatting() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesAllowFormatting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesComment() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesConditionalFormula() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesConditionalFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesCopyAccrossGroup() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesCopyAccrossGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesCopyAccrossSet() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesCopyAccrossSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesDefaultValue() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesDefaultValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesDifferentiatorForArticles() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesDifferentiatorForArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesFieldEditing() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesFieldEditing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesFieldType() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesFieldType", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesFormula() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesFormulaWhenGrouped() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesFormulaWhenGrouped", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesForNomenOnly() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesForNomenOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesGeneral() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesGeneral", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesGrouping() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesGrouping", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesIsPartOf() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesIsPartOf", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesListboxData() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesListboxData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesMnemonic() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesMnemonic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesNomenclatures() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesNomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesParentName() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesParentName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesProgress() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesProgressField() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesProgressField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesProgressLevel() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesProgressLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesQDVAllowEntry() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesQDVAllowEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesReplacement() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesReplacement", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesReplaceWhenUpdating() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesReplaceWhenUpdating", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesSharedField() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesSharedField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesSharing() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesSharing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesShowDefaultValue() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesShowDefaultValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesShowInGroupRows() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesShowInGroupRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesShowInTotalRows() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesShowInTotalRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesShownFieldName() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesShownFieldName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesTakeHostingRow() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesTakeHostingRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesUniqueField() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesUniqueField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesVisible() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesVisibleInCore() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInCore", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesVisibleInDatabaseOfEstimate() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInDatabaseOfEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesVisibleInEstimate() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesVisibleInOverheadMinute() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInOverheadMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_TitlesVisibleInProgress() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TotalFormula() As String
            Get
                Return ResourceManager.GetString("FieldManager_TotalFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TotalMax() As String
            Get
                Return ResourceManager.GetString("FieldManager_TotalMax", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TotalMin() As String
            Get
                Return ResourceManager.GetString("FieldManager_TotalMin", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TotalNothing() As String
            Get
                Return ResourceManager.GetString("FieldManager_TotalNothing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TotalSum() As String
            Get
                Return ResourceManager.GetString("FieldManager_TotalSum", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TypeNative() As String
            Get
                Return ResourceManager.GetString("FieldManager_TypeNative", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TypeSetOfFieldMT() As String
            Get
                Return ResourceManager.GetString("FieldManager_TypeSetOfFieldMT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TypeSetOfFieldWF() As String
            Get
                Return ResourceManager.GetString("FieldManager_TypeSetOfFieldWF", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_TypeUserField() As String
            Get
                Return ResourceManager.GetString("FieldManager_TypeUserField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManagerMgtCannotBeWritten() As String
            Get
                Return ResourceManager.GetString("FieldManagerMgtCannotBeWritten", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManagerMgtColumnContainsFormula() As String
            Get
                Return ResourceManager.GetString("FieldManagerMgtColumnContainsFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManagerMgtColumnInChild() As String
            Get
                Return ResourceManager.GetString("FieldManagerMgtColumnInChild", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManagerMgtMnemonicInvalid() As String
            Get
                Return ResourceManager.GetString("FieldManagerMgtMnemonicInvalid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManagerMgtMnemonicsAreTheSame() As String
            Get
                Return ResourceManager.GetString("FieldManagerMgtMnemonicsAreTheSame", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManagerMgtMnemonicSpace() As String
            Get
                Return ResourceManager.GetString("FieldManagerMgtMnemonicSpace", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManagerMgtMustBeWritable() As String
            Get
                Return ResourceManager.GetString("FieldManagerMgtMustBeWritable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldMustBeSelected() As String
            Get
                Return ResourceManager.GetString("FieldMustBeSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldsAreSynchronized() As String
            Get
                Return ResourceManager.GetString("FieldsAreSynchronized", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldsHaveNoEffectForReferenceOnlyDatabases() As String
            Get
                Return ResourceManager.GetString("FieldsHaveNoEffectForReferenceOnlyDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileAlreadyExists() As String
            Get
                Return ResourceManager.GetString("FileAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileAlreadyExistsOverwrite() As String
            Get
                Return ResourceManager.GetString("FileAlreadyExistsOverwrite", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileAlreadyInUse() As String
            Get
                Return ResourceManager.GetString("FileAlreadyInUse", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileCannotBeOpenedForEditing() As String
            Get
                Return ResourceManager.GetString("FileCannotBeOpenedForEditing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileDatabaseNotAccessible() As String
            Get
                Return ResourceManager.GetString("FileDatabaseNotAccessible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FILEDIALOG_WORD_FILTER() As String
            Get
                Return ResourceManager.GetString("FILEDIALOG_WORD_FILTER", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FILEDIALOG_WORD_FILTER_MACRO() As String
            Get
                Return ResourceManager.GetString("FILEDIALOG_WORD_FILTER_MACRO", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("FileDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileDoesntExist() As String
            Get
                Return ResourceManager.GetString("FileDoesntExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileForParentCreated() As String
            Get
                Return ResourceManager.GetString("FileForParentCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileIntReachable() As String
            Get
                Return ResourceManager.GetString("FileIntReachable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileIsCreated() As String
            Get
                Return ResourceManager.GetString("FileIsCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileIsFromAParentNonTransparent() As String
            Get
                Return ResourceManager.GetString("FileIsFromAParentNonTransparent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileIsNotTruePlanning() As String
            Get
                Return ResourceManager.GetString("FileIsNotTruePlanning", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileIsProtected() As String
            Get
                Return ResourceManager.GetString("FileIsProtected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileIsReadonly() As String
            Get
                Return ResourceManager.GetString("FileIsReadonly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileMissingCommandLine() As String
            Get
                Return ResourceManager.GetString("FileMissingCommandLine", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileNameIs() As String
            Get
                Return ResourceManager.GetString("FileNameIs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileNoLongerAvailable() As String
            Get
                Return ResourceManager.GetString("FileNoLongerAvailable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileNoLongerExists() As String
            Get
                Return ResourceManager.GetString("FileNoLongerExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileNoLongerExistsTitle() As String
            Get
                Return ResourceManager.GetString("FileNoLongerExistsTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FilePath() As String
            Get
                Return ResourceManager.GetString("FilePath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FilePDFSaved() As String
            Get
                Return ResourceManager.GetString("FilePDFSaved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FilesCanAlsoUseSyntax() As String
            Get
                Return ResourceManager.GetString("FilesCanAlsoUseSyntax", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FilesToCopyMacroTo() As String
            Get
                Return ResourceManager.GetString("FilesToCopyMacroTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileWasCreatedSuccess() As String
            Get
                Return ResourceManager.GetString("FileWasCreatedSuccess", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FileYoureCreatingExists() As String
            Get
                Return ResourceManager.GetString("FileYoureCreatingExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FillInANewPassword() As String
            Get
                Return ResourceManager.GetString("FillInANewPassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FillInTheOldPassword() As String
            Get
                Return ResourceManager.GetString("FillInTheOldPassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FILTER_ALL_ARTICLES() As String
            Get
                Return ResourceManager.GetString("FILTER_ALL_ARTICLES", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Filter_ArticleDatabases() As String
            Get
                Return ResourceManager.GetString("Filter_ArticleDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Filter_SetDatabases() As String
            Get
                Return ResourceManager.GetString("Filter_SetDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Filter_SQLArticleDatabases() As String
            Get
                Return ResourceManager.GetString("Filter_SQLArticleDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Filter_SQLSetDatabases() As String
            Get
                Return ResourceManager.GetString("Filter_SQLSetDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Filter_VirtualDatabases() As String
            Get
                Return ResourceManager.GetString("Filter_VirtualDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FilterActive() As String
            Get
                Return ResourceManager.GetString("FilterActive", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FilterSampleValue() As String
            Get
                Return ResourceManager.GetString("FilterSampleValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersGlobalVariablesIn() As String
            Get
                Return ResourceManager.GetString("FiltersGlobalVariablesIn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersGlobalVariablesOut() As String
            Get
                Return ResourceManager.GetString("FiltersGlobalVariablesOut", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersInputFields() As String
            Get
                Return ResourceManager.GetString("FiltersInputFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersInputFromOverhead() As String
            Get
                Return ResourceManager.GetString("FiltersInputFromOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersInputFromPM() As String
            Get
                Return ResourceManager.GetString("FiltersInputFromPM", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
