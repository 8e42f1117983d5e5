Imports Zalrilia.Mathematics

''' <summary>
''' xUnit builds a fresh instance for each test, so the in-place Scale below cannot change _a for
''' the other tests.
''' </summary>
Public Class VectorSingleTests

    Private ReadOnly _a As New VectorSingle(New Single() {1, 2, 3})
    Private ReadOnly _b As New VectorSingle(New Single() {4, 5, 6})

    <Fact>
    Public Sub ElementwiseArithmetic()
        NearAll(New Single() {5, 7, 9}, (_a + _b).Contents)
        NearAll(New Single() {-3, -3, -3}, (_a - _b).Contents)
        NearAll(New Single() {4, 10, 18}, (_a * _b).Contents)
        ' Division is elementwise and takes b over a: 4/1, 5/2, 6/3.
        NearAll(New Single() {4, 2.5, 2}, (_b / _a).Contents)
    End Sub

    <Fact>
    Public Sub MatrixProductAndDot()
        Dim m As New MatrixSingle(New Single(,) {{1, 2, 3}, {4, 5, 6}})
        ' A 2×3 matrix times a 3-vector gives two values: 1−3 = −2 and 4−6 = −2.
        NearAll(New Single() {-2, -2}, (m * New VectorSingle(New Single() {1, 0, -1})).Contents)
        ' 1·4 + 2·5 + 3·6 = 32.
        Near(32, _a.Dot(_b))
    End Sub

    <Fact>
    Public Sub ScaleOffsetAndAverage()
        ' Offset returns a new vector, and _a stays {1,2,3}; the Average of 2 on the next line
        ' shows this.
        NearAll(New Single() {2, 3, 4}, VectorSingle.Offset(_a, 1).Contents)
        Near(2, _a.Average())
        ' Scale works in place on _a.
        _a.Scale(2)
        NearAll(New Single() {2, 4, 6}, _a.Contents)
    End Sub

    <Fact>
    Public Sub Limits()
        Dim v As New VectorSingle(New Single() {3, -1, 7, 2})
        Dim low, high As Single
        v.GetIndividualLimits(low, high)
        Assert.Equal({-1.0F, 7.0F}, {low, high})

        ' The arguments are a start index and then a count, so elements 2 and 3, {7, 2}, give 2
        ' and 7.
        v.GetLimits(2, 2, low, high)
        Assert.Equal({2.0F, 7.0F}, {low, high})

        ' This overload returns a DataLimits; start 0 with count 2 covers {3, −1}.
        Dim limits As DataLimits = v.GetLimits(0, 2)
        Assert.Equal({-1.0F, 3.0F}, {limits.Real.Low, limits.Real.High})
    End Sub

End Class

Public Class VectorDoubleTests

    Private ReadOnly _a As New VectorDouble(New Double() {1, 2, 3})
    Private ReadOnly _b As New VectorDouble(New Double() {4, 5, 6})

    <Fact>
    Public Sub ElementwiseArithmetic()
        NearAll(New Double() {5, 7, 9}, (_a + _b).Contents)
        NearAll(New Double() {-3, -3, -3}, (_a - _b).Contents)
        NearAll(New Double() {4, 10, 18}, (_a * _b).Contents)
        NearAll(New Double() {4, 2.5, 2}, (_b / _a).Contents)
    End Sub

    <Fact>
    Public Sub MatrixProductAndDot()
        Dim m As New MatrixDouble(New Double(,) {{1, 2, 3}, {4, 5, 6}})
        NearAll(New Double() {-2, -2}, (m * New VectorDouble(New Double() {1, 0, -1})).Contents)
        Near(32, _a.Dot(_b))
    End Sub

    <Fact>
    Public Sub ScaleOffsetAverageAndLimits()
        NearAll(New Double() {2, 3, 4}, VectorDouble.Offset(_a, 1).Contents)
        ' Unlike in VectorSingle, Scale here is shared and returns a new vector, so Average still
        ' sees {1,2,3}.
        NearAll(New Double() {2, 4, 6}, VectorDouble.Scale(_a, 2).Contents)
        Near(2, _a.Average())

        Dim low, high As Double
        VectorDouble.Limits(New VectorDouble(New Double() {3, -1, 7, 2}), low, high)
        Assert.Equal({-1.0, 7.0}, {low, high})
    End Sub

End Class

Public Class VectorComplexTests

    Private ReadOnly _v As New VectorComplex(New Complex() {Z(1, 1), Z(2, -1)})
    Private ReadOnly _w As New VectorComplex(New Complex() {Z(3, 0), Z(0, 1)})

    <Fact>
    Public Sub ElementwiseArithmetic()
        NearAll(New Complex() {Z(4, 1), Z(2, 0)}, (_v + _w).Contents)
        NearAll(New Complex() {Z(-2, 1), Z(2, -2)}, (_v - _w).Contents)
        ' For the second elements, (2−i)·i = 2i − i² = 1+2i.
        NearAll(New Complex() {Z(3, 3), Z(1, 2)}, (_v * _w).Contents)
        ' (1+i)/3 = 1/3 + i/3 and (2−i)/i = −1−2i; the Single literal keeps the division in
        ' Single.
        NearAll(New Complex() {Z(1 / 3.0F, 1 / 3.0F), Z(-1, -2)}, (_v / _w).Contents)
    End Sub

    <Fact>
    Public Sub MatrixProductAndDot()
        Dim m As New MatrixComplex(New Complex(,) {{Z(1, 1), Z(2, 0)}, {Z(3, 0), Z(4, -2)}})
        NearAll(New Complex() {Z(4, 0), Z(9, -5)}, (m * _v).Contents)
        ' 4+5i = (1+i)·3 + (2−i)·i, so Dot sums the plain products without conjugating either
        ' side.
        Near(Z(4, 5), _v.Dot(_w))
    End Sub

    <Fact>
    Public Sub ScaleOffsetAverageAndConjugate()
        ' The call goes through _v, but _v is also passed explicitly; the result is a new vector,
        ' as Average staying at 1.5 shows. (1+i)(2+i) = 1+3i and (2−i)(2+i) = 5.
        NearAll(New Complex() {Z(1, 3), Z(5, 0)}, _v.Scale(_v, Z(2, 1)).Contents)
        NearAll(New Complex() {Z(2, 0), Z(3, -2)}, VectorComplex.Offset(_v, Z(1, -1)).Contents)
        Near(Z(1.5, 0), _v.Average())
        ' Conjugate changes _v in place.
        _v.Conjugate()
        NearAll(New Complex() {Z(1, -1), Z(2, 1)}, _v.Contents)
    End Sub

    <Fact>
    Public Sub LimitsByMagnitudeRealImaginaryAndPhase()
        Dim magnitude As Range = _v.GetLimits(VectorComplex.WhichOne.Magnitude)
        NearAll(New Single() {CSng(Math.Sqrt(2)), CSng(Math.Sqrt(5))}, New Single() {magnitude.Low, magnitude.High})
        Dim real As Range = _v.GetLimits(VectorComplex.WhichOne.Real)
        NearAll(New Single() {1, 2}, New Single() {real.Low, real.High})
        Dim imaginary As Range = _v.GetLimits(VectorComplex.WhichOne.Imaginary)
        NearAll(New Single() {-1, 1}, New Single() {imaginary.Low, imaginary.High})
        Dim phase As Range = _v.GetLimits(VectorComplex.WhichOne.Phase)
        ' The phase of 1+i is 45, so phases come in degrees; the low end is the negative phase of
        ' 2−i.
        NearAll(New Single() {_v(1).Phase, 45}, New Single() {phase.Low, phase.High})

        ' Start 1 with count 2 skips 9+9i and leaves the same two values as _v, so the results
        ' equal the ones above.
        Dim limits As DataLimits = New VectorComplex(New Complex() {Z(9, 9), Z(1, 1), Z(2, -1)}).GetLimits(1, 2)
        NearAll(New Single() {1, 2, -1, 1, CSng(Math.Sqrt(5)), _v(1).Phase, 45},
                New Single() {limits.Real.Low, limits.Real.High, limits.Imaginary.Low, limits.Imaginary.High, limits.MagnitudeMaximum, limits.Phase.Low, limits.Phase.High})
    End Sub

    <Fact>
    Public Sub CrossSpectrumAndPeakHold()
        ' Each element of the first vector is multiplied by the conjugate of the second's:
        ' (2−i)·(−i) = −1−2i.
        NearAll(New Complex() {Z(3, 3), Z(-1, -2)}, VectorComplex.Cross(_v, _w).Contents)
        ' The instance Cross overwrites its target, so it works on a clone and leaves _v for
        ' PeakHold.
        Dim inPlace As VectorComplex = _v.Clone()
        inPlace.Cross(_w)
        NearAll(New Complex() {Z(3, 3), Z(-1, -2)}, inPlace.Contents)

        _v.PeakHold(New VectorComplex(New Complex() {Z(0, 2), Z(1, 1)}))
        ' The larger magnitude is kept per element: |2i| = 2 beats |1+i| = √2, while |2−i| = √5
        ' beats |1+i|.
        NearAll(New Complex() {Z(0, 2), Z(2, -1)}, _v.Contents)
    End Sub

End Class

Public Class VectorComplexDoubleTests

    Private ReadOnly _v As New VectorComplexDouble(New ComplexDouble() {ZD(1, 1), ZD(2, -1)})
    Private ReadOnly _w As New VectorComplexDouble(New ComplexDouble() {ZD(3, 0), ZD(0, 1)})

    <Fact>
    Public Sub ElementwiseArithmetic()
        NearAll(New ComplexDouble() {ZD(4, 1), ZD(2, 0)}, (_v + _w).Contents)
        NearAll(New ComplexDouble() {ZD(-2, 1), ZD(2, -2)}, (_v - _w).Contents)
        NearAll(New ComplexDouble() {ZD(3, 3), ZD(1, 2)}, (_v * _w).Contents)
        ' In VB, / always divides in floating point, so 1 / 3 is a Double third here.
        NearAll(New ComplexDouble() {ZD(1 / 3, 1 / 3), ZD(-1, -2)}, (_v / _w).Contents)
    End Sub

    <Fact>
    Public Sub MatrixProductAndDot()
        Dim m As New MatrixComplexDouble(New ComplexDouble(,) {{ZD(1, 1), ZD(2, 0)}, {ZD(3, 0), ZD(4, -2)}})
        ' Second row: 3(1+i) + (4−2i)(2−i) = 3+3i + 6−8i = 9−5i.
        NearAll(New ComplexDouble() {ZD(4, 0), ZD(9, -5)}, (m * _v).Contents)
        Near(ZD(4, 5), _v.Dot(_w))
    End Sub

    <Fact>
    Public Sub ScaleOffsetAverageAndConjugate()
        NearAll(New ComplexDouble() {ZD(1, 3), ZD(5, 0)}, _v.Scale(_v, ZD(2, 1)).Contents)
        NearAll(New ComplexDouble() {ZD(2, 0), ZD(3, -2)}, VectorComplexDouble.Offset(_v, ZD(1, -1)).Contents)
        Near(ZD(1.5, 0), _v.Average())
        _v.Conjugate()
        NearAll(New ComplexDouble() {ZD(1, -1), ZD(2, 1)}, _v.Contents)
    End Sub

End Class
