#Region "ITaskCommentRow"

''' <summary>
''' Represents a commentary row in the <see cref="ITask"/>
''' </summary>
''' <remarks>
''' Read-Write for the property value except the two MultilanguageString objects <see cref="ITaskCommentRow.Description"/>
''' and <see cref="ITaskCommentRow.Unit"/>.
''' This latter objects are created one for all the <see cref="ITaskCommentRows"/> and remain the same
''' object while the property <see cref="ITaskCommentRows"/> persists. So these fields "Description" and "Unit" are 
''' accessible and can be modified in macros, but the changes will not persist because they are lost with 
''' the release of the <see cref="ITaskCommentRows"/>.
''' </remarks>
Public Interface ITaskCommentRow
    Property Item As String
    ''' <summary>
    ''' Description and Unit are shared objects that last as long as the ITaskCommentRows they
    ''' came from. Edits to them are lost when that list is released.
    ''' </summary>
    ReadOnly Property Description As MultilanguageString
    ReadOnly Property Unit As MultilanguageString
    ''' <summary>
    ''' Quantity is a String, not a number.
    ''' </summary>
    Property Quantity As String
    ReadOnly Property DescriptionFormatting As Fields.IWbsDescriptionFormatting
End Interface

#End Region

#Region "ITaskCommentRows"

''' <summary>
''' Represents the commentary rows of the <see cref="ITask"/>.
''' It is possible to add line by line, or to insert a line at a position.
''' </summary>
''' <remarks>
''' Line may be added from an excel workbook
''' </remarks>
Public Interface ITaskCommentRows
    Inherits IList(Of ITaskCommentRow)

    ''' <summary>
    ''' InsertNew places the new row at index, while AddNew appends it.
    ''' </summary>
    Function InsertNew(index As Integer) As ITaskCommentRow
    Function AddNew() As ITaskCommentRow
End Interface

#End Region
