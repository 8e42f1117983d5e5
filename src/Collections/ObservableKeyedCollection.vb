Imports System.Collections.Specialized
Imports System.Collections.ObjectModel

Namespace Collections
    ''' <summary>
    ''' Keyed collection that reports inserts, removals, replacements and clears through its own
    ''' item events and through INotifyCollectionChanged for bound views.
    ''' </summary>
    <Serializable()> Public Class ObservableKeyedCollection(Of TKey, TItem As IKeyable(Of TKey))
        Inherits KeyedCollection(Of TKey, TItem)
        Implements INotifyCollectionChanged

        Public Sub New()

        End Sub

        'Specify that an event observing the collections changes should be raised.
        Private Event Changed As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged
        'Notifies when an item has been inserted.
        Event ItemInserted(ByVal sender As Object, ByVal e As ObservableCollectionEventArgs(Of TItem))
        'Notifies when an item has been removed.
        Event ItemRemoved(ByVal sender As Object, ByVal e As ObservableCollectionEventArgs(Of TItem))
        'Notifies when an item has been changed (value only).
        Event ItemChanged(ByVal sender As Object, ByVal e As ObservableCollectionEventArgs(Of TItem))

        ''' <summary>
        ''' AddRange the specified collection of items.
        ''' </summary>
        ''' <param name="items">The items to add.</param>
        Public Sub AddRange(ByVal items As IEnumerable(Of TItem))
            ' Items are added one at a time, so each raises its own events. A duplicate key throws
            ' partway through, and items added before it stay.
            For Each item As TItem In items
                Me.Add(item)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As TItem)
            'Calls the base class's implementation of this method.
            MyBase.InsertItem(index, item)
            ' Events fire after the base insert, so handlers already see the item at index.
            RaiseEvent ItemInserted(Me, New ObservableCollectionEventArgs(Of TItem)(item, index))
            RaiseEvent Changed(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item, index))
        End Sub

        ''' <summary>
        ''' The removed item is captured before removal, because afterwards index points at the next
        ''' item or past the end.
        ''' </summary>
        Protected Overrides Sub RemoveItem(index As Integer)
            'Get the item before actually removing it.
            Dim removedItem As TItem = Me.ElementAt(index)
            'Calls the base class's implementation of this method.
            MyBase.RemoveItem(index)
            'Raiese event(s).
            RaiseEvent ItemRemoved(Me, New ObservableCollectionEventArgs(Of TItem)(removedItem, index))
            RaiseEvent Changed(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, removedItem, index))
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As TItem)
            'Get new and old item.
            Dim orig As New List(Of TItem)
            Dim update As New List(Of TItem)
            orig.Add(Me.Items(index))
            update.Add(item)

            'Calls the base class's implementation of this method.
            MyBase.SetItem(index, item)
            RaiseEvent ItemChanged(Me, New ObservableCollectionEventArgs(Of TItem)(item, index))
            ' Replace is reported with one-element lists, new item first and old item second.
            ' ItemChanged carries only the new item.
            RaiseEvent Changed(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, update, orig))
        End Sub

        ''' <summary>
        ''' Clearing raises only a Reset notice. No ItemRemoved is sent for each item.
        ''' </summary>
        Protected Overrides Sub ClearItems()
            'Calls the base class's implementation of this method.
            MyBase.ClearItems()
            'Raise the collection changed event(s).
            RaiseEvent Changed(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        End Sub

    End Class
End Namespace
