Imports Zalrilia.Unmanaged
''' <summary>
''' Thin wrapper over the unmanaged copy routine.
''' </summary>
Public Class Memory
    Public Shared Sub Copy(destination As Object,
                           destinationOffset As Integer,
                           source As Object,
                           sourceOffset As Integer,
                           byteCount As Integer)
        ' The unmanaged call takes both objects before the offsets. Keep this order when
        ' editing.
        Unmanaged.Memory.CopyMemory(destination, source, destinationOffset, sourceOffset, byteCount)
    End Sub
End Class
