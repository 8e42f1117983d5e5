Namespace Mathematics


#Region "NumberSets"

    ''' <summary>
    ''' Provides number and number set resources.
    ''' </summary>
    Public Class NumberSets

        ''' <summary>
        ''' One Random instance serves every caller. System.Random is not thread-safe, so concurrent
        ''' callers need their own locking.
        ''' </summary>
        Private Shared _randomGenerator As Random
        ''' <summary>
        ''' Holds 1 / log10(2), about 3.3219, so log10(x) times it is log2(x). For example, log10(8)
        ''' x 3.3219 = 3.
        ''' </summary>
        Private Shared _baseTwoFactor As Double

        ''' <summary>
        ''' Builds a list of base-2 values within the range of two integers, [lowerBound, upperBound].
        ''' </summary>
        ''' <param name="lowerBound">The lower bound of the range, in which values will be greater than or equal to this parameter.</param>
        ''' <param name="upperBound">The upper bound of the range, in which values will be less than or equal to this parameter.</param>
        ''' <exception cref="System.ArgumentException">
        ''' <paramref name="lowerBound"/> is greater than <paramref name="upperBound"/>.
        ''' </exception>
        Public Overloads Shared Function GetPowersOfTwo( _
            ByVal lowerBound As Integer, _
            ByVal upperBound As Integer) As List(Of Integer)
            Dim powers As New List(Of Integer) ' Output list of powers of two.
            Dim currentValue As Integer ' Current power of two.

            ' Check the input parameters. An exception is necessary if the lowerBound exceeds the upperBound value.
            If lowerBound > upperBound Then Throw New ArgumentException("lowerBound must not be greater or equal to upperBound (lowerBound = " & lowerBound & ", upperBound = " & upperBound & ").")

            ' Doubles from 1 (2^0) and keeps each power within the bounds, so [5, 100] gives 8,
            ' 16, 32, 64, and a range without any power of two gives an empty list. Doubling
            ' stops before it could pass upperBound, so it never overflows.
            currentValue = 1
            Do While currentValue <= upperBound
                If currentValue >= lowerBound Then powers.Add(currentValue)
                If currentValue > upperBound \ 2 Then Exit Do
                currentValue *= 2
            Loop

            Return powers
        End Function

        ''' <summary>
        ''' Builds a list of base-2 values within the range of two floating point values, [lowerBound, upperBound].
        ''' </summary>
        ''' <param name="lowerBound">The lower bound of the range, in which values will be greater than or equal to this parameter.</param>
        ''' <param name="upperBound">The upper bound of the range, in which values will be less than or equal to this parameter.</param>
        ''' <exception cref="System.ArgumentException">
        ''' <paramref name="lowerBound"/> is greater than <paramref name="upperBound"/>.
        ''' </exception>
        Public Overloads Shared Function GetPowersOfTwo( _
            ByVal lowerBound As Single, _
            ByVal upperBound As Single) As List(Of Single)
            Dim powers As New List(Of Single) ' Output list of powers of two.
            ' Both bounds are rounded down, and powers below lowerBound are dropped, so (2.5, 10)
            ' gives 4, 8. CInt throws OverflowException outside the Integer range.
            Dim values As List(Of Integer) = GetPowersOfTwo(CInt(Math.Floor(lowerBound)), CInt(Math.Floor(upperBound)))
            For Each value As Integer In values
                If value >= lowerBound Then powers.Add(value)
            Next
            Return powers
        End Function

        Public Overloads Shared Function GetRandomDouble() As Double
            ' Returns a value in [0, 1).
            Return _randomGenerator.NextDouble()
        End Function

        Public Overloads Shared Function GetRandomInteger() As Integer
            ' Returns a value in [0, Integer.MaxValue).
            Return _randomGenerator.Next()
        End Function

        Shared Sub New()
            ' Ticks is positive, so the remainder lies in [0, Integer.MaxValue - 1] and CInt
            ' cannot overflow.
            Dim seed As Integer = CInt(DateTime.Now.Ticks Mod Integer.MaxValue)
            _baseTwoFactor = 1 / Math.Log10(2)
            _randomGenerator = New Random(seed)     ' Use current time as seed.
        End Sub

    End Class

#End Region

End Namespace
