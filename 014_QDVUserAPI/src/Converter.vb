Imports QDAPI
Imports Ixdaza.UserApi
Imports QDVUserAPI.QDVAPIFunctions

Module Converter
    ''' <summary>
    ''' Convert an enumeration to another one (only the name is considered).
    ''' </summary>
    ''' <typeparam name="TEnum">The type of the result enumeration.</typeparam>
    ''' <param name="sourceEnum">The source enumeration to convert into desired type.</param>
    ''' <returns>The enumeration of specified type.</returns>
    ''' <remarks></remarks>
    Public Function ConvertEnumByName(Of TEnum)(ByVal sourceEnum As System.Enum) As TEnum
        ' Matching is by name and ignores case. It throws when the target has no member of that
        ' name. A source value with no name becomes its number text, which Parse accepts as a
        ' value.
        Return DirectCast(System.Enum.Parse(GetType(TEnum), sourceEnum.ToString, True), TEnum)
    End Function

    ''' <summary>
    ''' Convert an enumeration to another one (the value is considered).
    ''' </summary>
    ''' <typeparam name="TEnum">The type of the result enumeration.</typeparam>
    ''' <param name="sourceEnum">The source enumeration to convert into desired type.</param>
    ''' <returns>The enumeration of specified type.</returns>
    ''' <remarks></remarks>
    Public Function ConvertEnumByValue(Of TEnum)(ByVal sourceEnum As System.Enum) As TEnum
        ' Only the numeric value is carried over and names are ignored. A source value of 2
        ' becomes whichever target member has the value 2.
        Return Convert.ChangeType(sourceEnum, System.Enum.GetUnderlyingType(sourceEnum.GetType))
    End Function

    ''' <summary>
    ''' Copies each task into a new object in the same order. An empty task list gives an empty
    ''' GanttImage.
    ''' </summary>
    Public Function ConvertGanttTasksAssignationIntoGanttImage(ByVal Assignation As GanttTasksAssignation) As GanttImage
        Dim result As New GanttImage

        For Each assignImg As GanttTasksAssignation.GanttTaskAssignationImage In Assignation.Tasks
            Dim img As New GanttImage.GanttImg
            img.Key = assignImg.Key
            img.Percent = assignImg.Percent
            img.TaskID = assignImg.TaskID
            result.Tasks.Add(img)
        Next

        Return result
    End Function

    ''' <summary>
    ''' The reverse copy of the function above. Order is preserved, and no instances are shared with
    ''' the source.
    ''' </summary>
    Public Function ConvertGanttImageIntoGanttTasksAssignation(ByVal Assignation As GanttImage) As IGanttTasksAssignation
        Dim result As New GanttTasksAssignationImpl

        For Each assignImg As GanttImage.GanttImg In Assignation.Tasks
            Dim img As New GanttTaskAssignationImageImpl
            img.Key = assignImg.Key
            img.Percent = assignImg.Percent
            img.TaskID = assignImg.TaskID
            result.Tasks.Add(img)
        Next

        Return result
    End Function

End Module
