''' <summary>
''' A short tour of the library, called the way a program would call it.
''' </summary>
Module Program

    Sub Main()
        ' A ring buffer of three keeps the newest three items, oldest first.
        Dim ring As New CircularBuffer(Of Integer)(3)
        For value As Integer = 1 To 5
            ring.Add(value)
        Next
        Console.WriteLine("Ring buffer after adding 1..5: " & String.Join(", ", ring.GetBuffer()))

        ' Encrypt and decrypt with one passphrase.
        Dim plain As Byte() = Text.Encoding.UTF8.GetBytes("Meet at noon.")
        Dim secret As Byte() = CryptoTools.Encrypt("passphrase", plain)
        Console.WriteLine("Encrypted to " & secret.Length & " bytes, decrypted: " & Text.Encoding.UTF8.GetString(CryptoTools.Decrypt("passphrase", secret)))

        ' A 2 x 3 matrix times a 3 x 2 matrix, in the native math library.
        Dim a As New MatrixSingle(New Single(,) {{1, 2, 3}, {4, 5, 6}})
        Dim b As New MatrixSingle(New Single(,) {{7, 8}, {9, 10}, {11, 12}})
        Dim product As MatrixSingle = a * b
        Console.WriteLine("Matrix product: [" & product(0, 0) & " " & product(0, 1) & "; " & product(1, 0) & " " & product(1, 1) & "]")
        Console.WriteLine("Its determinant: " & product.Determinant().Real)
    End Sub

End Module
