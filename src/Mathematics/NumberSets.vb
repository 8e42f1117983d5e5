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
            Dim startPower, stopPower As Integer ' Start and Stop values.

            ' Check the input parameters. An exception is necessary if the lowerBound exceeds the upperBound value.
            If lowerBound > upperBound Then Throw New ArgumentException("lowerBound must not be greater or equal to upperBound (lowerBound = " & lowerBound & ", upperBound = " & upperBound & ").")

            ' log10(0) is negative infinity, so a lower bound of 0 becomes 2. The list then never
            ' holds 1.
            If lowerBound = 0 Then lowerBound = 2
            ' After that substitution, a range of [0, 2] lands here and yields [2].
            If lowerBound = upperBound Then
                powers.Add(lowerBound)
            Else

                ' The ceiling gives the smallest power of two at or above lowerBound, and the
                ' floor gives the largest at or below upperBound. [5, 100] gives 8 and 64, so the
                ' list is 8, 16, 32, 64.
                startPower = CInt(2 ^ Math.Ceiling(Math.Log10(lowerBound) * _baseTwoFactor))
                stopPower = CInt(2 ^ Math.Floor(Math.Log10(upperBound) * _baseTwoFactor))

                ' A range without any power of two yields an empty list.
                If startPower <= stopPower Then
                    currentValue = startPower
                    powers.Add(currentValue)
                    ' Both ends are powers of two with start <= stop, so repeated doubling lands
                    ' exactly on stopPower.
                    Do Until (currentValue = stopPower)
                        currentValue *= 2
                        powers.Add(currentValue)
                    Loop
                End If
            End If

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
            ' CInt rounds half to even (2.5 becomes 2, 3.5 becomes 4) and throws OverflowException
            ' outside the Integer range. Only whole powers are returned.
            Dim values As List(Of Integer) = GetPowersOfTwo(CInt(lowerBound), CInt(upperBound))
            For Each value As Integer In values
                powers.Add(value)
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
