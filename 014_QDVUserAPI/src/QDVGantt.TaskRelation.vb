' Holds one dependency between Gantt tasks: the related task's ID, a relation type, a relation
' mode and a delay in days. Type and mode are stored once, in the private properties that
' implement IGanttTaskRelation, and the public legacy-enum properties convert to and from them
' with Converter.ConvertEnumByName, so both views always read the same stored value.
Imports QDVEnumeration
Imports QDVDataStructures.ProjectWBS
Imports Ixdaza.UserApi

Partial Public Class QDVGantt : Implements ILegacyQdvGantt, Ixdaza.UserApi.IGantt

    <Obsolete("Use Qdv.UserApi.IGanttTaskRelation instead.")>
    Public Class TaskRelation : Implements IGanttTaskRelation
        Private _IDOfRelatedTask As String

        Public Property RelatedTaskID As String Implements IGanttTaskRelation.RelatedTaskID
            Get
                Return _IDOfRelatedTask
            End Get
            Set(ByVal Value As String)
                _IDOfRelatedTask = Value
            End Set
        End Property

        ''' <summary>
        ''' Has no field of its own: every get and set goes through RelationType2, just as
        ''' RelationMode goes through RelationMode2.
        ''' </summary>
        Public property RelationType As QDVGantt.RelationType
            Get
                return Converter.ConvertEnumByName(Of QDVGantt.RelationType)(me.RelationType2)
            End Get
            Set(ByVal Value As QDVGantt.RelationType)
                Me.RelationType2 = Converter.ConvertEnumByName(Of GanttTaskRelationType)(Value)
            End Set
        End Property

        Public property RelationMode As QDVGantt.RelationMode
            Get
                return Converter.ConvertEnumByName(Of QDVGantt.RelationMode)(me.RelationMode2)
            End Get
            Set(ByVal Value As QDVGantt.RelationMode)
                Me.RelationMode2 = Converter.ConvertEnumByName(Of GanttTaskRelationMode)(Value)
            End Set
        End Property

        Private Property RelationType2 As GanttTaskRelationType Implements IGanttTaskRelation.RelationType
        Private Property RelationMode2 As GanttTaskRelationMode Implements IGanttTaskRelation.RelationMode

        Public Property DelayDays As Double

        ''' <summary>
        ''' Assigning Nothing to the enum-typed properties gives them their default zero value; the
        ''' ID starts empty and the delay at zero.
        ''' </summary>
        Public Sub New()
            RelatedTaskID = ""
            Me.RelationMode2 = Nothing
            Me.RelationType2 = Nothing
            DelayDays = 0#
        End Sub

    End Class
End Class
