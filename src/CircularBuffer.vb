''' <summary>
''' Fixed-capacity ring buffer that fills slots from 0 up to the tail until it is full, then
''' overwrites the oldest item on each further add. While it is not full, items sit in index order
''' and Size equals the tail. Once the overflow flag is set, head marks both the oldest item and the
''' next write slot, and tail is kept equal to it. Item and GetBuffer read oldest first by starting
''' at head. Changing Capacity reorders or truncates the stored items through the private resize.
''' </summary>
Public Class CircularBuffer(Of T)

    Private _buffer() As T
    Private _capacity As Integer
    ''' <summary>
    ''' Set once the buffer has filled; only Clear or a capacity increase resets it.
    ''' </summary>
    Private _overflow As Boolean
    Private _head, _tail As Integer

    Public Property Capacity As Integer
        Get
            Return Me._capacity
        End Get
        Set(value As Integer)
            If Me._capacity <> value Then
                ' The resize runs before the new capacity is stored because it copies items using
                ' the old capacity and head.
                Me._Resize(Me._capacity, value)
            End If
            Me._capacity = value
        End Set
    End Property

    Public Property Head As Integer
        Get
            Return Me._head
        End Get
        Set(value As Integer)
            If value >= Me._capacity Then
                Throw New IndexOutOfRangeException("Value of " & value & " must be less than " & Me._capacity & ".")
            End If
            Me._head = value
            ' When full, the tail follows the head, so setting Head also moves where the next
            ' single Add writes.
            If Me._overflow Then Me._tail = Me._head
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As T
        Get
            If index >= Me.Size Then
                Throw New IndexOutOfRangeException("Index exceeds range of buffer (index=" & index & ", size=" & Me.Size & ").")
            ElseIf Me._overflow Then
                ' Logical index 0 is the oldest item at head; e.g. capacity 5, head 3, index 3
                ' reads slot (3+3) Mod 5 = 1.
                Return Me._buffer((Me._head + index) Mod Me._capacity)
            Else
                Return Me._buffer(index)
            End If
        End Get
    End Property

    Public ReadOnly Property Size As Integer
        Get
            If Me._overflow Then
                Return Me._capacity
            Else
                Return Me._tail
            End If
        End Get
    End Property

    Public Sub New(capacity As Integer)
        Me._capacity = capacity
        ' ReDim takes the upper bound, so capacity - 1 allocates exactly capacity slots.
        ReDim Me._buffer(Me._capacity - 1)
    End Sub

    Public Sub New(capacity As Integer, items() As T)
        Me.New(capacity, items, 0)
    End Sub

    Public Sub New(capacity As Integer, items() As T, offset As Integer)
        Me.New(capacity)
        Me.Add(items, offset)
    End Sub

    Private Sub _Resize(ByVal oldCapacity As Integer, newCapacity As Integer)
        Dim buffer() As T
        Dim length As Integer = newCapacity - 1
        If newCapacity < oldCapacity Then
            If Me._overflow Then
                'Steps involved: GetBuffer, Copy.
                'This has to occur here before the capacity is assigned below.
                'If it becomes a performance issue, we can implement an array
                'shift in-place.
                buffer = Me.GetBuffer()
                ' Items are unrolled oldest first, so the oldest newCapacity items move to the
                ' front; e.g. capacity 5 with head 2 shrunk to 3 keeps slots 2,3,4 and stays full.
                Array.Copy(buffer, Me._buffer, newCapacity)
                Me._tail = 0
            Else
                'Steps involved: Copy.
                ReDim Preserve Me._buffer(length)
                ' If the kept items fill the smaller capacity, the buffer becomes full with head
                ' and tail at 0; e.g. tail 7 shrinking to 5 keeps items 0 to 4.
                If newCapacity <= Me._tail Then
                    Me._overflow = True
                    Me._tail = 0
                End If
            End If
        ElseIf newCapacity > oldCapacity Then
            If Me._overflow Then
                'Steps involved: GetBuffer, ReDim, Copy.
                buffer = Me.GetBuffer()
                ReDim Me._buffer(length)
                ' Growing a full buffer lays items out oldest first, so it is no longer full and
                ' tail points just past them; e.g. capacity 4, head 2, grown to 6 stores slots
                ' 2,3,0,1 and sets tail to 4.
                Array.Copy(buffer, Me._buffer, oldCapacity)
                Me._overflow = False
                Me._tail = oldCapacity
            Else
                'Steps involved: Copy.
                ReDim Preserve Me._buffer(length)
            End If
        Else
            Throw New ArgumentException("Resize requires that both capacities not be the same.")
        End If
        ' Reset only now, because GetBuffer above reads the head to copy oldest first.
        Me._head = 0
    End Sub

    Public Sub Add(ByVal items() As T)
        Call Me.Add(items, 0)
    End Sub

    Public Sub Add(ByVal items() As T, offset As Integer)
        Dim length As Integer = items.Length - offset

        If length > Me._capacity Then
            Throw New ArgumentOutOfRangeException("The length of items to be added is longer than the capacity of the buffer (items.Length=" & items.Length _
                                                  & ", offset = " & offset & ", capacity=" & Me._capacity & ").")
        ElseIf length >= Me._capacity Then
            ' A batch exactly as long as the buffer replaces everything and leaves it full with
            ' head 0.
            Array.Copy(items, offset, Me._buffer, 0, Me._capacity)
            Me._overflow = True
            Me._head = 0
            Me._tail = 0
        ElseIf Me._overflow Then
            If Me._head + length >= Me._capacity Then
                Dim length2 As Integer = Me._capacity - Me._head
                Dim length3 As Integer = length - length2
                Array.Copy(items, offset, Me._buffer, Me._head, length2)
                Array.Copy(items, offset + length2, Me._buffer, 0, length3)
                ' The write wraps past the end; e.g. capacity 5, head 3, 4 items fill slots
                ' 3,4,0,1 and head moves to 2, now the oldest item.
                Me._head = length3
            Else
                Array.Copy(items, offset, Me._buffer, Me._head, length)
                Me._head += length
            End If
            Me._tail = Me._head
        ElseIf Me._tail + length > Me._capacity Then
            Dim length2 As Integer = Me._capacity - Me._tail
            Dim length3 As Integer = length - length2
            Array.Copy(items, offset, Me._buffer, Me._tail, length2)
            Array.Copy(items, offset + length2, Me._buffer, 0, length3)
            Me._overflow = True
            ' The batch fills the buffer and wraps, so the first slot not overwritten becomes the
            ' oldest; e.g. capacity 5, tail 3, 4 items fill slots 3,4,0,1, leaving old item 2 at
            ' head.
            Me._head = length3
            Me._tail = Me._head
        Else
            Array.Copy(items, offset, Me._buffer, Me._tail, length)
            Me._tail += length
            ' Landing exactly on the end switches to the full state instead of leaving tail equal
            ' to capacity.
            If Me._tail = Me._capacity Then
                Me._overflow = True
                Me._head = 0
                Me._tail = 0
            End If
        End If

    End Sub

    Public Sub Add(ByVal item As T)
        ' When full, tail equals head, so this overwrites the oldest item before head moves past
        ' it.
        Me._buffer(Me._tail) = item
        If Me._overflow Then
            Me._head += 1
            If Me._head >= Me._capacity Then
                Me._head = 0
            End If
            Me._tail = Me._head
        Else
            Me._tail += 1
            If Me._tail >= Me._capacity Then
                Me._overflow = True
                ' Tail takes head's value so the next add overwrites the oldest item.
                Me._tail = Me._head
            End If
        End If
    End Sub

    Public Sub BackHead()
        Call Me.BackHead(1)
    End Sub

    Public Sub BackHead(ByVal count As Integer)
        Me._head -= count
        ' Size is added once, so a step back of up to Size places lands in range; when full, tail
        ' follows head.
        If Me._head < 0 Then Me._head += Me.Size
        If Me._overflow Then Me._tail = Me._head
    End Sub

    Public Sub ForwardHead()
        Call Me.ForwardHead(1)
    End Sub

    Public Sub ForwardHead(ByVal count As Integer)
        Me._head += count
        If Me._head >= Me.Size Then Me._head -= Me.Size
        If Me._overflow Then Me._tail = Me._head
    End Sub

    Public Function GetBuffer() As T()
        If Me._overflow Then
            ' Starting at head with no pre-head items returns every item oldest first.
            Return Me.GetBuffer(0, Me._capacity)
        Else
            Return Me.GetBuffer(0, Me._tail)
        End If
    End Function

    Public Function GetBuffer(ByVal preHeadCount As Integer) As T()
        Return Me.GetBuffer(preHeadCount, Me._capacity)
    End Function

    Public Function GetBuffer(ByVal preHeadCount As Integer, ByVal size As Integer) As T()
        Dim index As Integer = Me._head - preHeadCount
        ' A start before head wraps around the array once; e.g. capacity 5, head 1, preHeadCount 2
        ' starts at slot 4.
        If index < 0 Then index = Me._capacity + index

        If Me._overflow Then
            Dim buffer() As T
            If size > Me._capacity Then
                Throw New InvalidOperationException("The given size exceeds the size of the buffer (requested=" & size & ", actual=" & Me._capacity & ").")
            Else
                ReDim buffer(size - 1)
                ' A read running past the array end is split into two copies; continuing the
                ' example, size 3 takes slot 4, then slots 0 and 1.
                If index + size > Me._capacity Then
                    Dim length2 As Integer = Me._capacity - index
                    Array.Copy(Me._buffer, index, buffer, 0, length2)
                    Array.Copy(Me._buffer, 0, buffer, length2, size - length2)
                    Return buffer
                Else
                    Array.Copy(Me._buffer, index, buffer, 0, size)
                    Return buffer
                End If
            End If
        Else
            ' Before the buffer is full, items are stored from slot 0, so only a prefix of up to
            ' tail items can be returned.
            If preHeadCount <> 0 Then
                Throw New InvalidOperationException("A preHeadCount cannot be specified until the buffer is full (_overflow=False).")
            ElseIf size > Me._tail Then
                Throw New InvalidOperationException("The given size exceeds the size of the buffer (requested=" & size & ", actual=" & Me._tail & ").")
            Else
                Dim buffer(size - 1) As T
                Array.Copy(Me._buffer, 0, buffer, 0, size)
                Return buffer
            End If
        End If
    End Function

    Public Sub Clear()
        ' A fresh array drops references to old items as well as resetting the positions.
        ReDim Me._buffer(Me._capacity - 1)
        Me._head = 0
        Me._tail = 0
        Me._overflow = False
    End Sub

End Class
