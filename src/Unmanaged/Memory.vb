Namespace Unmanaged

    ''' <summary>
    ''' Raw copies between arrays of primitive elements.
    ''' </summary>
    Public Class Memory

        ''' <summary>
        ''' Copies byteCount bytes from source, starting sourceOffset bytes in, into destination,
        ''' starting destinationOffset bytes in. Both objects must be arrays of primitive elements.
        ''' </summary>
        Public Shared Sub CopyMemory(ByVal destination As Object,
                                     ByVal source As Object,
                                     ByVal destinationOffset As Integer,
                                     ByVal sourceOffset As Integer,
                                     ByVal byteCount As Integer)
            Buffer.BlockCopy(DirectCast(source, Array), sourceOffset, DirectCast(destination, Array), destinationOffset, byteCount)
        End Sub

    End Class

End Namespace
