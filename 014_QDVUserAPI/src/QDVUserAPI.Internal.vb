Imports System.ComponentModel
Imports Ixdaza.UserApi

''' <summary>
''' Implements the ICallingContext interface.
''' </summary>
<EditorBrowsable(EditorBrowsableState.Never)>
Public Class CallingContext
    Implements ICommonCallingContext, ICallingContext, IManagementDbCallingContext, IEstimateCallingContext

    ''' <summary>
    ''' Creates a new object instance
    ''' </summary>
    ''' <param name="qdvManager"></param>
    Friend Sub New(qdvManager As QdvManager)
        ' The user is captured once, when the context is created, not when the macro reads it.
        Me.CallingUserID = GetUserId()
        Me._QdvManager = qdvManager
        Me.ManagementDbInfo = New ManagementDbContextInfo(-1, Nothing, Nothing, -1, -1)  ' sets the context to default, so no demands are made to the management database
    End Sub

    ''' <summary>
    ''' Returns an empty string instead of throwing if the Windows identity can't be read.
    ''' </summary>
    Private Function GetUserId() As String
        Dim retVal As String
        Try
            retVal = System.Security.Principal.WindowsIdentity.GetCurrent().Name
        Catch ex As Exception
            retVal = ""
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Provides access to the internal QdvManager class
    ''' </summary>
    ''' <returns></returns>
    Friend Property QdvManager As QdvManager = Nothing Implements ICommonCallingContext.IxdazaManager

    ''' <summary>
    ''' Identifies the context of the callee at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingTabPage As QDAPI.CallingTabPage = Nothing Implements ICallingContext.CallingTabPage

    ''' <summary>
    ''' Identifies the current WBS entry at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextWBS As New QDAPI.ContextWBS Implements ICallingContext.CallingContextWBS

    ''' <summary>
    ''' Identifies the minutes at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextMinutes As New QDAPI.ContextMinutes Implements ICallingContext.CallingContextMinutes

    ''' <summary>
    ''' Identifies the current BoQ entry at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextBOQ As New QDAPI.ContextBOQ Implements ICallingContext.CallingContextBOQ

    ''' <summary>
    ''' Identifies the current nomenclatures entry at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextNomenclatures As New QDAPI.ContextNomenclatures Implements ICallingContext.CallingContextNomenclatures

    ''' <summary>
    ''' Identifies the current planner entry at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextPlanner As New QDAPI.ContextPlanner Implements ICallingContext.CallingContextPlanner

    ''' <summary>
    ''' Identifies the entry selected in the Overhead/Risk page at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextOverhead As New QDAPI.ContextOverhead Implements ICallingContext.CallingContextOverhead

    ''' <summary>
    ''' Identifies the entry selected in the Report Generator page at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextReportGenerator As New QDAPI.ContextReportGenerator Implements ICallingContext.CallingContextReportGenerator

    ''' <summary>
    ''' Identifies an entry selected in the info/set page at the time of calling.
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextSetInfo As New QDAPI.ContextSetInfo Implements ICallingContext.CallingContextSetInfo

    ''' <summary>
    ''' Identifies the state of the calling context
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingContextAnalyticReporting As New Ixdaza.UserApi.ContextAnalyticReporting Implements ICallingContext.CallingContextAnalyticReporting

    ''' <summary>
    ''' Defines the information from where a macro is launched from Management Context. Such a macro is not applied to
    ''' a certain estimate but to a collection of estimates.
    ''' </summary>
    ''' <returns></returns>
    Public Property ManagementDbInfo As ManagementDbContextInfo Implements IEstimateCallingContext.ManagementDbInfo, IManagementDbCallingContext.ManagementDbInfo

    ''' <summary>
    ''' Identifies the event that the calling context is generating
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingEventName As String Implements IEstimateCallingContext.CallingEventName

    ''' <summary>
    ''' Set to true of an event can be canceled
    ''' </summary>
    ''' <returns></returns>
    Public Property MustCancel As Boolean Implements IEstimateCallingContext.MustCancel

    ''' <summary>
    ''' Identifies the set of information that is currently selected
    ''' </summary>
    ''' <returns></returns>
    Public Property UserDefinedObject As Object Implements IEstimateCallingContext.UserDefinedObject

    ''' <summary>
    ''' Identifies the macro that is playing with/against this estimate set
    ''' </summary>
    ''' <returns></returns>
    Public Property IsForeignMacro As Boolean Implements IEstimateCallingContext.IsForeignMacro

    ''' <summary>
    ''' Identifies the current presentation mode if in edit mode
    ''' </summary>
    ''' <returns></returns>
    Public Property EditModeActive As Boolean Implements ICommonCallingContext.EditModeActive

    ''' <summary>
    ''' Identifies whether the context is part of an event launched macro
    ''' </summary>
    ''' <returns></returns>
    Public Property IsFromEventMacro As Boolean Implements ICommonCallingContext.IsFromEventMacro

    ''' <summary>
    ''' Identifies the user that is currently logged on
    ''' </summary>
    ''' <returns></returns>
    Public Property CallingUserID As String Implements ICommonCallingContext.CallingUserID

    ''' <summary>
    ''' Provides access to the macro execution context for toolbar/ribbon callin gmacros
    ''' </summary>
    ''' <returns></returns>
    Public Property ActiveEstimateContext As IEstimateCallingContext = Nothing Implements ICallingContext.ActiveEstimateContext

    ''' <summary>
    ''' Defines the outputting estimate for this macro
    ''' </summary>
    ''' <returns></returns>
    Public Property Estimate As IEstimate = Nothing Implements IEstimateCallingContext.Estimate
End Class


''' <summary>
''' Maintains the task comments in the BoQ items
''' </summary>
Friend Class TaskCommentRows
    Inherits List(Of ITaskCommentRow)
    Implements ITaskCommentRows

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New()
        Init()
    End Sub  ' New


    ''' <summary>
    ''' Adds a new row at the specified position to the list
    ''' </summary>
    ''' <param name="index">Identifies the location of the new row</param>
    ''' <returns>The newly added row</returns>
    Public Function InsertNew(index As Integer) As ITaskCommentRow Implements ITaskCommentRows.InsertNew
        Dim retVal = New TaskCommentRow
        Dim tSource As ITaskCommentRow
        ' The new row takes its formatting from the row just above the insert position, or
        ' from the current first row when inserting at 0. For example, index 3 copies row 2
        ' and pushes the old row 3 to position 4. Valid indexes are 0 to Count, and index
        ' Count appends.
        If index > 0 Then
            tSource = Me.Item(index - 1)
        Else
            tSource = Me.Item(0)
        End If
        ' Formatting is copied before the insert, so index - 1 still points at the intended
        ' row.
        tSource.DescriptionFormatting.CopyTo(retVal.DescriptionFormatting)
        Me.Insert(index, retVal)
        Return retVal
    End Function  ' InsertNew

    ''' <summary>
    ''' Adds a new row at the last position
    ''' </summary>
    ''' <returns></returns>
    Public Function AddNew() As ITaskCommentRow Implements ITaskCommentRows.AddNew
        Dim retVal = New TaskCommentRow
        ' Last works here only because the list is kept non-empty.
        Me.Last.DescriptionFormatting.CopyTo(retVal.DescriptionFormatting)
        MyBase.Add(retVal)
        Return retVal
    End Function  ' AddNew


    ''' <summary>
    ''' Removes the first occurrence of the given row from the list. Is ignored, if only one entry remains in the list
    ''' </summary>
    ''' <param name="item">The row to remove</param>
    ''' <returns>True if successfully removed. False otherwise.</returns>
    Public Overloads Function Remove(item As ITaskCommentRow) As Boolean Implements ITaskCommentRows.Remove
        Dim retVal As Boolean
        ' With a single row this returns False even if item is that row.
        If Me.Count = 1 Then
            retVal = False
        Else
            retVal = MyBase.Remove(item)
        End If
        Return retVal
    End Function  ' Remove


    ''' <summary>
    ''' Removes a list entry with given index. Is ignored, if only one entry remains in the list
    ''' </summary>
    ''' <param name="index">The index to delete</param>
    Public Overloads Sub RemoveAt(index As Integer) Implements ITaskCommentRows.RemoveAt
        ' Removing the only row is silently ignored. Otherwise an out-of-range index still
        ' throws from the base list.
        If Me.Count <> 1 Then
            MyBase.RemoveAt(index)
        End If
    End Sub  ' RemoveAt()


    ''' <summary>
    ''' Clears the task comment list and re-adds an instance of a TaskCommentRow, so that the collection is never empty
    ''' </summary>
    Public Overloads Sub Clear() Implements ITaskCommentRows.Clear
        ' Clear resets the list to one default row instead of leaving it empty.
        Init()
    End Sub  ' Clear


    ''' <summary>
    ''' Empties the task comments and adds the first instance
    ''' </summary>
    Private Sub Init()
        ' MyBase.Clear is required here: Me.Clear calls Init and would recurse without end.
        MyBase.Clear()
        Dim tRow = New TaskCommentRow
        MyBase.Add(tRow)
    End Sub  ' Init


    ''' <summary>
    ''' Fills this object with data read from the BoQTaskImage array 
    ''' </summary>
    ''' <param name="srcInfo">Identifies the buffer to load</param>
    Friend Sub LoadFromBoQTaskImage(srcInfo As Ixdaza.CommonApi.BlobManagement.BoQTaskImage)
        ' Uses MyBase.Clear so no default row is added. The row count afterwards equals the
        ' buffer length, or one default row when the buffer is empty.
        MyBase.Clear()

        For index = 0 To srcInfo.BoQTaskBuffer.Length - 1
            Dim tRow = New TaskCommentRow
            tRow.LoadFromBoQTaskImage(srcInfo.BoQTaskBuffer(index))
            MyBase.Add(tRow)
        Next
        If Me.Count = 0 Then
            Init()
        End If
    End Sub  ' LoadFromBoQTaskImage()

    ''' <summary>
    ''' Converts the contents of the given enumberable into a binary format
    ''' </summary>
    ''' <param name="taskRows">The collection to convert</param>
    ''' <returns>The converted buffer as binary array of BoQTaskImage type</returns>
    Friend Shared Function ConvertToBoQTaskImage(taskRows As ITaskCommentRows) As Ixdaza.CommonApi.BlobManagement.BoQTaskImage
        ' Shared and typed on the interface, so any ITaskCommentRows can be converted, not
        ' only this class.
        Dim retVal As Ixdaza.CommonApi.BlobManagement.BoQTaskImage = New Ixdaza.CommonApi.BlobManagement.BoQTaskImage
        ' The buffer is sized before filling. For 3 rows, slots 0 to 2 are written in list
        ' order.
        retVal.SetSize(taskRows.Count)

        For index = 0 To taskRows.Count - 1
            retVal.BoQTaskBuffer(index) = TaskCommentRow.ConvertToBoQTaskImage(taskRows(index))
        Next
        Return retVal
    End Function  ' ConvertToBoQTaskImage()
End Class
