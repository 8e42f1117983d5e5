Imports System.Collections.ObjectModel

Namespace Collections
    ''' <summary>
    ''' Plain collection with one selected position. It starts at -1, which means nothing is
    ''' selected.
    ''' </summary>
    Public Class SelectableCollection(Of T)
        Inherits Collection(Of T)

        Private _selectedIndex As Integer = -1

#Region "Events"
        Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Properties"
        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(ByVal value As Integer)
                ' The range is -1 to Count-1. For example, with two items the values -1, 0 and 1
                ' pass and 2 throws.
                If value < -1 OrElse value > (Me.Count - 1) Then
                    Throw New ArgumentOutOfRangeException("Index value of " & value & " is not within the range of 0 to " & (Me.Count - 1).ToString() & ".")
                Else
                    _selectedIndex = value
                    RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public Property SelectedItem As T
            Get
                If _selectedIndex = -1 Then
                    Return Nothing
                Else
                    Return Me.ElementAt(_selectedIndex)
                End If
            End Get
            Set(ByVal value As T)
                If MyBase.Contains(value) Then
                    ' IndexOf returns the first equal item, so when items are duplicated the
                    ' earliest one is selected.
                    Me.SelectedIndex = Me.IndexOf(value)
                ElseIf value Is Nothing Then
                    'Deselect
                    Me.SelectedIndex = -1
                Else
                    Throw New ArgumentException("The item was not found in the SelectableCollection(Of " & GetType(T).ToString() & "); it cannot be selected.")
                End If
            End Set
        End Property
#End Region

#Region "Methods"
        Public Sub AddRange(ByVal ParamArray items() As T)
            For i As Integer = 0 To items.Length - 1
                Me.Add(items(i))
            Next
        End Sub


        ''' <summary>
        ''' Removing the selected position resets the field to -1 directly, and removing one before it
        ''' moves the field down with its item, so SelectedIndexChanged is not raised.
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
