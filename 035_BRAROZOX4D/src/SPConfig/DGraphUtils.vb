Imports Zendelor.LibDGraph2.Interop

Namespace SPConfig
	Public Class DGraphUtils
		''' <summary>
		''' Reads the first child of the given type. Returns True even when that child has no value.
		''' With no such child it throws if mustExist is set, and otherwise sets value to
		''' DefaultValue and returns False.
		''' </summary>
		Public Shared Function GetSingleStringValue(ByVal node As DNode, ByVal elementName As String, ByRef value As String, Optional ByVal mustExist As Boolean = False, _
			Optional ByVal DefaultValue As String = "") As Boolean
			Dim nodes As DNodeCollection = node.GetChildrenOfType(elementName)
			If nodes.Count < 1 Then
				If mustExist Then
					Throw New System.Exception("Element '" & elementName & "' mssing under node '" & node.Type & "'")
				Else
					value = DefaultValue
					Return False
				End If
			End If

			' Only the first matching child is read, and any duplicates are ignored.
			Dim elem As DNode = CType(nodes(0), DNode)

			If elem.Value Is Nothing Then
				'Will ensure we call the 3rd variant of .set_Attribute
				value = ""
			Else
				value = CType(elem.Value, System.String)
			End If

			Return True
		End Function

		''' <summary>
		''' Uses the same lookup as GetSingleStringValue. Returns Nothing only when no child matches
		''' and mustExist is False.
		''' </summary>
		Public Shared Function GetSingleNode(ByVal node As DNode, ByVal elementName As String, Optional ByVal mustExist As Boolean = False) As DNode
			Dim nodes As DNodeCollection = node.GetChildrenOfType(elementName)
			If nodes.Count < 1 Then
				If mustExist Then
					Throw New System.Exception("Element '" & elementName & "' mssing under node '" & node.Type & "'")
				Else
					Return Nothing
				End If
			End If

			Dim elem As DNode = CType(nodes(0), DNode)

			Return elem
		End Function

		'Fix to columns layout of sub-graphs
		Public Shared Function GetSubGraph(ByVal subNode As DNode) As DGraph
			'Assumes one level of child, transforms the graph to have the child as root
			'and returns the result

			' Get the child node
			subNode = CType(subNode.Children(0), DNode)
			'subNode has one level of child, so build a graph containing all elements
			Dim graph As DGraph = subNode.CloneSubGraph()
			'now get the child of the child, i.e. the <page1>, <page2>... tags directly under
			'<column1> node
			Dim trimmedSubNode As DNode = CType(CType(graph.Root, DNode).Children(0), DNode)


			' Reaching this point requires subNode and its first child to each have at least one
			' child, because Children(0) above is indexed without a check.
			Dim listOfChildren As New System.Collections.Generic.List(Of DNode)()
			' copied because we can't enumerate collection of children while remove
			' this is a different collection from the children of the graph's root.
			For Each child As DNode In trimmedSubNode.Children
				listOfChildren.Add(child)
			Next

			For Each child As DNode In listOfChildren
				' Lifts each page node from under the column node so it hangs directly under the
				' new root.
				graph.TransferNode(child, graph.Root, - 1)
			Next

			' now for the Atributes...
			'Save attributes of Root
			Dim attributeValue As Object = New Object()
			Dim attributeName As Object = New Object()
			' Each value is cast to String, so every copied attribute is stored on the root as a
			' string.
			For lCounter As Integer = 0 To trimmedSubNode.AttributeCount - 1
				trimmedSubNode.GetAttributeByIndex(lCounter, attributeName, attributeValue)
				graph.Root.Attribute(CType(attributeName, String)) = CType(attributeValue, String)
			Next
			' note that if the target column shall not include these attributes, they will be re-added to the graph's root
			' here, which must be accounted for.

			'Now delete the child (<column1> node), otherwise the attributes
			'from trimmedSubNode will get stored on <column1> node afterwards
			trimmedSubNode.RemoveFromGraph(True)

			' The column node has been removed, so the root now holds its page nodes and
			' attributes.
			Return graph
		End Function
	End Class
End Namespace
