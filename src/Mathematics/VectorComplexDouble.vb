Imports System.Runtime.InteropServices

Namespace Mathematics
''' <summary>
''' Represents a vector of 128-bit complex numbers.
''' </summary>
<Serializable()> _
Public Class VectorComplexDouble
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
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16add_")> _
    Private Shared Sub _Add( _
        <[In]()> ByVal AMatrix() As ComplexDouble, _
        <[In]()> ByVal BMatrix() As ComplexDouble, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As ComplexDouble _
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
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16subtract_")> _
    Private Shared Sub _Subtract( _
        <[In]()> ByVal AMatrix() As ComplexDouble, _
        <[In]()> ByVal BMatrix() As ComplexDouble, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As ComplexDouble _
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
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16multiply_")> _
    Private Shared Sub _Multiply( _
        <[In]()> ByVal AMatrix(,) As ComplexDouble, _
        <[In]()> ByVal BMatrix() As ComplexDouble, _
        ByRef NumberOfRowsA As Integer, _
        ByRef NumberOfCross As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As ComplexDouble)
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
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16multiply_")> _
    Private Shared Sub _Dot( _
        <[In]()> ByVal AMatrix() As ComplexDouble, _
        <[In]()> ByVal BMatrix() As ComplexDouble, _
        ByRef AlwaysOne1 As Integer, _
        ByRef NumberOfCross As Integer, _
        ByRef AlwaysOne2 As Integer, _
        <Out()> ByVal OutputMatrix() As ComplexDouble)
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
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16multiplyterm_")> _
    Private Shared Sub _MultiplyTerm( _
        <[In]()> ByVal AMatrix() As ComplexDouble, _
        <[In]()> ByVal BMatrix() As ComplexDouble, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As ComplexDouble _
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
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16divideterm_")> _
    Private Shared Sub _DivideTerm( _
        <[In]()> ByVal AMatrix() As ComplexDouble, _
        <[In]()> ByVal BMatrix() As ComplexDouble, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        <Out()> ByVal OutputMatrix() As ComplexDouble _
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
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16scale_")> _
    Private Shared Sub _Scale( _
        <[In](), Out()> ByVal AMatrix() As ComplexDouble, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        ByRef ScaleFactor As ComplexDouble _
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
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16offset_")> _
    Private Shared Sub _Offset( _
        <[In](), Out()> ByVal AMatrix() As ComplexDouble, _
        ByRef NumberOfRows As Integer, _
        ByRef AlwaysOne As Integer, _
        ByRef Offset As ComplexDouble _
        )
    End Sub

    ''' <summary>
    ''' Conjugate the matrix elements.
    ''' </summary>
    ''' <param name="AMatrix">Matrix length M x N</param>
    ''' <param name="NumberOfRows">Number of rows in matrix A (M).</param>
    ''' <param name="NumberOfColumns">Number of columns in matrix A (N).</param>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16conjugate_")> _
    Private Shared Sub _Conjugate( _
        <[In](), Out()> _
        ByVal AMatrix() As ComplexDouble, _
        ByRef NumberOfRows As Integer, _
        ByRef NumberOfColumns As Integer _
    )
    End Sub

    ''' <summary>
    ''' Every scalar goes by reference, so the native side gets pointers. When a literal or a
    ''' property is passed, VB hands over a temporary copy, so the vector's length cannot change
    ''' through it. The only caller passes 1 and Length as the bounds, e.g. 1 and 4 for a
    ''' four-element vector.
    ''' </summary>
    <DllImport("ZalriliaUnmanagedMath.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="c16average_")> _
    Private Shared Function _Average( _
        <[In]()> ByVal RealArray() As ComplexDouble, _
        ByRef startSample As Integer, _
        ByRef endSample As Integer _
        ) As ComplexDouble
    End Function
#End Region

    ''' <summary>
    ''' The one backing array for the vector. Add, Subtract, Multiply and Divide build a new array
    ''' and swap it in here. Scale, Offset and Conjugate let the native routine overwrite this array
    ''' directly.
    ''' </summary>
    Private _vector() As ComplexDouble

    ''' <summary>
    ''' Gets the contents of the vector as a one-dimensional array.
    ''' </summary>
    Public ReadOnly Property Contents() As ComplexDouble()
        Get
            ' Returns the live array, not a copy. The static operations rely on this: the native
            ' routine writes each result into result.Contents. A caller holding this array sees
            ' later Scale, Offset, Conjugate and Clear changes. It does not see Add, Subtract,
            ' Multiply, Divide or Resize, because those replace the array.
            Return _vector
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value at a specified vector location.
    ''' </summary>
    ''' <param name="index">A integer vector index.</param>
    ''' <returns>The value at that location.</returns>
    Default Public Property Item(ByVal index As Integer) As ComplexDouble
        Get
            ' Zero-based. An index outside 0 to Length - 1 throws IndexOutOfRangeException.
            Return _vector(index)
        End Get
        Set(ByVal value As ComplexDouble)
            _vector(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value at a specified vector location.
    ''' </summary>
    ''' <param name="index">A one based index.</param>
    ''' <returns>The value at that location.</returns>
    Public Property ItemOne(ByVal index As Integer) As ComplexDouble
        Get
            ' One-based view of the same array: ItemOne(1) is Item(0) and ItemOne(Length) is the
            ' last element. ItemOne(0) throws IndexOutOfRangeException.
            Return _vector(index - 1)
        End Get
        Set(ByVal value As ComplexDouble)
            _vector(index - 1) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the length of the vector.
    ''' </summary>
    Public ReadOnly Property Length() As Integer
        Get
            ' A vector whose array was never allocated reports length 0 instead of throwing.
            If _vector Is Nothing Then Return 0
            Return _vector.Length
        End Get
    End Property

    ''' <summary>
    ''' Initializes a column vector of the specified length.
    ''' </summary>
    ''' <param name="length">The vector length.</param>
    ''' <exception cref="ArgumentException">
    ''' The length is a negative number.
    ''' </exception>
    Public Sub New(ByVal length As Integer)
        If length < 0 Then
            Throw New ArgumentException("length must be 0 or greater.")
        End If
        ' When _vector is Nothing, Array.Resize allocates a new array of that size filled with
        ' default values. New(0) therefore yields an empty array, not Nothing.
        Array.Resize(_vector, length)
    End Sub

    ''' <summary>
    ''' Initializes a column vector using a specified one-dimensional array.
    ''' </summary>
    ''' <param name="data">The one-dimensional array used to initialize the column vector.</param>
    Public Sub New(ByVal data() As ComplexDouble)
        ' The vector gets its own array, so later assigning elements of data does not change it. A
        ' Nothing argument throws NullReferenceException.
        _vector = CType(data.Clone, ComplexDouble())
    End Sub

    ''' <summary>
    ''' Calculates the average value in the vector.
    ''' </summary>
    ''' <returns>The "mean" of the values in the vector.</returns>
    Public Function Average() As ComplexDouble
        Return Average(Me)
    End Function

    ''' <summary>
    ''' Calculates the mean value in the vector.
    ''' </summary>
    ''' <param name="vector">The vector to find the mean value of.</param>
    ''' <returns>The "mean" of the values in the vector.</returns>
    Public Shared Function Average(ByVal vector As VectorComplexDouble) As ComplexDouble
        ' The bounds 1 and Length cover every element. Both go by reference, so the native routine
        ' receives temporary copies.
        Return _Average(vector.Contents, 1, vector.Length)
    End Function

    ''' <summary>
    ''' Clears the matrix of any values.
    ''' </summary>
    Public Sub Clear()
        ' Sets every element to the default ComplexDouble value. The length and the array
        ' reference stay the same, so arrays obtained from Contents see the change.
        Array.Clear(_vector, 0, Me.Length)
    End Sub

    ''' <summary>
    ''' Explicit interface implementation, so the public Clone can return VectorComplexDouble
    ''' instead of Object.
    ''' </summary>
    Private Function IClone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Clones the vector returning a copy.
    ''' </summary>
    ''' <returns>Copy of the vector.</returns>
    Public Function Clone() As VectorComplexDouble
        ' New(data) would throw on a Nothing array, so an unallocated vector clones as an empty
        ' one.
        If _vector Is Nothing Then Return New VectorComplexDouble(0)
        Return New VectorComplexDouble(_vector)
    End Function

    ''' <summary>
    ''' The conjugate of the vector.
    ''' </summary>
    Public Sub Conjugate()
        ' The native routine sees the vector as a Length x 1 matrix and overwrites this array in
        ' place.
        _Conjugate(_vector, _vector.Length, 1)
    End Sub


    Public Function GetEnumerator() As System.Collections.IEnumerator _
        Implements System.Collections.IEnumerable.GetEnumerator
        ' Enumerates the array current at this call. Add, Subtract, Multiply, Divide and Resize
        ' replace the array, so an enumerator taken before them keeps yielding the old values.
        Return _vector.GetEnumerator()
    End Function

    ''' <summary>
    ''' Offsets the vector by a value in place.
    ''' </summary>
    ''' <param name="value">The value to offset with.</param>
    Public Sub Offset(ByVal value As ComplexDouble)
        _Offset(_vector, _vector.Length, 1, value)
    End Sub

    ''' <summary>
    ''' Offsets a copy of the vector by a value.
    ''' </summary>
    ''' <param name="vector">The vector to offset.</param>
    ''' <param name="value">The value to offset with.</param>
    Public Shared Function Offset(ByVal vector As VectorComplexDouble, ByVal value As ComplexDouble) As VectorComplexDouble
        Dim result As New VectorComplexDouble(vector.Contents)
        ' Offsets the copy made above; the argument's array is left unchanged.
        _Offset(result.Contents, vector.Length, 1, value)
        Return result
    End Function

    ''' <summary>
    ''' Adds values of the other vector to itself in place.
    ''' </summary>
    ''' <param name="vector">The vector to add.</param>
    Public Sub Add(ByVal vector As VectorComplexDouble)
        ' Assigns the new result array rather than writing into the current one, so the native
        ' output buffer never overlaps an input. That keeps v.Add(v) well defined. Arrays obtained
        ' earlier from Contents keep the old values.
        _vector = Add(Me, vector).Contents
    End Sub

    ''' <summary>
    ''' Adds values of vector A to vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to be added to (augend).</param>
    ''' <param name="vectorB">The vector to add (addend).</param>
    ''' <returns>
    ''' A new vector with the added values of vector A and B.
    ''' </returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Function Add(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As VectorComplexDouble

        ' The native routine gets a single count, vectorA.Length, for both inputs and the output.
        ' Both arrays must hold that many elements, so this check has to run before the call.
        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
                "Vector A's length and B's length are not equal (Ai != Bi). They cannot be added (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        ' A fresh array of exactly vectorA.Length elements serves as the native output buffer. It
        ' is filled back through the Out marshaling.
        Dim result As New VectorComplexDouble(vectorA.Length)
        _Add(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, result.Contents)
        Return result

    End Function

    Public Shared Operator +(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As VectorComplexDouble
        Return Add(vectorA, vectorB)
    End Operator


    ''' <summary>
    ''' Divides the values of vector by the values of the other vector in place.
    ''' </summary>
    ''' <param name="vector">The vector to be divided by.</param>
    Public Sub Divide(ByVal vector As VectorComplexDouble)
        ' As with Add, the quotient array replaces the current one instead of being written into
        ' it.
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
    Public Shared Function Divide(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As VectorComplexDouble

        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
                "Vector A and B's length are not equal. They cannot be divided (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        Dim result As New VectorComplexDouble(vectorA.Length)
        ' Element-wise quotient, result(i) = A(i) / B(i), with A first.
        _DivideTerm(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, result.Contents)
        Return result

    End Function

    Public Shared Operator /(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As VectorComplexDouble
        Return Divide(vectorA, vectorB)
    End Operator

    ''' <summary>
    ''' Finds the dot product of the values of this vector with another vector.
    ''' </summary>
    ''' <param name="vector">The vector to dot by.</param>
    ''' <returns>The dot products value.</returns>
    Public Function Dot(ByVal vector As VectorComplexDouble) As ComplexDouble
        Return VectorComplexDouble.Dot(Me, vector)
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
    Public Shared Function Dot(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As ComplexDouble

        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
            "Vector A and B's length are not equal. They cannot be dotted (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        ' Dim result(0) declares upper bound 0, which gives one element: room for the 1 x 1 native
        ' output.
        Dim result(0) As ComplexDouble
        ' The dot product uses the matrix multiply entry point as a 1 x N row times an N x 1
        ' column, hence the counts 1, Length, 1. For N = 3 it multiplies a 1 x 3 by a 3 x 1 and
        ' writes one value.
        _Dot(vectorA.Contents, vectorB.Contents, 1, vectorA.Length, 1, result)
        Return result(0)

    End Function

    ''' <summary>
    ''' Multiplies the values of vector by the values of the other vector in place.
    ''' </summary>
    ''' <param name="vector">The vector to multiply with.</param>
    Public Sub Multiply(ByVal vector As VectorComplexDouble)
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
    Public Shared Function Multiply(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As VectorComplexDouble

        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
                "Vector A and B's length are not equal. They cannot be multiplied (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        Dim result As New VectorComplexDouble(vectorA.Length)
        ' Element-wise product, not a dot product: result(i) = A(i) * B(i).
        _MultiplyTerm(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, result.Contents)
        Return result

    End Function

    ''' <summary>
    ''' Multiplies the values of matrix A by vector B.
    ''' </summary>
    ''' <param name="matrix">The matrix to multiply by.</param>
    ''' <param name="vector">The vector to multiply with.</param>
    ''' <returns>
    ''' A new vector with the mulitiplied values of matrix A by vector B.
    ''' </returns>
    Public Shared Function Multiply(ByVal matrix As MatrixComplexDouble, ByVal vector As VectorComplexDouble) As VectorComplexDouble

        ' An M x N matrix needs a vector of length N, and the product has M elements. For a 3 x 2
        ' matrix and a length-2 vector, the result has length 3.
        If matrix.ColumnCount <> vector.Length Then
            Throw New ArgumentException( _
                "The matrix's column count and vectors's length are not equal. They cannot be multiplied (matrix.ColumnCount = " & matrix.ColumnCount & _
                ", vector.Length = " & vector.Length & ").")
        End If

        Dim result As New VectorComplexDouble(matrix.RowCount)
        ' .NET stores a two-dimensional array in row-major order. The native routine receives it
        ' in that layout, together with RowCount and ColumnCount.
        _Multiply(matrix.Contents, vector.Contents, matrix.RowCount, matrix.ColumnCount, 1, result.Contents)
        Return result

    End Function

    ''' <summary>
    ''' Vector * vector is the element-wise product. The scalar product is Dot.
    ''' </summary>
    Public Shared Operator *(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As VectorComplexDouble
        Return Multiply(vectorA, vectorB)
    End Operator

    Public Shared Operator *(ByVal matrix As MatrixComplexDouble, ByVal vector As VectorComplexDouble) As VectorComplexDouble
        Return Multiply(matrix, vector)
    End Operator

    ''' <summary>
    ''' Resets the length of the vector.
    ''' </summary>
    ''' <param name="length">The new vectors length.</param>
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
            ' growing pads with default values. Arrays obtained earlier from Contents are no
            ' longer the vector's storage.
            Array.Resize(_vector, length)
        End If

    End Sub

    ''' <summary>
    ''' Scales the values of vector by a value in place.
    ''' </summary>
    ''' <param name="value">The value to scale with.</param>
    Public Sub Scale(ByVal value As ComplexDouble)
        ' Scales this array in place, so arrays obtained from Contents see the change.
        _Scale(_vector, _vector.Length, 1, value)
    End Sub

    ''' <summary>
    ''' Scales the values of vector by value.
    ''' </summary>
    ''' <param name="vector">The vector to scale.</param>
    ''' <param name="value">The value to scale with.</param>
    ''' <returns>A new vector with the values of vector scaled by value.</returns>
    Public Function Scale(ByVal vector As VectorComplexDouble, ByVal value As ComplexDouble) As VectorComplexDouble
        Dim count As Integer = vector.Length
        ' The copy is scaled, not the argument's array.
        Dim result As New VectorComplexDouble(vector.Contents)
        _Scale(result.Contents, count, 1, value)
        Return result
    End Function

    ''' <summary>
    ''' Subtracts the values of vector A by the values of the other vector in place (A = A - B)
    ''' </summary>
    ''' <param name="vector">The vector to subtract.</param>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Sub Subtract(ByVal vector As VectorComplexDouble)
        ' The difference array replaces the current one instead of being written into it.
        _vector = Subtract(Me, vector).Contents
    End Sub

    ''' <summary>
    ''' Subtracts the values of vector A by the values of vector B.
    ''' </summary>
    ''' <param name="vectorA">The vector to be subtracted from.</param>
    ''' <param name="vectorB">The vector to subtract.</param>
    ''' <returns>
    ''' A new vector with the subtracted values of vector A by vector B.
    ''' </returns>
    ''' <exception cref="ArgumentException">
    ''' The matrix's length is not equal.
    ''' </exception>
    Public Shared Function Subtract(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As VectorComplexDouble

        If vectorA.Length <> vectorB.Length Then
            Throw New ArgumentException( _
                "Vector A's length and B's length are not equal (Ai != Bi). They cannot be subracted (vectorA.Length = " & vectorA.Length & _
                ", vectorB.Length = " & vectorB.Length & ").")
        End If

        Dim result As New VectorComplexDouble(vectorA.Length)
        ' result(i) = A(i) - B(i). Swapping vectorA and vectorB negates every element.
        _Subtract(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, result.Contents)
        Return result

    End Function

    Public Shared Operator -(ByVal vectorA As VectorComplexDouble, ByVal vectorB As VectorComplexDouble) As VectorComplexDouble
        Return Subtract(vectorA, vectorB)
    End Operator

End Class
End Namespace
