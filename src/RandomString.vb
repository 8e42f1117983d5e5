''' <summary>
''' Represents a class which can be used to generate random strings.
''' </summary>
''' <remarks></remarks>
Public Class RandomString
    ''' <summary>
    ''' Shared so that every call draws from one sequence. System.Random is not thread-safe.
    ''' </summary>
    Shared _random As New Random
    Const LegalCharacters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ1234567890"

    ''' <summary>
    ''' Generates a new random string containing the specified number of characters.
    ''' </summary>
    ''' <param name="charCount">The character count.</param>
    ''' <returns></returns>
    Public Shared Function Generate(ByVal charCount As Integer) As String
        Dim str As New System.Text.StringBuilder

        For n As Integer = 0 To charCount - 1
            Dim c As Char
            ' The upper bound of Next is exclusive, so all 36 characters can be chosen. A
            ' charCount of 0 or less returns an empty string.
            c = LegalCharacters(_random.Next(0, LegalCharacters.Length))
            str.Append(c)
        Next

        Return str.ToString
    End Function
End Class
