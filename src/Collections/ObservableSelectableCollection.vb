Namespace Collections
    ''' <summary>
    ''' Observable collection with one selected position, where -1 means none. Each selection change
    ''' raises SelectedIndexChanged carrying the newly selected item.
    ''' </summary>
    Public Class ObservableSelectableCollection(Of T)
        Inherits ObservableCollection(Of T)

        Private _selectedIndex As Integer = -1

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal list As IList(Of T))
            MyBase.New(list)
        End Sub

#Region "Events"
        Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As ObservableCollectionEventArgs(Of T))
#End Region

#Region "Properties"
        ''' <summary>
        ''' Gets or sets the selected index of the currently selected item.
        ''' </summary>
        ''' <exception cref="System.ArgumentOutOfRangeException">
        ''' </exception>
        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(ByVal value As Integer)
                'Check the new index, store it
                'then raise the change event.
                If value < -1 OrElse value > (Me.Count - 1) Then
                    ' The range is -1 to Count-1, so an empty collection accepts only -1. The
                    ' event fires only after the new value is stored, so SelectedItem is already
                    ' current.
                    Throw New ArgumentOutOfRangeException("Index value of " & value & " is not within the range of 0 to " & (Me.Count - 1).ToString() & ".")
                Else
                    'Adjust the index.
                    _selectedIndex = value

                    'Raise the change event.
                    RaiseEvent SelectedIndexChanged(Me, New ObservableCollectionEventArgs(Of T)(Me.SelectedItem, value))

                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the reference to the currently selected item.
        ''' </summary>
        ''' <exception cref="ArgumentException"></exception>
        Public Property SelectedItem As T
            Get
                If _selectedIndex = -1 Then
                    Return Nothing
                Else
                    Return Me.ElementAt(_selectedIndex)
                End If
            End Get
            Set(ByVal value As T)
                'Setting an item (somewhere in the list) causes the selected index
                'to be the index of the clicked object.
                If MyBase.Contains(value) Then
                    ' IndexOf returns the first equal item, so when items are duplicated the
                    ' earliest one is selected.
                    Me.SelectedIndex = Me.IndexOf(value)
                ElseIf value Is Nothing Then
                    Me.SelectedIndex = -1 'Deselect

                Else
                    Throw New ArgumentException("The item was not found in the SelectableCollection(Of " & GetType(T).ToString() & "); it cannot be selected.")
                End If
            End Set
        End Property
#End Region

#Region "Methods"

        ''' <summary>
        ''' AddRange the specified array of items.
        ''' </summary>
        ''' <param name="items">The items to add.</param>
        Public Overridable Sub AddRange(ByVal ParamArray items() As T)
            For i As Integer = 0 To items.Length - 1
                Me.Add(items(i))
            Next
        End Sub

        ''' <summary>
        ''' Creates a deep copy of the object.
        ''' </summary>
        Public Overrides Function Clone() As ObservableCollection(Of T)
            'Define new cloned object.
            Dim cloned As New ObservableSelectableCollection(Of T)
            'Copy the values.
            cloned._selectedIndex = Me._selectedIndex

            'Clone() over the items, adding them to the cloned
            'object.
            Dim subObj As Object, subObjCloneable As ICloneable

            'Decide if we want to use Clone() to clone each item,
            'or copy the value over deriectly.
            If GetType(T).IsValueType Then
                ' The selected position is copied without raising an event. It stays in range
                ' because the clone receives the same number of items. Value-type items are copied
                ' by the Add itself.
                For Each subObj In Me
                    cloned.Add(subObj)
                Next
            Else
                'If the type is a reference type then use Clone()
                'to get the new value.
                For Each subObjCloneable In Me
                    ' Reference items must implement ICloneable, or the loop's cast throws. A
                    ' Nothing item fails on Clone.
                    cloned.Add(subObjCloneable.Clone())
                Next
            End If

            'Return the cloned version of the object.
            Return cloned
        End Function

        ''' <summary>
        ''' Base removal runs first, so removal notices fire before the selection changes. Resetting
        ''' or shifting goes through SelectedIndex, which raises SelectedIndexChanged; -1 is always in
        ''' range, and so is a shifted index after the removal.
        ''' </summary>
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            'Calls the base class's implementation of this method.
            MyBase.RemoveItem(index)
            'If this is the currently selected item we need to reposition
            'the selected index.
            If Me.SelectedIndex = index Then
                Me.SelectedIndex = -1
            ElseIf Me.SelectedIndex > index Then
                ' The selected item moved down one place.
                Me.SelectedIndex -= 1
            End If
        End Sub
#End Region
    End Class
End Namespace
