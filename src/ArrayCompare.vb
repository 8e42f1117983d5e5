''' <summary>
''' Compares two byte arrays element by element, returning True only when lengths and every byte
''' match.
''' </summary>
Public Class ArrayCompare

    Public Shared Function Bytes(ByVal bytes1() As Byte, ByVal bytes2() As Byte) As Boolean
        If bytes1.Length <> bytes2.Length Then Return False

        For index As Integer = 0 To bytes1.Length - 1
            If bytes1(index) <> bytes2(index) Then Return False
        Next

        Return True
    End Function

End Class
