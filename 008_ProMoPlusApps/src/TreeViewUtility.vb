''' <summary>
''' Splits a "treeID;parentID" key into two integers and sets both to -1 when the key does not have
''' exactly two parts; IDs below 1 count as internal tree items.
''' </summary>
Public Class TreeViewUtility
    Public Shared Sub GetTreeIDandParentID(ByVal treeKey As String, ByRef treeID As Integer, ByRef parentID As Integer)
        Dim keyParts As String() = treeKey.Split(";"c)
        If keyParts.Length = 2 Then
            treeID = CInt(keyParts(0))
            parentID = CInt(keyParts(1))
        Else
            treeID = -1
            parentID = -1
        End If
    End Sub

    Public Shared Function IsInternalTreeItem(ByVal itemID As Integer) As Boolean
        Return itemID < 1
    End Function
End Class
