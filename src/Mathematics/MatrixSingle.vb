#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Mathematics


#Region " Matrix: Single "

    ''' <summary>
    ''' Represents a matrix of single-precision (32-bit) floating point values.
    ''' </summary>
    <Serializable()> _
    Public Class MatrixSingle : Implements ICloneable

        ' Private backing field for the matrix of values.
        Private _matrix As Single(,)

#Region " Fields: Unmanaged "

        ''' <summary>
        ''' Every argument goes by address: each array is passed as a pointer to its first element
        ''' in row-major order, and each count is passed ByRef. The routine writes rowCount x
        ''' columnCount values into matrixOutput, which the caller allocates first.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4add_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Add( _
            <[In]()> ByVal matrixA As Single(,), _
            <[In]()> ByVal matrixB As Single(,), _
            ByRef rowCount As Integer, ByRef columnCount As Integer, _
            <Out()> ByVal matrixOutput As Single(,))
        End Sub

        ''' <summary>
        ''' Same native entry point, but it takes raw addresses. This lets callers pass pinned
        ''' buffers that are not Single(,) arrays. Each buffer must stay pinned for the whole call.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4add_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Add( _
            ByVal matrixAPtr As IntPtr, _
            ByVal matrixBPtr As IntPtr, _
            ByRef rowCount As Integer, ByRef columnCount As Integer, _
            ByVal matrixOutputPtr As IntPtr)
        End Sub

        ''' <summary>
        ''' Same contract as _Add, writing A - B into matrixOutput.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4subtract_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Subtract( _
            <[In]()> ByVal matrixA As Single(,), _
            <[In]()> ByVal matrixB As Single(,), _
            ByRef rowCount As Integer, ByRef columnCount As Integer, _
            <Out()> ByVal matrixOutput As Single(,))
        End Sub

        ''' <summary>
        ''' The caller passes A's rows, the shared inner count and B's columns, and allocates
        ''' matrixOutput at A's rows by B's columns.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4multiply_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Multiply( _
            <[In]()> ByVal matrixA As Single(,), _
            <[In]()> ByVal matrixB As Single(,), _
            ByRef rowCountA As Integer, ByRef crossCount As Integer, ByRef columnCountB As Integer, _
            <Out()> ByVal matrixOutput As Single(,))
        End Sub

        ''' <summary>
        ''' Same entry point as _Multiply, taking raw addresses. The memory behind each address must
        ''' stay pinned until the call returns.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4multiply_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Multiply( _
            <[In]()> ByVal matrixAHandle As IntPtr, _
            <[In]()> ByVal matrixBHandle As IntPtr, _
            ByRef rowCountA As Integer, ByRef crossCount As Integer, ByRef columnCountB As Integer, _
            <Out()> ByVal matrixOutputHandle As IntPtr)
        End Sub

        ''' <summary>
        ''' Square form: one count, and the array is transposed in place.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4transpose_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Transpose( _
            <[In](), Out()> ByVal matrixA As Single(,), _
            ByRef rowCount As Integer)
        End Sub

        ''' <summary>
        ''' Rectangular form: the source is read, and the result goes to a separate columnCount x
        ''' rowCount array.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4recttranspose_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Transpose( _
            <[In](), Out()> ByVal matrixA As Single(,), _
            ByRef rowCount As Integer, ByRef columnCount As Integer, _
            <Out()> ByVal matrixOutput As Single(,))
        End Sub

        ''' <summary>
        ''' The array is changed in place. The factor is passed ByRef.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4scale_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Scale( _
            <[In](), Out()> ByVal matrixA As Single(,), _
            ByRef rowCount As Integer, ByRef columnCount As Integer, _
            ByRef ScaleFactor As Single)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4offset_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Offset( _
            <[In](), Out()> ByVal matrixA As Single(,), _
            ByRef rowCount As Integer, ByRef columnCount As Integer, _
            ByRef Offset As Single)
        End Sub

        ''' <summary>
        ''' Returns an integer status. Invert treats any value above zero as a failure that names a
        ''' row.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4invert_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function _Invert( _
            <[In](), Out()> ByVal matrixA As Single(,), _
            ByRef rowCount As Integer) As Integer
        End Function

        ''' <summary>
        ''' The array is marked In/Out, so anything the routine writes into it stays in the array
        ''' passed. Determinant passes this matrix's own storage.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4detrmt_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function _Determinant( _
            <[In](), Out()> ByVal matrixA As Single(,), _
            ByRef rowCount As Integer) As Single
        End Function

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Creates a new instance of the <see cref="MatrixSingle"/> class from a pre-defined array.
        ''' </summary>
        ''' <param name="array2D">A two-dimensional <see cref="System.Array"/> of real values.</param>
        ''' <exception cref="System.ArgumentNullException"><paramref name="array2D"/> is Nothing.</exception>
        Public Sub New(ByVal array2D As Single(,))
            ' Copy the array so that later writes to the caller's array don't reach this matrix.
            ' An array with a zero-length dimension is accepted here and gives a count of 0.
            If array2D Is Nothing Then Throw New System.ArgumentNullException("The input array for the matrix cannot be null.")
            _matrix = DirectCast(array2D.Clone, Single(,))
        End Sub

        ''' <summary>
        ''' Creates a new instance of the <see cref="MatrixSingle"/> class from a specified row and column count.
        ''' </summary>
        ''' <param name="rowCount">Specifies the row length of the requested array.</param>
        ''' <param name="columnCount">Specifies the column length of the requested array.</param>
        ''' <exception cref="System.ArgumentException">
        ''' <paramref name="rowCount"/> or 
        ''' <paramref name="columnCount"/> is less than one.
        ''' </exception>
        Public Sub New(ByVal rowCount As Integer, ByVal columnCount As Integer)
            ' Counts below one are rejected, so every matrix built this way has at least one
            ' element.
            If rowCount < 1 Then Throw New System.ArgumentException("The row count must be a value of one or greater (rowCount = " & rowCount & ").")
            If columnCount < 1 Then Throw New System.ArgumentException("The column count must be a value of one or greater (columnCount = " & columnCount & ").")
            ' Upper bounds, not lengths: (3, 4) allocates 12 zero-filled elements.
            _matrix = New Single(rowCount - 1, columnCount - 1) {}
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Clears all values in the matrix to zero.
        ''' </summary>
        ''' <exception cref="System.ArgumentNullException">The matrix to clear is <c>Nothing</c>.</exception>
        Public Sub Clear()
            If _matrix Is Nothing Then Throw New System.ArgumentNullException("The matrix to clear cannot be null.")
            ' _matrix.Length counts the elements of both dimensions, so every value is cleared.
            Array.Clear(_matrix, 0, _matrix.Length)
        End Sub

        ''' <summary>
        ''' Adds the input <paramref name="matrix"/> to this matrix, changing the value of this matrix's contents.
        ''' </summary>
        ''' <param name="matrix">The matrix to add to this one.</param>
        ''' <remarks>
        ''' When adding matrixes, the dimensions must be equal.
        ''' </remarks>
        Public Sub Add(ByVal matrix As MatrixSingle)
            ' The sum lives in a new array that replaces _matrix, so an array obtained earlier
            ' from Contents keeps the old values.
            _matrix = Add(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Creates and returns a new <see cref="MatrixSingle"/> from the addition of the two input matricies: matrixA + matrixB.
        ''' </summary>
        ''' <param name="matrixA">The first matrix.</param>
        ''' <param name="matrixB">The second matrix.</param>
        ''' <exception cref="System.ArgumentNullException">Either matrix is Nothing.</exception>
        ''' <exception cref="System.ArgumentException">The columns of the two matricies are not equal.</exception>
        ''' <remarks>When adding matricies, the dimensions must be equal.</remarks>
        Public Shared Function Add(ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle) As MatrixSingle
            ' Output is sized from A before the shape check in the three-argument overload runs.
            Dim output As New MatrixSingle(matrixA.RowCount, matrixA.ColumnCount)
            Add(matrixA, matrixB, output)
            Return output
        End Function

        ''' <summary>
        ''' Each vector counts as three rows: 4 vectors need a matrix with 12 rows and one column.
        ''' The native routine gets the matrix's row and column counts for all three buffers, so it
        ''' reads vectors and writes vectorsOut with that same shape. The caller sizes vectorsOut
        ''' to hold as many values as vectors.
        ''' </summary>
        Public Shared Sub Add(ByVal matrix As MatrixSingle, ByVal vectors() As Vector, ByVal vectorsOut() As Vector)
            If vectors.Length * 3 <> matrix.RowCount Then
                Throw New InvalidOperationException("The vector column count of three doesn't match the matrix's row count (Ai != Bj). They cannot be added. (i=3, j=" & matrix.RowCount & ").")
            End If
            If matrix.ColumnCount <> 1 Then
                Throw New InvalidOperationException("Vectors can only be added to a matrix with one column. (columns=" & matrix.ColumnCount & ").")
            End If
            ' Pin all three arrays so the garbage collector can't move them while the native
            ' routine holds their addresses. Pinning needs blittable element data, or Alloc throws
            ' ArgumentException.
            Dim hContents As GCHandle = GCHandle.Alloc(matrix.Contents, GCHandleType.Pinned)
            Dim hVectors As GCHandle = GCHandle.Alloc(vectors, GCHandleType.Pinned)
            Dim hVectorsOut As GCHandle = GCHandle.Alloc(vectorsOut, GCHandleType.Pinned)
            Try
                _Add(hContents.AddrOfPinnedObject, hVectors.AddrOfPinnedObject, matrix.RowCount, matrix.ColumnCount, hVectorsOut.AddrOfPinnedObject)
            Finally
                ' Freed in Finally so the arrays are unpinned even when the native call throws. A
                ' pin that is never freed keeps the object fixed in memory for good.
                hContents.Free()
                hVectors.Free()
                hVectorsOut.Free()
            End Try
        End Sub

        ''' <summary>
        ''' matrixOut must already exist with A's rows and columns. Its existing array is filled in
        ''' place, so references from its Contents see the sum.
        ''' </summary>
        Public Shared Sub Add(ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle, ByVal matrixOut As MatrixSingle)
            _CheckSameDimension(matrixA, matrixB)
            _Add(matrixA.Contents, matrixB.Contents, matrixA.RowCount, matrixA.ColumnCount, matrixOut.Contents)
        End Sub

        ''' <summary>
        ''' Creates and returns a new <see cref="MatrixSingle"/> from the addition of the two input matricies: matrixA + matrixB.
        ''' </summary>
        ''' <param name="matrixA">The first matrix.</param>
        ''' <param name="matrixB">The second matrix.</param>
        ''' <exception cref="System.ArgumentNullException">Either matrix is Nothing.</exception>
        ''' <exception cref="System.ArgumentException">The columns of the two matricies are not equal.</exception>
        ''' <remarks>When adding matricies, the dimensions must be equal.</remarks>
        Public Overloads Shared Operator +( _
            ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle) As MatrixSingle
            ' Same checks and exceptions as Add.
            Return MatrixSingle.Add(matrixA, matrixB)
        End Operator

        ''' <summary>
        ''' Checks if the column count of the first matrix equals the row count of the second.
        ''' </summary>
        ''' <exception cref="System.ArgumentException">The columns of matrixA are not equal to the rows of matrixB.</exception>
        ''' <remarks>
        ''' These exceptions will be thrown only if: A(c3,r4) or A(c4,r3) * B(c4,r3).
        ''' </remarks>
        Private Shared Sub _CheckSameCross(ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle)
            ' Check for the same column (A) and row (B) count in the same cross (Ai=Bj).
            If matrixA.ColumnCount <> matrixB.RowCount Then
                ' Both shapes go into the message, e.g. "A(2 x 3) B(4 x 2)".
                Throw New ArgumentException("Matrix A's column count and B's row count are not equal (Ai != Bj). They cannot be multiplied. [ A(" & matrixA.RowCount & " x " & matrixA.ColumnCount & ") B(" & matrixB.RowCount & " x " & matrixB.ColumnCount & ") ]")
            End If
        End Sub

        ''' <summary>
        ''' Checks if the two matricies have the same dimensional size.
        ''' </summary>
        ''' <exception cref="System.ArgumentException">The columns of the two matricies are not equal.</exception>
        ''' <remarks>
        ''' These exceptions will be thrown only if: A(c3,r4) * B(c4,r3).
        ''' </remarks>
        Private Shared Sub _CheckSameDimension(ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle)
            ' Check for same column count.
            If matrixA.ColumnCount <> matrixB.ColumnCount Then
                ' Rows and columns are checked separately so that the message names the dimension
                ' that differs.
                Throw New ArgumentException("Matrix A's column count and B's column count are not equal (Ai != Bi). They cannot be subtracted. [ A(" & matrixA.RowCount & " x " & matrixA.ColumnCount & ") B(" & matrixB.RowCount & " x " & matrixB.ColumnCount & ") ]")
            End If
            ' Check for same row count.
            If matrixA.RowCount <> matrixB.RowCount Then
                Throw New ArgumentException("Matrix A's row count and B's row count are not equal (Aj != Bj). They cannot be subtracted. [ A(" & matrixA.RowCount & " x " & matrixA.ColumnCount & ") B(" & matrixB.RowCount & " x " & matrixB.ColumnCount & ") ]")
            End If
        End Sub

        ''' <summary>
        ''' Creates a copy (clone) of the matrix.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            ' The constructor copies the cloned array again, so the new matrix shares no storage
            ' with this one.
            Return New MatrixSingle(DirectCast(_matrix.Clone, Single(,)))
        End Function

        ''' <summary>
        ''' Creates a copy (clone) of the matrix.
        ''' </summary>
        Public Function Clone() As MatrixSingle
            ' The result shares no storage with this matrix.
            Return New MatrixSingle(DirectCast(_matrix.Clone, Single(,)))
        End Function

        ''' <summary>
        ''' Creates and returns an identity matrix of the specified dimension {1 0 0 | 0 1 0 | 0 0 1}.
        ''' </summary>
        ''' <param name="dimension">The dimensional size of the square identity matrix. A matrix of dimension 3 consists of a 3x3 resultant matrix.</param>
        Public Shared Function GetIdentity(ByVal dimension As Integer) As MatrixSingle
            ' A dimension below one makes the constructor below throw ArgumentException before the
            ' loop runs.
            Dim max As Integer = dimension - 1
            Dim output As New MatrixSingle(dimension, dimension)
            ' New arrays start at zero, so setting the diagonal alone is enough. A dimension of 3
            ' sets (0,0), (1,1) and (2,2).
            For index As Integer = 0 To max
                output(index, index) = 1
            Next
            Return output
        End Function

        ''' <summary>
        ''' Multiplies the two input matricies, changing the contents of this one.
        ''' (Important: The order of multiplication does matter.)
        ''' </summary>
        ''' <param name="matrix">The second matrix.</param>
        ''' <remarks>
        ''' The requirement that the frist matrix's column count equals the second's row count still stands.
        ''' In other words, given the input order (Me, matrix): A(c1, r2) * B(c2, r1) is allowed while 
        ''' for input A(c1, r1) * B(c2, r2) is not.
        ''' </remarks>
        Public Sub Multiply(ByVal matrix As MatrixSingle)
            ' The product has A's rows and B's columns, so this matrix can change shape: 2 x 3
            ' times 3 x 4 leaves it 2 x 4. The old array is replaced.
            _matrix = Multiply(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Multiplies matrixA by matrixB, creating a new resultant matrix: A * B. (Important: The order of multiplication does matter.)
        ''' </summary>
        ''' <param name="matrixA">The first matrix to multiply.</param>
        ''' <param name="matrixB">The second matrix to multiply.</param>
        ''' <exception cref="System.ArgumentException">The columns of the matrixA are not equal to the rows of matrixB.</exception>
        ''' <remarks>
        ''' The requirement that A's column count equals B's row count still stands.
        ''' In other words, given the input order (matrixA, matrixB): A(c1, r2) * B(c3, r1) is not allowed while
        ''' for input A(c1, r1) * B(c2, r3) it is.
        ''' </remarks>
        Public Shared Function Multiply(ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle) As MatrixSingle
            ' Output is sized at A's rows by B's columns before the three-argument overload checks
            ' the inner counts.
            Dim output As New MatrixSingle(matrixA.RowCount, matrixB.ColumnCount)
            Multiply(matrixA, matrixB, output)
            Return output
        End Function

        Public Shared Sub Multiply(ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle, ByVal matrixOut As MatrixSingle)
            ' A's column count must equal B's row count. 2 x 3 times 3 x 4 passes, and 2 x 3 times
            ' 2 x 3 throws.
            _CheckSameCross(matrixA, matrixB)
            ' matrixOut must already be A's rows by B's columns. Its existing array is filled in
            ' place.
            _Multiply(matrixA.Contents, matrixB.Contents, matrixA.RowCount, matrixA.ColumnCount, matrixB.ColumnCount, matrixOut.Contents)
        End Sub

        ''' <summary>
        ''' Multiplies matrixA by matrixB, creating a new resultant matrix: A * B. (Important: The order of multiplication does matter.)
        ''' </summary>
        ''' <param name="matrixA">The first matrix to multiply.</param>
        ''' <param name="matrixB">The second matrix to multiply.</param>
        ''' <exception cref="System.ArgumentException">The columns of the matrixA are not equal to the rows of matrixB.</exception>
        ''' <remarks>
        ''' The requirement that A's column count equals B's row count still stands.
        ''' In other words, given (matrixA * matrixB): A(c1, r2) * B(c3, r1) is not allowed while 
        ''' for A(c1, r1) * B(c2, r3) it is.
        ''' </remarks>
        Public Overloads Shared Operator *( _
            ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle) As MatrixSingle
            ' Same checks and exceptions as Multiply.
            Return MatrixSingle.Multiply(matrixA, matrixB)
        End Operator


        ''' <summary>
        ''' Offsets all values in this matrix by the input value.
        ''' </summary>
        ''' <param name="value">The offset value.</param>
        ''' <remarks>This value modifies all values in this matrix.</remarks>
        Public Sub Offset(ByVal value As Single)
            ' Works on the current array in place, so a reference from Contents sees the change.
            _Offset(_matrix, RowCount, ColumnCount, value)
        End Sub

        ''' <summary>
        ''' Offsets all values in the input <paramref name="matrix"/> by the input value.
        ''' </summary>
        ''' <param name="matrix">The matrix to offset.</param>
        ''' <param name="value">The offset value.</param>
        Public Shared Function Offset(ByVal matrix As MatrixSingle, ByVal value As Single) As MatrixSingle
            ' The constructor copies the input's array, so only the copy is offset.
            Dim output As New MatrixSingle(matrix.Contents)
            _Offset(output.Contents, matrix.RowCount, matrix.ColumnCount, value)
            Return output
        End Function

        ''' <summary>
        ''' Creates and returns a new <see cref="MatrixSingle"/> of dimension 3 of counter-clockwise Z rotation transformation.
        ''' </summary>
        ''' <param name="radians">The radians to rotate counter-clockwise.</param>
        Public Shared Function RotateZ(ByVal radians As Single) As MatrixSingle
            ' The first index is the row, and entries not set below stay 0.
            Dim output(2, 2) As Single
            output(0, 0) = CSng(System.Math.Cos(radians))
            ' Row 0 is [cos, sin, 0] and row 1 is [-sin, cos, 0]. This turns a row vector
            ' multiplied on the left counter-clockwise. At pi/2, (1, 0, 0) times the matrix gives
            ' (0, 1, 0).
            output(1, 0) = CSng(-System.Math.Sin(radians))
            output(0, 1) = CSng(System.Math.Sin(radians))
            ' Cos is computed in double from the Single angle and then narrowed, so at pi/2 it is
            ' a tiny nonzero value rather than exactly 0.
            output(1, 1) = CSng(System.Math.Cos(radians))
            output(2, 2) = 1
            Return New MatrixSingle(output)
        End Function

        ''' <summary>
        ''' Scales all values in this matrix by the input value.
        ''' </summary>
        ''' <param name="value">The scale factor.</param>
        ''' <remarks>This value modifies all values in this matrix.</remarks>
        Public Sub Scale(ByVal value As Single)
            ' Works in place on the current array, like Offset.
            _Scale(_matrix, RowCount, ColumnCount, value)
        End Sub

        ''' <summary>
        ''' Scales all values in the input <paramref name="matrix"/> by the input value.
        ''' </summary>
        ''' <param name="matrix">The matrix to scale.</param>
        ''' <param name="value">The scale factor.</param>
        Public Shared Function Scale(ByVal matrix As MatrixSingle, ByVal value As Single) As MatrixSingle
            ' Works on a copy, and the input matrix is left unchanged.
            Dim output As New MatrixSingle(matrix.Contents)
            _Scale(output.Contents, matrix.RowCount, matrix.ColumnCount, value)
            Return output
        End Function

        ''' <summary>
        ''' Subtracts the input <paramref name="matrix"/> from this one.
        ''' All values in the <paramref name="matrix"/> will be subtracted from their matching relative
        ''' position in this matrix.
        ''' </summary>
        ''' <param name="matrix">The matrix to subtract from this one.</param>
        ''' <exception cref="System.ArgumentException">
        ''' The row or column count of the matrixes are not equal 
        ''' or either matrix has a row or column count less than one. 
        ''' </exception>
        ''' <remarks>
        ''' When subtracting matrixes, the dimensions must be equal. In other words, the 
        ''' input matrix is subtracted from this one like so:<br/>
        ''' [ 0 0 - 4 3 = -4 -3<br/>
        ''' , 0 0 - 2 1 = -2 -1 ]
        ''' </remarks>
        Public Sub Subtract(ByVal matrix As MatrixSingle)
            ' Replaces _matrix with the new array, like Add.
            _matrix = Subtract(Me, matrix)._matrix
        End Sub

        ''' <summary>
        ''' Subtracts the input <paramref name="matrix"/> from this one.
        ''' All values in the <paramref name="matrix"/> will be subtracted from their matching relative
        ''' position in this matrix.
        ''' </summary>
        ''' <param name="matrixA">The first matrix.</param>
        ''' <param name="matrixB">The second matrix.</param>
        ''' <exception cref="System.ArgumentException">
        ''' The row or column count of the matrixes are not equal 
        ''' or either matrix has a row or column count less than one. 
        ''' </exception>
        ''' <remarks>
        ''' When subtracting matrixes, the dimensions must be equal. In other words, 
        ''' the input matrix is subtracted from this one like so:<br/>
        ''' [ 0 0 - 4 3 = -4 -3<br/>
        ''' , 0 0 - 2 1 = -2 -1 ]
        ''' </remarks>
        Public Shared Function Subtract(ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle) As MatrixSingle
            ' A and B must have equal rows and equal columns, or an ArgumentException is thrown
            ' before any native call.
            _CheckSameDimension(matrixA, matrixB)
            Dim output As New MatrixSingle(matrixA.RowCount, matrixA.ColumnCount)
            ' Computes A - B element by element into output.
            _Subtract(matrixA.Contents, matrixB.Contents, matrixA.RowCount, matrixA.ColumnCount, output.Contents)
            Return output
        End Function

        ''' <summary>
        ''' Subtracts the input <paramref name="matrix"/> from this one.
        ''' All values in the <paramref name="matrix"/> will be subtracted from their matching relative
        ''' position in this matrix.
        ''' </summary>
        ''' <param name="matrixA">The first matrix.</param>
        ''' <param name="matrixB">The second matrix.</param>
        ''' <exception cref="System.ArgumentException">
        ''' The row or column count of the matrixes are not equal 
        ''' or either matrix has a row or column count less than one. 
        ''' </exception>
        ''' <remarks>
        ''' When subtracting matrixes, the dimensions must be equal. In other words, 
        ''' the input matrix is subtracted from this one like so:<br/>
        ''' [ 0 0 - 4 3 = -4 -3<br/>
        ''' , 0 0 - 2 1 = -2 -1 ]
        ''' </remarks>
        Public Overloads Shared Operator -( _
            ByVal matrixA As MatrixSingle, ByVal matrixB As MatrixSingle) As MatrixSingle
            Return MatrixSingle.Subtract(matrixA, matrixB)
        End Operator

        ''' <summary>
        ''' Transposes the current matrix (columns become rows, rows become columns).
        ''' </summary>
        Public Sub Transpose()
            ' For a non-square matrix the counts swap: 2 x 3 becomes 3 x 2.
            _matrix = Transpose(Me)._matrix
        End Sub

        ''' <summary>
        ''' Transposes the input <paramref name="matrix"/>: matrix (c, r) becomes matrix (r, c).
        ''' </summary>
        ''' <param name="matrix">The matrix to transpose, where rowcount does not need to equal columncount.</param>
        Public Shared Function Transpose(ByVal matrix As MatrixSingle) As MatrixSingle
            ' A non-square result needs a new array with swapped bounds. The square case can
            ' transpose a same-shaped copy in place.
            If matrix.ColumnCount <> matrix.RowCount Then
                Dim output As New MatrixSingle(matrix.ColumnCount, matrix.RowCount)
                _Transpose(matrix.Contents, matrix.RowCount, matrix.ColumnCount, output.Contents)
                Return output
            Else
                ' Copy first so that the in-place native transpose leaves the input matrix
                ' untouched.
                Dim output As New MatrixSingle(matrix.Contents)
                _Transpose(output.Contents, matrix.RowCount)
                Return output
            End If
        End Function

        ''' <summary>
        ''' Inverts this matrix and changes the contents of this one.
        ''' </summary>
        Public Sub Invert()
            ' A non-square matrix throws a plain Exception, not an ArgumentException.
            If ColumnCount <> RowCount Then
                Throw New Exception("Matrix must be square to invert.")
            Else
                ' The inversion runs on _matrix itself, so arrays obtained from Contents see the
                ' inverted values.
                Dim error_id As Integer = _Invert(_matrix, RowCount)
                ' Zero or a negative status counts as success. A status of 1 names row 0.
                If error_id > 0 Then
                    Throw New Exception("Singularity at Row: " & (error_id - 1))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Computes the determinant of this matrix.
        ''' </summary>
        Public Function Determinant() As Complex
            ' Same square rule as Invert.
            If ColumnCount <> RowCount Then
                Throw New Exception("Matrix must be square to compute the determinant.")
            Else
                ' The Single result is converted to the Complex return type.
                Return _Determinant(_matrix, RowCount)
            End If
        End Function

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the number of columns in each row.
        ''' </summary>
        Public ReadOnly Property ColumnCount() As Integer
            Get
                ' GetUpperBound + 1 is the length of a dimension whose lower bound is zero, as in
                ' every array this class allocates.
                Return Me._matrix.GetUpperBound(1) + 1
            End Get
        End Property

        ''' <summary>
        ''' Gets the actual value array.
        ''' </summary>
        ''' <remarks>
        ''' This array is the actual container of all values within the matrix, and thus
        ''' can be modified by the user.
        ''' </remarks>
        Public ReadOnly Property Contents() As Single(,)
            Get
                ' Returns the live array, not a copy. Add, Subtract, Multiply and Transpose
                ' replace _matrix, so a reference taken before them keeps the old values.
                Return _matrix
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the value at the zero-based row and column index.
        ''' </summary>
        ''' <param name="row">Zero-based index of the row in the Values array.</param>
        ''' <param name="column">Zero-based index of the column in the Values array.</param>
        ''' <returns>The value at the specified row and column index.</returns>
        Default Public Property Values(ByVal row As Integer, ByVal column As Integer) As Single
            Get
                ' Indices start at 0. An index out of range throws IndexOutOfRangeException.
                Return _matrix(row, column)
            End Get
            Set(ByVal value As Single)
                _matrix(row, column) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value at the one-based row and column.
        ''' </summary>
        ''' <param name="row">one-based index of the row in the Values array.</param>
        ''' <param name="column">one-based index of the column in the Values array.</param>
        ''' <returns>The value at the specified row and column.</returns>
        Public Property ItemOne(ByVal row As Integer, ByVal column As Integer) As Single
            Get
                ' One-based: ItemOne(1, 1) is the same element as Values(0, 0).
                Return _matrix(row - 1, column - 1)
            End Get
            Set(ByVal value As Single)
                _matrix(row - 1, column - 1) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the number of rows in each column.
        ''' </summary>
        Public ReadOnly Property RowCount() As Integer
            Get
                ' Like ColumnCount, this assumes a lower bound of zero.
                Return _matrix.GetUpperBound(0) + 1
            End Get
        End Property

#End Region

    End Class

#End Region

End Namespace
