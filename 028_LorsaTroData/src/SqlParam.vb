' Describes one column parameter; TableAdapter.AddParameters reads only Name, Type and Size, and
' ToString gives for example "Qty (Int32)".
Imports System.Data

Public Class SqlParam
    Public Name As String
    Public Type As DbType
    Public Data_type As String
    Public Size As Integer
    Public DefaultValue As Object
    Public IsNullable As Boolean

    Public Sub New(name As String, type As DbType, data_type As String, size As Integer, defaultValue As Object, isNullable As Boolean)
        Me.Name = name
        Me.Type = type
        Me.Data_type = data_type
        Me.Size = size
        Me.DefaultValue = defaultValue
        Me.IsNullable = isNullable
    End Sub

    Public Overrides Function ToString() As String
        Return Name + " (" + Type.ToString() + ")"
    End Function
End Class
