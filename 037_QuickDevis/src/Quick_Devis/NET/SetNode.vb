' A tree node with a line number and a depth, where a node counts as a header exactly when it has
' child nodes.
Namespace Quick_Devis.NET
''' ----------------------------------------------------------------------------------------------------
''' <summary>
''' SetNode definition
''' </summary>
''' ----------------------------------------------------------------------------------------------------
Friend Class SetNode
	Public LineNumber As Integer
	Public SetDepth As Integer
	Public ReadOnly Property IsHeader As Boolean
		Get
			' Nodes starts as an empty list, so a new node is a leaf until children are added.
			Return Nodes.Count > 0
		End Get
	End Property
	Public Nodes As New List(Of SetNode)
End Class
End Namespace
