''' <summary>
''' Checks CircularBuffer and QueueBuffer through their public members, with each assertion giving
''' the item order, oldest first, that GetBuffer or GetItems must return. Most CircularBuffer cases
''' start from _Wrapped, whose storage is a b c d with the head at slot 2, so the oldest item sits
''' mid-array and every operation must unwrap it. Shrinking keeps the oldest items up to the new
''' capacity, and a buffer that was not full keeps its size. The QueueBuffer cases check that a
''' capacity change and Clone keep only the queued items.
''' </summary>
Public Class CircularBufferTests

    ''' <summary>
    ''' Capacity 4 holding a b c d in storage order, with the head at slot 2 (oldest is c).
    ''' </summary>
    Private Shared Function _Wrapped() As CircularBuffer(Of String)
        Dim buffer As New CircularBuffer(Of String)(4, New String() {"a", "b", "c", "d"})
        buffer.ForwardHead(2)
        Return buffer
    End Function

    <Fact>
    Public Sub GrowingWrappedBufferKeepsOldestFirst()
        Dim buffer As CircularBuffer(Of String) = _Wrapped()
        buffer.Capacity = 6
        Assert.Equal({"c", "d", "a", "b"}, buffer.GetBuffer())
        buffer.Add("e")
        Assert.Equal({"c", "d", "a", "b", "e"}, buffer.GetBuffer())
    End Sub

    <Fact>
    Public Sub ShrinkingKeepsItemsInOrder()
        Dim wrapped As CircularBuffer(Of String) = _Wrapped()
        wrapped.Capacity = 3
        Assert.Equal({"c", "d", "a"}, wrapped.GetBuffer())

        Dim notFull As New CircularBuffer(Of String)(4, New String() {"a", "b"})
        notFull.Capacity = 3
        Assert.Equal(2, notFull.Size)
        Assert.Equal({"a", "b"}, notFull.GetBuffer())
    End Sub

    <Fact>
    Public Sub BatchAddEndingAtArrayEndWrapsHead()
        Dim buffer As CircularBuffer(Of String) = _Wrapped()
        buffer.Add(New String() {"e", "f"})
        ' e and f overwrite slots 2 and 3, reaching the array's end, so the head wraps to 0. g
        ' then overwrites a in slot 0, leaving b as the oldest.
        Assert.Equal(0, buffer.Head)
        buffer.Add("g")
        Assert.Equal({"b", "e", "f", "g"}, buffer.GetBuffer())
    End Sub

    <Fact>
    Public Sub MovingHeadBackToZero()
        Dim buffer As New CircularBuffer(Of String)(4, New String() {"a", "b", "c", "d"})
        buffer.ForwardHead()
        buffer.BackHead()
        Assert.Equal(0, buffer.Head)
        buffer.Add("e")
        Assert.Equal({"b", "c", "d", "e"}, buffer.GetBuffer())
        ' With the head at 3, d in slot 3 is the oldest and f replaces it. The storage becomes e b
        ' c f with the head wrapping to 0, so the order reads e b c f.
        buffer.Head = 3
        buffer.Add("f")
        Assert.Equal({"e", "b", "c", "f"}, buffer.GetBuffer())
        buffer.Clear()
        buffer.Add("g")
        Assert.Equal({"g"}, buffer.GetBuffer())
    End Sub

    <Fact>
    Public Sub SizedCopyOfBufferNotFull()
        Dim buffer As New CircularBuffer(Of String)(4, New String() {"a", "b", "c"})
        Assert.Equal({"a", "b"}, buffer.GetBuffer(0, 2))
    End Sub

End Class

Public Class QueueBufferTests

    <Fact>
    Public Sub ShrinkingCapacityKeepsQueuedCount()
        Dim queue As New QueueBuffer(Of Integer)(10)
        queue.Enqueue(New Integer() {1, 2})
        queue.Capacity = 5
        Assert.Equal(2, queue.Count)
        Assert.Equal({1, 2}, queue.GetItems())
    End Sub

    <Fact>
    Public Sub CloneOfQueueNotFullCopiesQueuedItems()
        Dim queue As New QueueBuffer(Of String)(3)
        queue.Enqueue("a")
        Dim clone As QueueBuffer(Of String) = queue.Clone()
        Assert.Equal({"a"}, clone.GetItems())
    End Sub

End Class
