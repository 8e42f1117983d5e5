''' <summary>
''' Checks Memory.Copy: three bytes from source index 2 land at destination index 1, and the other
''' destination bytes stay zero.
''' </summary>
Public Class MemoryTests

    <Fact>
    Public Sub CopyMovesByteRangeBetweenArraysAtOffsets()
        Dim source As Byte() = {1, 2, 3, 4, 5, 6}
        Dim destination(5) As Byte

        Zalrilia.Memory.Copy(destination, 1, source, 2, 3)

        Assert.Equal(New Byte() {0, 3, 4, 5, 0, 0}, destination)
    End Sub

End Class
