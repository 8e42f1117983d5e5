Imports Zalrilia.Mathematics

Public Class MathematicsTests

    <Fact>
    Public Sub OneByOneComplexInverseIsConjugateOverMagnitudeSquared()
        ' The inverse of 3+4i is (3−4i)/(3²+4²) = (3−4i)/25 = 0.12−0.16i.
        Dim m As New MatrixComplex(New Complex(,) {{Z(3, 4)}})
        m.Invert()
        Near(Z(0.12, -0.16), m(0, 0))
    End Sub

    <Fact>
    Public Sub VectorComplexBytesHoldExactlyCountElements()
        Dim v As New VectorComplex(New Complex() {Z(1, 2), Z(3, 4), Z(5, 6)})
        ' ToBytes(1) writes only the first element, which takes 8 bytes. FromBytes reads back just
        ' that one element.
        Dim first As Byte() = v.ToBytes(1)
        Assert.Equal(8, first.Length)
        NearAll(New Complex() {Z(1, 2)}, VectorComplex.FromBytes(first).Contents)
        NearAll(v.Contents, VectorComplex.FromBytes(v.ToBytes()).Contents)
    End Sub

    <Fact>
    Public Sub PowersOfTwoWithinBounds()
        ' Only powers of two inside the bounds, inclusive, are returned. A lower bound of 0 gives
        ' the same result as 1. The range 5..100 gives 8..64, the range 5..5 gives nothing, and
        ' the Single overload maps 2.5..10 to 4 and 8.
        Assert.Equal({1, 2, 4, 8}, NumberSets.GetPowersOfTwo(1, 8))
        Assert.Equal({1, 2, 4, 8}, NumberSets.GetPowersOfTwo(0, 8))
        Assert.Equal({64, 128}, NumberSets.GetPowersOfTwo(64, 128))
        Assert.Equal({8, 16, 32, 64}, NumberSets.GetPowersOfTwo(5, 100))
        Assert.Empty(NumberSets.GetPowersOfTwo(5, 5))
        Assert.Equal({4.0F, 8.0F}, NumberSets.GetPowersOfTwo(2.5F, 10.0F))
    End Sub

    <Fact>
    Public Sub IntegerInterpolationHoldsOnlyStoredValues()
        ' With 110−100 split into 5 steps of 2, only the interior values 108, 106, 104 and 102
        ' come back, in descending order.
        Assert.Equal({108, 106, 104, 102}, Interpolation.GetIntegerValues(100, 110, 5))
    End Sub

    <Fact>
    Public Sub SingleInterpolationRoundsEachStoredValueOnce()
        ' Four values from 10 down to 0 step by 10/3: 10, 6.67, 3.33 and 0. With the last argument
        ' 0 each becomes a whole number, giving 10, 7, 3 and 0. The second call steps 10.4, 5.4
        ' and 0.4, which give 10, 5 and 0.
        Assert.Equal({10.0F, 7.0F, 3.0F, 0.0F}, Interpolation.GetSingleValues(0, 10, 4, 0))
        Assert.Equal({10.0F, 5.0F, 0.0F}, Interpolation.GetSingleValues(0.4F, 10.4F, 3, 0))
    End Sub

    <Fact>
    Public Sub EmptyRangesAreEmpty()
        ' Both range types expose an Empty value whose IsEmpty is True.
        Assert.True(Range.Empty.IsEmpty)
        Assert.True(RangeDouble.Empty.IsEmpty)
    End Sub

End Class
