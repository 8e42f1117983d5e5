' Provides small numeric helpers and value types: ordering and swapping pairs, clamping and
' snapping numbers to bounds, intervals or a list of allowed values, single- and double-precision
' ranges, and a three-component Single vector. No type shares state with another, and each method
' works only on its arguments or on the structure it is called on. Range and RangeDouble mark
' emptiness with NaN bounds. Vector instead treats the all-zero vector as empty, and its division
' by zero returns that zero vector. Vector connects to VectorSingle and MatrixSingle by copying
' its three components into and out of a three-element VectorSingle.
Namespace Mathematics


    Public Class Order

        ''' <summary>
        ''' Sorts the pair in place through ByRef so that value1 ends up at or below value2; equal
        ''' values are left alone, and (9, 4) becomes (4, 9).
        ''' </summary>
        Public Shared Sub LowToHigh(ByRef value1 As Integer, ByRef value2 As Integer)

            If value1 > value2 Then

                Dim temp As Integer = value1
                value1 = value2
                value2 = temp

            End If

        End Sub

    End Class


    ''' <summary>
    ''' A range of Single numbers.
    ''' </summary>
    <Serializable()>
    Public Structure Range

#Region "Fields"

        ''' <summary>
        ''' Backing fields; nothing keeps _Low at or below _High, so a range may be stored inverted.
        ''' </summary>
        Private _Low As Single
        Private _High As Single
        ''' <summary>
        ''' Shared sentinel whose bounds are both NaN, the only state IsEmpty reports as empty; a
        ''' default Range() has zero bounds and is not empty.
        ''' </summary>
        Public Shared ReadOnly Empty As New Range(Single.NaN, Single.NaN)

#End Region

#Region "Properties"

        ''' <summary>
        ''' The low value of the range.
        ''' </summary>
        Public Property Low As Single
            Get
                Return _Low
            End Get
            Set(value As Single)
                _Low = value
            End Set
        End Property

        ''' <summary>
        ''' The high value of the range.
        ''' </summary>
        Public Property High As Single
            Get
                Return _High
            End Get
            Set(value As Single)
                _High = value
            End Set
        End Property

        ''' <summary>
        ''' Gets whether the range is empty.
        ''' </summary>
        ReadOnly Property IsEmpty As Boolean
            Get

                ' A range counts as empty only when both bounds are NaN; one real bound, as in
                ' (NaN, 5), makes it non-empty.
                If Single.IsNaN(Low) = False OrElse Single.IsNaN(High) = False Then
                    Return False
                Else
                    Return True
                End If

            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new <see cref="Range">Range</see> using the given low value and high value.
        ''' </summary>
        ''' <param name="low">The low value of the range.</param>
        ''' <param name="high">The high value of the range.</param>
        Sub New(low As Single, high As Single)

            ' Stores the values in the order given without swapping them, so low may exceed high.
            Me.Low = low
            Me.High = high

        End Sub

#End Region

    End Structure


    ''' <summary>
    ''' A range of Double numbers.
    ''' </summary>
    Public Structure RangeDouble

#Region "Fields"

        ''' <summary>
        ''' Same layout and rules as Range but with Double bounds; unlike Range it is not marked
        ''' Serializable.
        ''' </summary>
        Private _Low As Double
        Private _High As Double
        ''' <summary>
        ''' Shared sentinel with both bounds NaN; a default RangeDouble() has zero bounds and is not
        ''' empty.
        ''' </summary>
        Public Shared ReadOnly Empty As New RangeDouble(Double.NaN, Double.NaN)

#End Region

#Region "Properties"

        ''' <summary>
        ''' The low value of the range.
        ''' </summary>
        Public Property Low As Double
            Get
                Return _Low
            End Get
            Set(value As Double)
                _Low = value
            End Set
        End Property

        ''' <summary>
        ''' The high value of the range.
        ''' </summary>
        Public Property High As Double
            Get
                Return _High
            End Get
            Set(value As Double)
                _High = value
            End Set
        End Property

        ''' <summary>
        ''' Gets whether the range is empty.
        ''' </summary>
        ReadOnly Property IsEmpty As Boolean
            Get

                ' Empty only when both bounds are NaN, the same rule as Range.IsEmpty.
                If Double.IsNaN(Low) = False OrElse Double.IsNaN(High) = False Then
                    Return False
                Else
                    Return True
                End If

            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new <see cref="RangeDouble">RangeDouble</see> using the given low value and high value.
        ''' </summary>
        ''' <param name="low">The low value of the range.</param>
        ''' <param name="high">The high value of the range.</param>
        Sub New(low As Double, high As Double)

            Me.Low = low
            Me.High = high

        End Sub

#End Region

    End Structure


    ''' <summary>
    ''' Groups shared helpers for snapping, clamping, swapping and picking the larger of two
    ''' numbers; it keeps no state.
    ''' </summary>
    Public Class Round

        ''' <summary>
        ''' Returns the element at the index chosen by ToGivenIntegerValuesGetIndex, so whatever
        ''' index that method returns is used directly to read the array.
        ''' </summary>
        Public Shared Function ToGivenIntegerValues(ByVal givenValues() As Integer, ByVal fitValue As Integer, ByVal roundUp As Boolean) As Integer
            Dim index As Integer = ToGivenIntegerValuesGetIndex(givenValues, fitValue, roundUp)
            Return givenValues(index)
        End Function

        ''' <summary>
        ''' Scans givenValues once for the element nearest fitValue and returns its index; the array
        ''' need not be sorted, and on ties the earliest element wins because a later one must be
        ''' strictly closer.
        ''' </summary>
        Public Shared Function ToGivenIntegerValuesGetIndex(ByVal givenValues() As Integer, ByVal fitValue As Integer, ByVal roundUp As Boolean) As Integer

            ' An empty array is rejected with an exception before the scan starts.
            If givenValues.Length = 0 Then
                Throw New ArgumentNullException("Given values cannot be of zero length (givenValues.Length = " & givenValues.Length & ").")
            End If

            Dim delta As Integer
            Dim smallestDelta As Integer = Integer.MaxValue
            ' Stays -1 if no element qualifies, which happens when roundUp is True and no element
            ' is greater than fitValue.
            Dim index As Integer = -1
            Dim mag As Integer

            For i As Integer = 0 To givenValues.Length - 1

                delta = givenValues(i) - fitValue

                ' An exact match returns at once in either mode.
                If delta = 0 Then
                    Return i
                Else

                    mag = Math.Abs(delta)

                    ' With roundUp only elements above fitValue are candidates, giving the
                    ' smallest one above it; values {10, 20, 30} with fit 21 give index 2 (30).
                    If roundUp = True Then
                        ' round up

                        If delta > 0 Then
                            ' base value is higher than given value

                            If mag < smallestDelta Then
                                ' delta is positive in this branch, so it equals mag.
                                smallestDelta = delta
                                index = i
                            End If

                        End If

                    Else
                        ' round down

                        If mag < smallestDelta Then
                            ' Without roundUp both sides compete on absolute distance, so the
                            ' nearest value wins even if it is higher: values {10, 20, 30} with
                            ' fit 24 give index 1 (20), and fit 26 gives index 2 (30).
                            smallestDelta = mag
                            index = i
                        End If

                    End If

                End If

            Next

            Return index

        End Function

        ''' <summary>
        ''' Names the generic ToBounds explicitly, so the generic clamp with its upper-first test is
        ''' used rather than the Integer overload.
        ''' </summary>
        Public Shared Function ToIntegerBounds(ByVal value As Integer, ByVal lowerBound As Integer, ByVal upperBound As Integer) As Integer

            Return ToBounds(Of Integer)(value, lowerBound, upperBound)

        End Function

        Public Shared Function ToGivenSingleValues(ByVal givenValues() As Single, ByVal fitValue As Single, ByVal roundUp As Boolean) As Single
            Dim index As Integer = ToGivenSingleValuesGetIndex(givenValues, fitValue, roundUp)
            Return givenValues(index)
        End Function

        ''' <summary>
        ''' Single version of the integer search with the same rules: an exact match returns at
        ''' once, ties keep the earlier element, and roundUp with no larger element yields -1.
        ''' </summary>
        Public Shared Function ToGivenSingleValuesGetIndex(ByVal givenValues() As Single, ByVal fitValue As Single, ByVal roundUp As Boolean) As Integer

            If givenValues.Length = 0 Then
                Throw New ArgumentNullException("Given values cannot be of zero length (givenValues.Length = " & givenValues.Length & ").")
            End If

            Dim delta As Single
            Dim smallestDelta As Single = Single.MaxValue
            Dim index As Integer = -1
            Dim mag As Single

            For i As Integer = 0 To givenValues.Length - 1

                delta = givenValues(i) - fitValue

                If delta = 0.0F Then
                    Return i
                Else

                    mag = Math.Abs(delta)

                    If roundUp = True Then
                        ' round up

                        If delta > 0.0F Then
                            ' base value is higher than given value

                            If mag < smallestDelta Then
                                smallestDelta = delta
                                index = i
                            End If

                        End If

                    Else
                        ' round down

                        If mag < smallestDelta Then
                            smallestDelta = mag
                            index = i
                        End If

                    End If

                End If

            Next

            Return index

        End Function

        ''' <summary>
        ''' Clamps through the generic ToBounds, so a NaN value comes back as lowerBound.
        ''' </summary>
        Public Shared Function ToSingleBounds(ByVal value As Single, ByVal lowerBound As Single, ByVal upperBound As Single) As Single

            Return ToBounds(Of Single)(value, lowerBound, upperBound)

        End Function

        ''' <summary>
        ''' Clamps value to the bounds first and returns the bound itself when value lies outside;
        ''' only values inside the bounds are snapped to the nearest multiple of interval.
        ''' </summary>
        Public Shared Function ToIntervalAndBounds(ByVal value As Single, ByVal interval As Single, ByVal lowerBound As Single, ByVal upperBound As Single) As Single

            If value > upperBound Then
                Return upperBound
            End If

            If value < lowerBound Then
                Return lowerBound
            End If

            Dim low As Single, high As Single
            ' CInt rounds to the nearest whole number (ties to even) rather than truncating, so
            ' low can lie above value; the difference test below still picks the nearer multiple.
            ' With interval 5, value 7 gives 1.4 → 1, low 5, high 10, differences 2 and 3, result
            ' 5; value 8 gives 1.6 → 2, low 10, high 15, differences -2 and 7, result 10.
            low = (CInt(value / interval) * interval)
            high = low + interval

            Dim lowDifference As Single = value - low
            Dim highDifference As Single = high - value

            ' When the two differences are equal the higher multiple wins: value 2.5 with interval
            ' 5 gives low 0 and high 5, both 2.5 away, so the result is 5.
            If lowDifference < highDifference Then
                Return low
            Else
                Return high
            End If

        End Function

        ''' <summary>
        ''' Generic clamp for any IComparable type; the upper bound is tested first, so with
        ''' inverted bounds a value above upperBound still returns upperBound. For Single and
        ''' Double, CompareTo orders NaN below every number, so a NaN value returns lowerBound.
        ''' </summary>
        Public Overloads Shared Function ToBounds(Of T As IComparable(Of T))(ByVal value As T, ByVal lowerBound As T, ByVal upperBound As T) As T

            If value.CompareTo(upperBound) > 0 Then
                Return upperBound
            End If

            If value.CompareTo(lowerBound) < 0 Then
                Return lowerBound
            End If

            Return value

        End Function

        ''' <summary>
        ''' Integer clamp that tests the lower bound first, the reverse of the generic version; the
        ''' order only matters when lowerbound exceeds upperbound.
        ''' </summary>
        Public Overloads Shared Function ToBounds(testValue As Integer, lowerbound As Integer, upperbound As Integer) As Integer

            Select Case testValue

                Case Is < lowerbound
                    Return lowerbound

                Case Is > upperbound
                    Return upperbound

                Case Else
                    Return testValue

            End Select

        End Function

        ''' <summary>
        ''' For a NaN testValue every Is comparison is False, so NaN falls through to Case Else and
        ''' is returned unchanged, unlike with the generic ToBounds.
        ''' </summary>
        Public Overloads Shared Function ToBounds(testValue As Single, lowerbound As Single, upperbound As Single) As Single

            Select Case testValue

                Case Is < lowerbound
                    Return lowerbound

                Case Is > upperbound
                    Return upperbound

                Case Else
                    Return testValue

            End Select

        End Function

        ''' <summary>
        ''' Double clamp with the same lower-first order and NaN pass-through as the Single
        ''' overload.
        ''' </summary>
        Public Overloads Shared Function ToBounds(testValue As Double, lowerbound As Double, upperbound As Double) As Double

            Select Case testValue

                Case Is < lowerbound
                    Return lowerbound

                Case Is > upperbound
                    Return upperbound

                Case Else
                    Return testValue

            End Select

        End Function

        ''' <summary>
        ''' Swaps the two arguments in place through ByRef; unlike Order.LowToHigh it swaps without
        ''' comparing.
        ''' </summary>
        Public Shared Sub [Switch](ByRef firstValue As Integer, ByRef secondValue As Integer)
            Dim temp As Integer = firstValue
            firstValue = secondValue
            secondValue = temp
        End Sub

        Public Shared Sub [Switch](ByRef firstValue As Single, ByRef secondValue As Single)
            Dim temp As Single = firstValue
            firstValue = secondValue
            secondValue = temp
        End Sub

        Public Shared Sub [Switch](ByRef firstValue As Double, ByRef secondValue As Double)
            Dim temp As Double = firstValue
            firstValue = secondValue
            secondValue = temp
        End Sub

        ''' <summary>
        ''' Returns secondValue when the two are equal.
        ''' </summary>
        Public Shared Function getMaxValue(ByVal firstValue As Integer, ByVal secondValue As Integer) As Integer
            If firstValue > secondValue Then
                Return firstValue
            Else
                Return secondValue
            End If
        End Function

        ''' <summary>
        ''' If either argument is NaN the comparison is False, so secondValue is returned.
        ''' </summary>
        Public Shared Function getMaxValue(ByVal firstValue As Single, ByVal secondValue As Single) As Single
            If firstValue > secondValue Then
                Return firstValue
            Else
                Return secondValue
            End If
        End Function

        Public Shared Function getMaxValue(ByVal firstValue As Double, ByVal secondValue As Double) As Double
            If firstValue > secondValue Then
                Return firstValue
            Else
                Return secondValue
            End If
        End Function

    End Class


    ''' <summary>
    ''' Represents a spatial dimension.
    ''' </summary>
    <Serializable()>
    Public Structure Vector

#Region "Fields"

        ''' <summary>
        ''' Vector is a structure, so assigning it or passing it ByVal copies all three components.
        ''' </summary>
        Private _x As Single
        Private _y As Single
        Private _z As Single

#End Region

#Region "Operators"

        ''' <summary>
        ''' Scales each component; together with the next overload the scalar may stand on either
        ''' side, so (1, 2, 3) * 2 = (2, 4, 6).
        ''' </summary>
        Public Shared Operator *(ByVal vectorA As Vector, ByVal scalar As Single) As Vector
            Dim result As New Vector(vectorA._x * scalar, _
                                     vectorA._y * scalar, _
                                     vectorA._z * scalar)
            Return (result)
        End Operator

        Public Shared Operator *(ByVal scalar As Single, ByVal vectorA As Vector) As Vector
            Dim result As New Vector(vectorA._x * scalar, _
                                     vectorA._y * scalar, _
                                     vectorA._z * scalar)
            Return (result)
        End Operator

        ''' <summary>
        ''' Converts to a three-element VectorSingle, applies MatrixSingle's own * operator, and
        ''' reads components 0 to 2 of the product back into a Vector.
        ''' </summary>
        Public Shared Operator *(ByVal matrixA As MatrixSingle, ByVal vectorB As Vector) As Vector

            Dim vectorValue As VectorSingle = vectorB.ToVectorSingle
            vectorValue = matrixA * vectorValue
            Dim result As New Vector(vectorValue)
            Return result

        End Operator

        ''' <summary>
        ''' Dividing by zero returns the zero vector (Vector.Empty) instead of infinite or NaN
        ''' components.
        ''' </summary>
        Public Shared Operator /(ByVal vectorA As Vector, ByVal scalar As Single) As Vector

            If scalar = 0.0F Then

                Return Vector.Empty

            Else

                ' vectorA is a ByVal copy, so changing its fields here leaves the caller's vector
                ' untouched.
                vectorA._x = vectorA._x / scalar
                vectorA._y = vectorA._y / scalar
                vectorA._z = vectorA._z / scalar
                Return (vectorA)

            End If

        End Operator

        Public Shared Operator -(ByVal leftSide As Vector, ByVal rightSide As Vector) As Vector
            Dim difference As New Vector(leftSide._x - rightSide._x, _
                                         leftSide._y - rightSide._y, _
                                         leftSide._z - rightSide._z)
            Return (difference)
        End Operator

        Public Shared Operator +(ByVal leftSide As Vector, ByVal rightSide As Vector) As Vector
            Dim result As New Vector(leftSide._x + rightSide._x, _
                                     leftSide._y + rightSide._y, _
                                     leftSide._z + rightSide._z)
            Return (result)
        End Operator

        ''' <summary>
        ''' Compares components exactly with no tolerance; a NaN component makes = False and
        ''' &lt;&gt; True.
        ''' </summary>
        Public Shared Operator =(ByVal tripletA As Vector, ByVal tripletB As Vector) As Boolean

            Return (tripletA._x = tripletB._x And _
                    tripletA._y = tripletB._y And _
                    tripletA._z = tripletB._z)

        End Operator

        Public Shared Operator <>(ByVal tripletA As Vector, ByVal tripletB As Vector) As Boolean

            Return (tripletA._x <> tripletB._x OrElse _
                    tripletA._y <> tripletB._y OrElse _
                    tripletA._z <> tripletB._z)

        End Operator

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the empty state of the <see cref="Vector">Vector</see>.
        ''' </summary>
        Public Shared Shadows ReadOnly Property Empty As Vector
            Get
                ' Each read builds a new zero vector, which is the state IsEmpty tests for.
                Return New Vector(0, 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' True only when all three components are exactly 0.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return _x = 0.0F AndAlso _y = 0.0F AndAlso _z = 0.0F
            End Get
        End Property

        Public Property X As Single
            Get
                Return _x
            End Get
            Set(value As Single)
                _x = value
            End Set
        End Property

        Public Property Y As Single
            Get
                Return _y
            End Get
            Set(value As Single)
                _y = value
            End Set
        End Property

        Public Property Z As Single
            Get
                Return _z
            End Get
            Set(value As Single)
                _z = value
            End Set
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Reads indices 0, 1 and 2 of the VectorSingle; any further elements are ignored.
        ''' </summary>
        Public Sub New(ByVal vectorA As VectorSingle)

            _x = vectorA(0)
            _y = vectorA(1)
            _z = vectorA(2)

        End Sub

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)

            _x = x
            _y = y
            _z = z

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The ByRef arguments are only read, never changed; the result matches the + operator.
        ''' </summary>
        Public Shared Function Add(ByRef vectorA As Vector, ByRef vectorB As Vector) As Vector
            Dim result As New Vector(vectorA._x + vectorB._x, _
                                     vectorA._y + vectorB._y, _
                                     vectorA._z + vectorB._z)
            Return (result)
        End Function

        ''' <summary>
        ''' Adds in place to this instance; called on a copy, such as a value returned from a
        ''' property, only that copy changes.
        ''' </summary>
        Public Sub Add(ByRef vector As Vector)
            _x += vector._x
            _y += vector._y
            _z += vector._z
        End Sub

        ''' <summary>
        ''' Right-handed cross product of this vector with rightTriplet, so (1, 0, 0) × (0, 1, 0) =
        ''' (0, 0, 1); neither operand is modified.
        ''' </summary>
        Public Function CrossProduct(ByRef rightTriplet As Vector) As Vector
            Dim product As New Vector((Me._y * rightTriplet._z) - (Me._z * rightTriplet._y), _
                                       (Me._z * rightTriplet._x) - (Me._x * rightTriplet._z), _
                                       (Me._x * rightTriplet._y) - (Me._y * rightTriplet._x))
            Return (product)
        End Function

        ''' <summary>
        ''' point2 is a ByVal copy, so subtracting this vector from it in place forms the difference
        ''' without touching the caller's value; from (0, 0, 0) to (3, 4, 0) the result is 5.
        ''' </summary>
        Public Function Distance(ByVal point2 As Vector)
            point2.X -= Me.X
            point2.Y -= Me.Y
            point2.Z -= Me.Z
            Return point2.Magnitude()
        End Function

        ''' <summary>
        ''' Sum of component products, so (1, 2, 3)·(4, 5, 6) = 4 + 10 + 18 = 32.
        ''' </summary>
        Public Function DotProduct(ByRef rightTriplet As Vector) As Single
            Return _x * rightTriplet._x + _y * rightTriplet._y + _z * rightTriplet._z
        End Function

        ''' <summary>
        ''' Delegates to the = operator, so Equals keeps its exact, NaN-sensitive comparison; an
        ''' object that is not a Vector is never equal.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is Vector Then If CType(obj, Vector) = Me Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Overwrites this vector in place from indices 0 to 2, the in-place counterpart of the
        ''' constructor that takes a VectorSingle.
        ''' </summary>
        Public Sub FromVectorSingle(ByVal value As VectorSingle)

            _x = value(0)
            _y = value(1)
            _z = value(2)

        End Sub

        Public Function Magnitude() As Single
            Return Magnitude(False)
        End Function

        ''' <summary>
        ''' With omitSquareRoot the squared length is returned, 25 for (3, 4, 0) instead of 5, which
        ''' is enough for comparing lengths; the sum is computed in Double and narrowed to Single.
        ''' </summary>
        Public Function Magnitude(ByVal omitSquareRoot As Boolean) As Single

            If omitSquareRoot Then
                Return (Math.Pow(Me._x, 2) + Math.Pow(Me._y, 2) + Math.Pow(Me._z, 2))
            Else
                Return (Math.Sqrt(Math.Pow(Me._x, 2) + Math.Pow(Me._y, 2) + Math.Pow(Me._z, 2)))
            End If

        End Function

        ''' <summary>
        ''' Normalizes the direction to the target and steps distance along it, so the step length
        ''' does not depend on how far away the target is: from (0, 0, 0) toward (10, 0, 0) with
        ''' distance 3 the result is (3, 0, 0). A distance larger than the gap carries past the
        ''' target, and when the target equals this point the direction stays zero and nothing
        ''' moves.
        ''' </summary>
        Public Sub MoveTowardsPoint(ByVal towardsPoint As Vector, ByVal distance As Single)

            Dim vectorA As Vector = towardsPoint - Me
            vectorA.Normalize()
            _x += vectorA.X * distance
            _y += vectorA.Y * distance
            _z += vectorA.Z * distance

        End Sub

        ''' <summary>
        ''' Scales to length 1 in place; a zero vector is left as it is because the length test
        ''' skips the division.
        ''' </summary>
        Public Sub Normalize()
            Dim length As Single = Magnitude(False)
            If length > 0.0F Then
                _x /= length
                _y /= length
                _z /= length
            End If
        End Sub

        ''' <summary>
        ''' Gives the same result as the - operator; the ByRef arguments are only read.
        ''' </summary>
        Public Shared Function Subtract(ByRef vectorA As Vector, ByRef vectorB As Vector) As Vector
            Dim difference As New Vector(vectorA._x - vectorB._x, vectorA._y - vectorB._y, vectorA._z - vectorB._z)
            Return (difference)
        End Function

        ''' <summary>
        ''' Copies the components into a new three-element array in x, y, z order, the layout that
        ''' the VectorSingle constructor and FromVectorSingle read back.
        ''' </summary>
        Public Function ToVectorSingle() As VectorSingle

            Dim valueArray(2) As Single
            valueArray(0) = _x
            valueArray(1) = _y
            valueArray(2) = _z
            Return New VectorSingle(valueArray)

        End Function

#End Region

    End Structure

End Namespace
