Imports Zalrilia.Mathematics

''' <summary>
''' Comparisons within a small tolerance, for results of the native math library.
''' </summary>
Friend Module Approx

    Friend Function Z(re As Single, im As Single) As Complex
        Return New Complex(re, im)
    End Function

    Friend Function ZD(re As Double, im As Double) As ComplexDouble
        Return New ComplexDouble(re, im)
    End Function

    Private Function _ToComplexDouble(value As Object) As ComplexDouble
        If TypeOf value Is Complex Then Return DirectCast(value, Complex).ToComplexDouble()
        If TypeOf value Is ComplexDouble Then Return DirectCast(value, ComplexDouble)
        Return New ComplexDouble(CDbl(value), 0)
    End Function

    ''' <summary>
    ''' Equal within 1e-4 in both parts; takes Single, Double, Complex and ComplexDouble.
    ''' </summary>
    Friend Sub Near(expected As Object, actual As Object)
        Dim e As ComplexDouble = _ToComplexDouble(expected), a As ComplexDouble = _ToComplexDouble(actual)
        Assert.True(Math.Abs(e.Real - a.Real) < 0.0001 AndAlso Math.Abs(e.Imaginary - a.Imaginary) < 0.0001,
                    String.Format("Expected ({0}, {1}), got ({2}, {3})", e.Real, e.Imaginary, a.Real, a.Imaginary))
    End Sub

    ''' <summary>
    ''' Same shape, and every element Near.
    ''' </summary>
    Friend Sub NearAll(expected As Array, actual As Array)
        Assert.Equal(expected.Rank, actual.Rank)
        For dimension As Integer = 0 To expected.Rank - 1
            Assert.Equal(expected.GetLength(dimension), actual.GetLength(dimension))
        Next
        Dim e As IEnumerator = expected.GetEnumerator(), a As IEnumerator = actual.GetEnumerator()
        While e.MoveNext() AndAlso a.MoveNext()
            Near(e.Current, a.Current)
        End While
    End Sub

End Module
