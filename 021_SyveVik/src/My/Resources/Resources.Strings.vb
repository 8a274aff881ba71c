' Each property returns the string whose resource name is the property's own name, looked up
' through the module's ResourceManager for resourceCulture. Callers read these properties instead
' of passing key strings around, so every key lives in one place. ResourceManager.GetString
' returns Nothing when no resource of that name exists in the culture or its fallbacks. A renamed
' entry therefore surfaces only at run time, never as a compile error.
Namespace My.Resources

    ''' <summary>
    ''' Resources the article manager reads that the generated resource module does not declare; their
    ''' values are in Resources.resx beside it.
    ''' </summary>
    Partial Friend Module Resources

        ''' <summary>
        ''' The key literal must match the entry name in Resources.resx exactly. Changing only the
        ''' property name leaves the lookup working; changing only the literal breaks it.
        ''' </summary>
        Friend ReadOnly Property CannotExportProtectedDb() As String
            Get
                ' When resourceCulture is Nothing, GetString uses the current UI culture and then
                ' falls back to the neutral resources.
                Return ResourceManager.GetString("CannotExportProtectedDb", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' CentralizedStorageNo and CentralizedStorageYes are two separate entries, each read on
        ''' its own.
        ''' </summary>
        Friend ReadOnly Property CentralizedStorageNo() As String
            Get
                Return ResourceManager.GetString("CentralizedStorageNo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CentralizedStorageYes() As String
            Get
                Return ResourceManager.GetString("CentralizedStorageYes", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' The ContextMenu_ entries are read one by one; none depends on another being present.
        ''' </summary>
        Friend ReadOnly Property ContextMenu_ColumnWidth() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ColumnWidth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_CutColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CutColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_DefaultColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_DefaultColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_InsertColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_MoveColumnLeft() As String
            Get
                Return ResourceManager.GetString("ContextMenu_MoveColumnLeft", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_MoveColumnRight() As String
            Get
                Return ResourceManager.GetString("ContextMenu_MoveColumnRight", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_PasteColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_RemoveColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RemoveColumns", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' Field_Qty and Field_Quantity are distinct keys that can hold different texts; neither
        ''' falls back to the other.
        ''' </summary>
        Friend ReadOnly Property Field_Qty() As String
            Get
                Return ResourceManager.GetString("Field_Qty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Quantity() As String
            Get
                Return ResourceManager.GetString("Field_Quantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("FORM_TEXT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Information() As String
            Get
                Return ResourceManager.GetString("General_Information", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Warning() As String
            Get
                Return ResourceManager.GetString("General_Warning", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' A missing entry makes this return Nothing, so callers that show it in a message box
        ''' should expect that case.
        ''' </summary>
        Friend ReadOnly Property MsgBoxDatabaseIsReadOnly() As String
            Get
                Return ResourceManager.GetString("MsgBoxDatabaseIsReadOnly", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
