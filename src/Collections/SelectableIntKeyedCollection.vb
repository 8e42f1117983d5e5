Imports System.Collections.ObjectModel
Namespace Collections
    ''' <summary>
    ''' Although keyed by Integer, the selection is a zero-based position, and -1 means nothing is
    ''' selected.
    ''' </summary>
    Public Class SelectableIntKeyedCollection(Of T As IKeyable(Of Integer))
        Inherits KeyedCollection(Of Integer, T)

        Private _selectedIndex As Integer = -1

#Region "Events"
        Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Properties"
        Public Overloads Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(ByVal value As Integer)

                ' The range is -1 to Count-1. For example, with 3 items the values -1, 0, 1 and 2
                ' pass and 3 throws.
                If value < -1 OrElse value > (Me.Count - 1) Then
                    Throw New ArgumentOutOfRangeException("Index value of " & value & " is not within the range of 0 to " & (Me.Count - 1).ToString() & ".")
                Else
                    'Adjust the index.
                    _selectedIndex = value
                    RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public Overloads Property SelectedItem As T
            Get
                If _selectedIndex = -1 Then
                    Return Nothing
                Else
                    ' ElementAt reads by position, which matches how the selection is stored.
                    Return Me.ElementAt(_selectedIndex)
                End If
            End Get
            Set(ByVal value As T)
                'Setting an item (somewhere in the list) causes the selected index
                'to be the index of the clicked object.
                If MyBase.Contains(value) Then
                    _selectedIndex = value.Key
                ElseIf value Is Nothing Then
                    SelectedIndex = -1 'Deselect

                Else
                    Throw New ArgumentException("The item was not found in the SelectableIntKeyedCollection(Of " & GetType(T).ToString() & "); it cannot be selected.")
                End If

                ' Both non-throwing branches end here. The stored value becomes the item's
                ' position, replacing anything written above, and SelectedIndexChanged is raised.
                SelectedIndex = IndexOf(value)
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Only removing the selected position clears the selection, and removing one before it moves
        ''' the selection down with its item. No event is raised for either.
        ''' </summary>
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            'Calls the base class's implementation of this method.
            MyBase.RemoveItem(index)
            'If this is the currently selected item we need to reposition
            'the selected index.
            If _selectedIndex = index Then _selectedIndex = -1
            If _selectedIndex > index Then _selectedIndex -= 1
        End Sub
#End Region

    End Class
End Namespace
