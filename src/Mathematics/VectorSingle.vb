' Wraps a one-dimensional Single array and does its arithmetic by passing the raw arrays to native
' routines through P/Invoke, after the managed methods check that the lengths agree. Most
' operations come in pairs. A shared function allocates a new result vector and passes its
' Contents as the native output buffer. The instance method either adopts that result's array or,
' for Scale and Offset, lets the native code change the held array in place. Limits and averages
' also go to native code, while byte conversion, resizing and cloning stay managed.
Imports System.Runtime.InteropServices
Imports System.IO

Namespace Mathematics
    '1d Array of Singles
    <Serializable()> _
    Public Class VectorSingle
        Implements System.Collections.IEnumerable, ICloneable

        ''' <summary>
        ''' Elements of the vector, exposed directly through Contents; Add, Subtract, Multiply and
        ''' Divide replace this reference with a new array, while Scale and Offset overwrite it in
        ''' place.
        ''' </summary>
        Private _vector As Single() 'This is the underlying 1d array.

#Region " Add "
        ''' <summary>
        ''' Sizes are passed ByRef, so the native side receives pointers to them, and the Single
        ''' arrays are passed as pointers into managed memory, so the routine writes straight into
        ''' the OutputMatrix array the caller allocated; every caller passes 1 for AlwaysOne.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4add_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _Add(<[In]()> ByVal AMatrix As [Single](), <[In]()> ByVal BMatrix As [Single](), ByRef NumberOfRows As Int32, ByRef AlwaysOne As Int32, <Out()> ByVal OutputMatrix As [Single]())
        End Sub
#End Region

#Region " Subtract "
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4subtract_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _Subtract(<[In]()> ByVal AMatrix As [Single](), <[In]()> ByVal BMatrix As [Single](), ByRef NumberOfRows As Int32, ByRef AlwaysOne As Int32, <Out()> ByVal OutputMatrix As [Single]())
        End Sub
#End Region

#Region " Multiply "
        ''' <summary>
        ''' The two-dimensional array goes to native code as one contiguous buffer, with the row
        ''' count and the shared inner dimension telling the routine how to read it; the output must
        ''' already hold NumberOfRowsA elements.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4multiply_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _Multiply(<[In]()> ByVal AMatrix As [Single](,), <[In]()> ByVal BMatrix As [Single](), ByRef NumberOfRowsA As Int32, ByRef NumberOfCross As Int32, ByRef AlwaysOne As Int32, <Out()> ByVal OutputMatrix As [Single]())
        End Sub

        ''' <summary>
        ''' Binds the same native multiply entry point as _Multiply with one-dimensional arrays:
        ''' with 1 row for A, NumberOfCross shared terms and 1 column for B, the product is a single
        ''' value, the dot product.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4multiply_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _Dot(<[In]()> ByVal AMatrix As [Single](), <[In]()> ByVal BMatrix As [Single](), ByRef AlwaysOne1 As Int32, ByRef NumberOfCross As Int32, ByRef AlwaysOne2 As Int32, <Out()> ByVal OutputMatrix As [Single]())
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4multiplyterm_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _MultiplyTerm(<[In]()> ByVal AMatrix As [Single](), <[In]()> ByVal BMatrix As [Single](), ByRef NumberOfRows As Int32, ByRef AlwaysOne As Int32, <Out()> ByVal OutputMatrix As [Single]())
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4divideterm_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _DivideTerm(<[In]()> ByVal AMatrix As [Single](), <[In]()> ByVal BMatrix As [Single](), ByRef NumberOfRows As Int32, ByRef AlwaysOne As Int32, <Out()> ByVal OutputMatrix As [Single]())
        End Sub

        ''' <summary>
        ''' Scale and Offset use AMatrix as both input and output, so the native routine changes the
        ''' passed array itself rather than filling a separate result.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4scale_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _Scale(<[In](), [Out]()> ByVal AMatrix As [Single](), ByRef NumberOfRows As Int32, ByRef AlwaysOne As Int32, ByRef ScaleFactor As [Single])
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4offset_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _Offset(<[In](), [Out]()> ByVal AMatrix As [Single](), ByRef NumberOfRows As Int32, ByRef AlwaysOne As Int32, ByRef Offset As [Single])
        End Sub

#End Region

#Region " Min & Max "
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4minmax_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Sub _MinMax(<[In]()> ByVal RealArray As [Single](), ByRef NumberOfSamples As Int32, ByRef MinValue As [Single], ByRef MaxValue As [Single])
        End Sub

        ''' <summary>
        ''' Returns the average directly; the start and end sample positions are passed by
        ''' reference, and Average supplies 1 and the vector length for them.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="r4average_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Overloads Shared Function _Average(<[In]()> ByVal RealArray As [Single](), ByRef startSample As Int32, ByRef endSample As Int32) As [Single]
        End Function
#End Region

        ''' <summary>
        ''' Gets the contents of the vector.
        ''' </summary>
        ''' <value>The contents of the vector.</value>
        Public ReadOnly Property Contents() As Single()
            Get
                ' Returns the live internal array, not a copy, so writes to it change this vector,
                ' and a reference taken before Add, Subtract, Multiply or Divide keeps pointing at
                ' the old array after those calls replace it.
                Return _vector
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets and element at the specified index.
        ''' </summary>
        ''' <value>The value.</value>
        Default Public Property Item(ByVal index As Int32) As Single
            Get
                Return _vector(index)
            End Get
            Set(ByVal value As Single)
                _vector(index) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the element at the specified index where the index is one-based rather than zero-based.
        ''' </summary>
        ''' <value>The element value.</value>
        Public Property ItemOne(ByVal index As Int32) As Single
            Get
                ' One-based access: ItemOne(1) reads _vector(0) and ItemOne(Length) reads the last
                ' element.
                Return _vector(index - 1)
            End Get
            Set(ByVal value As Single)
                _vector(index - 1) = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the length of the vector.
        ''' </summary>
        ''' <value>The length.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property Length() As Int32
            Get
                ' Reports 0 when no array is held, so checks driven by Length need not test for
                ' Nothing first.
                If _vector Is Nothing Then
                    Return 0
                Else
                    Return _vector.Length
                End If
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="VectorSingle"/> class.
        ''' </summary>
        ''' <param name="length">The length.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal length As Int32)
            If length < 0 Then
                Throw New ArgumentException("length must be 0 or greater.")
            End If

            ' Array.Resize on a Nothing reference allocates a zero-filled array of the requested
            ' length, so New VectorSingle(0) holds an empty array rather than Nothing.
            Array.Resize(_vector, length)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="VectorSingle"/> class.
        ''' </summary>
        ''' <param name="data">The data.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal data As Single())
            ' Clones the caller's array so later changes to it do not reach this vector; a Nothing
            ' argument fails here.
            _vector = DirectCast(data.Clone(), Single())
        End Sub

        ''' <summary>
        ''' Clears this the vector.
        ''' </summary>
        Public Sub Clear()
            ' Zeroes the elements but keeps the length and the same array instance.
            Array.Clear(_vector, 0, Length)
        End Sub


#Region " Add "
        Public Sub Add(ByVal vector As VectorSingle)
            ' Computes the sum into a new vector and adopts its array, so the previous array is
            ' left unchanged for anyone still holding it.
            _vector = VectorSingle.Add(Me, vector).Contents
        End Sub

        Public Shared Function Add(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As VectorSingle
            ' The native routine is given only vectorA's length, so this check is what keeps it
            ' from reading past the end of a shorter vectorB.
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A's length and B's length are not equal (Ai != Bi). They cannot be added (vectorA.Length = " & vectorA.Length & ", vectorB.Length = " & vectorB.Length & ").")
            End If

            Dim vector As New VectorSingle(vectorA.Length)
            _Add(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, vector.Contents)

            Return vector
        End Function

        Public Shared Operator +(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As VectorSingle
            Return VectorSingle.Add(vectorA, vectorB)
        End Operator
#End Region

#Region " Average "

        Public Function Average() As Single
            Return VectorSingle.Average(Me)
        End Function

        Public Shared Function Average(ByVal vector As VectorSingle) As Single
            ' The bounds passed are 1 and Length, so a five-element vector is averaged from sample
            ' 1 to sample 5 as the native routine numbers them.
            Return _Average(vector.Contents, 1, vector.Length)
        End Function


#End Region

#Region " Clone "
        Private Function _Clone() As Object Implements System.ICloneable.Clone
            Dim vector As New VectorSingle(Length)
            ' Replaces the freshly allocated array with a copy of this one, so the clone owns its
            ' elements and later changes to either vector do not reach the other.
            vector._vector = DirectCast(_vector.Clone, Single())

            Return vector
        End Function

        ''' <summary>
        ''' Gives callers a strongly typed Clone, while the private ICloneable implementation is
        ''' reachable only through the interface.
        ''' </summary>
        Public Shadows Function Clone() As VectorSingle
            Return DirectCast(Me._Clone, VectorSingle)
        End Function

#End Region

#Region " Divide "

        Public Sub Divide(ByVal vector As VectorSingle)
            ' Like Add, adopts the array of the newly computed quotient vector instead of dividing
            ' in place.
            _vector = VectorSingle.Divide(Me, vector)._vector
        End Sub

        Public Shared Function Divide(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As VectorSingle
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A and B's length are not equal. They cannot be divided (vectorA.Length = " & vectorA.Length & ", vectorB.Length = " & vectorB.Length & ").")
            End If

            Dim vector As New VectorSingle(vectorA.Length)
            _DivideTerm(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, vector.Contents)

            Return vector
        End Function

        Public Shared Operator /(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As VectorSingle
            Return VectorSingle.Divide(vectorA, vectorB)
        End Operator

#End Region

#Region " GetEnumerator "
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Enumerates the underlying array, so each element comes back boxed as Object through
            ' the non-generic IEnumerator.
            Return _vector.GetEnumerator
        End Function
#End Region

#Region " GetLimits "

        ''' <summary> 
        ''' Gets the limits.
        ''' </summary>
        ''' <param name="minimumValue">The minimum value.</param>
        ''' <param name="maximumValue">The maximum value.</param>
        Public Sub GetIndividualLimits(ByRef minimumValue As Single, ByRef maximumValue As Single)
            'If the vector has data need to find minimum and maximum values.
            If Me.Length > 0 Then
                ' Native code only sees Contents and Length, so the search covers the whole
                ' vector; the GetLimits overloads reach a subrange by copying it into a temporary
                ' vector first.
                _MinMax(Contents, Length, minimumValue, maximumValue)
            Else
                'If their is no data then the minimum and maximum values can not be determined.
                minimumValue = 0
                ' An empty vector reports 0 for both limits, which cannot be told apart from a
                ' vector whose values are all zero.
                maximumValue = 0
            End If
        End Sub

        ''' <summary>
        ''' Gets the limits over a certain range of samples.
        ''' </summary>
        ''' <param name="startIndex">The start index.</param>
        ''' <param name="count">The count.</param>
        ''' <returns>The limits.</returns>
        ''' <remarks></remarks>
        Public Function GetLimits(ByVal startIndex As Integer, ByVal count As Integer) As DataLimits
            Dim limits As New DataLimits
            Dim real As New Range

            'Create a temp vector to get the limits from.
            Dim vector As New VectorSingle(count)
            ' Copies count elements starting at startIndex; startIndex 2 and count 3 take elements
            ' 2, 3 and 4.
            Array.Copy(Contents, startIndex, vector.Contents, 0, count)
            ' The Range's low and high bounds are filled by reference, then stored as the Real
            ' part of the returned limits.
            vector.GetIndividualLimits(real.Low, real.High)
            limits.Real = real

            Return limits
        End Function

        ''' <summary>
        ''' Gets the limits over a certain range of samples.
        ''' </summary>
        ''' <param name="startIndex">The start index.</param>
        ''' <param name="count">The count.</param>
        ''' <param name="minimumValue">The minimum value.</param>
        ''' <param name="maximumValue">The maximum value.</param>
        ''' <remarks></remarks>
        Public Sub GetLimits(ByVal startIndex As Integer, ByVal count As Integer, ByRef minimumValue As Single, ByRef maximumValue As Single)

            'Check that the specified start index and count are valid for this vector.
            If startIndex < 0 Then
                Throw New ArgumentOutOfRangeException("The specified startIndex must be greater than or equal to 0.")
            End If

            If count < 0 Then
                Throw New ArgumentOutOfRangeException("The specified count must be greater than or equal to 0.")
            End If

            ' Rejects ranges that run past the end: with Length 7, startIndex 3 and count 5 sum to
            ' 8 and throw, while count 4 sums to 7 and is accepted.
            If startIndex + count > Me.Length Then
                Throw New ArgumentOutOfRangeException("The specified startIndex and count are not within the boundaries of this VectorSingle. (startIndex=" & startIndex.ToString & ", count=" & count.ToString & ", VectorSingle Length=" & Me.Length.ToString & ")")
            End If

            'Create a temp vector to get the limits from.
            Dim vector As VectorSingle
            vector = New VectorSingle(count)
            ' A count of 0 yields an empty temporary vector, so the limits come back as 0 and 0.
            Array.Copy(Me.Contents, startIndex, vector.Contents, 0, vector.Length)

            vector.GetIndividualLimits(minimumValue, maximumValue)
        End Sub
#End Region

#Region " Multiply "

#Region " Dot Product "

        Public Overloads Function Dot(ByVal vector As VectorSingle) As Single
            Return VectorSingle.Dot(Me, vector)
        End Function

        Public Overloads Shared Function Dot(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As Single
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A and B's length are not equal. They cannot be dotted (vectorA.Length = " & vectorA.Length & ", vectorB.Length = " & vectorB.Length & ").")
            End If

            ' One-element buffer that receives the 1-by-1 product from the native multiply.
            Dim outMatrix(0) As Single
            ' Shapes the call as a 1-by-n row times an n-by-1 column, so for a length of 3 the
            ' size arguments are 1, 3 and 1.
            _Dot(vectorA.Contents, vectorB.Contents, 1, vectorA.Length, 1, outMatrix)

            Return outMatrix(0)
        End Function

#End Region

        Public Overloads Sub Multiply(ByVal vector As VectorSingle)
            _vector = VectorSingle.Multiply(Me, vector)._vector
        End Sub

        Public Overloads Shared Function Multiply(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As VectorSingle
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A and B's length are not equal. They cannot be multiplied (vectorA.Length = " & vectorA.Length & ", vectorB.Length = " & vectorB.Length & ").")
            End If

            Dim vector As New VectorSingle(vectorA.Length)
            ' Term-by-term product, not the dot product; Dot gives the scalar result.
            _MultiplyTerm(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, vector.Contents)

            Return vector
        End Function

        Public Overloads Shared Function Multiply(ByVal matrix As MatrixSingle, ByVal vector As VectorSingle) As VectorSingle
            ' The result length is the matrix row count: a 3-by-4 matrix times a 4-element vector
            ' gives a 3-element vector.
            If matrix.ColumnCount <> vector.Length Then
                Throw New ArgumentException("The matrix's column count and vectors's length are not equal. They cannot be multiplied (matrix.ColumnCount = " & matrix.ColumnCount & ", vector.Length = " & vector.Length & ").")
            End If

            Dim vectorResult As New VectorSingle(matrix.RowCount)
            _Multiply(matrix.Contents, vector.Contents, matrix.RowCount, matrix.ColumnCount, 1, vectorResult.Contents)

            Return vectorResult
        End Function

        Public Overloads Shared Operator *(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As VectorSingle
            Return VectorSingle.Multiply(vectorA, vectorB)
        End Operator

        Public Overloads Shared Operator *(ByVal matrix As MatrixSingle, ByVal vector As VectorSingle) As VectorSingle
            Return VectorSingle.Multiply(matrix, vector)
        End Operator
#End Region

#Region " Offset "

        Public Sub Offset(ByVal value As Single)
            ' Shifts the held array in place, so any array reference taken earlier from Contents
            ' sees the new values.
            _Offset(_vector, _vector.Length, 1, value)
        End Sub

        Public Shared Function Offset(ByVal vector As VectorSingle, ByVal value As Single) As VectorSingle
            ' The constructor clones the input's array, so the native routine shifts the copy and
            ' leaves the argument unchanged.
            Dim vResult As New VectorSingle(vector.Contents)
            _Offset(vResult.Contents, vector.Length, 1, value)

            Return vResult
        End Function
#End Region

#Region " Resize "

        Public Sub Resize(ByVal length As Integer)
            If length < 0 Then
                Throw New ArgumentException("length must be 0 or greater.")
            End If

            If _vector Is Nothing Then
                ReDim _vector(length)
            Else
                ' Array.Resize keeps the leading elements and zero-fills new ones; an unchanged
                ' length skips reallocation, so the array reference stays the same.
                If length <> _vector.Length Then
                    Array.Resize(_vector, length)
                End If
            End If
        End Sub

#End Region

#Region " Scale "
        Public Sub Scale(ByVal value As Single)
            ' Scales the held array in place, with the same effect on earlier Contents references
            ' as Offset.
            _Scale(_vector, _vector.Length, 1, value)
        End Sub

        Public Function Scale(ByVal vector As VectorSingle, ByVal value As Single) As VectorSingle
            Dim nLength As Integer
            nLength = vector.Length

            ' Copies the input before scaling, so the argument vector is not modified.
            Dim vResult As New VectorSingle(vector.Contents)
            _Scale(vResult.Contents, nLength, 1, value)

            Return vResult
        End Function
#End Region

#Region " Subtract "

        Public Sub Subtract(ByVal vector As VectorSingle)
            ' Adopts the difference vector's array, as Add does.
            _vector = VectorSingle.Subtract(Me, vector).Contents
        End Sub

        Public Shared Function Subtract(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As VectorSingle
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A's length and B's length are not equal (Ai != Bi). They cannot be subracted (vectorA.Length = " & vectorA.Length & ", vectorB.Length = " & vectorB.Length & ").")
            End If

            Dim vector As New VectorSingle(vectorA.Length)
            _Subtract(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, vector.Contents)

            Return vector
        End Function

        Public Shared Operator -(ByVal vectorA As VectorSingle, ByVal vectorB As VectorSingle) As VectorSingle
            Return VectorSingle.Subtract(vectorA, vectorB)
        End Operator

#End Region

#Region " From & To Bytes "

        Public Shared Function FromBytes(ByVal value As Byte()) As VectorSingle
            Dim ms As New MemoryStream(value)
            Dim reader As New BinaryReader(ms)

            Try
                Dim count As Integer
                ' Each Single takes four bytes, so integer division gives the element count; a
                ' 10-byte input yields 2 elements and its last 2 bytes are never read.
                count = CInt(ms.Length \ 4)

                'Create buffer.
                Dim vector As New VectorSingle(count)

                For n As Integer = 0 To count - 1
                    ' BinaryReader reads each value as four little-endian bytes, the same layout
                    ' ToBytes writes.
                    vector(n) = reader.ReadSingle
                Next

                Return vector
            Finally
                ms.Close()
                reader.Close()
            End Try
        End Function

        Public Function ToBytes(ByVal count As Int32) As Byte()
            Dim ms As New MemoryStream
            Dim writer As New BinaryWriter(ms)

            Try
                'Loop through the array and convert the cells to bytes.
                If count > Me.Contents.Length Then
                    For n As Integer = 0 To Me.Contents.Length - 1
                        writer.Write(Me.Item(n))
                    Next

                    'Write the extra values as 0.
                    For n As Integer = Me.Contents.Length To count - 1
                        writer.Write(0.0F)
                    Next
                Else
                    ' Otherwise only the first count elements are written, so count 2 on a
                    ' 3-element vector gives 8 bytes, and a count of 0 or less writes nothing.
                    For n As Integer = 0 To count - 1
                        writer.Write(Me.Item(n))
                    Next
                End If

                Return ms.ToArray
            Finally
                ms.Close()
                writer.Close()
            End Try
        End Function

        Public Function ToBytes() As Byte()
            ' Writes every element, four bytes each.
            Return Me.ToBytes(Me.Contents.Length)
        End Function

#End Region

    End Class

End Namespace
