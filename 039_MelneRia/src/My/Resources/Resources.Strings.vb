' Each property below reads one string from the module's ResourceManager under a key equal to its
' own name, passing the module's resourceCulture, so the text returned depends on which culture's
' resources hold that key. No value is cached here: every read does a fresh lookup, and nothing in
' this part of the module writes to the resource data.
Namespace My.Resources

    ''' <summary>
    ''' Strings the library reads that the generated resource module does not declare; their values are
    ''' in Resources.resx beside it.
    ''' </summary>
    Partial Public Module Resources

        Public ReadOnly Property ActivateSheet() As String
            Get
                ' GetString returns Nothing when no resource carries this key, so the literal must
                ' match the entry in Resources.resx exactly. Renaming the property alone leaves
                ' the lookup key unchanged.
                Return ResourceManager.GetString("ActivateSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllfavoritesDatabases() As String
            Get
                Return ResourceManager.GetString("AllfavoritesDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BugHexIndices() As String
            Get
                Return ResourceManager.GetString("BugHexIndices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CtrlTabForChange() As String
            Get
                Return ResourceManager.GetString("CtrlTabForChange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseOfTheEstimate() As String
            Get
                Return ResourceManager.GetString("DatabaseOfTheEstimate", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' Field_ keys are looked up one by one like the rest. A new field caption therefore needs
        ''' both a property here and an entry with the same key in the resource file.
        ''' </summary>
        Public ReadOnly Property Field_DatabasePath() As String
            Get
                Return ResourceManager.GetString("Field_DatabasePath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Field_DatabaseSource() As String
            Get
                Return ResourceManager.GetString("Field_DatabaseSource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Field_Description() As String
            Get
                Return ResourceManager.GetString("Field_Description", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Field_Family() As String
            Get
                Return ResourceManager.GetString("Field_Family", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Field_InternalArticleName() As String
            Get
                Return ResourceManager.GetString("Field_InternalArticleName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Field_Manufacturer() As String
            Get
                Return ResourceManager.GetString("Field_Manufacturer", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Field_Quantity() As String
            Get
                Return ResourceManager.GetString("Field_Quantity", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Field_Reference() As String
            Get
                Return ResourceManager.GetString("Field_Reference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Field_UserDefinedField() As String
            Get
                Return ResourceManager.GetString("Field_UserDefinedField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersAll() As String
            Get
                Return ResourceManager.GetString("FiltersAll", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' InternalArticleName and Field_InternalArticleName are separate keys, so their texts can
        ''' differ and each must stay present in the resource file.
        ''' </summary>
        Public ReadOnly Property InternalArticleName() As String
            Get
                Return ResourceManager.GetString("InternalArticleName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UPGRADE_Warning_Title() As String
            Get
                ' The key keeps the same casing as the property, because ResourceManager lookups
                ' are case-sensitive unless its IgnoreCase is set.
                Return ResourceManager.GetString("UPGRADE_Warning_Title", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
