' Read-only view over a KeyedCollection: it forwards key lookup, position lookup, IndexOf and
' Count to the wrapped collection and offers nothing that adds, removes or replaces items.
Imports System.Collections.ObjectModel

Namespace Collections
    Public Class ReadOnlyKeyedCollection(Of TKey, TItem)
        Private _keyedCollection As System.Collections.ObjectModel.KeyedCollection(Of TKey, TItem)

        ReadOnly Property Item(key As TKey) As TItem
            Get
                Return _keyedCollection(key)
            End Get
        End Property

        ReadOnly Property Count As Integer
            Get
                Return _keyedCollection.Count
            End Get
        End Property

        ReadOnly Property IndexOf(item As TItem) As Integer
            Get
                Return _keyedCollection.IndexOf(item)
            End Get
        End Property

        ''' <summary>
        ''' The default property, so view(i) reads by position while lookup by key needs Item(key).
        ''' </summary>
        Default ReadOnly Property ElementAt(index As Integer) As TItem
            Get
                Return _keyedCollection.ElementAt(index)
            End Get
        End Property

        Public Sub New(keyedCollection As System.Collections.ObjectModel.KeyedCollection(Of TKey, TItem))
            ' The collection is kept by reference, so changes made through it later show in this
            ' view.
            _keyedCollection = keyedCollection
        End Sub

    End Class
End Namespace
