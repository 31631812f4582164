Imports System.Collections.ObjectModel

Namespace SPCore
	''' <summary>
	''' Provides a base class for a collection whose keys are embedded in the values.
	''' </summary>
	Public MustInherit Class KeyedCollectionEx(Of TKey, TItem)
		Inherits KeyedCollection(Of TKey, TItem)
		''' <summary>
		''' Initializes a new instance of the <see cref="KeyedCollectionEx(Of TKey, TItem)"/> class.
		''' </summary>
		Protected Sub New()
		End Sub

		''' <summary>
		''' Returns default value instead of throwing an exception.
		''' </summary>
		Public Function GetValueOrDefault(ByVal key As TKey) As TItem
			' A missing key returns the default of TItem instead of the indexer's
			' KeyNotFoundException. That default is Nothing for reference types and zero for
			' numeric ones.
			Return If(Contains(key), Me(key), Nothing)
		End Function

		''' <summary>
		''' Gets an <see cref="System.Collections.Generic.ICollection{T}"/> containing the keys of this instance.
		''' </summary>
		''' <returns>An <see cref="System.Collections.Generic.ICollection{T}"/> containing the keys of the this instance.</returns>
		Public ReadOnly Property Keys() As ICollection(Of TKey)
			Get
                ' The base keeps no lookup dictionary until one is created, so keys are then built
                ' from the items. That fallback is a snapshot, not a live view like
                ' Dictionary.Keys.
                Return If(Dictionary IsNot Nothing, Dictionary.Keys, New Collection(Of TKey)(Me.[Select](AddressOf GetKeyForItem).ToArray()))

			End Get
		End Property
	End Class
End Namespace
