' Pairs an event name with the code-generation descriptor of its target; the constructor sets
' both, and both stay writable afterwards.
Namespace CodeAnalysis
Class EventInfo
    Sub New(eventName As String, eventTarget As QDV_Editor.CodeGeneration.EventTargetDescriptor)
        Me.EventName = eventName
        Me.EventTarget = eventTarget
    End Sub
    Public Property EventTarget As QDV_Editor.CodeGeneration.EventTargetDescriptor
    Public Property EventName As String
End Class
End Namespace
