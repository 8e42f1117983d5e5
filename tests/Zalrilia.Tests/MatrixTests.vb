Imports Zalrilia.Mathematics

Public Class MatrixSingleTests

    ''' <summary>
    ''' A 2×3 matrix shared by the tests in this class. xUnit builds a new instance for every test,
    ''' so each test gets an untouched copy.
    ''' </summary>
    Private ReadOnly _a As New MatrixSingle(New Single(,) {{1, 2, 3}, {4, 5, 6}})

    <Fact>
    Public Sub AddSubtractMultiplyScaleAndOffset()
        Dim b As New MatrixSingle(New Single(,) {{6, 5, 4}, {3, 2, 1}})
        ' Addition and subtraction work element by element: 1+6=7 in every cell, and 1−6=−5 in the
        ' first cell.
        NearAll(New Single(,) {{7, 7, 7}, {7, 7, 7}}, (_a + b).Contents)
        NearAll(New Single(,) {{-5, -3, -1}, {1, 3, 5}}, (_a - b).Contents)
        ' The product of a 2×3 and a 3×2 matrix is 2×2. For example, 1·7+2·9+3·11=58 and
        ' 4·8+5·10+6·12=154.
        NearAll(New Single(,) {{58, 64}, {139, 154}}, (_a * New MatrixSingle(New Single(,) {{7, 8}, {9, 10}, {11, 12}})).Contents)
        ' Scale multiplies every element by the factor, and Offset adds the value to every
        ' element.
        NearAll(New Single(,) {{2, 4, 6}, {8, 10, 12}}, MatrixSingle.Scale(_a, 2).Contents)
        NearAll(New Single(,) {{2, 3, 4}, {5, 6, 7}}, MatrixSingle.Offset(_a, 1).Contents)
        ' After the operators, Scale and Offset, the matrix must still hold its original values,
        ' so each of them returns a new matrix.
        NearAll(New Single(,) {{1, 2, 3}, {4, 5, 6}}, _a.Contents)

        ' The in-place product writes into one of its inputs.
        Dim square As New MatrixSingle(New Single(,) {{1, 2}, {3, 4}})
        ' Squaring [[1,2],[3,4]] gives [[7,10],[15,22]]; for example, 1·1+2·3=7 and 3·2+4·4=22.
        ' Matching it proves each entry is built from the original values, not from cells already
        ' overwritten.
        MatrixSingle.Multiply(square, square, square)
        NearAll(New Single(,) {{7, 10}, {15, 22}}, square.Contents)
    End Sub

    <Fact>
    Public Sub TransposesSquareAndRectangular()
        ' A 2×3 matrix becomes 3×2, with row i turning into column i.
        NearAll(New Single(,) {{1, 4}, {2, 5}, {3, 6}}, MatrixSingle.Transpose(_a).Contents)
        NearAll(New Single(,) {{1, 3}, {2, 4}}, MatrixSingle.Transpose(New MatrixSingle(New Single(,) {{1, 2}, {3, 4}})).Contents)
    End Sub

    <Fact>
    Public Sub InvertsRegularThrowsOnSingularAndGivesDeterminant()
        Dim regular As New MatrixSingle(New Single(,) {{4, 7}, {2, 6}})
        ' The determinant of [[4,7],[2,6]] is 4·6−7·2=10. The inverse is [[6,−7],[−2,4]]/10, which
        ' is [[0.6,−0.7],[−0.2,0.4]].
        regular.Invert()
        NearAll(New Single(,) {{0.6, -0.7}, {-0.2, 0.4}}, regular.Contents)

        Dim singular As New MatrixSingle(New Single(,) {{1, 2}, {2, 4}})
        ' The second row is twice the first, so elimination finds a zero pivot at row index 1 and
        ' throws a plain Exception.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() singular.Invert())
        Assert.Equal("Singularity at Row: 1", ex.Message)
        ' The failed Invert must leave the matrix exactly as it was.
        NearAll(New Single(,) {{1, 2}, {2, 4}}, singular.Contents)

        ' Expanding along the first row gives 2·(0·5−(−1)·4) + 3·(2·5−(−1)·1) + 1·(2·4−0·1) =
        ' 8+33+8 = 49.
        Near(49, New MatrixSingle(New Single(,) {{2, -3, 1}, {2, 0, -1}, {1, 4, 5}}).Determinant())
    End Sub

    <Fact>
    Public Sub AddsMatrixToThreeDimensionalVectors()
        ' The single column holds one (x, y, z) offset per vector: rows 0–2 belong to the first
        ' vector and rows 3–5 to the second. So (10,20,30) becomes (11,22,33).
        Dim offsets As New MatrixSingle(New Single(,) {{1}, {2}, {3}, {4}, {5}, {6}})
        Dim vectors() As Vector = {New Vector(10, 20, 30), New Vector(40, 50, 60)}
        ' The array bound of 1 gives two output slots, one for each input vector.
        Dim vectorsOut(1) As Vector

        MatrixSingle.Add(offsets, vectors, vectorsOut)

        Assert.Equal(New Vector(11, 22, 33), vectorsOut(0))
        Assert.Equal(New Vector(44, 55, 66), vectorsOut(1))
        Dim twoColumns As New MatrixSingle(New Single(,) {{1, 1}, {2, 2}, {3, 3}})
        ' A matrix with two columns is rejected with InvalidOperationException, even with a valid
        ' vector and output array.
        Assert.Throws(Of InvalidOperationException)(Sub() MatrixSingle.Add(twoColumns, {New Vector(10, 20, 30)}, vectorsOut))
    End Sub

    <Fact>
    Public Sub IdentityAndRotationApplyToVector()
        Dim v As New Vector(1, 2, 3)
        ' Multiplying the 3×3 identity matrix by a vector must return the vector unchanged.
        Assert.Equal(v, MatrixSingle.GetIdentity(3) * v)

        ' Rows [cos, sin, 0], [-sin, cos, 0] times the column (1, 0, 0).
        Dim turned As Vector = MatrixSingle.RotateZ(CSng(Math.PI / 2)) * New Vector(1, 0, 0)
        ' With an angle of π/2, cos is 0 and sin is 1. So x' = cos·1 = 0, y' = −sin·1 = −1 and z
        ' stays 0.
        Near(0, turned.X)
        Near(-1, turned.Y)
        Near(0, turned.Z)
    End Sub

End Class

Public Class MatrixDoubleTests

    ''' <summary>
    ''' The same 2×3 values as the Single tests, so the expected results are identical in Double.
    ''' </summary>
    Private ReadOnly _a As New MatrixDouble(New Double(,) {{1, 2, 3}, {4, 5, 6}})

    <Fact>
    Public Sub AddSubtractMultiplyScaleAndOffset()
        Dim b As New MatrixDouble(New Double(,) {{6, 5, 4}, {3, 2, 1}})
        NearAll(New Double(,) {{7, 7, 7}, {7, 7, 7}}, (_a + b).Contents)
        NearAll(New Double(,) {{-5, -3, -1}, {1, 3, 5}}, (_a - b).Contents)
        NearAll(New Double(,) {{58, 64}, {139, 154}}, (_a * New MatrixDouble(New Double(,) {{7, 8}, {9, 10}, {11, 12}})).Contents)
        NearAll(New Double(,) {{2, 4, 6}, {8, 10, 12}}, MatrixDouble.Scale(_a, 2).Contents)
        NearAll(New Double(,) {{2, 3, 4}, {5, 6, 7}}, MatrixDouble.Offset(_a, 1).Contents)
        ' As in the Single version, _a must keep its values after the operators, Scale and Offset.
        NearAll(New Double(,) {{1, 2, 3}, {4, 5, 6}}, _a.Contents)
    End Sub

    <Fact>
    Public Sub TransposesSquareAndRectangular()
        NearAll(New Double(,) {{1, 4}, {2, 5}, {3, 6}}, MatrixDouble.Transpose(_a).Contents)
        NearAll(New Double(,) {{1, 3}, {2, 4}}, MatrixDouble.Transpose(New MatrixDouble(New Double(,) {{1, 2}, {3, 4}})).Contents)
    End Sub

    <Fact>
    Public Sub InvertsRegularThrowsOnSingularAndGivesDeterminant()
        Dim regular As New MatrixDouble(New Double(,) {{4, 7}, {2, 6}})
        regular.Invert()
        ' Same inverse as in the Single case: determinant 10 and adjugate [[6,−7],[−2,4]].
        NearAll(New Double(,) {{0.6, -0.7}, {-0.2, 0.4}}, regular.Contents)

        Dim singular As New MatrixDouble(New Double(,) {{1, 2}, {2, 4}})
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() singular.Invert())
        ' The rows are again dependent. The Double matrix reports "Error at Row: 1" rather than
        ' the Single message, so each test fixes its own text.
        Assert.Equal("Error at Row: 1", ex.Message)

        ' The determinant is 49, by the same first-row expansion as in the Single test.
        Near(49, New MatrixDouble(New Double(,) {{2, -3, 1}, {2, 0, -1}, {1, 4, 5}}).Determinant())
    End Sub

End Class

Public Class MatrixComplexTests

    ''' <summary>
    ''' A 2×3 complex matrix whose entries mix purely real, purely imaginary and general values.
    ''' </summary>
    Private ReadOnly _a As New MatrixComplex(New Complex(,) {{Z(1, 1), Z(2, 0), Z(0, -1)}, {Z(0, 0), Z(3, -1), Z(1, 0)}})

    <Fact>
    Public Sub AddSubtractMultiplyScaleOffsetAndConjugate()
        Dim b As New MatrixComplex(New Complex(,) {{Z(0, 1), Z(1, 0), Z(1, 0)}, {Z(2, 0), Z(0, -1), Z(0, 0)}})
        ' Complex addition works per element, for example (1+i)+(i)=1+2i and (3−i)+(−i)=3−2i.
        NearAll(New Complex(,) {{Z(1, 2), Z(3, 0), Z(1, -1)}, {Z(2, 0), Z(3, -2), Z(1, 0)}}, (_a + b).Contents)
        NearAll(New Complex(,) {{Z(1, 0), Z(1, 0), Z(-1, -1)}, {Z(-2, 0), Z(3, 0), Z(1, 0)}}, (_a - b).Contents)
        Dim c As New MatrixComplex(New Complex(,) {{Z(1, 0), Z(0, 1)}, {Z(2, -1), Z(0, 0)}, {Z(1, 2), Z(1, 0)}})
        ' Cell (0,0) is (1+i)·1 + 2·(2−i) + (−i)·(1+2i) = (1+i) + (4−2i) + (2−i) = 7−2i. Cell
        ' (0,1) is (1+i)·i + 0 + (−i)·1 = −1.
        NearAll(New Complex(,) {{Z(7, -2), Z(-1, 0)}, {Z(6, -3), Z(1, 0)}}, (_a * c).Contents)
        ' Scaling by 2+i gives (1+i)(2+i) = 2+3i+i² = 1+3i in the first cell.
        NearAll(New Complex(,) {{Z(1, 3), Z(4, 2), Z(1, -2)}, {Z(0, 0), Z(7, 1), Z(2, 1)}}, MatrixComplex.Scale(_a, Z(2, 1)).Contents)
        ' Offset adds 1−i to each element, so 1+i becomes 2 and 0 becomes 1−i.
        NearAll(New Complex(,) {{Z(2, 0), Z(3, -1), Z(1, -2)}, {Z(1, -1), Z(4, -2), Z(2, -1)}}, MatrixComplex.Offset(_a, Z(1, -1)).Contents)

        Dim conjugated As New MatrixComplex(_a.Contents)
        ' Conjugate negates the imaginary part of every element in place, so 1+i becomes 1−i and
        ' −i becomes i.
        conjugated.Conjugate()
        NearAll(New Complex(,) {{Z(1, -1), Z(2, 0), Z(0, 1)}, {Z(0, 0), Z(3, 1), Z(1, 0)}}, conjugated.Contents)
    End Sub

    <Fact>
    Public Sub TransposesSquareAndRectangular()
        ' Transpose only swaps positions. Each element keeps the sign of its imaginary part, so
        ' this is not the conjugate transpose.
        NearAll(New Complex(,) {{Z(1, 1), Z(0, 0)}, {Z(2, 0), Z(3, -1)}, {Z(0, -1), Z(1, 0)}}, MatrixComplex.Transpose(_a).Contents)
        NearAll(New Complex(,) {{Z(1, 1), Z(3, 0)}, {Z(2, 0), Z(4, -2)}},
                MatrixComplex.Transpose(New MatrixComplex(New Complex(,) {{Z(1, 1), Z(2, 0)}, {Z(3, 0), Z(4, -2)}})).Contents)
    End Sub

    <Fact>
    Public Sub InvertsRegularThrowsOnSingularAndGivesDeterminant()
        Dim regular As New MatrixComplex(New Complex(,) {{Z(1, 1), Z(2, 0)}, {Z(3, 0), Z(4, -2)}})
        ' The determinant is (1+i)(4−2i)−6 = 6+2i−6 = 2i. The inverse is
        ' [[4−2i,−2],[−3,1+i]]/(2i); for example, (4−2i)/(2i) = −1−2i and (1+i)/(2i) = 0.5−0.5i.
        regular.Invert()
        NearAll(New Complex(,) {{Z(-1, -2), Z(0, 1)}, {Z(0, 1.5), Z(0.5, -0.5)}}, regular.Contents)

        ' The second column is twice the first, since 2+2i = 2(1+i) and 2 = 2·1, so no inverse
        ' exists.
        Dim singular As New MatrixComplex(New Complex(,) {{Z(1, 1), Z(2, 2)}, {Z(1, 0), Z(2, 0)}})
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() singular.Invert())
        Assert.Equal("Singularity at Row: 1", ex.Message)

        ' Expanding along the first row gives i·((1+i)(1−i)−0) + 1·(2·1−0) = 2i+2.
        Near(Z(2, 2), New MatrixComplex(New Complex(,) {{Z(0, 1), Z(0, 0), Z(1, 0)}, {Z(2, 0), Z(1, 1), Z(0, 0)}, {Z(0, 0), Z(1, 0), Z(1, -1)}}).Determinant())
    End Sub

End Class

Public Class MatrixComplexDoubleTests

    ''' <summary>
    ''' The same entries as the Single complex tests, so every expected value carries over.
    ''' </summary>
    Private ReadOnly _a As New MatrixComplexDouble(New ComplexDouble(,) {{ZD(1, 1), ZD(2, 0), ZD(0, -1)}, {ZD(0, 0), ZD(3, -1), ZD(1, 0)}})

    <Fact>
    Public Sub AddSubtractMultiplyScaleOffsetAndConjugate()
        Dim b As New MatrixComplexDouble(New ComplexDouble(,) {{ZD(0, 1), ZD(1, 0), ZD(1, 0)}, {ZD(2, 0), ZD(0, -1), ZD(0, 0)}})
        NearAll(New ComplexDouble(,) {{ZD(1, 2), ZD(3, 0), ZD(1, -1)}, {ZD(2, 0), ZD(3, -2), ZD(1, 0)}}, (_a + b).Contents)
        NearAll(New ComplexDouble(,) {{ZD(1, 0), ZD(1, 0), ZD(-1, -1)}, {ZD(-2, 0), ZD(3, 0), ZD(1, 0)}}, (_a - b).Contents)
        Dim c As New MatrixComplexDouble(New ComplexDouble(,) {{ZD(1, 0), ZD(0, 1)}, {ZD(2, -1), ZD(0, 0)}, {ZD(1, 2), ZD(1, 0)}})
        NearAll(New ComplexDouble(,) {{ZD(7, -2), ZD(-1, 0)}, {ZD(6, -3), ZD(1, 0)}}, (_a * c).Contents)
        NearAll(New ComplexDouble(,) {{ZD(1, 3), ZD(4, 2), ZD(1, -2)}, {ZD(0, 0), ZD(7, 1), ZD(2, 1)}}, MatrixComplexDouble.Scale(_a, ZD(2, 1)).Contents)
        NearAll(New ComplexDouble(,) {{ZD(2, 0), ZD(3, -1), ZD(1, -2)}, {ZD(1, -1), ZD(4, -2), ZD(2, -1)}}, MatrixComplexDouble.Offset(_a, ZD(1, -1)).Contents)

        Dim conjugated As New MatrixComplexDouble(_a.Contents)
        conjugated.Conjugate()
        ' As in the Single complex test, Conjugate flips the sign of every imaginary part of the
        ' constructed matrix.
        NearAll(New ComplexDouble(,) {{ZD(1, -1), ZD(2, 0), ZD(0, 1)}, {ZD(0, 0), ZD(3, 1), ZD(1, 0)}}, conjugated.Contents)
    End Sub

    <Fact>
    Public Sub TransposesSquareAndRectangular()
        NearAll(New ComplexDouble(,) {{ZD(1, 1), ZD(0, 0)}, {ZD(2, 0), ZD(3, -1)}, {ZD(0, -1), ZD(1, 0)}}, MatrixComplexDouble.Transpose(_a).Contents)
        NearAll(New ComplexDouble(,) {{ZD(1, 1), ZD(3, 0)}, {ZD(2, 0), ZD(4, -2)}},
                MatrixComplexDouble.Transpose(New MatrixComplexDouble(New ComplexDouble(,) {{ZD(1, 1), ZD(2, 0)}, {ZD(3, 0), ZD(4, -2)}})).Contents)
    End Sub

    <Fact>
    Public Sub InvertsRegularThrowsOnSingularAndGivesDeterminant()
        Dim regular As New MatrixComplexDouble(New ComplexDouble(,) {{ZD(1, 1), ZD(2, 0)}, {ZD(3, 0), ZD(4, -2)}})
        regular.Invert()
        ' The same inverse as the Single complex case, with determinant 2i.
        NearAll(New ComplexDouble(,) {{ZD(-1, -2), ZD(0, 1)}, {ZD(0, 1.5), ZD(0.5, -0.5)}}, regular.Contents)

        Dim singular As New MatrixComplexDouble(New ComplexDouble(,) {{ZD(1, 1), ZD(2, 2)}, {ZD(1, 0), ZD(2, 0)}})
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() singular.Invert())
        ' This matrix type reports the singular case as "Invert Error: 2", unlike the row-based
        ' messages of the other types.
        Assert.Equal("Invert Error: 2", ex.Message)

        ' The determinant is 2+2i, by the same first-row expansion as in the Single complex test.
        Near(Z(2, 2), New MatrixComplexDouble(New ComplexDouble(,) {{ZD(0, 1), ZD(0, 0), ZD(1, 0)}, {ZD(2, 0), ZD(1, 1), ZD(0, 0)}, {ZD(0, 0), ZD(1, 0), ZD(1, -1)}}).Determinant())
    End Sub

End Class
