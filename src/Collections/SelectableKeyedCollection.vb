' Keeps a selection in a KeyedCollection by key rather than by position, so inserts and removals
' at other positions do not shift it. The SelectedIndex and SelectedItem setters set the key and
' the flag together, and ClearSelected resets both. The item getter checks the flag first and then
' looks the item up by the stored key. Only the SelectedIndex setter raises SelectedIndexChanged.
Imports System.Collections.ObjectModel

Namespace Collections
    Public Class SelectableKeyedCollection(Of TKey, TItem As IKeyable(Of TKey))
        Inherits KeyedCollection(Of TKey, TItem)

        Private _selectedKey As TKey
        ''' <summary>
        ''' Whether a key is selected; a value-type key is never Nothing, so it cannot tell.
        ''' </summary>
        Private _isSelected As Boolean

        Public Sub New()

        End Sub

#Region "Events"
        Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Properties"
        ''' <summary>
        ''' Takes and returns a key, not a position; with nothing selected the getter returns the
        ''' key type's default value.
        ''' </summary>
        Public Property SelectedIndex As TKey
            Get
                Return _selectedKey
            End Get
            Set(ByVal value As TKey)
                ' Contains here checks keys; an unknown key throws and leaves the current
                ' selection as it was.
                If Not Contains(value) Then
                    Throw New KeyNotFoundException("Key value of " & value.ToString() & " was not found in the collection. If you want to set the index to null, call the ClearSelected method.")
                Else
                    _selectedKey = value
                    _isSelected = True
                    RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public Property SelectedItem As TItem
            Get
                If Not _isSelected Then
                    Return Nothing
                Else
                    Return Me(_selectedKey)
                End If
            End Get
            Set(ByVal value As TItem)
                ' Contains here takes the item, and the stored key is read from the item's own
                ' Key; unlike the SelectedIndex setter, this path raises no event.
                If Contains(value) Then
                    _selectedKey = value.Key
                    _isSelected = True
                ElseIf value Is Nothing Then
                    'Deselect
                    ClearSelected()
                Else
                    Throw New ArgumentException("The item was not found in the SelectableKeyedCollection(Of " & GetType(TKey).ToString() & ", " & GetType(TItem).ToString() & "); it cannot be selected.")
                End If
            End Set
        End Property
#End Region

#Region "Methods"
        Public Sub ClearSelected()
            'Deselect; set to nothing
            _selectedKey = Nothing
            _isSelected = False
        End Sub
#End Region
    End Class
End Namespace
