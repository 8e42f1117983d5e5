Imports System.Runtime.InteropServices

Namespace Mathematics

''' <summary>
''' Represents a vector of double precision floating point real numbers.
''' </summary>
<Serializable()> _
Public Class VectorDouble
    Implements ICloneable, IEnumerable

#Region " Exports "
    ''' <summary>
    ''' Add vector B to vector A and return the result in vector in place.
    ''' </summary>
    ''' <param name="AMatrix">Vector A length M x 1.</param>
    ''' <param name="BMatrix">Vector B length M x 1.</param>
    ''' <param name="NumberOfRows">Number of rows in A and B (M).</param>
    ''' <param name="AlwaysOne">Always 1.</param>
    ''' <param name="OutputMatrix">Output matrix length M x 1.</param>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8add_")> _
    Private Shared Sub _Add( _
        <[In]()> ByVal AMatrix() As Double, _
        <[In]()> ByVal BMatrix() As Double, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As Double _
    )
    End Sub

    ''' <summary>
    ''' Subtract vector B from vector A and return the result in vector in place.
    ''' </summary>
    ''' <param name="AMatrix">Vector A length M x 1.</param>
    ''' <param name="BMatrix">Vector B length M x 1.</param>
    ''' <param name="NumberOfRows">Number of rows in A and B (M).</param>
    ''' <param name="AlwaysOne">Always 1.</param>
    ''' <param name="OutputMatrix">Output matrix length M x 1.</param>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8subtract_")> _
    Private Shared Sub _Subtract( _
        <[In]()> ByVal AMatrix() As Double, _
        <[In]()> ByVal BMatrix() As Double, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As Double _
    )
    End Sub

    ''' <summary>
    ''' Multiply matrix A by vector B and return the result in vector.
    ''' </summary>
    ''' <param name="AMatrix">Matrix A length M x N.</param>
    ''' <param name="BMatrix">Matrix B length N x 1.</param>
    ''' <param name="NumberOfRowsA">Number of rows in A (M).</param>
    ''' <param name="NumberOfCross">Number of columns in A and number of rows in B (N).</param>
    ''' <param name="AlwaysOne">Always 1.</param>
    ''' <param name="OutputMatrix">Output matrix length M x 1.</param>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8multiply_")> _
    Private Shared Sub _Multiply( _
        <[In]()> ByVal AMatrix(,) As Double, _
        <[In]()> ByVal BMatrix() As Double, _
        ByRef NumberOfRowsA As Integer, _
        ByRef NumberOfCross As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As Double)
    End Sub

    ''' <summary>
    ''' Multiply vector A by vector B and return the result matrix.
    ''' This is actually a dot product.
    ''' </summary>
    ''' <param name="AMatrix">Vector A length N x 1.</param>
    ''' <param name="BMatrix">Vector A length N x 1.</param>
    ''' <param name="AlwaysOne1">Always 1.</param>
    ''' <param name="NumberOfCross">Length of vectors A and B (N).</param>
    ''' <param name="AlwaysOne2">Always 1.</param>
    ''' <param name="OutputMatrix">Output matrix length 1 x 1.</param>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8multiply_")> _
    Private Shared Sub _Dot( _
        <[In]()> ByVal AMatrix() As Double, _
        <[In]()> ByVal BMatrix() As Double, _
        ByRef AlwaysOne1 As Integer, _
        ByRef NumberOfCross As Integer, _
        ByRef AlwaysOne2 As Integer, _
        <Out()> ByVal OutputMatrix() As Double)
    End Sub

    ''' <summary>
    ''' Multiply vector A by vector B element-by-element (.* in MATLAB) and return the result in vector in place.
    ''' </summary>
    ''' <param name="AMatrix">Vector A length M x 1.</param>
    ''' <param name="BMatrix">Vector B length M x 1.</param>
    ''' <param name="NumberOfRows">Number of rows in A and B (M).</param>
    ''' <param name="AlwaysOne">Always 1.</param>
    ''' <param name="OutputMatrix">Output matrix length M x 1.</param>
    ''' <remarks>This function is also known as the Hadamard or Schur Product.</remarks>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8multiplyterm_")> _
    Private Shared Sub _MultiplyTerm( _
        <[In]()> ByVal AMatrix() As Double, _
        <[In]()> ByVal BMatrix() As Double, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As Double _
        )
    End Sub

    ''' <summary>
    ''' Divide vector A by vector B element-by-element (./ in MATLAB) and return the result in vector in place.
    ''' </summary>
    ''' <param name="AMatrix">Vector A length M x 1.</param>
    ''' <param name="BMatrix">Vector B length M x 1.</param>
    ''' <param name="NumberOfRows">Number of rows in A and B (M).</param>
    ''' <param name="AlwaysOne">Always 1.</param>
    ''' <param name="OutputMatrix">Output matrix length M x 1.</param>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8divideterm_")> _
    Private Shared Sub _DivideTerm( _
        <[In]()> ByVal AMatrix() As Double, _
        <[In]()> ByVal BMatrix() As Double, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As Double _
    )
    End Sub

    ''' <summary>
    ''' Scale the matrix A by ScaleFactor in place.
    ''' Performs A = A * ScaleFactor.
    ''' </summary>
    ''' <param name="AMatrix">Matrix length M x 1.</param>
    ''' <param name="NumberOfRows">Number of rows in matrix A (M).</param>
    ''' <param name="AlwaysOne">Always 1.</param>
    ''' <param name="ScaleFactor">Matix values are scaled by ScaleFactor.</param>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8scale_")> _
    Private Shared Sub _Scale( _
        <[In](), Out()> ByVal AMatrix() As Double, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        ByRef ScaleFactor As Double _
    )
    End Sub

    ''' <summary>
    ''' Offset the values in matix A by Offset value in place.
    ''' Performs A = A + Offset.
    ''' </summary>
    ''' <param name="AMatrix">Matrix length M x 1.</param>
    ''' <param name="NumberOfRows">Number of rows in matrix A (M).</param>
    ''' <param name="AlwaysOne">Always 1.</param>
    ''' <param name="Offset">Matix values are incremented by Offset value.</param>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8offset_")> _
    Private Shared Sub _Offset( _
        <[In](), Out()> ByVal AMatrix() As Double, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        ByRef Offset As Double _
    )
    End Sub

    ''' <summary>
    ''' Scalars go by reference, so the native side gets pointers. Literals and properties reach it
    ''' as temporary copies. The only caller passes 1 and Length, e.g. 1 and 5 for a five-element
    ''' vector.
    ''' </summary>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8average_")> _
    Private Shared Function _Average( _
        <[In]()> ByVal RealArray() As Double, _
        ByRef startSample As Integer, _
        ByRef endSample As Integer _
        ) As Double
    End Function

    ''' <summary>
    ''' Native minimum and maximum over the first NumberOfSamples elements, written back through the
    ''' two by-reference outputs. Limits calls it only when the vector has at least one element.
    ''' </summary>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="r8minmax_")> _
    Private Shared Sub _MinMax( _
        <[In]()> ByVal RealArray() As Double, _
        ByRef NumberOfSamples As Integer, _
        ByRef MinValue As Double, _
        ByRef MaxValue As Double _
        )
    End Sub
#End Region

    ''' <summary>
    ''' The one backing array for the vector. Add, Subtract, Multiply and Divide swap in a newly
    ''' built array. Scale and Offset let the native routine overwrite this one directly.
    ''' </summary>
    Private _vector() As Double

    ''' <summary>
    ''' Gets the contents of the vector as a one-dimensional array.
    ''' </summary>
    Public ReadOnly Property Contents() As Double()
        Get
            ' Returns the live array, not a copy. The static operations pass result.Contents to
            ' the native routine as the output buffer. A held reference sees later Scale, Offset
            ' and Clear changes. It does not see Add, Subtract, Multiply, Divide or Resize, which
            ' replace the array.
            Return _vector
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value at a specified vector location.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As Double
        Get
            ' Zero-based. An index outside 0 to Length - 1 throws IndexOutOfRangeException.
            Return _vector(index)
        End Get
        Set(ByVal value As Double)
            _vector(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value at a specified vector location.
    ''' </summary>
    Public Property ItemOne(ByVal index As Integer) As Double
        Get
            ' One-based view of the same array: ItemOne(1) is Item(0) and ItemOne(Length) is the
            ' last element. ItemOne(0) throws IndexOutOfRangeException.
            Return _vector(index - 1)
        End Get
        Set(ByVal value As Double)
            _vector(index - 1) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the length of the vector.
    ''' </summary>
    Public ReadOnly Property Length() As Integer
        Get
            Return _vector.Length
        End Get
    End Property

    ''' <summary>
    ''' Initializes a column vector of the specified length.
    ''' </summary>
    ''' <param name="length">The vector length.</param>
    ''' <exception cref="System.ArgumentException">
    ''' The length is a negative number.
    ''' </exception>
    Public Sub New(ByVal length As Integer)
        If length < 0 Then
            Throw New ArgumentException("length must be 0 or greater.")
        End If
        ' When _vector is Nothing, Array.Resize allocates a zero-filled array of that size. New(0)
        ' therefore yields an empty array rather than Nothing.
        Array.Resize(_vector, length)
    End Sub

    ''' <summary>
    ''' Initializes a column vector using a specified one-dimensional array.
    ''' </summary>
    ''' <param name="data">The one-dimensional array used to initialize the column vector.</param>
    Public Sub New(ByVal data() As Double)
        ' Array.Clone gives the vector its own copy of the values, so later changes to data do not
        ' reach it. A Nothing argument throws NullReferenceException.
        _vector = CType(data.Clone, Double())
    End Sub

    ''' <summary>
    ''' Adds values of the other vector to itself in place.
    ''' </summary>
    ''' <param name="vector">The vector to add.</param>
    Public Sub Add(ByVal vector As VectorDouble)
        ' Assigns the new result array rather than writing into the current one, so the native
        ' output buffer never overlaps an input. v.Add(v) doubles every element. Arrays obtained
        ' earlier from Contents keep the old values.
        _vector = Add(Me, vector).Contents
    End Sub


    ''' <summary>
    ''' Adds values of vector A to vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to be added to (augend).</param>
    ''' <param name="vectorB">The vector to add (addend).</param>
    ''' <returns>A new vector with the added values of vector A and B.</returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Function Add(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As VectorDouble
        ' The native routine gets one count, vectorA.Length, for both inputs and the output. Both
        ' arrays must hold that many elements, so this check has to come first.
        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
                "Vector A's length and B's length are not equal (Ai != Bi). They cannot be added (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        ' A fresh array of exactly vectorA.Length elements serves as the native output buffer,
        ' filled through the Out marshaling.
        Dim result As New VectorDouble(vectorA.Length)
        _Add(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, result.Contents)
        Return result
    End Function

    ''' <summary>
    ''' Adds values of vector A to vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to be added to (augend).</param>
    ''' <param name="vectorB">The vector to add (addend).</param>
    ''' <returns>A new vector with the added values of vector A and B.</returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Operator +(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As VectorDouble
        Return Add(vectorA, vectorB)
    End Operator

    ''' <summary>
    ''' Calculates the average value in the vector.
    ''' </summary>
    ''' <returns>The "mean" of the values in the vector.</returns>
    Public Function Average() As Double
        Return Average(Me)
    End Function

    ''' <summary>
    ''' Calculates the mean value in the vector.
    ''' </summary>
    ''' <param name="vector">The vector to find the mean value of.</param>
    ''' <returns>The "mean" of the values in the vector.</returns>
    Public Shared Function Average(ByVal vector As VectorDouble) As Double
        ' The bounds 1 and Length cover every element. For [2, 4, 6] the mean is 4.
        Return _Average(vector.Contents, 1, vector.Length)
    End Function

    ''' <summary>
    ''' Clears the matrix of any values.
    ''' </summary>
    Public Sub Clear()
        ' Sets every element to 0.0. The length and the array reference stay the same, so arrays
        ' obtained from Contents see the zeros.
        Array.Clear(_vector, 0, Me.Length)
    End Sub

    ''' <summary>
    ''' Divides the values of vector by the values of the other vector in place.
    ''' </summary>
    ''' <param name="vector">The vector to be divided by.</param>
    Public Sub Divide(ByVal vector As VectorDouble)
        ' The quotient array replaces the current one instead of being written into it.
        _vector = Divide(Me, vector)._vector
    End Sub

    ''' <summary>
    ''' Divides the values of vector A by the values of vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to be divided by.</param>
    ''' <param name="vectorB">The vector to divide with.</param>
    ''' <returns>
    ''' A new vector with the divided values of vectorA and vectorB.
    ''' </returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Function Divide(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As VectorDouble
        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
                "Vector A and B's length are not equal. They cannot be divided (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        Dim result As New VectorDouble(vectorA.Length)
        ' Element-wise quotient with A first: [6, 9] / [2, 3] gives [3, 3].
        _DivideTerm(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, result.Contents)
        Return result
    End Function

    ''' <summary>
    ''' Divides the values of vector A by the values of vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to be divided by.</param>
    ''' <param name="vectorB">The vector to divide with.</param>
    ''' <returns>
    ''' A new vector with the divided values of vectorA and vectorB.
    ''' </returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Operator /(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As VectorDouble
        Return Divide(vectorA, vectorB)
    End Operator

    ''' <summary>
    ''' Finds the dot product of the values of this vector with another vector.
    ''' </summary>
    ''' <param name="vector">The vector to dot by.</param>
    ''' <returns>The dot products value.</returns>
    Public Function Dot(ByVal vector As VectorDouble) As Double
        Return VectorDouble.Dot(Me, vector)
    End Function

    ''' <summary>
    ''' Finds the dot product of the values of vector A with vector B.
    ''' </summary>
    ''' <param name="vectorA">The first vector to dot by.</param>
    ''' <param name="vectorB">The second vector to dot by.</param>
    ''' <returns>The dot products value.</returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Function Dot(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As Double
        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
            "Vector A and B's length are not equal. They cannot be dotted (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        ' Dim result(0) declares upper bound 0, which gives one element for the 1 x 1 native
        ' output.
        Dim result(0) As Double
        ' The dot product goes through the matrix multiply entry point as a 1 x N row times an N x
        ' 1 column, hence the counts 1, Length, 1. Example: [1, 2, 3] dot [4, 5, 6] = 4 + 10 + 18
        ' = 32.
        _Dot(vectorA.Contents, vectorB.Contents, 1, vectorA.Length, 1, result)
        Return result(0)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator _
        Implements System.Collections.IEnumerable.GetEnumerator
        ' Enumerates the array current at this call, boxing each Double. Operations that replace
        ' the array leave an earlier enumerator walking the old values.
        Return _vector.GetEnumerator()
    End Function

    ''' <summary>
    ''' Clones the vector returning a copy.
    ''' </summary>
    ''' <returns>Copy of the vector.</returns>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Returns Object, as ICloneable requires, so callers cast to VectorDouble. The copy has
        ' its own array.
        Return New VectorDouble(_vector)
    End Function

    ''' <summary>
    ''' Finds the minimum and maximum values in the vector.
    ''' </summary>
    ''' <param name="minimumValue">Receives the minimum value.</param>
    ''' <param name="maximumValue">Receives the maximum value.</param>
    Public Sub Limits(ByRef minimumValue As Double, ByRef maximumValue As Double)
        Limits(Me, minimumValue, maximumValue)
    End Sub

    ''' <summary>
    ''' Finds the minimum and maximum values in a vector; both are 0 for an empty vector.
    ''' </summary>
    ''' <param name="vector">The vector to search.</param>
    ''' <param name="minimumValue">Receives the minimum value.</param>
    ''' <param name="maximumValue">Receives the maximum value.</param>
    Public Shared Sub Limits(ByVal vector As VectorDouble, ByRef minimumValue As Double, ByRef maximumValue As Double)
        ' An empty vector never reaches the native routine. Both limits come back as 0, the same
        ' as for a vector holding only zeros.
        If vector.Length > 0 Then
            _MinMax(vector.Contents, vector.Length, minimumValue, maximumValue)
        Else
            minimumValue = 0
            maximumValue = 0
        End If
    End Sub

    ''' <summary>
    ''' Multiplies the values of vector by the values of the other vector in place.
    ''' </summary>
    ''' <param name="vector">The vector to multiply with.</param>
    Public Sub Multiply(ByVal vector As VectorDouble)
        ' The product array replaces the current one, so arrays obtained earlier from Contents
        ' keep the old values.
        _vector = Multiply(Me, vector)._vector
    End Sub

    ''' <summary>
    ''' Multiplies the values of vector A by the values of vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to multiply by.</param>
    ''' <param name="vectorB">The vector to multiply with.</param>
    ''' <returns>
    ''' A new vector with the mulitiplied values of vector A by vector B.
    ''' </returns>
    Public Shared Function Multiply(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As VectorDouble

        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
                "Vector A and B's length are not equal. They cannot be multiplied (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        Dim result As New VectorDouble(vectorA.Length)
        ' Element-wise product, not a dot product: [1, 2, 3] * [4, 5, 6] gives [4, 10, 18].
        _MultiplyTerm(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, result.Contents)
        Return result
    End Function

    ''' <summary>
    ''' Multiplies the values of matrix A by vector B.
    ''' </summary>
    ''' <param name="matrix">The matrix to be multiplied by.</param>
    ''' <param name="vector">The vector to multiply with.</param>
    ''' <returns>
    ''' A new vector with the mulitiplied values of matrix A by vector B.
    ''' </returns>
    Public Shared Function Multiply(ByVal matrix As MatrixDouble, ByVal vector As VectorDouble) As VectorDouble

        ' An M x N matrix needs a vector of length N, and the product has M elements. A 3 x 2
        ' matrix times a length-2 vector gives length 3.
        If matrix.ColumnCount <> vector.Length Then
            Throw New ArgumentException( _
                "The matrix's column count and vectors's length are not equal. They cannot be multiplied (matrix.ColumnCount = " & matrix.ColumnCount & _
                ", vector.Length = " & vector.Length & ").")
        End If

        Dim result As New VectorDouble(matrix.RowCount)
        ' .NET stores a two-dimensional array in row-major order, and the native routine receives
        ' it in that layout along with RowCount and ColumnCount.
        _Multiply(matrix.Contents, vector.Contents, matrix.RowCount, matrix.ColumnCount, 1, result.Contents)
        Return result
    End Function

    ''' <summary>
    ''' Vector * vector is the element-wise product. The scalar product is Dot.
    ''' </summary>
    Public Shared Operator *(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As VectorDouble
        Return Multiply(vectorA, vectorB)
    End Operator

    Public Shared Operator *(ByVal matrix As MatrixDouble, ByVal vector As VectorDouble) As VectorDouble
        Return Multiply(matrix, vector)
    End Operator

    ''' <summary>
    ''' Offsets the vector by a value in place.
    ''' </summary>
    ''' <param name="value">The value to offset with.</param>
    Public Sub Offset(ByVal value As Double)
        ' Offsets this array in place, so arrays obtained from Contents see the change.
        _Offset(_vector, _vector.Length, 1, value)
    End Sub

    ''' <summary>
    ''' Offsets a copy of the vector by a value.
    ''' </summary>
    ''' <param name="vector">The vector to offset.</param>
    ''' <param name="value">The value to offset with.</param>
    Public Shared Function Offset(ByVal vector As VectorDouble, ByVal value As Double) As VectorDouble
        Dim count As Integer = vector.Length
        Dim result As New VectorDouble(vector.Contents)
        ' Offsets the copy, leaving the argument's array unchanged: [1, 2] offset by 0.5 gives
        ' [1.5, 2.5].
        _Offset(result.Contents, count, 1, value)
        Return result
    End Function

    ''' <summary>
    ''' Resets the length of the vector.
    ''' </summary>
    ''' <param name="length">The vector's new length.</param>
    ''' <exception cref="ArgumentException">
    ''' The length is a negative number.
    ''' </exception>
    Public Sub Resize(ByVal length As Integer)

        If length < 0 Then
            Throw New ArgumentException("length must be 0 or greater.")
        End If

        If _vector Is Nothing Then
            ReDim _vector(length)
        ElseIf length <> _vector.Length Then
            ' Array.Resize copies into a new array. Shrinking drops the trailing elements, and
            ' growing pads with zeros. Arrays obtained earlier from Contents are no longer the
            ' vector's storage.
            Array.Resize(_vector, length)
        End If

    End Sub

    ''' <summary>
    ''' Scales the values of vector by a value in place.
    ''' </summary>
    ''' <param name="value">The value to scale with.</param>
    Public Sub Scale(ByVal value As Double)
        ' Scales this array in place, so arrays obtained from Contents see the change.
        _Scale(_vector, _vector.Length, 1, value)
    End Sub

    ''' <summary>
    ''' Scales the values of vector by value.
    ''' </summary>
    ''' <param name="vector">The vector to scale.</param>
    ''' <param name="value">The value to scale with.</param>
    ''' <returns>A new vector with the values of vector scaled by value.</returns>
    Public Shared Function Scale(ByVal vector As VectorDouble, ByVal value As Double) As VectorDouble
        Dim count As Integer = vector.Length
        Dim result As New VectorDouble(vector.Contents)
        ' Scales the copy, leaving the argument's array unchanged: [1, -2] scaled by 3 gives [3,
        ' -6].
        _Scale(result.Contents, count, 1, value)
        Return result
    End Function

    ''' <summary>
    ''' Subtracts the values of vector A by the values of the other vector in place (A = A - B)
    ''' </summary>
    ''' <param name="vector">The vector to subtract with.</param>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Sub Subtract(ByVal vector As VectorDouble)
        ' The difference array replaces the current one instead of being written into it.
        _vector = Subtract(Me, vector).Contents
    End Sub

    ''' <summary>
    ''' Subtracts the values of vector A by the values of vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to subtract from.</param>
    ''' <param name="vectorB">The vector to subtract with.</param>
    ''' <returns>
    ''' A new vector with the subtracted values of vector A by vector B.
    ''' </returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Function Subtract(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As VectorDouble
        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
                "Vector A's length and B's length are not equal (Ai != Bi). They cannot be subtracted (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        Dim result As New VectorDouble(vectorA.Length)
        ' result(i) = A(i) - B(i). Swapping vectorA and vectorB negates every element: [5, 1] -
        ' [2, 3] gives [3, -2].
        _Subtract(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, result.Contents)
        Return result
    End Function

    ''' <summary>
    ''' Subtracts the values of vector A by the values of vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to subtract from.</param>
    ''' <param name="vectorB">The vector to subtract with.</param>
    ''' <returns>
    ''' A new vector with the subtracted values of vector A by vector B.
    ''' </returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Operator -(ByVal vectorA As VectorDouble, ByVal vectorB As VectorDouble) As VectorDouble
        ' Same rule as Subtract: the left operand is vectorA, and the lengths must match.
        Return Subtract(vectorA, vectorB)
    End Operator

End Class


End Namespace
