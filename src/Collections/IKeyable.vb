Namespace Collections

    ''' <summary>
    ''' An item that carries its own key, as the keyed collections look it up.
    ''' </summary>
    Public Interface IKeyable(Of TKey)

        ''' <summary>
        ''' Gets the item's key.
        ''' </summary>
        ReadOnly Property Key As TKey

        ''' <summary>
        ''' Raised by the item before its key changes, with the new key in e.NewKey, so that a
        ''' KeyedCollection holding it can move its lookup.
        ''' </summary>
        Event KeyChanging(ByVal sender As Object, ByVal e As KeyChangingEventArgs(Of TKey))

    End Interface

End Namespace
