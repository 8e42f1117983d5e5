''' <summary>
''' Represents a buffer which defines a set capacity and queue operation.
''' </summary>
''' <remarks></remarks>
Public Class QueueBuffer(Of T As IComparable(Of T))
    Implements ICloneable

    ''' <summary>
    ''' Queued items sit in _items(0) through _items(_count - 1), oldest first. Slots past
    ''' _count keep stale values until they are overwritten.
    ''' </summary>
    Private _items() As T
    Private _capacity As Integer
    Private _count As Integer

    ''' <summary>
    ''' Gets or sets the capacity.
    ''' </summary>
    ''' <value>The capacity.</value>
    Public Property Capacity() As Integer
        Get
            Return _capacity
        End Get
        Set(ByVal value As Integer)
            _capacity = value
            ' Setting the capacity resizes the array at once. ReDim Preserve keeps the leading
            ' slots, so shrinking drops the newest items.
            _SetCapacity()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the count.
    ''' </summary>
    ''' <value>The count.</value>
    Public Property Count() As Integer
        Get
            Return _count
        End Get
        Set(ByVal value As Integer)
            'Ensure nothing strange is attempted.
            If value > _capacity OrElse value < 1 Then
                Throw New ArgumentOutOfRangeException("Count cannot be greater than capacity or less than one (count=" & value & ", capacity=" & _capacity & ").")
            End If

            ' Only the range is checked. Raising the count exposes whatever the extra slots
            ' still hold as items.
            _count = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the item at the specified index.
    ''' </summary>
    ''' <value></value>
    Default Public ReadOnly Property Item(ByVal index As Integer) As T
        Get
            ' Checked against Count rather than the array length, so stale slots past the
            ' queue cannot be read.
            If index >= Count OrElse index < 0 Then
                Throw New IndexOutOfRangeException("Index exceeds range of buffer (index=" & index & ", count=" & Count & ").")
            End If

            Return _items(index)
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="QueueBuffer(Of T)"/> class.
    ''' </summary>
    ''' <param name="capacity">The capacity.</param>
    Public Sub New(ByVal capacity As Integer)
        _capacity = capacity
        ' A capacity of 0 gives an empty array, and every single-item Enqueue then throws.
        ReDim _items(_capacity - 1)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="QueueBuffer(Of T)"/> class.
    ''' </summary>
    ''' <param name="capacity">The capacity.</param>
    ''' <param name="items">The items.</param>
    Public Sub New(ByVal capacity As Integer, ByVal items() As T)
        Me.New(capacity, items, 0)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="QueueBuffer(Of T)"/> class.
    ''' </summary>
    ''' <param name="capacity">The capacity.</param>
    ''' <param name="items">The items.</param>
    ''' <param name="itemOffset">The item offset.</param>
    Public Sub New(ByVal capacity As Integer, ByVal items() As T, ByVal itemOffset As Integer)
        _capacity = capacity

        'The count should equal the data copied from the items array.
        _count = items.Length - itemOffset
        ' Example: 10 items with offset 4 give a count of 6, and Array.Copy throws if the
        ' capacity is below 6.
        ReDim _items(_capacity - 1)
        Array.Copy(items, itemOffset, _items, 0, items.Length - itemOffset)
    End Sub

    ''' <summary>
    ''' Clears the buffer.
    ''' </summary>
    Public Sub Clear()
        ' Only the count resets. The array still holds the old references until they are
        ' overwritten.
        _count = 0
    End Sub

    ''' <summary>
    ''' Dequeues one item.
    ''' </summary>
    ''' <returns></returns>
    Public Function Dequeue() As T
        If _count = 0 Then
            Throw New InvalidOperationException("QueueBuffer is empty. No more items can be dequeued.")
        End If

        ' Decremented first so that _count is the number of items left to shift. Example: with
        ' 5 items, slots 1 to 4 move down to 0 to 3. Each Dequeue shifts the whole remainder.
        _count -= 1

        'Store the first item to be returned.
        Dim firstItem As T = _items(0)

        'Copy the array contents to one index lower in the array.
        Array.Copy(_items, 1, _items, 0, _count)

        Return firstItem
    End Function

    ''' <summary>
    ''' Dequeues the specified number of items.
    ''' </summary>
    ''' <param name="count">The count.</param>
    ''' <returns></returns>
    Public Function Dequeue(ByVal count As Integer) As T()
        If _count = 0 Then
            Throw New InvalidOperationException("QueueBuffer is empty. No more items can be dequeued.")
        End If

        If count > _count Then
            Throw New InvalidOperationException("Cannot dequeue more items than are available in QueueBuffer.")
        End If

        _count -= count

        'Copy the items to be returned.
        Dim items(count - 1) As T
        ' Items come out oldest first. Example: with 5 items, Dequeue(2) returns slots 0 and 1
        ' and shifts the other 3 down.
        Array.Copy(_items, items, count)

        'Move the remaining values down in the array.
        If _count > 0 Then
            Array.Copy(_items, count, _items, 0, _count)
        End If

        Return items
    End Function

    ''' <summary>
    ''' Enqueues an item.
    ''' </summary>
    ''' <param name="item">The item.</param>
    Public Sub Enqueue(ByVal item As T)
        If _count = _capacity Then
            Throw New InvalidOperationException("QueueBuffer is full. No more items can be enqueued.")
        End If

        _items(_count) = item
        _count += 1
    End Sub

    ''' <summary>
    ''' Enqueues multiple items.
    ''' </summary>
    ''' <param name="items">The items.</param>
    Public Sub Enqueue(ByVal items() As T)
        Dim newCount As Integer = _count + items.Length

        ' The whole batch is refused if it does not fit, so nothing is ever partly enqueued.
        If newCount > _capacity Then
            Throw New InvalidOperationException("QueueBuffer is full. No more items can be enqueued.")
        End If

        Array.Copy(items, 0, _items, _count, items.Length)

        _count = newCount
    End Sub

    ''' <summary>
    ''' Gets the items in the buffer ensuring the item array is exactly the size of the buffer.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetItems() As T()
        If _count = _capacity Then
            ' When full, this returns the internal array itself, so changes to it alter the
            ' buffer. Otherwise a copy of the queued items is returned.
            Return _items
        Else
            Dim items(_count - 1) As T
            Array.Copy(_items, items, _count)

            Return items
        End If
    End Function

    ''' <summary>
    ''' Gets if the buffer is full.
    ''' </summary>
    ''' <returns></returns>
    Public Function IsFull() As Boolean
        If _count = _capacity Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gets if the buffer is empty.
    ''' </summary>
    ''' <returns></returns>
    Public Function IsEmpty() As Boolean
        If _count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the maximum value stored in the buffer.
    ''' </summary>
    ''' <returns></returns>
    Public Function Max() As T
        Dim maxValue As T
        ' Callers should check IsEmpty first. With no items, slot 0 is returned as it stands,
        ' and a capacity of 0 throws.
        maxValue = _items(0)

        For n As Integer = 1 To _count - 1
            If _items(n).CompareTo(maxValue) > 0 Then maxValue = _items(n)
        Next

        Return maxValue
    End Function

    ''' <summary>
    ''' Returns the minimum value stored in the buffer.
    ''' </summary>
    ''' <returns></returns>
    Public Function Min() As T
        Dim minValue As T
        ' Max and Min follow the same empty-buffer rule.
        minValue = _items(0)

        For n As Integer = 1 To _count - 1
            If _items(n).CompareTo(minValue) < 0 Then minValue = _items(n)
        Next

        Return minValue
    End Function


    ''' <summary>
    ''' Sets the capacity of the buffer.
    ''' </summary>
    Private Sub _SetCapacity()
        If _capacity < _count Then
            _count = _capacity
        End If

        ReDim Preserve _items(_capacity - 1)
    End Sub

    ''' <summary>
    ''' Sets the buffer of the queue with the specified data.
    ''' </summary>
    Private Sub _SetBuffer()
        ' Every element of the new array counts as queued. A longer array raises the capacity
        ' to its length, and a shorter one is padded out to the capacity.
        _count = _items.Length

        'Check if the length of data is less than the capacity.
        If _items.Length >= _capacity Then
            'If data length >= capacity, then capacity is equal to the data length or whatever the capacity previously was.
            _capacity = _items.Length
        Else
            'If data length < capacity, then the array must be resized to the capacity.
            ReDim Preserve _items(_capacity - 1)
        End If
    End Sub

    ''' <summary>
    ''' Sets the elements of the array.
    ''' </summary>
    ''' <value>The elements.</value>
    Public Sub SetItems(ByVal value() As T)
        'Check for nothing condition.
        If value Is Nothing Then
            Throw New ArgumentNullException("value")
        End If

        ' The caller's array is kept by reference, not copied, unless _SetBuffer pads it.
        ' Later changes by the caller then show in the buffer.
        _items = value

        'If the length of the new array is different from the capacity, this function will correct any difference.
        _SetBuffer()
    End Sub

    ''' <summary>
    ''' Creates a new object that is a copy of the current instance.
    ''' </summary>
    ''' <returns>
    ''' A new object that is a copy of this instance.
    ''' </returns>
    Private Function _Clone() As Object Implements System.ICloneable.Clone
        Dim clone As QueueBuffer(Of T)
        ' MemberwiseClone copies _capacity and _count, so only the array needs replacing.
        clone = DirectCast(Me.MemberwiseClone(), QueueBuffer(Of T))

        'Deep clone.
        ReDim clone._items(_items.Count - 1)

        ' Value types are copied by assignment. For reference types, the queued items are
        ' cloned, so each of them must be an ICloneable instance.
        If GetType(T).IsValueType Then
            For n As Integer = 0 To _items.Count - 1
                clone._items(n) = _items(n)
            Next
        Else
            For n As Integer = 0 To _count - 1
                clone._items(n) = CType(DirectCast(_items(n), ICloneable).Clone, T)
            Next
        End If

        Return clone
    End Function

    ''' <summary>
    ''' Creates a new QueueBuffer that is a copy of the current instance.
    ''' </summary>
    ''' <returns>
    ''' A new object that is a copy of this instance.
    ''' </returns>
    Public Shadows Function Clone() As QueueBuffer(Of T)
        Return DirectCast(Me._Clone(), QueueBuffer(Of T))
    End Function
End Class
