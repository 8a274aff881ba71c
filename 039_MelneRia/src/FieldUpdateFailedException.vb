''' <summary>
''' Thrown by the minutes field manager of the user API (MinutesFieldAdmin.ApplyChanges) when the
''' field manager refuses the changes: the message of the field manager, the set of fields, the
''' field or time frame and the property the refusal is about.
''' </summary>
Public Class FieldUpdateFailedException
    Inherits System.Exception

    Public ReadOnly Property SetOfFields As SetOfFieldType
    Public ReadOnly Property Mnemonic As String
    Public ReadOnly Property PropertyName As String

    Public Sub New(message As String, source As SetOfFieldType, mnemonic As String, propertyName As String)
        MyBase.New(message)
        Me.SetOfFields = source
        Me.Mnemonic = mnemonic
        Me.PropertyName = propertyName
    End Sub

End Class
