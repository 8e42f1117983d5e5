Namespace Mathematics

Public Class Interpolation

    ''' <summary>
    ''' Returns an array of interpolated integer values
    ''' </summary>
    ''' <param name="lowValue"></param>
    ''' <param name="highValue"></param>
    ''' <param name="valueCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetIntegerValues(ByVal lowValue As Integer _
                                            , ByVal highValue As Integer _
                                            , ByVal valueCount As Integer _
                                        ) As Integer()

        'Get the difference between the two numbers
        Dim difference As Integer = highValue - lowValue

        ' CInt rounds the step, and a valueCount of 0 makes CInt throw OverflowException. Example:
        ' low 0, high 10, count 5 gives step 2 and values 8, 6, 4, 2.
        Dim stepSize As Integer = CInt(difference / valueCount)
        ' This array has valueCount slots, and it is cut to the values stored below.
        Dim result(valueCount - 1) As Integer
        Dim value As Integer = highValue
        Dim actualValueCount As Integer
        For i As Integer = 0 To valueCount - 1
            ' The step is taken before storing, so highValue itself is never in the result.
            value -= stepSize

            'If the value drops below the lowValue, then truncate the result
            'array
            If value <= lowValue Then Exit For

            result(i) = value
            actualValueCount += 1

        Next

        'If the actual value 
        If actualValueCount <> valueCount Then _
            ReDim Preserve result(actualValueCount - 1)

        Return result

    End Function

    ''' <summary>
    ''' Returns an array of interpolated single-precision values
    ''' </summary>
    ''' <param name="lowValue"></param>
    ''' <param name="highValue"></param>
    ''' <param name="valueCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSingleValues(ByVal lowValue As Single _
                                           , ByVal highValue As Single _
                                           , ByVal valueCount As Integer _
                                       ) As Single()

        Return GetSingleValues(lowValue, highValue, valueCount, -1)

    End Function

    Public Shared Function GetSingleValues(ByVal lowValue As Single _
                                           , ByVal highValue As Single _
                                           , ByVal valueCount As Integer _
                                           , ByVal roundingDigits As Integer _
                                       ) As Single()

        'Get the difference between the two numbers
        Dim difference As Single = highValue - lowValue
        ' Both endpoints are included, highest first: 0 to 10 with 5 values gives 10, 7.5, 5, 2.5,
        ' 0. valueCount must be at least 1, and with 1 the low value overwrites the high one.
        Dim stepSize As Single = difference / (valueCount - 1)

        Dim result(valueCount - 1) As Single
        Dim value As Single = highValue
        If roundingDigits <> -1 Then
            result(0) = CSng(Math.Round(highValue, roundingDigits))
            result(valueCount - 1) = CSng(Math.Round(lowValue, roundingDigits))
        Else
            result(0) = highValue
            result(valueCount - 1) = lowValue
        End If
        For i As Integer = 1 To valueCount - 2
            value -= stepSize
            result(i) = value
            ' -1 means no rounding; any other value must be 0 to 15 for Math.Round. Only the
            ' stored value is rounded, so rounding error does not build up from step to step.
            If roundingDigits <> -1 Then _
                result(i) = CSng(Math.Round(value, roundingDigits))

        Next

        Return result

    End Function

End Class

End Namespace
