' Snapshot of a designer component's site name, its runtime type and whether it is the designer
' root, with ordering by name.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace CodeGeneration
Friend Class EventTargetDescriptor
    Implements IComparable(Of EventTargetDescriptor)

    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As Type
    Public ReadOnly Property IsRootComponent As Boolean
    Public Property Tag As Object

    ''' <summary>
    ''' The component must be sited, because Site is read for both the name and the container. It
    ''' counts as root only when the container is an IDesignerHost whose RootComponent is this exact
    ''' instance.
    ''' </summary>
    Public Sub New(component As System.ComponentModel.IComponent)
        IsRootComponent = False
        If component Is Nothing Then Throw New ArgumentNullException("component")
        Name = component.Site.Name
        Type = component.GetType()
        IsRootComponent = False
        Dim host As IDesignerHost = TryCast(component.Site.Container, IDesignerHost)
        If host IsNot Nothing AndAlso host.RootComponent Is component Then
            IsRootComponent = True
        End If
    End Sub

    Public Sub New(name As String, type As Type, isRootComponent As Boolean)
        Me.IsRootComponent = False
        Me.Name = name
        Me.Type = type
        Me.IsRootComponent = isRootComponent
    End Sub

    ''' <summary>
    ''' Orders by Name using String.Compare's culture-sensitive comparison, where a Nothing name
    ''' sorts first. other must not be Nothing, since its Name is read directly.
    ''' </summary>
    Public Function CompareTo(other As EventTargetDescriptor) As Integer Implements IComparable(Of EventTargetDescriptor).CompareTo
        Return String.Compare(Name, other.Name)
    End Function

End Class
End Namespace
