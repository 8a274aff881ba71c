#Region "User API IColumnMapping"

''' <summary>
''' Informaion about a specific field
''' It may represent a particular column in a Boquet or Nomenclatures sheet or any other same type of collection
''' </summary>
''' <remarks>
''' Overall information about the field
''' </remarks>
Public Interface IColumnMapping
    ''' <summary>
    ''' Specifies if this column is included for reading or not, or it's included for import or not
    ''' </summary>
    ''' <value>Boolean value specifying whether the column is included for reading</value>
    ''' <returns>Boolean value specifying whether the column is included for reading</returns>
    Property IncludedForReading() As Boolean

    ''' <summary>
    ''' The string displayed for this column, possibly with a unit symbol
    ''' </summary>
    ''' <returns>A string containing the display name</returns>
    ReadOnly Property DisplayName() As String

    ''' <summary>
    ''' The mnemonic string for the column
    ''' </summary>
    ''' <returns>A string containing the mnemonic</returns>
    ReadOnly Property Mnemonic() As String

    ''' <summary>
    ''' Specifies the column type
    ''' </summary>
    ''' <returns>A TypeOfField containing the type of field</returns>
    ReadOnly Property FieldType() As TypeOfField

    ''' <summary>
    ''' Specifies the position (1-based) of the column within expanded column mappings configs
    ''' </summary>
    ''' <returns>An integer, always > 0</returns>
    ReadOnly Property PositionInExpanded() As Integer

    ''' <summary>
    ''' Returns the category of the column
    ''' </summary>
    ''' <returns>The category as a value of ColumnCategory</returns>
    ReadOnly Property Category() As ColumnCategory
End Interface

#End Region
