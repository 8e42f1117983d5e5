' Event data holding one item and its position, used by the observable collections' insert,
' remove, change and selection events; both values are fixed in the constructor and read-only
' afterwards.
Namespace Collections
    Public Class ObservableCollectionEventArgs(Of T)
        Inherits EventArgs

        Private _index As Integer
        Private _item As T

        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property
        Public ReadOnly Property Item As T
            Get
                Return _item
            End Get
        End Property

        Public Sub New(ByVal item As T, ByVal index As Integer)
            _item = item
            _index = index
        End Sub
    End Class
End Namespace
