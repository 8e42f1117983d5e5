#Region " Option Statements "

Option Explicit On
Option Strict On
Option Infer Off

#End Region

#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Mathematics

#Region " Matrix (Complex) "

    ''' <summary>
    ''' Represents a 2-dimensional matrix of complex numbers (single precision).
    ''' </summary>
    <Serializable()>
    Public Class MatrixComplex : Implements ICloneable

#Region " Private Fields "

        ''' <summary>
        ''' Rows are dimension 0 and columns dimension 1. .NET lays out a two-dimensional array row
        ''' by row, and the native routines receive it as one block together with the counts.
        ''' </summary>
        Private _matrix As Complex(,)

#End Region

#Region " DLL Imports "

        ''' <summary>
        ''' Adds two matrices and stores the result in a new, third matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8add_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Add(
              <[In]> ByVal matrixA As Complex(,),
              <[In]> ByVal matrixB As Complex(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              <Out> ByVal matrixOutput As Complex(,))
        End Sub

        ''' <summary>
        ''' Subtracts two matrices and stores the result in a new, third matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8subtract_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Subtract(
              <[In]> ByVal matrixA As Complex(,),
              <[In]> ByVal matrixB As Complex(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              <Out> ByVal matrixOutput As Complex(,))
        End Sub

        ''' <summary>
        ''' Multiplies two matrices and stores the product in a new, third matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8multiply_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Multiply(
              <[In]> ByVal matrixA As Complex(,),
              <[In]> ByVal matrixB As Complex(,),
              ByRef rowCountA As Integer,
              ByRef crossCount As Integer,
              ByRef columnCountB As Integer,
              <Out> ByVal matrixOutput As Complex(,))
        End Sub

        ''' <summary>
        ''' Transposes a square matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8transpose_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Transpose(
              <[In](), Out()> ByVal matrixA(,) As Complex,
              ByRef rowCount As Integer)
        End Sub

        ''' <summary>
        ''' Transposes a rectangular matrix and stores the result in a new, second matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8recttranspose_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Transpose(
              <[In](), Out()> ByVal matrixA As Complex(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              <Out> ByVal matrixOutput As Complex(,))
        End Sub

        ''' <summary>
        ''' Scales the matrix by the given factor.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8scale_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Scale(
              <[In](), Out()> ByVal matrixA As Complex(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              ByRef ScaleFactor As Complex)
        End Sub

        ''' <summary>
        ''' Offsets the matrix by the given value.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8offset_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Offset(
              <[In](), Out()> ByVal matrixA As Complex(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              ByRef Offset As Complex)
        End Sub

        ''' <summary>
        ''' Gets the complex conjugate of the matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8conjugate_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Conjugate(
              <[In](), Out()> ByVal matrixA As Complex(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer)
        End Sub

        ''' <summary>
        ''' Inverts a square matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8invert_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function _Invert(
              <[In](), Out()> ByVal matrixA As Complex(,),
              ByRef rowCount As Integer) As Integer
        End Function

        ''' <summary>
        ''' Returns the determinant of a square matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8detrmt_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function _Determinant(
              <[In](), Out()> ByVal matrixA As Complex(,),
              ByRef rowCount As Integer) As Complex
        End Function

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Gets the column count.
        ''' </summary>
        Public ReadOnly Property ColumnCount As Integer
            Get
                ' Upper bound plus one is the count of a zero-based dimension. A 3 x 4 matrix has
                ' upper bound 3 here and returns 4.
                Return _matrix.GetUpperBound(1) + 1
            End Get
        End Property

        ''' <summary>
        ''' Gets the contents of the matrix.
        ''' </summary>
        Public ReadOnly Property Contents As Complex(,)
            Get
                ' Returns the live array, not a copy. The static operations rely on this, because
                ' the native routines write their results straight into matrixC.Contents. A caller
                ' writing through this array changes the matrix.
                Return _matrix
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the value at the specified row and column.
        ''' </summary>
        ''' <param name="row">The matrix row.</param>
        ''' <param name="column">The matrix column.</param>
        ''' <value>The value at the given row and column.</value>
        ''' <returns>The value at the given row and column.</returns>
        Default Public Property Item(ByVal row As Integer, ByVal column As Integer) As Complex
            Get
                ' Zero-based, so valid rows run from 0 to RowCount - 1. An index outside that
                ' throws IndexOutOfRangeException.
                Return _matrix(row, column)
            End Get
            Set(ByVal value As Complex)
                _matrix(row, column) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value at the specified row and column.
        ''' </summary>
        ''' <param name="row">The matrix row (starting from one).</param>
        ''' <param name="column">The matrix column (starting from one).</param>
        ''' <value>The value at the given row and column.</value>
        ''' <returns>The value at the given row and column.</returns>
        Public Property ItemOne(ByVal row As Integer, ByVal column As Integer) As Complex
            Get
                ' One-based: ItemOne(1, 1) is Item(0, 0), and ItemOne(RowCount, ColumnCount) is
                ' the last element. Zero or a negative index throws.
                Return _matrix(row - 1, column - 1)
            End Get
            Set(ByVal value As Complex)
                _matrix(row - 1, column - 1) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the row count.
        ''' </summary>
        Public ReadOnly Property RowCount As Integer
            Get
                ' Dimension 0 holds rows. A 3 x 4 matrix has upper bound 2 here and returns 3.
                Return _matrix.GetUpperBound(0) + 1
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Creates the matrix with the specified row and column counts.
        ''' </summary>
        ''' <param name="rowCount">The row count of the matrix. This value must be one or greater.</param>
        ''' <param name="columnCount">The column count of the matrix. This value must be one or greater.</param>
        Public Sub New(ByVal rowCount As Integer, ByVal columnCount As Integer)

            ' Counts below one are rejected, so a matrix built this way always has at least one
            ' element.
            If rowCount < 1 Then
                Throw New ArgumentException(
                    "The row count must be a value of one or greater (rowCount = " & CStr(rowCount) & ").")
            End If

            If columnCount < 1 Then
                Throw New ArgumentException(
                    "The column count must be a value of one or greater (columnCount = " & CStr(columnCount) & ").")
            End If

            ' VB sizes an array by its upper bounds, hence the minus one. New(3, 4) gives bounds
            ' 0..2 and 0..3, that is 12 elements, each at the default value of Complex.
            _matrix = New Complex(rowCount - 1, columnCount - 1) {}

        End Sub

        ''' <summary>
        ''' Creates the matrix from the specified two-dimensional array.
        ''' </summary>
        ''' <param name="array2D">A two-dimensional array that contains the elements to copy into the matrix.</param>
        Public Sub New(ByVal array2D As Complex(,))

            If array2D Is Nothing Then
                Throw New ArgumentNullException("The input array for the matrix cannot be null.")
            End If

            ' Copies so this matrix does not share storage with the caller's array. No size check
            ' is made, so an array with a zero-length dimension gives a matrix the count
            ' constructor would reject.
            _matrix = DirectCast(array2D.Clone(), Complex(,))

        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Clears (sets its contents to zeros) the matrix.
        ''' </summary>
        Public Sub Clear()

            If _matrix Is Nothing Then
                Throw New ArgumentNullException("The matrix to clear cannot be null.")
            End If

            ' Length counts every element across both dimensions, so a 3 x 4 matrix clears 12
            ' values. The shape is kept.
            Array.Clear(_matrix, 0, _matrix.Length)

        End Sub

#Region " Add(Of ...) "

        ''' <summary>
        ''' Adds the specified matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to add.</param>
        Public Sub Add(ByVal matrix As MatrixComplex)
            ' Replaces the backing array with the result's array instead of writing in place. An
            ' array taken earlier from Contents keeps the old values and no longer belongs to this
            ' matrix.
            Me._matrix = Add(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Adds two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the addition, (matrixA + matrixB).</returns>
        Public Shared Function Add(ByVal matrixA As MatrixComplex,
                                   ByVal matrixB As MatrixComplex) As MatrixComplex

            ' A null or differently shaped operand throws here, before anything is allocated or
            ' handed to native code.
            MatrixComplex._CheckSameDimension(matrixA, matrixB)
            ' The result gets its own new array, which the native routine fills through Contents.
            ' Neither operand is changed.
            Dim matrixC As New MatrixComplex(matrixA.RowCount, matrixA.ColumnCount)
            ' Only A's counts reach the native routine, so B and C must have exactly those counts,
            ' which the check and allocation above ensure. The counts are read-only property
            ' values, so VB passes temporaries by reference and nothing written to them can resize
            ' a matrix.
            MatrixComplex._Add(matrixA.Contents,
                               matrixB.Contents,
                               matrixA.RowCount,
                               matrixA.ColumnCount,
                               matrixC.Contents)
            Return matrixC

        End Function

        ''' <summary>
        ''' Add two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the addition, (matrixA + matrixB).</returns>
        Public Shared Operator +(ByVal matrixA As MatrixComplex,
                                 ByVal matrixB As MatrixComplex) As MatrixComplex
            Return MatrixComplex.Add(matrixA, matrixB)
        End Operator

#End Region

#Region " CheckSame... "

        ''' <summary>
        ''' The inner counts must agree: 2 x 3 times 3 x 4 passes and yields 2 x 4, while 2 x 3
        ''' times 2 x 3 throws. A null argument fails here with NullReferenceException before any
        ''' native call.
        ''' </summary>
        Private Shared Sub _CheckSameCross(ByVal matrixA As MatrixComplex,
                                           ByVal matrixB As MatrixComplex)

            If matrixA.ColumnCount <> matrixB.RowCount Then
                Throw New ArgumentException(
                    "Matrix A's column count and B's row count are not equal (Ai != Bj). They cannot be multiplied. " &
                    "[ A(" & CStr(matrixA.RowCount) & " x " & CStr(matrixA.ColumnCount) & ") " &
                    "B(" & CStr(matrixB.RowCount) & " x " & CStr(matrixB.ColumnCount) & ") ]")
            End If

        End Sub

        ''' <summary>
        ''' Add and Subtract both use this check. Both counts must match, so 2 x 3 against 3 x 2
        ''' throws on the column test. A null argument fails with NullReferenceException.
        ''' </summary>
        Private Shared Sub _CheckSameDimension(ByVal matrixA As MatrixComplex,
                                               ByVal matrixB As MatrixComplex)

            If matrixA.ColumnCount <> matrixB.ColumnCount Then
                Throw New ArgumentException(
                    "Matrix A's column count and B's column count are not equal (Ai != Bi). They cannot be subtracted. " &
                    "[ A(" & CStr(matrixA.RowCount) & " x " & CStr(matrixA.ColumnCount) & ") " &
                    "B(" & CStr(matrixB.RowCount) & " x " & CStr(matrixB.ColumnCount) & ") ]")
            End If

            If matrixA.RowCount <> matrixB.RowCount Then
                Throw New ArgumentException(
                    "Matrix A's row count and B's row count are not equal (Aj != Bj). They cannot be subtracted. " &
                    "[ A(" & CStr(matrixA.RowCount) & " x " & CStr(matrixA.ColumnCount) & ") " &
                    "B(" & CStr(matrixB.RowCount) & " x " & CStr(matrixB.ColumnCount) & ") ]")
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Creates a copy of the matrix.
        ''' </summary>
        ''' <returns>A copy of this instance.</returns>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' The returned matrix shares no array with this one, so in-place operations on either
            ' leave the other unchanged.
            Return New MatrixComplex(DirectCast(Me._matrix.Clone, Complex(,)))
        End Function

#Region " Multiply(Of ...) "

        ''' <summary>
        ''' Multiplies the specified matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to multiply by.</param>
        Public Sub Multiply(ByVal matrix As MatrixComplex)
            ' The result is this * matrix, with this as the left operand. The backing array is
            ' replaced and the shape may change: a 2 x 3 matrix times a 3 x 5 one becomes 2 x 5.
            Me._matrix = Multiply(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Multiplies two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the multiplication, (matrixA * matrixB).</returns>
        Public Shared Function Multiply(ByVal matrixA As MatrixComplex,
                                        ByVal matrixB As MatrixComplex) As MatrixComplex

            ' The routine gets only A's rows, the inner count and B's columns, so it cannot detect
            ' a mismatch itself. The check throws before anything is allocated.
            MatrixComplex._CheckSameCross(matrixA, matrixB)
            ' The product takes A's rows and B's columns.
            Dim matrixC As New MatrixComplex(matrixA.RowCount, matrixB.ColumnCount)
            ' The inner count is passed as A's column count, which equals B's row count after the
            ' check.
            MatrixComplex._Multiply(matrixA.Contents,
                                    matrixB.Contents,
                                    matrixA.RowCount,
                                    matrixA.ColumnCount,
                                    matrixB.ColumnCount,
                                    matrixC.Contents)
            Return matrixC

        End Function

        ''' <summary>
        ''' Multiplies two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the multiplication, (matrixA * matrixB).</returns>
        Public Shared Operator *(ByVal matrixA As MatrixComplex,
                                 ByVal matrixB As MatrixComplex) As MatrixComplex
            Return MatrixComplex.Multiply(matrixA, matrixB)
        End Operator

#End Region

#Region " Offset(Of ...) "

        ''' <summary>
        ''' Offsets the matrix by the given value.
        ''' </summary>
        ''' <param name="value">The value to offset by.</param>
        Public Sub Offset(ByVal value As Complex)
            ' Works in place on the live array, so arrays taken from Contents see the change. Add,
            ' Subtract, Multiply and Transpose swap in a new array instead.
            _Offset(_matrix, Me.RowCount, Me.ColumnCount, value)
        End Sub

        ''' <summary>
        ''' Offsets the specified matrix by the given value.
        ''' </summary>
        ''' <param name="matrix">The matrix.</param>
        ''' <param name="value">The value as a Complex.</param>
        ''' <returns>The results of the offset, (matrix + value).</returns>
        Public Shared Function Offset(ByVal matrix As MatrixComplex,
                                      ByVal value As Complex) _
                                   As MatrixComplex
            ' The array constructor copies the contents, so the native call changes only the copy
            ' and the input matrix is left as it was.
            Dim matrixB As New MatrixComplex(matrix.Contents)
            _Offset(matrixB.Contents, matrix.RowCount, matrix.ColumnCount, value)
            Return matrixB
        End Function

#End Region

#Region " Scale(Of ...) "

        ''' <summary>
        ''' Scales this matrix by the given factor.
        ''' </summary>
        ''' <param name="value">The factor to scale by.</param>
        Public Sub Scale(ByVal value As Complex)
            ' Works in place on the live array, like Offset.
            _Scale(_matrix, Me.RowCount, Me.ColumnCount, value)
        End Sub

        ''' <summary>
        ''' Scales the specified matrix by the given factor.
        ''' </summary>
        ''' <param name="matrix">The matrix.</param>
        ''' <param name="value">The factor to scale by.</param>
        ''' <returns>The results of the scale, (matrix x factor).</returns>
        Public Shared Function Scale(ByVal matrix As MatrixComplex,
                                     ByVal value As Complex) _
                                  As MatrixComplex
            ' Works on a copy, so the input matrix is left unchanged.
            Dim matrixB As New MatrixComplex(matrix.Contents)
            _Scale(matrixB.Contents, matrix.RowCount, matrix.ColumnCount, value)
            Return matrixB
        End Function

#End Region

        ''' <summary>
        ''' Gets the complex conjugate of the matrix.
        ''' </summary>
        Public Sub Conjugate()
            ' Conjugates in place, so arrays taken from Contents see the change.
            _Conjugate(Me._matrix,
                       Me.RowCount,
                       Me.ColumnCount)
        End Sub

#Region " Subtract(Of ...) "

        ''' <summary>
        ''' Subtracts the specified matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to subtract.</param>
        Public Sub Subtract(ByVal matrix As MatrixComplex)
            ' The result is this - matrix. The backing array is replaced, as in Add.
            Me._matrix = Subtract(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Subtracts two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the subtraction, (matrixA - matrixB).</returns>
        Public Shared Function Subtract(ByVal matrixA As MatrixComplex,
                                        ByVal matrixB As MatrixComplex) As MatrixComplex

            MatrixComplex._CheckSameDimension(matrixA, matrixB)
            Dim matrixC As New MatrixComplex(matrixA.RowCount, matrixA.ColumnCount)
            MatrixComplex._Subtract(matrixA.Contents,
                                    matrixB.Contents,
                                    matrixA.RowCount,
                                    matrixA.ColumnCount,
                                    matrixC.Contents)
            Return matrixC

        End Function

        ''' <summary>
        ''' Subtract two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the subtraction, (matrixA - matrixB).</returns>
        Public Shared Operator -(ByVal matrixA As MatrixComplex,
                                 ByVal matrixB As MatrixComplex) As MatrixComplex
            Return MatrixComplex.Subtract(matrixA, matrixB)
        End Operator

#End Region

        ''' <summary>
        ''' Transposes this matrix.
        ''' </summary>
        Public Sub Transpose()
            ' Replaces the backing array. A rectangular matrix swaps its shape, so 2 x 3 becomes 3
            ' x 2 and RowCount and ColumnCount change with it.
            Me._matrix = Transpose(Me)._matrix
        End Sub

        ''' <summary>
        ''' Transposes the specified matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to transpose.</param>
        ''' <returns>The results of the transposition.</returns>
        Public Shared Function Transpose(ByVal matrix As MatrixComplex) As MatrixComplex

            ' Check if matrix is rectangular.
            If matrix.ColumnCount <> matrix.RowCount Then
                ' The output has swapped counts while the routine is given the source counts. For
                ' a 2 x 3 source it receives 2 and 3 and fills a 3 x 2 array.
                Dim matrixB As New MatrixComplex(matrix.ColumnCount, matrix.RowCount)
                _Transpose(matrix.Contents,
                           matrix.RowCount,
                           matrix.ColumnCount,
                           matrixB.Contents)
                Return matrixB

            Else
                ' Matrix is square.
                Dim matrixB As New MatrixComplex(matrix.Contents)
                ' The square routine works in place, so it runs on a copy and the input matrix
                ' stays unchanged. One count suffices because rows equal columns.
                _Transpose(matrixB.Contents,
                           matrix.RowCount)
                Return matrixB

            End If

        End Function

#End Region

#Region " Invert "

        ''' <summary>
        ''' Inverts this square matrix.
        ''' </summary>
        Public Sub Invert()

            ' The routine gets only the row count as the size, so squareness must be checked here.
            If Me.ColumnCount <> Me.RowCount Then
                Throw New Exception("Matrix must be square to invert.")
            End If

            ' A 1 x 1 matrix is inverted here in managed code as 1/z = conj(z) / |z|^2, computed
            ' in double precision and narrowed back. For z = 3 + 4i, conj(z) = 3 - 4i, |z|^2 = 25,
            ' and the result is 0.12 - 0.16i.
            If Me.RowCount = 1 Then
                ' A zero element is left unchanged and no exception is raised, unlike a singular
                ' matrix on the native path.
                If Me._matrix(0, 0).Magnitude <> 0 Then
                    Dim z As ComplexDouble = Me._matrix(0, 0).ToComplexDouble
                    z = z.Conjugate()
                    ' Squaring in double keeps |z|^2 finite for magnitudes above about 1.8e19,
                    ' where the square would exceed the single-precision range.
                    z /= (z.GetMagnitudeSquared())
                    Me._matrix(0, 0) = z.ToComplex
                End If
                Exit Sub
            End If

            ' Inverts in place on the live array, so arrays obtained from Contents see the result.
            Dim status As Integer = _Invert(Me._matrix,
                                            Me.RowCount)

            ' Only a positive status counts as failure, and it is reported as a zero-based row, so
            ' status 3 gives "Row: 2". A zero or negative status returns normally.
            If status > 0 Then
                Throw New Exception("Singularity at Row: " & CStr(status - 1))
            End If

        End Sub

#End Region

#Region " Determinant "

        ''' <summary>
        ''' Computes the determinant of this square matrix.
        ''' </summary>
        Public Function Determinant() As Complex

            ' Check (by column and row count) that the matrix is square.
            If Me.ColumnCount <> Me.RowCount Then
                ' Non-square input throws before the native call, which receives only the row
                ' count as the size.
                Throw New Exception("Matrix must be square to compute the determinant.")
            End If

            ' Compute the determinant.
            Determinant = _Determinant(Me._matrix,
                                       Me.RowCount)

        End Function

#End Region

    End Class

#End Region

#Region " Matrix (Complex Double) "

    ''' <summary>
    ''' Represents a 2-dimensional matrix of complex numbers (double precision).
    ''' </summary>
    <Serializable()>
    Public Class MatrixComplexDouble : Implements ICloneable

#Region " Private Fields "

        ''' <summary>
        ''' Rows are dimension 0 and columns dimension 1, laid out row by row when handed to the
        ''' native routines.
        ''' </summary>
        Private _matrix As ComplexDouble(,)

#End Region

#Region " DLL Imports "

        ''' <summary>
        ''' Adds two matrices and stores the result in a new, third matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16add_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Add(
              <[In]> ByVal matrixA As ComplexDouble(,),
              <[In]> ByVal matrixB As ComplexDouble(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              <Out> ByVal matrixOutput As ComplexDouble(,))
        End Sub

        ''' <summary>
        ''' Subtracts two matrices and stores the result in a new, third matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16subtract_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Subtract(
              <[In]> ByVal matrixA As ComplexDouble(,),
              <[In]> ByVal matrixB As ComplexDouble(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              <Out> ByVal matrixOutput As ComplexDouble(,))
        End Sub

        ''' <summary>
        ''' Multiplies two matrices and stores the product in a new, third matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16multiply_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Multiply(
              <[In]> ByVal matrixA As ComplexDouble(,),
              <[In]> ByVal matrixB As ComplexDouble(,),
              ByRef rowCountA As Integer,
              ByRef crossCount As Integer,
              ByRef columnCountB As Integer,
              <Out> ByVal matrixOutput As ComplexDouble(,))
        End Sub

        ''' <summary>
        ''' Transposes a square matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16transpose_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Transpose(
              <[In](), Out()> ByVal matrixA As ComplexDouble(,),
              ByRef rowCount As Integer)
        End Sub

        ''' <summary>
        ''' Transposes a rectangular matrix and stores the result in a new, second matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16recttranspose_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Transpose(
              <[In](), Out()> ByVal matrixA As ComplexDouble(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              <Out> ByVal matrixOutput As ComplexDouble(,))
        End Sub

        ''' <summary>
        ''' Scales the matrix by the given factor.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16scale_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Scale(
              <[In](), Out()> ByVal matrixA As ComplexDouble(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              ByRef ScaleFactor As ComplexDouble)
        End Sub

        ''' <summary>
        ''' Offsets the matrix by the given value.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16offset_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Offset(
              <[In](), Out()> ByVal matrixA As ComplexDouble(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer,
              ByRef Offset As ComplexDouble)
        End Sub

        ''' <summary>
        ''' Gets the complex conjugate of the matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16conjugate_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub _Conjugate(
              <[In](), Out()> ByVal matrixA As ComplexDouble(,),
              ByRef rowCount As Integer,
              ByRef columnCount As Integer)
        End Sub

        ''' <summary>
        ''' Inverts a square matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16invert_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function _Invert(
              <[In](), Out()> ByVal matrixA As ComplexDouble(,),
              ByRef rowCount As Integer) As Integer
        End Function

        ''' <summary>
        ''' Returns the determinant of a square matrix.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c16detrmt_", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function _Determinant(
              <[In](), Out()> ByVal matrixA As ComplexDouble(,),
              ByRef rowCount As Integer) As ComplexDouble
        End Function

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Gets the column count.
        ''' </summary>
        Public ReadOnly Property ColumnCount As Integer
            Get
                ' Dimension 1 holds columns; the upper bound plus one is the count.
                Return _matrix.GetUpperBound(1) + 1
            End Get
        End Property

        ''' <summary>
        ''' Gets the contents of the matrix.
        ''' </summary>
        Public ReadOnly Property Contents As ComplexDouble(,)
            Get
                ' Returns the live array, not a copy. The native routines write results through
                ' it, and any caller write changes the matrix.
                Return _matrix
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the value at the specified row and column.
        ''' </summary>
        ''' <param name="row">The matrix row.</param>
        ''' <param name="column">The matrix column.</param>
        ''' <value>The value at the given row and column.</value>
        ''' <returns>The value at the given row and column.</returns>
        Default Public Property Item(ByVal row As Integer, ByVal column As Integer) As ComplexDouble
            Get
                ' Zero-based. An index outside the bounds throws IndexOutOfRangeException.
                Return _matrix(row, column)
            End Get
            Set(ByVal value As ComplexDouble)
                _matrix(row, column) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value at the specified row and column.
        ''' </summary>
        ''' <param name="row">The matrix row (starting from one).</param>
        ''' <param name="column">The matrix column (starting from one).</param>
        ''' <value>The value at the given row and column.</value>
        ''' <returns>The value at the given row and column.</returns>
        Public Property ItemOne(ByVal row As Integer, ByVal column As Integer) As ComplexDouble
            Get
                ' One-based: ItemOne(1, 1) is Item(0, 0).
                Return _matrix(row - 1, column - 1)
            End Get
            Set(ByVal value As ComplexDouble)
                _matrix(row - 1, column - 1) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the row count.
        ''' </summary>
        Public ReadOnly Property RowCount As Integer
            Get
                ' Dimension 0 holds rows; the upper bound plus one is the count.
                Return _matrix.GetUpperBound(0) + 1
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Creates the matrix with the specified row and column counts.
        ''' </summary>
        ''' <param name="rowCount">The row count of the matrix. This value must be one or greater.</param>
        ''' <param name="columnCount">The column count of the matrix. This value must be one or greater.</param>
        Public Sub New(ByVal rowCount As Integer, ByVal columnCount As Integer)

            ' Counts below one are rejected, so a matrix built this way always has at least one
            ' element.
            If rowCount < 1 Then
                Throw New ArgumentException(
                    "The row count must be a value of one or greater (rowCount = " & CStr(rowCount) & ").")
            End If

            If columnCount < 1 Then
                Throw New ArgumentException(
                    "The column count must be a value of one or greater (columnCount = " & CStr(columnCount) & ").")
            End If

            ' Upper bounds, hence the minus one: New(3, 4) gives 12 elements.
            _matrix = New ComplexDouble(rowCount - 1, columnCount - 1) {}

        End Sub

        ''' <summary>
        ''' Creates the matrix from the specified two-dimensional array.
        ''' </summary>
        ''' <param name="array2D">A two-dimensional array that contains the elements to copy into the matrix.</param>
        Public Sub New(ByVal array2D As ComplexDouble(,))

            If array2D Is Nothing Then
                Throw New ArgumentNullException("The input array for the matrix cannot be null.")
            End If

            ' Copies so this matrix does not share storage with the caller's array. Zero-length
            ' dimensions are not rejected here.
            _matrix = DirectCast(array2D.Clone(), ComplexDouble(,))

        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Clears (sets its contents to zeros) the matrix.
        ''' </summary>
        Public Sub Clear()

            If _matrix Is Nothing Then
                Throw New ArgumentNullException("The matrix to clear cannot be null.")
            End If

            ' Clears all elements of both dimensions and keeps the shape.
            Array.Clear(_matrix, 0, _matrix.Length)

        End Sub

#Region " Add(Of ...) "

        ''' <summary>
        ''' Adds the specified matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to add.</param>
        Public Sub Add(ByVal matrix As MatrixComplexDouble)
            ' The backing array is replaced, so arrays taken earlier from Contents keep the old
            ' values.
            Me._matrix = Add(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Adds two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the addition, (matrixA + matrixB).</returns>
        Public Shared Function Add(ByVal matrixA As MatrixComplexDouble,
                                   ByVal matrixB As MatrixComplexDouble) As MatrixComplexDouble

            MatrixComplexDouble._CheckSameDimension(matrixA, matrixB)
            Dim matrixC As New MatrixComplexDouble(matrixA.RowCount, matrixA.ColumnCount)
            ' The routine gets only A's counts, so B and C must match them. Read-only property
            ' values go by reference as temporaries, so nothing written to them can resize a
            ' matrix.
            MatrixComplexDouble._Add(matrixA.Contents,
                                     matrixB.Contents,
                                     matrixA.RowCount,
                                     matrixA.ColumnCount,
                                     matrixC.Contents)
            Return matrixC

        End Function

        ''' <summary>
        ''' Add two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the addition, (matrixA + matrixB).</returns>
        Public Shared Operator +(ByVal matrixA As MatrixComplexDouble,
                                 ByVal matrixB As MatrixComplexDouble) As MatrixComplexDouble
            Return MatrixComplexDouble.Add(matrixA, matrixB)
        End Operator

#End Region

#Region " CheckSame... "

        ''' <summary>
        ''' Inner counts must agree, e.g. 2 x 3 times 3 x 4 gives 2 x 4. A null argument fails here
        ''' with NullReferenceException.
        ''' </summary>
        Private Shared Sub _CheckSameCross(ByVal matrixA As MatrixComplexDouble,
                                           ByVal matrixB As MatrixComplexDouble)

            If matrixA.ColumnCount <> matrixB.RowCount Then
                Throw New ArgumentException(
                    "Matrix A's column count and B's row count are not equal (Ai != Bj). They cannot be multiplied. " &
                    "[ A(" & CStr(matrixA.RowCount) & " x " & CStr(matrixA.ColumnCount) & ") " &
                    "B(" & CStr(matrixB.RowCount) & " x " & CStr(matrixB.ColumnCount) & ") ]")
            End If

        End Sub

        ''' <summary>
        ''' Used by Add and Subtract. Both counts must match, and a null argument fails with
        ''' NullReferenceException.
        ''' </summary>
        Private Shared Sub _CheckSameDimension(ByVal matrixA As MatrixComplexDouble,
                                               ByVal matrixB As MatrixComplexDouble)

            If matrixA.ColumnCount <> matrixB.ColumnCount Then
                Throw New ArgumentException(
                    "Matrix A's column count and B's column count are not equal (Ai != Bi). They cannot be subtracted. " &
                    "[ A(" & CStr(matrixA.RowCount) & " x " & CStr(matrixA.ColumnCount) & ") " &
                    "B(" & CStr(matrixB.RowCount) & " x " & CStr(matrixB.ColumnCount) & ") ]")
            End If

            If matrixA.RowCount <> matrixB.RowCount Then
                Throw New ArgumentException(
                    "Matrix A's row count and B's row count are not equal (Aj != Bj). They cannot be subtracted. " &
                    "[ A(" & CStr(matrixA.RowCount) & " x " & CStr(matrixA.ColumnCount) & ") " &
                    "B(" & CStr(matrixB.RowCount) & " x " & CStr(matrixB.ColumnCount) & ") ]")
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Creates a copy of the matrix.
        ''' </summary>
        ''' <returns>A copy of this instance.</returns>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' The returned matrix shares no array with this one.
            Return New MatrixComplexDouble(DirectCast(Me._matrix.Clone, ComplexDouble(,)))
        End Function

#Region " Multiply(Of ...) "

        ''' <summary>
        ''' Multiplies the specified matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to multiply by.</param>
        Public Sub Multiply(ByVal matrix As MatrixComplexDouble)
            ' This is the left operand. The array is replaced and the shape may change, e.g. 2 x 3
            ' times 3 x 5 becomes 2 x 5.
            Me._matrix = Multiply(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Multiplies two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the multiplication, (matrixA * matrixB).</returns>
        Public Shared Function Multiply(ByVal matrixA As MatrixComplexDouble,
                                        ByVal matrixB As MatrixComplexDouble) As MatrixComplexDouble

            ' The routine cannot see B's row count, so the inner counts are checked here first.
            MatrixComplexDouble._CheckSameCross(matrixA, matrixB)
            ' The product takes A's rows and B's columns.
            Dim matrixC As New MatrixComplexDouble(matrixA.RowCount, matrixB.ColumnCount)
            MatrixComplexDouble._Multiply(matrixA.Contents,
                                          matrixB.Contents,
                                          matrixA.RowCount,
                                          matrixA.ColumnCount,
                                          matrixB.ColumnCount,
                                          matrixC.Contents)
            Return matrixC

        End Function

        ''' <summary>
        ''' Multiplies two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the multiplication, (matrixA * matrixB).</returns>
        Public Shared Operator *(ByVal matrixA As MatrixComplexDouble,
                                 ByVal matrixB As MatrixComplexDouble) As MatrixComplexDouble
            Return MatrixComplexDouble.Multiply(matrixA, matrixB)
        End Operator

#End Region

#Region " Offset(Of ...) "

        ''' <summary>
        ''' Offsets the matrix by the given value.
        ''' </summary>
        ''' <param name="value">The value to offset by.</param>
        Public Sub Offset(ByVal value As ComplexDouble)
            ' Works in place on the live array, unlike Add, Subtract, Multiply and Transpose,
            ' which replace it.
            _Offset(_matrix, Me.RowCount, Me.ColumnCount, value)
        End Sub

        ''' <summary>
        ''' Offsets the specified matrix by the given value.
        ''' </summary>
        ''' <param name="matrix">The matrix.</param>
        ''' <param name="value">The value as a ComplexDouble.</param>
        ''' <returns>The results of the offset, (matrix + value).</returns>
        Public Shared Function Offset(ByVal matrix As MatrixComplexDouble,
                                      ByVal value As ComplexDouble) _
                                   As MatrixComplexDouble
            ' Works on a copy, so the input matrix is left unchanged.
            Dim matrixB As New MatrixComplexDouble(matrix.Contents)
            _Offset(matrixB.Contents, matrix.RowCount, matrix.ColumnCount, value)
            Return matrixB
        End Function

#End Region

#Region " Scale(Of ...) "

        ''' <summary>
        ''' Scales this matrix by the given factor.
        ''' </summary>
        ''' <param name="value">The factor to scale by.</param>
        Public Sub Scale(ByVal value As ComplexDouble)
            ' Works in place on the live array, like Offset.
            _Scale(_matrix, Me.RowCount, Me.ColumnCount, value)
        End Sub

        ''' <summary>
        ''' Scales the specified matrix by the given factor.
        ''' </summary>
        ''' <param name="matrix">The matrix.</param>
        ''' <param name="value">The factor to scale by.</param>
        ''' <returns>The results of the scale, (matrix x factor).</returns>
        Public Shared Function Scale(ByVal matrix As MatrixComplexDouble,
                                     ByVal value As ComplexDouble) _
                                  As MatrixComplexDouble
            ' Works on a copy, so the input matrix is left unchanged.
            Dim matrixB As New MatrixComplexDouble(matrix.Contents)
            _Scale(matrixB.Contents, matrix.RowCount, matrix.ColumnCount, value)
            Return matrixB
        End Function

#End Region

        ''' <summary>
        ''' Gets the complex conjugate of the matrix.
        ''' </summary>
        Public Sub Conjugate()
            ' Conjugates in place, so arrays taken from Contents see the change.
            _Conjugate(Me._matrix,
                       Me.RowCount,
                       Me.ColumnCount)
        End Sub

#Region " Subtract(Of ...) "

        ''' <summary>
        ''' Subtracts the specified matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to subtract.</param>
        Public Sub Subtract(ByVal matrix As MatrixComplexDouble)
            ' The result is this - matrix. The backing array is replaced, as in Add.
            Me._matrix = Subtract(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Subtracts two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the subtraction, (matrixA - matrixB).</returns>
        Public Shared Function Subtract(ByVal matrixA As MatrixComplexDouble,
                                        ByVal matrixB As MatrixComplexDouble) As MatrixComplexDouble

            MatrixComplexDouble._CheckSameDimension(matrixA, matrixB)
            Dim matrixC As New MatrixComplexDouble(matrixA.RowCount, matrixA.ColumnCount)
            MatrixComplexDouble._Subtract(matrixA.Contents,
                                          matrixB.Contents,
                                          matrixA.RowCount,
                                          matrixA.ColumnCount,
                                          matrixC.Contents)
            Return matrixC

        End Function

        ''' <summary>
        ''' Subtract two matrices.
        ''' </summary>
        ''' <param name="matrixA">The left matrix.</param>
        ''' <param name="matrixB">The right matrix.</param>
        ''' <returns>The results of the subtraction, (matrixA - matrixB).</returns>
        Public Shared Operator -(ByVal matrixA As MatrixComplexDouble,
                                 ByVal matrixB As MatrixComplexDouble) As MatrixComplexDouble
            Return MatrixComplexDouble.Subtract(matrixA, matrixB)
        End Operator

#End Region

        ''' <summary>
        ''' Transposes this matrix.
        ''' </summary>
        Public Sub Transpose()
            ' Replaces the backing array, and a rectangular matrix swaps its shape.
            Me._matrix = Transpose(Me)._matrix
        End Sub

        ''' <summary>
        ''' Transposes the specified matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to transpose.</param>
        ''' <returns>The results of the transposition.</returns>
        Public Shared Function Transpose(ByVal matrix As MatrixComplexDouble) As MatrixComplexDouble

            ' Check if matrix is rectangular.
            If matrix.ColumnCount <> matrix.RowCount Then
                ' Output counts are swapped. The routine gets the source counts, e.g. 2 and 3 to
                ' fill a 3 x 2 array.
                Dim matrixB As New MatrixComplexDouble(matrix.ColumnCount, matrix.RowCount)
                _Transpose(matrix.Contents,
                           matrix.RowCount,
                           matrix.ColumnCount,
                           matrixB.Contents)
                Return matrixB

            Else
                ' Matrix is square.
                Dim matrixB As New MatrixComplexDouble(matrix.Contents)
                ' Runs in place on a copy, so the input stays unchanged. One count suffices for a
                ' square matrix.
                _Transpose(matrixB.Contents,
                           matrix.RowCount)
                Return matrixB

            End If

        End Function

#End Region

#Region " Invert "

        ''' <summary>
        ''' Inverts this square matrix.
        ''' </summary>
        Public Sub Invert()

            ' The routine gets only the row count as the size, so squareness must be checked here.
            If Me.ColumnCount <> Me.RowCount Then
                Throw New Exception("Matrix must be square to invert.")
            End If

            Dim status As Integer = _Invert(Me._matrix, RowCount)

            ' Any nonzero status raises here and the raw code is reported as it is, unlike the
            ' single-precision class. This class has no managed path for 1 x 1, so every size goes
            ' to the native routine.
            If status <> 0 Then
                Throw New Exception("Invert Error: " & CStr(status))
            End If

        End Sub

#End Region

#Region " Determinant "

        ''' <summary>
        ''' Computes the determinant of this square matrix.
        ''' </summary>
        Public Function Determinant() As Complex

            ' Check (by column and row count) that the matrix is square.
            If Me.ColumnCount <> Me.RowCount Then
                ' Non-square input throws before the native call. The double-precision result is
                ' narrowed to single-precision Complex on return.
                Throw New Exception("Matrix must be square to compute the determinant.")
            End If

            ' Compute the determinant.
            Determinant = CType(_Determinant(Me._matrix, Me.RowCount), Complex)

        End Function

#End Region

    End Class

#End Region

End Namespace
